' Reads and writes locality catalog rows in the table named by BookName, keyed by NUM_DOC with
' c_Estado, c_Localidad and Descripcion columns. GetSimpleDatatableBy builds the SELECT from a
' filter entity, FindBy turns each row into a CLS_LocalidadInfo through GetEntityObject, and the
' parameterless readers pass default filters. Delete and DeleteAll hide rows by making NUM_DOC
' negative, which the NUM_DOC > 0 clause in every read relies on; Destroy and DestroyAll remove
' rows for good. ConnectionString must be set before the SQL methods run.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CatalogoSAT

Namespace DataLayer.CatalogoSAT

    Public Class CLS_LocalidadDAL

        Public Const BookName As String = "c_Localidad_ENC" : Public Const BookNameDet As String = "c_Localidad_DET"

        Public Property ConnectionString As String

        ''' <summary>
        ''' ConnectionString is copied from global config only if config exists and holds a
        ''' non-empty string; otherwise it stays Nothing until assigned.
        ''' </summary>
        Public Sub New()
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

#Region "Safe-Methods"

        ''' <summary>
        ''' Pairs for Insert and Update. Descripcion goes as Memo while the codes go as Text, and Id
        ''' is left out because Update passes it on its own.
        ''' </summary>
        Private Function GetListValues(ObjInfo As CLS_LocalidadInfo) As List(Of CLS_FieldValues)
            Dim Values As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues) From {
                                             New CLS_FieldValues("c_Estado", ObjInfo.C_Estado, eBOOK.DataLayer.ModEnums.FieldType.Text),
                                             New CLS_FieldValues("c_Localidad", ObjInfo.C_Localidad, eBOOK.DataLayer.ModEnums.FieldType.Text),
                                             New CLS_FieldValues("Descripcion", ObjInfo.Descripcion, eBOOK.DataLayer.ModEnums.FieldType.Memo)
                                             }
            Return Values
        End Function

        ''' <summary>
        ''' Adds one AND per property that differs from a new CLS_LocalidadInfo. For example,
        ''' C_Localidad "01" alone yields "WHERE NUM_DOC &gt; 0 AND c_Localidad = '01' ". Values
        ''' equal to the defaults cannot be searched for.
        ''' </summary>
        Public Function GetSimpleDatatableBy(ObjInfo As CLS_LocalidadInfo) As DataTable
            Try
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                Dim ObjInfoDef As CLS_LocalidadInfo = New CLS_LocalidadInfo()
                Dim Where As String = "WHERE NUM_DOC > 0 " 'Recuperar todos
                ' An Id at or below the default adds no condition, and the fixed NUM_DOC > 0 means
                ' negated rows never come back.
                If ObjInfo.Id > ObjInfoDef.Id Then Where &= $"AND NUM_DOC = {ObjInfo.Id} "
                If ObjInfo.C_Estado <> ObjInfoDef.C_Estado Then Where &= $"AND c_Estado = '{Replace(ObjInfo.C_Estado, "'", "''")}' "
                If ObjInfo.C_Localidad <> ObjInfoDef.C_Localidad Then Where &= $"AND c_Localidad = '{Replace(ObjInfo.C_Localidad, "'", "''")}' "
                ' Descripcion is matched by exact equality, not by a partial match, with quotes
                ' doubled as in the other text filters.
                If ObjInfo.Descripcion <> ObjInfoDef.Descripcion Then Where &= $"AND Descripcion = '{Replace(ObjInfo.Descripcion, "'", "''")}' "
                Dim SQLString As String = "SELECT NUM_DOC, " &
                    "c_Estado, c_Localidad, " &
                    "Descripcion " &
                    $"FROM {BookName} {Where}"
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQLString, ConnectionString)
            Catch ex As Exception
                ' Rethrows with only the message, prefixed by class and method name, so nested
                ' calls stack prefixes such as "CLS_LocalidadDAL.FindBy:
                ' CLS_LocalidadDAL.GetSimpleDatatableBy: ...".
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function GetSimpleDatatable() As DataTable
            Try
                ' Only Id is set, to 0; the other properties stay at their defaults and add no
                ' condition.
                Return GetSimpleDatatableBy(New CLS_LocalidadInfo() With {.Id = 0})
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        ''' <summary>
        ''' Id is read from NUM_DOC. A NULL column makes CStr
        ''' throw, which stops the whole FindBy.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_LocalidadInfo
            Try
                If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
                Dim ObjInfo As CLS_LocalidadInfo = New CLS_LocalidadInfo() With {
                        .Id = CInt(Row("NUM_DOC")),
                        .C_Estado = CStr(Row("c_Estado")),
                        .C_Localidad = CStr(Row("c_Localidad")),
                        .Descripcion = CStr(Row("Descripcion"))
                    }
                Return ObjInfo
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty list when nothing matches. A single row that fails to convert aborts
        ''' the call.
        ''' </summary>
        Public Function FindBy(ObjInfo As CLS_LocalidadInfo) As List(Of CLS_LocalidadInfo)
            Try
                Dim Datos As DataTable = GetSimpleDatatableBy(ObjInfo)
                Dim Lista As List(Of CLS_LocalidadInfo) = New List(Of CLS_LocalidadInfo)
                If Datos IsNot Nothing AndAlso Datos.Rows.Count > 0 Then
                    For Each Row As DataRow In Datos.Rows
                        Lista.Add(GetEntityObject(Row))
                    Next
                End If
                Return Lista
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function GetEntityObjects() As List(Of CLS_LocalidadInfo)
            Try
                ' A default filter adds nothing beyond NUM_DOC > 0, which gives every active
                ' locality.
                Return FindBy(New CLS_LocalidadInfo())
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

#Region "Transaction Methods"

        Public Function Insert(ObjInfo As CLS_LocalidadInfo) As Integer
            Try
                ' Id is not among the values, so NUM_DOC is not taken from ObjInfo. The return
                ' value is passed through from InsertinBook.
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, GetListValues(ObjInfo), Nothing)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function Update(ObjInfo As CLS_LocalidadInfo) As Integer
            Try
                ' Every column in GetListValues is sent for the row with ObjInfo.Id, including
                ' properties still at their defaults.
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetListValues(ObjInfo), Nothing, ObjInfo.Id)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

#Region "Deletion Methods"

        Public Function Delete(Id As Integer) As Integer
            Try
                ' Negates NUM_DOC, e.g. 7 to -7, which hides the row from reads. Delete(-7) turns
                ' it back to 7.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC = {Id}", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function DeleteAll() As Integer
            Try
                ' Only positive rows are negated, so repeated calls never flip hidden rows back.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC > 0", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

#Region "Physical Deletion Methods"

        Public Function Destroy(Id As Integer) As Integer
            Try
                ' Matches the exact NUM_DOC, so a soft-deleted row needs its negative number.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName} WHERE NUM_DOC = {Id}", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function DestroyAll() As Integer
            Try
                ' Removes every row, including soft-deleted ones.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"TRUNCATE TABLE {BookName}", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

    End Class

End Namespace
