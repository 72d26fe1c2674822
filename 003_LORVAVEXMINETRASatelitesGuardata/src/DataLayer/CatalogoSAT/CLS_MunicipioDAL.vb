' Handles the c_Municipio_ENC catalog, whose rows pair a state code and a municipality code with a
' description under the key NUM_DOC. Reads go through GetSimpleDatatableBy, which writes a SELECT
' from the non-default properties of a CLS_MunicipioInfo and runs it with SqlHelper on the
' ConnectionString taken from global configuration. FindBy and GetEntityObjects convert each
' returned row with GetEntityObject. Insert and Update pass the column list from GetListValues to
' the eBOOK functions. Soft deletion flips NUM_DOC negative so that the NUM_DOC > 0 filter on
' reads skips the row, and Destroy and DestroyAll delete physically.
Option Strict On
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CatalogoSAT
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer.CatalogoSAT

    Public Class CLS_MunicipioDAL

#Region "Constantes"

        Public Const BookName As String = "c_Municipio_ENC"
        Public Const BookNameDet As String = "c_Municipio_DET"

#End Region

#Region "Variables Locales"

        Public Property ConnectionString As String

#End Region

#Region "Constructors"

        ''' <summary>
        ''' If configuration is absent or its connection string is empty, the property keeps Nothing
        ''' until a caller assigns it, and the SqlHelper calls below use whatever it holds then.
        ''' </summary>
        Public Sub New()
            If [GLOBAL].CONFIG IsNot Nothing AndAlso _
                Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

#End Region

#Region " Private Methods"
        ''' <summary>
        ''' Only c_Estado, c_Municipio and Descripcion are sent to the eBOOK functions, with
        ''' Descripcion tagged eStringNormalized; the key is left out of the list.
        ''' </summary>
        Private Function GetListValues(ByVal ObjInfo As CLS_MunicipioInfo) As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
            Dim ListValues As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues) From {
            New CoreFoundation.Common.DataLayer.CLS_FieldValues("c_Estado", ObjInfo.C_Estado, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.eString),
            New CoreFoundation.Common.DataLayer.CLS_FieldValues("c_Municipio", ObjInfo.C_Municipio, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.eString),
            New CoreFoundation.Common.DataLayer.CLS_FieldValues("Descripcion", ObjInfo.Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.eStringNormalized)}

            Return ListValues
        End Function
        ''' <summary>
        ''' Compares each property with a new CLS_MunicipioInfo and adds an AND condition only when
        ''' they differ, so a default-valued property never narrows the search.
        ''' </summary>
        Public Function GetSimpleDatatableBy(ObjInfo As CLS_MunicipioInfo) As DataTable
            Dim strQuery As String = String.Empty

            Try
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                Dim DefaultEntity As New CLS_MunicipioInfo
                ' Soft-deleted rows carry a negative NUM_DOC, so this base condition removes them
                ' from every query built here.
                Dim WhereStr As String = String.Format("WHERE {0} > 0 ", "NUM_DOC")

                If ObjInfo.Id > DefaultEntity.Id Then
                    ' With Id = 12 and C_Estado set to a state code, the clause gets AND NUM_DOC =
                    ' 12 followed by an AND c_Estado condition.
                    WhereStr &= String.Format("AND {0} = {1} ", "NUM_DOC", ObjInfo.Id)
                End If


                If ObjInfo.C_Estado <> DefaultEntity.C_Estado Then
                    ' Doubling each quote keeps a text value inside its SQL literal; the
                    ' municipality and description filters below repeat this.
                    WhereStr &= String.Format("AND {0} = '{1}' ", "c_Estado", Replace(ObjInfo.C_Estado, "'", "''"))
                End If


                If ObjInfo.C_Municipio <> DefaultEntity.C_Municipio Then
                    WhereStr &= String.Format("AND {0} = '{1}' ", "c_Municipio", Replace(ObjInfo.C_Municipio, "'", "''"))
                End If


                If ObjInfo.Descripcion <> DefaultEntity.Descripcion Then
                    WhereStr &= String.Format("AND {0} = '{1}' ", "Descripcion", Replace(ObjInfo.Descripcion, "'", "''"))
                End If

                ' Columns are selected by name and GetEntityObject reads them by name, so both
                ' must change together if a column is renamed.
                strQuery = String.Format("SELECT {0}, ", "NUM_DOC") & String.Format("{0}, {1}, ", "c_Estado", "c_Municipio") & _
                    String.Format("{0} ", "Descripcion") & _
                    String.Format("FROM {0} {1}", BookName, WhereStr)

                Return SqlHelper.ExecuteDatatable(strQuery, Me.ConnectionString)
            Catch ex As Exception
                ' The message gains a ClassName.MethodName: prefix on every level it passes
                ' through, and the original exception object is not kept.
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function GetSimpleDatatable() As DataTable
            Try
                ' Setting Id to 0 leaves the Id filter off unless the default Id is negative,
                ' giving all active rows.
                Dim ObjInfo As New CLS_MunicipioInfo With {.Id = 0}
                Return Me.GetSimpleDatatableBy(ObjInfo)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        Public Function GetEntityObject(Row As DataRow) As CLS_MunicipioInfo
            Try
                If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
                ' CInt and CStr throw on a DBNull value, so a NULL in any of these four columns
                ' fails the whole read instead of producing an empty property.
                Dim Entity = New CLS_MunicipioInfo With {
                            .Id = CInt(Row("NUM_DOC")),
                            .C_Estado = CStr(Row("c_Estado")),
                            .C_Municipio = CStr(Row("c_Municipio")),
                            .Descripcion = CStr(Row("Descripcion"))
                          }

                Return Entity
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function FindBy(ObjInfo As CLS_MunicipioInfo) As List(Of CLS_MunicipioInfo)
            Try

                Dim dt As DataTable = Me.GetSimpleDatatableBy(ObjInfo)
                Dim EntityList = New List(Of CLS_MunicipioInfo)
                ' No matching rows gives an empty list.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each Row As DataRow In dt.Rows
                        EntityList.Add(GetEntityObject(Row))
                    Next
                End If

                Return EntityList
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function GetEntityObjects() As List(Of CLS_MunicipioInfo)
            Try
                ' All properties keep their defaults, so FindBy returns every row whose NUM_DOC is
                ' positive.
                Dim ObjInfo As New CLS_MunicipioInfo
                Return Me.FindBy(ObjInfo)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Insert(ObjInfo As CLS_MunicipioInfo) As Integer
            Try
                ' The third argument is Nothing, and ConnectionString does not reach this call.
                Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, GetListValues(ObjInfo), Nothing)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Update(ObjInfo As CLS_MunicipioInfo) As Integer
            Try
                ' The entity's Id, converted to Long, chooses which row the new column values
                ' overwrite.
                Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetListValues(ObjInfo), Nothing, CLng(ObjInfo.Id))
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Delete(Id As Integer) As Integer
            Try
                ' Delete(12) stores -12; calling it again finds no row 12, and Delete(-12) would
                ' restore the row to 12.
                Dim strQuery As String = String.Format("UPDATE {0} SET {1} = {1} * (-1) WHERE {1} = {2}", BookName, "NUM_DOC", Id)
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function DeleteAll() As Integer
            Try
                ' Limited to positive keys, so rows already hidden stay hidden on a repeated call.
                Dim strQuery As String = String.Format("UPDATE {0} SET {1} = {1} * (-1) WHERE {1} > 0", BookName, "NUM_DOC")
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Destroy(Id As Integer) As Integer
            Try
                ' The row is removed regardless of sign, so Destroy(-12) deletes a row hidden by
                ' Delete(12).
                Dim strQuery As String = String.Format("DELETE FROM {0} WHERE {1} = {2}", BookName, "NUM_DOC", Id)
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function DestroyAll() As Integer
            Try
                ' Removes every row at once, negative keys included.
                Dim strQuery As String = String.Format("TRUNCATE TABLE {0}", BookName)
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

    End Class

End Namespace
