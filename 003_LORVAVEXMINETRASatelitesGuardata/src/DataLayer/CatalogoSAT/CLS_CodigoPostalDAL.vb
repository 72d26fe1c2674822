' Reads and writes postal-code catalog rows in the table named by BookName, and fetches the
' catalog archive into a local Temp folder. Queries go through GetSimpleDatatableBy, which turns a
' filter entity into a WHERE clause; FindBy maps each returned row with GetEntityObject, and
' GetEntityObjects and GetSimpleDatatable are shortcuts over those two. Rows are soft-deleted by
' negating NUM_DOC, and every read keeps only NUM_DOC > 0, so Delete and the readers share that
' sign rule. ConnectionString must be set before any SQL call here; Insert and Update go through
' eBOOK.DataLayer.Functions and do not read it.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CatalogoSAT

Namespace DataLayer.CatalogoSAT

    Public Class CLS_CodigoPostalDAL

        Public Const BookName As String = "c_CodigoPostal_ENC" : Public Const BookNameDet As String = "c_CodigoPostal_DET"
        ''' <summary>
        ''' Base folder of the download address; DownloadZipCatalogo appends CatalogosZip to it.
        ''' </summary>
        Protected Const CatalogosSATWebFolder As String = "https://catalogos.example/Downloads/facturak/"
        ''' <summary>
        ''' Used both as the last part of the download address and as the local archive name inside
        ''' Temp.
        ''' </summary>
        Protected Const CatalogosZip As String = "CatalogosSAT.zip"

        Public Property ConnectionString As String

        ''' <summary>
        ''' Takes the connection string from global config only when config exists and the string is
        ''' non-empty; otherwise ConnectionString stays Nothing until a caller sets it.
        ''' </summary>
        Public Sub New()
            If PROCNASA.GLOBAL.CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty(PROCNASA.GLOBAL.CONFIG.SystemConnectionString) Then
                ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub

#Region "Safe-Methods"

        ''' <summary>
        ''' Column/value pairs for Insert and Update. Id is not in the list, because Update passes
        ''' it separately. The boolean goes through CStr, so it is sent as "True" or "False" with
        ''' the Logic field type.
        ''' </summary>
        Private Function GetListValues(ObjInfo As CLS_CodigoPostalInfo) As List(Of CLS_FieldValues)
            Dim Values As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues) From {
                                             New CLS_FieldValues("c_CodigoPostal", ObjInfo.C_CodigoPostal, eBOOK.DataLayer.ModEnums.FieldType.Text),
                                             New CLS_FieldValues("c_Estado", ObjInfo.C_Estado, eBOOK.DataLayer.ModEnums.FieldType.Text),
                                             New CLS_FieldValues("c_Localidad", ObjInfo.C_Localidad, eBOOK.DataLayer.ModEnums.FieldType.Text),
                                             New CLS_FieldValues("c_Municipio", ObjInfo.C_Municipio, eBOOK.DataLayer.ModEnums.FieldType.Text),
                                             New CLS_FieldValues("EstimuloFranjaFronteriza", CStr(ObjInfo.EstimuloFranjaFronteriza), eBOOK.DataLayer.ModEnums.FieldType.Logic)
                                             }
            Return Values
        End Function

        ''' <summary>
        ''' Any failure, whether network or file, is swallowed and reported only as False, which
        ''' UnzipCatalogo uses to fall back to the embedded copy.
        ''' </summary>
        Public Function DownloadZipCatalogo(PathFileName As String) As Boolean
            Try
                Dim downloader As Net.WebClient = New Net.WebClient()
                downloader.DownloadFile(New Uri($"{CatalogosSATWebFolder}{CatalogosZip}"), PathFileName)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function UnzipCatalogo() As Boolean
            Try
                ' Temp is relative to the process's current directory, so the extraction target
                ' moves if the working directory changes.
                Dim FolderTemp As String = IO.Path.Combine(Environment.CurrentDirectory, "Temp")
                If Not IO.Directory.Exists(FolderTemp) Then IO.Directory.CreateDirectory(FolderTemp)
                Dim PathFileNameZip As String = IO.Path.Combine(FolderTemp, CatalogosZip)
                ' When the download fails, the copy held in My.Resources is written to the same
                ' path, so extraction below still has an archive unless that write also fails.
                If Not DownloadZipCatalogo(PathFileNameZip) Then PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(PathFileNameZip, My.Resources.CatalogosSAT)
                ' The archive is closed before the delete, and on a failed extraction too.
                Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(PathFileNameZip)
                    ' Existing files in Temp are replaced without prompting, and the extracted
                    ' files stay there after the archive itself is deleted.
                    zip.ExtractAll(FolderTemp, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                End Using
                If IO.File.Exists(PathFileNameZip) Then IO.File.Delete(PathFileNameZip)
                ' True means the files were extracted, from either the download or the embedded
                ' copy. Any exception, including a corrupt archive, yields False, and because the
                ' delete is then skipped the zip is left in Temp.
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Each property that differs from a freshly constructed CLS_CodigoPostalInfo adds one AND
        ''' condition, so a field can only be filtered on values other than its default. Example: Id
        ''' 5 and C_Estado "JAL", rest default, gives "WHERE NUM_DOC &gt; 0 AND NUM_DOC = 5 AND
        ''' c_Estado = 'JAL' ".
        ''' </summary>
        Public Function GetSimpleDatatableBy(ObjInfo As CLS_CodigoPostalInfo) As DataTable
            Try
                If ObjInfo Is Nothing Then Throw New Exception("Sin datos en la entidad")
                Dim ObjInfoDef As CLS_CodigoPostalInfo = New CLS_CodigoPostalInfo()
                ' The base condition hides rows that Delete or DeleteAll negated. With no other
                ' condition, all active rows come back.
                Dim Where As String = "WHERE NUM_DOC > 0 " 'Recuperar todos
                ' An Id at or below the default adds nothing. Because NUM_DOC > 0 is always
                ' present, negated rows are never returned even when asked for by Id.
                If ObjInfo.Id > ObjInfoDef.Id Then Where &= $"AND NUM_DOC = {ObjInfo.Id} "
                ' Single quotes are doubled so that a value such as O'X stays inside the string
                ' literal.
                If ObjInfo.C_CodigoPostal <> ObjInfoDef.C_CodigoPostal Then Where &= $"AND c_CodigoPostal = '{Replace(ObjInfo.C_CodigoPostal, "'", "''")}' "
                If ObjInfo.C_Estado <> ObjInfoDef.C_Estado Then Where &= $"AND c_Estado = '{Replace(ObjInfo.C_Estado, "'", "''")}' "
                If ObjInfo.C_Localidad <> ObjInfoDef.C_Localidad Then Where &= $"AND c_Localidad = '{Replace(ObjInfo.C_Localidad, "'", "''")}' "
                If ObjInfo.C_Municipio <> ObjInfoDef.C_Municipio Then Where &= $"AND c_Municipio = '{Replace(ObjInfo.C_Municipio, "'", "''")}' "
                ' The boolean is interpolated as its text, giving 'True' or 'False'.
                If ObjInfo.EstimuloFranjaFronteriza <> ObjInfoDef.EstimuloFranjaFronteriza Then Where &= $"AND EstimuloFranjaFronteriza = '{ObjInfo.EstimuloFranjaFronteriza}' "
                Dim SQLString As String = "SELECT NUM_DOC, " &
                    "c_CodigoPostal, c_Estado, " &
                    "c_Localidad, c_Municipio, " &
                    "EstimuloFranjaFronteriza " &
                    $"FROM {BookName} {Where}"
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQLString, ConnectionString)
            Catch ex As Exception
                ' Each catch rethrows with only the message, prefixed by class and method name, so
                ' nested failures read like "CLS_CodigoPostalDAL.FindBy:
                ' CLS_CodigoPostalDAL.GetSimpleDatatableBy: Sin datos en la entidad".
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function GetSimpleDatatable() As DataTable
            Try
                ' Only Id is set, to 0; every other property stays at its default and adds no
                ' condition.
                Return GetSimpleDatatableBy(New CLS_CodigoPostalInfo() With {.Id = 0})
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        ''' <summary>
        ''' Id is read from NUM_DOC. CStr and CBool
        ''' throw on a NULL column, which stops the whole FindBy.
        ''' </summary>
        Public Function GetEntityObject(Row As DataRow) As CLS_CodigoPostalInfo
            Try
                If Row Is Nothing Then Throw New Exception("Sin datos en DataRow")
                Dim ObjInfo As CLS_CodigoPostalInfo = New CLS_CodigoPostalInfo() With {
                        .Id = CInt(Row("NUM_DOC")),
                        .C_CodigoPostal = CStr(Row("c_CodigoPostal")),
                        .C_Estado = CStr(Row("c_Estado")),
                        .C_Localidad = CStr(Row("c_Localidad")),
                        .C_Municipio = CStr(Row("c_Municipio")),
                        .EstimuloFranjaFronteriza = CBool(Row("EstimuloFranjaFronteriza"))
                    }
                Return ObjInfo
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty list, never Nothing, when no rows match. One row that fails to convert
        ''' aborts the whole call with a wrapped exception.
        ''' </summary>
        Public Function FindBy(ObjInfo As CLS_CodigoPostalInfo) As List(Of CLS_CodigoPostalInfo)
            Try
                Dim Datos As DataTable = GetSimpleDatatableBy(ObjInfo)
                Dim Lista As List(Of CLS_CodigoPostalInfo) = New List(Of CLS_CodigoPostalInfo)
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

        Public Function GetEntityObjects() As List(Of CLS_CodigoPostalInfo)
            Try
                ' A default-constructed filter adds no conditions, so this returns every row with
                ' NUM_DOC > 0.
                Return FindBy(New CLS_CodigoPostalInfo())
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

#Region "Transaction Methods"

        ''' <summary>
        ''' Returns whatever InsertinBook returns. NUM_DOC is not in the field list, so it is not
        ''' taken from ObjInfo.Id.
        ''' </summary>
        Public Function Insert(ObjInfo As CLS_CodigoPostalInfo) As Integer
            Try
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, GetListValues(ObjInfo), Nothing)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        ''' <summary>
        ''' ObjInfo.Id selects the row. All five columns from GetListValues are sent, including
        ''' properties still at their defaults.
        ''' </summary>
        Public Function Update(ObjInfo As CLS_CodigoPostalInfo) As Integer
            Try
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, GetListValues(ObjInfo), Nothing, ObjInfo.Id)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

#Region "Deletion Methods"

        Public Function Delete(Id As Integer) As Integer
            Try
                ' Soft delete: NUM_DOC 42 becomes -42, which the NUM_DOC > 0 filter then hides. A
                ' second call with 42 matches nothing, and a call with -42 flips that row back to
                ' 42.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC = {Id}", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function DeleteAll() As Integer
            Try
                ' Negates every active row. Rows that are already negative are left alone, so a
                ' repeat call does not restore them.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"UPDATE {BookName} SET NUM_DOC = NUM_DOC * (-1) WHERE NUM_DOC > 0", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

#Region "Physical Deletion Methods"

        Public Function Destroy(Id As Integer) As Integer
            Try
                ' Physical delete by exact NUM_DOC, so a soft-deleted row must be removed with its
                ' negative value, e.g. -42.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"DELETE FROM {BookName} WHERE NUM_DOC = {Id}", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

        Public Function DestroyAll() As Integer
            Try
                ' Empties the table outright, removing active and soft-deleted rows alike.
                Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery($"TRUNCATE TABLE {BookName}", ConnectionString)
            Catch ex As Exception
                Throw New Exception($"{Me.GetType().Name}.{System.Reflection.MethodBase.GetCurrentMethod().Name}: {ex.Message}{Environment.NewLine}")
            End Try
        End Function

#End Region

    End Class

End Namespace
