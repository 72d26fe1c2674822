' Reads and writes rows of the c_Estado_ENC catalog table, each holding a state code, a country
' code and a state name keyed by NUM_DOC. GetSimpleDatatableBy builds the queries as SQL text and
' runs them through SqlHelper with the ConnectionString taken from global configuration at
' construction. FindBy and GetEntityObjects turn the resulting rows into CLS_EstadoInfo objects
' through GetEntityObject. Inserts and updates hand a column list from GetListValues to the eBOOK
' functions. Delete and DeleteAll hide rows by making NUM_DOC negative, which every read excludes,
' while Destroy and DestroyAll remove rows outright.
Option Strict On
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CatalogoSAT
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer.CatalogoSAT

    Public Class CLS_EstadoDAL

#Region "Constantes"

        Public Const BookName As String = "c_Estado_ENC"
        Public Const BookNameDet As String = "c_Estado_DET"

#End Region

#Region "Variables Locales"

        Public Property ConnectionString As String

#End Region

#Region "Constructors"

        ''' <summary>
        ''' ConnectionString stays Nothing when configuration is missing or holds an empty string;
        ''' in that case only a value assigned to the property afterwards reaches SqlHelper.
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
        ''' Maps the three text properties to their column names for InsertinBook and UpdateinBook;
        ''' NUM_DOC is not in the list, and NombreEstado alone is tagged eStringNormalized.
        ''' </summary>
        Private Function GetListValues(ByVal ObjInfo As CLS_EstadoInfo) As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
            Dim ListValues As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues) From {
            New CoreFoundation.Common.DataLayer.CLS_FieldValues("c_Estado", ObjInfo.C_Estado, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.eString),
            New CoreFoundation.Common.DataLayer.CLS_FieldValues("c_Pais", ObjInfo.C_Pais, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.eString),
            New CoreFoundation.Common.DataLayer.CLS_FieldValues("NombreEstado", ObjInfo.NombreEstado, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.eStringNormalized)}

            Return ListValues
        End Function
        ''' <summary>
        ''' Filters come only from properties that differ from a freshly constructed CLS_EstadoInfo,
        ''' so a property left at its default adds no condition, and searching for that default
        ''' value itself is not possible.
        ''' </summary>
        Public Function GetSimpleDatatableBy(ObjInfo As CLS_EstadoInfo) As DataTable
            Dim strQuery As String = String.Empty

            Try
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                Dim DefaultEntity As New CLS_EstadoInfo
                ' Starting with NUM_DOC > 0 keeps rows negated by Delete or DeleteAll out of every
                ' result; each later condition begins with AND and ends with a space, so any
                ' combination of them can be appended.
                Dim WhereStr As String = String.Format("WHERE {0} > 0 ", "NUM_DOC")

                If ObjInfo.Id > DefaultEntity.Id Then
                    ' For Id = 7 with every other property at its default, the clause becomes
                    ' WHERE NUM_DOC > 0 AND NUM_DOC = 7.
                    WhereStr &= String.Format("AND {0} = {1} ", "NUM_DOC", ObjInfo.Id)
                End If


                If ObjInfo.C_Estado <> DefaultEntity.C_Estado Then
                    ' Single quotes are doubled so a value containing an apostrophe stays within
                    ' the SQL string literal; each text filter below does the same.
                    WhereStr &= String.Format("AND {0} = '{1}' ", "c_Estado", Replace(ObjInfo.C_Estado, "'", "''"))
                End If


                If ObjInfo.C_Pais <> DefaultEntity.C_Pais Then
                    WhereStr &= String.Format("AND {0} = '{1}' ", "c_Pais", Replace(ObjInfo.C_Pais, "'", "''"))
                End If


                If ObjInfo.NombreEstado <> DefaultEntity.NombreEstado Then
                    WhereStr &= String.Format("AND {0} = '{1}' ", "NombreEstado", Replace(ObjInfo.NombreEstado, "'", "''"))
                End If

                ' GetEntityObject reads columns by name, so their order here matters only to
                ' callers that use the DataTable directly.
                strQuery = String.Format("SELECT {0}, ", "NUM_DOC") & String.Format("{0}, {1}, ", "c_Estado", "c_Pais") & _
                    String.Format("{0} ", "NombreEstado") & _
                    String.Format("FROM {0} {1}", BookName, WhereStr)

                Return SqlHelper.ExecuteDatatable(strQuery, Me.ConnectionString)
            Catch ex As Exception
                ' Every method rethrows a plain Exception prefixed with class and method name, so
                ' a nested failure arrives as stacked prefixes such as CLS_EstadoDAL.FindBy:
                ' CLS_EstadoDAL.GetEntityObject: before the first message; the caught exception is
                ' not attached as InnerException.
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function GetSimpleDatatable() As DataTable
            Try
                ' Id = 0 adds no Id filter as long as the default Id is not negative, so the
                ' result is every active row.
                Dim ObjInfo As New CLS_EstadoInfo With {.Id = 0}
                Return Me.GetSimpleDatatableBy(ObjInfo)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

        Public Function GetEntityObject(Row As DataRow) As CLS_EstadoInfo
            Try
                If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
                ' CInt and CStr throw on a DBNull value, so a NULL in any of these four columns
                ' fails the whole FindBy call instead of leaving a property empty.
                Dim Entity = New CLS_EstadoInfo With {
                            .Id = CInt(Row("NUM_DOC")),
                            .C_Pais = CStr(Row("c_Pais")),
                            .C_Estado = CStr(Row("c_Estado")),
                            .NombreEstado = CStr(Row("NombreEstado"))
                          }

                Return Entity
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function FindBy(ObjInfo As CLS_EstadoInfo) As List(Of CLS_EstadoInfo)
            Try

                Dim dt As DataTable = Me.GetSimpleDatatableBy(ObjInfo)
                Dim EntityList = New List(Of CLS_EstadoInfo)
                ' A query with no matches yields an empty list, not Nothing.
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
        Public Function GetEntityObjects() As List(Of CLS_EstadoInfo)
            Try
                ' A default entity matches itself on every comparison, so no filter is added and
                ' every row with a positive NUM_DOC comes back.
                Dim ObjInfo As New CLS_EstadoInfo
                Return Me.FindBy(ObjInfo)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Insert(ObjInfo As CLS_EstadoInfo) As Integer
            Try
                ' Here and in Update the third argument is Nothing, and ConnectionString is not
                ' passed.
                Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, GetListValues(ObjInfo), Nothing)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Update(ObjInfo As CLS_EstadoInfo) As Integer
            Try
                ' The entity's Id, widened to Long, selects the row to change.
                Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetListValues(ObjInfo), Nothing, CLng(ObjInfo.Id))
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Delete(Id As Integer) As Integer
            Try
                ' Delete(15) turns the key into -15, so a repeated Delete(15) matches nothing,
                ' while Delete(-15) would set it back to 15.
                Dim strQuery As String = String.Format("UPDATE {0} SET {1} = {1} * (-1) WHERE {1} = {2}", BookName, "NUM_DOC", Id)
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function DeleteAll() As Integer
            Try
                ' Only positive keys are negated, so a second call leaves already hidden rows
                ' hidden.
                Dim strQuery As String = String.Format("UPDATE {0} SET {1} = {1} * (-1) WHERE {1} > 0", BookName, "NUM_DOC")
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function Destroy(Id As Integer) As Integer
            Try
                ' Removes the row whatever the sign of its key, so Destroy(-15) erases a row
                ' earlier hidden by Delete(15).
                Dim strQuery As String = String.Format("DELETE FROM {0} WHERE {1} = {2}", BookName, "NUM_DOC", Id)
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function
        Public Function DestroyAll() As Integer
            Try
                ' Empties the whole table, hidden rows included.
                Dim strQuery As String = String.Format("TRUNCATE TABLE {0}", BookName)
                Return SqlHelper.ExecuteNonQuery(strQuery, Me.ConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("{0}.{1}: {2}{3}", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.Message, Environment.NewLine))
            End Try
        End Function

#End Region

    End Class

End Namespace
