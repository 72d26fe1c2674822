' Exports stored comprobante records as XML files and PDF reports into per-company folders. It
' picks the project database to read by rewriting the shared CONFIG through VerifySelectProject.
' LoadConfigGral reads a list of projects from an XML file. The three ExportProcess entry points
' run either over that list or over the current project, and each hands off to one of three runs:
' a UUID-list run, an all-types run or a single-type run. The single-type run walks the date range
' one day at a time, switching to the project that Temp\empresasConfig.xml maps to each half-year
' and falling back to the project that was active when it started. Progress goes out as
' CLS_BackgroundCallBack events or, when no callback is given, through AssemblyFeedBack with a
' FeedBackInfo; several runs reselect their starting project in Finally because every step reads
' and writes the same CONFIG.
Imports System.IO
Imports AUD_RenviNorCore.Data
Imports AUD_RenviNorCore.Entity
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.ConsoftLicenseService
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.eBook
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]


Namespace Business
''' <summary>
''' Instance state is limited to report names, the config file name and the feedback sink. The
''' active project lives in the shared CONFIG, which every export here reads and VerifySelectProject
''' overwrites.
''' </summary>
Public Class CLS_Utilerias
    ''' <summary>
    ''' Report names looked up through CLS_ReportBAL.GetReport in ExportPDFFile. The first serves
    ''' every origin except "Recibos de Nómina", and the second serves that origin.
    ''' </summary>
    Private ReportNamegComprobante As String = "GetComprobantesSAT"
    Private ReportNamegRecibos As String = "GetRecibosSAT"
    ''' <summary>
    ''' File name only; LoadConfigGral joins it to the folder it is given.
    ''' </summary>
    Private FileName As String = "ConfigInterfaseTXT.xml"
    ''' <summary>
    ''' Used as the DataSet name and the header table name, and with DET appended as the detail
    ''' table name, so the table elements in the XML file must carry these names.
    ''' </summary>
    Public Const GralConfigName As String = "InterfaseTXTKiosko"

    ''' <summary>
    ''' Receives Caption/Description updates when an export runs without a CLS_BackgroundCallBack;
    ''' ExportProcessXMLPDF_ConfigDET and every afb branch send through it.
    ''' </summary>
    Public Property AssemblyFeedBack As New CLS_AssemblyManager.FeedBack

    ''' <summary>
    ''' Lists the project ids a company uses across half-years, read from Temp\empresasConfig.xml.
    ''' Each column of the first COMPANIES row with a matching RFC contributes its non-null value
    ''' when the column name contains Semestre (case-sensitive). Duplicates are kept and the result
    ''' is sorted descending, so Semestre1_N = 12 and Semestre2_N = 15 give [15, 12]. A missing
    ''' file, table or row gives an empty list rather than an error.
    ''' </summary>
    Public Shared Function GetProjectsMultiProjectByRFC(RFC As String) As List(Of Integer)
        ' The path is built from Environment.CurrentDirectory, so the working directory at run
        ' time decides which file is read.
        Dim FilePathConfig As String = Path.Combine(Environment.CurrentDirectory, "Temp")
        FilePathConfig = Path.Combine(FilePathConfig, "empresasConfig.xml")

        Dim ConfigMultiProject As DataSet = Nothing
        If Not File.Exists(FilePathConfig) Then
            Return New List(Of Integer)
        Else
            ConfigMultiProject = New DataSet()
            ConfigMultiProject.ReadXml(FilePathConfig)
        End If
        ' Both an empty file and one without a COMPANIES table yield an empty list, which ByUUIDs
        ' treats as "search only the starting project".
        If ConfigMultiProject Is Nothing OrElse ConfigMultiProject.Tables.Count <= 0 Then Return New List(Of Integer)
        If Not ConfigMultiProject.Tables.Contains("COMPANIES") Then Return New List(Of Integer)

        Dim SemestersByYear As New List(Of Integer)
        ' Only the first matching row counts; a company listed twice uses its first entry.
        Dim ConfigMultiCompany As DataRow = ConfigMultiProject.Tables("COMPANIES").Select(String.Format("RFC='{0}'", RFC)).FirstOrDefault()
        If ConfigMultiCompany Is Nothing Then Return New List(Of Integer)

        For Each column As DataColumn In ConfigMultiCompany.Table.Columns
            If column.ColumnName.IndexOf("Semestre") >= 0 Then
                If Not IsDBNull(ConfigMultiCompany(column)) Then
                    ' Cells go through Convert.ToInt32, so they must hold whole numbers.
                    SemestersByYear.Add(Convert.ToInt32(ConfigMultiCompany(column)))
                End If
            End If
        Next
        Return SemestersByYear.OrderByDescending(Function(x) x).ToList()
    End Function

    ''' <summary>
    ''' Selects the project that holds a given month for a company and returns its system (eBook)
    ''' connection string. The month chooses the Semestre1 or Semestre2 column of that year, through
    ''' GetProjectId. A missing file or an id of zero or less returns an empty string and leaves
    ''' CONFIG untouched, which the day loop treats as "use the starting project". Otherwise CONFIG
    ''' is rewritten as in the single-argument overload, and an unreachable database throws.
    ''' </summary>
    Public Shared Function VerifySelectProject(mes As Integer, anio As Integer, RFC As String) As String
        Dim FilePathConfig As String = Path.Combine(Environment.CurrentDirectory, "Temp")
        FilePathConfig = Path.Combine(FilePathConfig, "empresasConfig.xml")

        Dim ConfigMultiProject As DataSet = Nothing
        ' Without the config file there is no half-year mapping; the empty return makes the day
        ' loop fall back.
        If Not File.Exists(FilePathConfig) Then
            Return ""
        Else
            ConfigMultiProject = New DataSet()
            ConfigMultiProject.ReadXml(FilePathConfig)
        End If

        Dim ProjectId As Integer = GetProjectId(mes, anio, RFC, ConfigMultiProject)
        If ProjectId <= 0 Then Return ""

        ' Projects.sys is consulted first; the license web service is asked only when the project
        ' is not found there.
        Dim Proj As CHK_NET.EntityObjects.CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(ProjectId)
        If Proj Is Nothing Then
            Using _System As New Service()
                _System.AuthSoapHdValue = New AuthSoapHd()
                ' The header credentials are AES256-decrypted from embedded values and then
                ' re-encrypted with CLS_Encryption.Encrypt, so the service receives them in that
                ' second form.
                _System.AuthSoapHdValue.UserName = CLS_Encryption.Encrypt(CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_USER"))
                _System.AuthSoapHdValue.Password = CLS_Encryption.Encrypt(CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_PASSWORD"))
                Dim PRojCL As ConsoftLicenseService.CLS_ProjectInfo = _System.GetProject(Convert.ToInt32(ProjectId))
                ' A project unknown to both sources stops the run with an exception instead of
                ' returning an empty string.
                If PRojCL Is Nothing Then Throw New Exception(String.Format("No fue posible encontrar al proyecto [{0}] especificado en el Projects.sys", ProjectId))
                ' The service record is copied field by field. IdSerial is forced to 0 and
                ' LicenseSerial to empty, so CONFIG.LicenseCode becomes "0" for projects found
                ' this way.
                Proj = New CHK_NET.EntityObjects.CLS_ProjectInfo
                Proj.EstuderDatabase = PRojCL.EstuderDatabsase
                Proj.PasswordDatabase = PRojCL.PasswordDatabase
                Proj.EbookDatabase = PRojCL.EbookDatabase
                Proj.PasswordPassword = PRojCL.PasswordPassword
                Proj.ConfigurationName = PRojCL.ConfigurationName
                Proj.PasswordServer = PRojCL.PasswordServer
                Proj.PasswordUser = PRojCL.PasswordUser
                Proj.IdSerial = 0
                Proj.Id = PRojCL.Id
                Proj.LicenseObjectId = PRojCL.LicenseObjectId
                Proj.LicenseSerial = String.Empty
            End Using
        End If

        ' Crear aquí la cadena de conexión a la base del proyecto
        CONFIG.DbEstuder = Proj.EstuderDatabase
        CONFIG.DbPass = Proj.PasswordDatabase
        CONFIG.DbSystem = Proj.EbookDatabase
        CONFIG.Password = Proj.PasswordPassword
        CONFIG.ProjectName = Proj.ConfigurationName
        CONFIG.Server = Proj.PasswordServer
        CONFIG.Username = Proj.PasswordUser
        CONFIG.LicenseCode = Proj.IdSerial.ToString
        CONFIG.ProjectCode = Proj.Id.ToString
        CONFIG.LicenseObjectId = Proj.LicenseObjectId
        CONFIG.LicenseSerial = Proj.LicenseSerial

        ' A non-empty user name selects SQL-login strings, and an empty one selects Windows
        ' integrated security. In both cases the three strings share one server and differ only in
        ' database: system from EbookDatabase, pass from PasswordDatabase and estuder from
        ' EstuderDatabase.
        If Not String.IsNullOrEmpty(CONFIG.Username) Then
            CONFIG.SystemConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim(), CONFIG.Username.ToString.Trim(), CONFIG.Password.ToString.Trim(), CONFIG.DbSystem.ToString.Trim())
            CONFIG.PassConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim(), CONFIG.Username.ToString.Trim(), CONFIG.Password.ToString.Trim(), CONFIG.DbPass.ToString.Trim())
            CONFIG.EstuderConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim(), CONFIG.Username.ToString.Trim(), CONFIG.Password.ToString.Trim(), CONFIG.DbEstuder.ToString.Trim())
        Else
            CONFIG.SystemConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbSystem.ToString.Trim(), CONFIG.Server.ToString.Trim())
            CONFIG.PassConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbPass.ToString.Trim(), CONFIG.Server.ToString.Trim())
            CONFIG.EstuderConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbEstuder.ToString.Trim(), CONFIG.Server.ToString.Trim())
        End If

        ' The keys cross over. CONN_STRING_SIST takes the Estuder string, while CONN_STRING_BOOK
        ' takes the system (eBook) string, and CONN_STRING_BOOK is the one the exports query.
        CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
        CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
        CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
        CONFIG.CLAVE_SISTEMA = "AuditaNET"

        ' The return value is set before the check, but a failed connection throws. Callers
        ' therefore see either the string of a reachable database or an exception, and in the
        ' exception case CONFIG has already been switched.
        VerifySelectProject = CONFIG.SystemConnectionString
        If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then Throw New Exception(String.Format("No fue posible contectarse al proyecto especificado: {0}", ProjectId))
    End Function

    ''' <summary>
    ''' Maps a month to the project id stored in the company's half-year column. Months 1–6 read
    ''' Semestre1_&lt;anio&gt; and months 7–12 read Semestre2_&lt;anio&gt;, so mes 8 with anio N
    ''' reads Semestre2_N. A month outside 1–12 leaves the column name empty, which no table
    ''' contains, so the result is 0. An unknown RFC or a missing column also gives 0.
    ''' </summary>
    Private Shared Function GetProjectId(mes As Integer, anio As Integer, RFC As String, dsCompanies As DataSet) As Integer
        GetProjectId = 0
        If dsCompanies IsNot Nothing AndAlso dsCompanies.Tables.Count > 0 AndAlso dsCompanies.Tables.Contains("COMPANIES") Then
            Dim drArr() As DataRow = dsCompanies.Tables("COMPANIES").Select(String.Format("RFC='{0}'", RFC))
            If drArr IsNot Nothing AndAlso drArr.Count > 0 Then
                Dim colName As String = String.Empty
                Select Case mes
                    Case 1 To 6
                        colName = String.Format("Semestre1_{0}", anio)
                    Case 7 To 12
                        colName = String.Format("Semestre2_{0}", anio)
                End Select
                If drArr(0).Table.Columns.Contains(colName) Then
                    GetProjectId = Convert.ToInt32(drArr(0).Item(colName))
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Spanish month name used for folder names and messages, so 3 gives Marzo. Values outside 1–12
    ''' return Nothing, which interpolates as an empty string.
    ''' </summary>
    Private Function GetMonthName(MonthNum As Integer) As String
        Dim MonthName As String = Nothing
        Select Case MonthNum
            Case 1
                MonthName = "Enero"
            Case 2
                MonthName = "Febrero"
            Case 3
                MonthName = "Marzo"
            Case 4
                MonthName = "Abril"
            Case 5
                MonthName = "Mayo"
            Case 6
                MonthName = "Junio"
            Case 7
                MonthName = "Julio"
            Case 8
                MonthName = "Agosto"
            Case 9
                MonthName = "Septiembre"
            Case 10
                MonthName = "Octubre"
            Case 11
                MonthName = "Noviembre"
            Case 12
                MonthName = "Diciembre"
        End Select
        Return MonthName
    End Function

    ''' <summary>
    ''' Reads the export configuration from FullFileName\ConfigInterfaseTXT.xml; the parameter is a
    ''' folder, not a file. The header comes from the first row of the first table. Each row of the
    ''' &lt;GralConfigName&gt;DET table becomes one Detalle entry, which the ConfigDET exports
    ''' iterate as projects. A missing file returns a new CLS_ConfigGralInfo whose Detalle is not
    ''' assigned here.
    ''' </summary>
    Public Function LoadConfigGral(FullFileName As String) As CLS_ConfigGralInfo
        Try
            Dim ConfigGralDAL As New CLS_ConfigGralDAL
            Dim ds As New DataSet(GralConfigName)
            Dim FilePathConfig As String = Path.Combine(FullFileName, FileName)

            Dim ConfigGralInfo As New CLS_ConfigGralInfo
            If File.Exists(FilePathConfig) Then
                ds.ReadXml(FilePathConfig)
                ' The row check names the header table but the read uses table 0, so the header
                ' table has to be the first table in the file.
                If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(GralConfigName).Rows.Count > 0 Then
                    ConfigGralInfo = ConfigGralDAL.GetEntityObject(ds.Tables(0).Rows(0))
                End If
                ' Detalle is created fresh and filled in row order, and only when a second table
                ' exists and the DET table has rows.
                If ds IsNot Nothing AndAlso ds.Tables.Count > 1 AndAlso ds.Tables($"{GralConfigName}DET").Rows.Count > 0 Then
                    ConfigGralInfo.Detalle = New List(Of AUD_RenviNorCore.Entity.CLS_ConfigGralDETInfo)
                    For d As Integer = 0 To ds.Tables($"{GralConfigName}DET").Rows.Count - 1
                        ConfigGralInfo.Detalle.Add(ConfigGralDAL.GetEntityObjectDET(ds.Tables($"{GralConfigName}DET").Rows(d)))
                    Next
                End If
            End If
            Return ConfigGralInfo
        Catch ex As Exception
            ' Errors surface as a new exception whose message is the original one prefixed with
            ' LoadConfigGral.
            Throw New Exception($"LoadConfigGral: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Runs the export once per configured project, one after another on the calling thread. Each
    ''' pass first makes det.IdProyecto the active project, then writes under
    ''' SelectedPath\&lt;company RFC&gt;. A UUID list takes precedence over the document type, and a
    ''' blank type exports all four types. Any exception ends the loop with an ERROR, so FINISHED is
    ''' sent only when every project completes; FINALLY is always sent.
    ''' </summary>
    Public Sub ExportProcessXMLPDF_ConfigDET_CALLBACK(CallBack As CLS_BackgroundCallBack, ConfigGralInfo As CLS_ConfigGralInfo,
                                                    RFCReceptor As String, RFCEmisor As String, mesCon As String,
                                                    anioCon As Integer, origenCon As String, FIniCon As Date, FFinCon As Date,
                                                    _incluirXML As Boolean, _incluirPDF As Boolean, ByUUIDscheck As Boolean,
                                                     TipoDocumento As String, SelectedPath As String, UUIDsmemo As String,
                                                     Informacionmemo As String)
        Try
            For Each det In ConfigGralInfo.Detalle
                VerifySelectProject(det.IdProyecto)
                Dim objCAM As New CLS_CompaniaBAL
                Dim CompaniasInfo As CLS_CompaniaInfo = objCAM.GetCompaniaInfo
                ' The RFC names the output subfolder and is passed down as the key for the
                ' empresasConfig.xml lookups in the runs.
                Dim RFC As String = CompaniasInfo.Rfc
                Dim finalPath = Path.Combine(SelectedPath, RFC)

                ' The log file goes to the current directory and pairs with the MESSAGEMEM line
                ' that shows the RFC and project id.
                CLS_EventLog.AppendToLogFile(String.Format("Empresa RFC: {0}", RFC), Environment.CurrentDirectory)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGEMEM", .StrValue = String.Format("-- {0} - [{1}]", RFC, det.IdProyecto)})

                ' The called runs catch their own processing errors and report them as events
                ' without rethrowing, so a failed export inside one project does not stop the
                ' loop. Failures in selecting the project or looking up the company do reach the
                ' Catch below. For each project, ByUUIDs also sends its own FINISHED and FINALLY,
                ' and the all-types run sends its own FINALLY, before the final events here.
                If ByUUIDscheck Then
                    CLS_EventLog.AppendToLogFile("Entra a la función [BeginProcessExportacionMasiva_XML_PDF_ByUUIDs]", Environment.CurrentDirectory)
                    BeginProcessExportacionMasiva_XML_PDF_ByUUIDs(CallBack, mesCon, anioCon, origenCon, FIniCon, FFinCon, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor, UUIDsmemo)
                ElseIf String.IsNullOrWhiteSpace(TipoDocumento) Then
                    CLS_EventLog.AppendToLogFile("Entra a la función [exportTodosTiposComprobantes]", Environment.CurrentDirectory)
                    exportTodosTiposComprobantes(CallBack, mesCon, anioCon, origenCon, FIniCon, FFinCon, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor, Informacionmemo)
                Else
                    CLS_EventLog.AppendToLogFile("Entra a la función [BeginProcessExportacionMasiva_XML_PDF]", Environment.CurrentDirectory)
                    BeginProcessExportacionMasiva_XML_PDF(CallBack, mesCon, anioCon, origenCon, FIniCon, FFinCon, TipoDocumento, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor)
                End If

            Next


            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = ""})
        Catch ex As Exception
            ' Cancellation is inferred: any exception that arrives while CancellationPending is
            ' set is reported as CANCELLED rather than ERROR.
            If CallBack.CancellationPending Then CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CANCELLED"}) Else CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("ExportProcessXMLPDF_ConfigDET_CALLBACK: {0}", ex.Message)})
        Finally
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINALLY"})
        End Try
    End Sub

    ''' <summary>
    ''' Exports from the currently active project only. The RFC and output folder are resolved on
    ''' the calling thread from the project CONFIG points to at that moment. The chosen run is then
    ''' wrapped in a new Thread and handed to CallBack.RunMethod, and it reports through the same
    ''' CallBack. The run is chosen as in the config loop: the UUID list first, then a blank type
    ''' for all four types, then the single type.
    ''' </summary>
    Public Sub ExportProcessXMLPDF_CALLBACK(CallBack As CLS_BackgroundCallBack,
                                            RFCReceptor As String, RFCEmisor As String, mesCon As String,
                                            anioCon As Integer, origenCon As String, FIniCon As Date, FFinCon As Date,
                                            _incluirXML As Boolean, _incluirPDF As Boolean, ByUUIDscheck As Boolean,
                                            TipoDocumento As String, SelectedPath As String, UUIDsmemo As String,
                                            Informacionmemo As String
                                            )
        Try
            Dim objCAM As New CLS_CompaniaBAL
            Dim CompaniasInfo As CLS_CompaniaInfo = objCAM.GetCompaniaInfo
            Dim RFC As String = CompaniasInfo.Rfc
            ' SelectedPath\<RFC> is the root under which each run creates its month folders or its
            ' XMLs and PDFs folders.
            Dim finalPath = Path.Combine(SelectedPath, RFC)

            If ByUUIDscheck Then
                CallBack.RunMethod(New Threading.Thread(Sub()
                                                            BeginProcessExportacionMasiva_XML_PDF_ByUUIDs(CallBack, mesCon, anioCon, origenCon, FIniCon, FFinCon, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor, UUIDsmemo)
                                                        End Sub))
            Else
                If String.IsNullOrWhiteSpace(TipoDocumento) Then
                    CallBack.RunMethod(New Threading.Thread(Sub()
                                                                exportTodosTiposComprobantes(CallBack, mesCon, anioCon, origenCon, FIniCon, FFinCon, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor, Informacionmemo)
                                                            End Sub))
                Else
                    CallBack.RunMethod(New Threading.Thread(Sub()
                                                                BeginProcessExportacionMasiva_XML_PDF(CallBack, mesCon, anioCon, origenCon, FIniCon, FFinCon, TipoDocumento, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor)
                                                            End Sub))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same per-project loop with no callback. The all-types and one-type branches
    ''' receive MyFeedback, which is forwarded as afb to each per-type run. Errors are rethrown with
    ''' the method name as a prefix.
    ''' </summary>
    Public Function ExportProcessXMLPDF_ConfigDET(ConfigGralInfo As CLS_ConfigGralInfo,
                                                  RFCReceptor As String, RFCEmisor As String, mesCon As String,
                                                  anioCon As Integer, origenCon As String, FIniCon As Date, FFinCon As Date,
                                                  _incluirXML As Boolean, _incluirPDF As Boolean, ByUUIDscheck As Boolean,
                                                  TipoDocumento As String, SelectedPath As String, UUIDsmemo As String,
                                                  Informacionmemo As String
                                                  ) As String
        Try
            ' One FeedBackInfo is shared across every project and type, so each update overwrites
            ' the same Caption and Description.
            Dim MyFeedback As New CLS_AssemblyManager.FeedBackInfo
            For Each det In ConfigGralInfo.Detalle
                VerifySelectProject(det.IdProyecto)
                Dim objCAM As New CLS_CompaniaBAL
                Dim CompaniasInfo As CLS_CompaniaInfo = objCAM.GetCompaniaInfo
                Dim RFC As String = CompaniasInfo.Rfc
                Dim finalPath = Path.Combine(SelectedPath, RFC)

                If ByUUIDscheck Then
                    ' ByUUIDs calls FireEvent with no null checks, so it gets a fresh callback
                    ' instance instead of Nothing; its events go to that new instance, which
                    ' nothing here listens to.
                    BeginProcessExportacionMasiva_XML_PDF_ByUUIDs(New CLS_BackgroundCallBack(), mesCon, anioCon, origenCon, FIniCon, FFinCon, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor, UUIDsmemo)
                Else
                    If String.IsNullOrWhiteSpace(TipoDocumento) Then
                        ' Passing Nothing as the callback sends the runs down their afb branches,
                        ' which is why MyFeedback must be supplied here.
                        exportTodosTiposComprobantes(Nothing, mesCon, anioCon, origenCon, FIniCon, FFinCon, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor, Informacionmemo, MyFeedback)
                    Else
                        BeginProcessExportacionMasiva_XML_PDF(Nothing, mesCon, anioCon, origenCon, FIniCon, FFinCon, TipoDocumento, finalPath, _incluirXML, _incluirPDF, RFC, RFCReceptor, RFCEmisor, afb:=MyFeedback)
                    End If
                End If
            Next
            ' Sent once, after every project has been processed.
            MyFeedback.Caption = "Finalizando"
            MyFeedback.Description = "Terminando Proceso"
            AssemblyFeedBack.SendFeedBack(MyFeedback)
        Catch ex As Exception
            Throw New Exception($"ExportProcessXMLPDF_ConfigDET: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Makes the given project the active one by rewriting the shared CONFIG: database names,
    ''' credentials, project and license codes, and the three connection strings. It looks in
    ''' Projects.sys first and then asks the license web service. It throws if neither source knows
    ''' the id or if the system database cannot be reached. Integer ids from callers arrive here
    ''' converted to String.
    ''' </summary>
    Public Shared Sub VerifySelectProject(ProjectId As String)
        ' Convert.ToInt32 means a non-numeric id throws a FormatException before any lookup.
        Dim Proj As CHK_NET.EntityObjects.CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(Convert.ToInt32(ProjectId))
        If Proj Is Nothing Then
            Using _System As New Service
                _System.AuthSoapHdValue = New AuthSoapHd
                _System.AuthSoapHdValue.UserName = CLS_Encryption.Encrypt(CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_USER"))
                _System.AuthSoapHdValue.Password = CLS_Encryption.Encrypt(CLS_Encryption.AES256_Decrypt("ENCRYPTED_SERVICE_PASSWORD"))
                Dim PRojCL As ConsoftLicenseService.CLS_ProjectInfo = _System.GetProject(Convert.ToInt32(ProjectId))
                If PRojCL Is Nothing Then
                    Throw New Exception(String.Format("No fue posible encontrar al proyecto [{0}] especificado en el Projects.sys", ProjectId))
                End If
                Proj = New CHK_NET.EntityObjects.CLS_ProjectInfo
                Proj.EstuderDatabase = PRojCL.EstuderDatabsase
                Proj.PasswordDatabase = PRojCL.PasswordDatabase
                Proj.EbookDatabase = PRojCL.EbookDatabase
                Proj.PasswordPassword = PRojCL.PasswordPassword
                Proj.ConfigurationName = PRojCL.ConfigurationName
                Proj.PasswordServer = PRojCL.PasswordServer
                Proj.PasswordUser = PRojCL.PasswordUser
                Proj.IdSerial = 0
                Proj.Id = PRojCL.Id
                Proj.LicenseObjectId = PRojCL.LicenseObjectId
                Proj.LicenseSerial = String.Empty
            End Using
        End If

        ' Crear aquí la cadena de conexión a la base del proyecto
        CONFIG.DbEstuder = Proj.EstuderDatabase
        CONFIG.DbPass = Proj.PasswordDatabase
        CONFIG.DbSystem = Proj.EbookDatabase
        CONFIG.Password = Proj.PasswordPassword
        CONFIG.ProjectName = Proj.ConfigurationName
        CONFIG.Server = Proj.PasswordServer
        CONFIG.Username = Proj.PasswordUser
        CONFIG.LicenseCode = Proj.IdSerial.ToString
        CONFIG.ProjectCode = Proj.Id.ToString
        CONFIG.LicenseObjectId = Proj.LicenseObjectId
        CONFIG.LicenseSerial = Proj.LicenseSerial

        If Not String.IsNullOrEmpty(CONFIG.Username) Then
            CONFIG.SystemConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim(), CONFIG.Username.ToString.Trim(), CONFIG.Password.ToString.Trim(), CONFIG.DbSystem.ToString.Trim())
            CONFIG.PassConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim(), CONFIG.Username.ToString.Trim(), CONFIG.Password.ToString.Trim(), CONFIG.DbPass.ToString.Trim())
            CONFIG.EstuderConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim(), CONFIG.Username.ToString.Trim(), CONFIG.Password.ToString.Trim(), CONFIG.DbEstuder.ToString.Trim())
        Else
            CONFIG.SystemConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbSystem.ToString.Trim(), CONFIG.Server.ToString.Trim())
            CONFIG.PassConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbPass.ToString.Trim(), CONFIG.Server.ToString.Trim())
            CONFIG.EstuderConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbEstuder.ToString.Trim(), CONFIG.Server.ToString.Trim())
        End If

        ' The exports read CONN_STRING_BOOK or the identical SystemConnectionString, so this
        ' assignment is what redirects them to the new project.
        CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
        CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
        CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
        CONFIG.CLAVE_SISTEMA = "AuditaNET"


        ' CONFIG is already switched when this check fails, so after the exception it still points
        ' at the unreachable project.
        If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
            Throw New Exception(String.Format("No fue posible contectarse al proyecto especificado: {0}", ProjectId))
        End If
    End Sub

    ''' <summary>
    ''' Exports one file set per UUID from a CRLF-separated list. Each UUID is searched in the
    ''' company's half-year projects in descending id order, stopping at the first hit, and then in
    ''' the project active at entry. The record's files go straight to finalPath\XMLs and
    ''' finalPath\PDFs, with no month folders. A results table with UUID, XML flag, PDF flag and
    ''' message is sent as SHOWRESULTS. It then sends FINISHED or ERROR/CANCELLED, then FINALLY, and
    ''' reselects the starting project; CallBack must not be Nothing.
    ''' </summary>
    Private Sub BeginProcessExportacionMasiva_XML_PDF_ByUUIDs(CallBack As CLS_BackgroundCallBack, Mes As String, Anio As Integer, Origen As String,
                                                    FechaInicial As Date, FechaFinal As Date, finalPath As String, incluirXML As Boolean,
                                                    incluirPDF As Boolean, RFC As String, RFCReceptor As String, RFCEmisor As String, UUIDsmemo As String,
                                                    Optional results As String = "", Optional isMulti As Boolean = False,
                                                    Optional isthelast As Boolean = False, Optional numVuelta As Integer = 0
                                                    )
        ' Remembered so the not-found fallback and the Finally can return CONFIG to the project
        ' that was active at entry.
        Dim ProjSelect As String = CONFIG.ProjectCode
        Try
            Try
                Dim Contador As Integer = 0
                Dim XML_Descargados As Integer = 0
                Dim PDF_Descargados As Integer = 0
                Dim XML_PDF_Descargados As Integer = 1
                Dim gMaestraInfo As CLS_gMaestraInfo = Nothing
                Dim dtResult As New DataTable
                dtResult.Columns.Add("UUID", Type.GetType("System.String"))
                dtResult.Columns.Add("XML_Descargado", Type.GetType("System.Boolean"))
                dtResult.Columns.Add("PDF_Descargado", Type.GetType("System.Boolean"))
                dtResult.Columns.Add("Mensaje", Type.GetType("System.String"))
                ' Loaded once per run, not once per UUID. An empty list means only the starting
                ' project is searched.
                Dim Projects As List(Of Integer) = GetProjectsMultiProjectByRFC(RFC.ToUpper())
                ' Only CRLF separates entries, so blank lines (including the one after a trailing
                ' CRLF) become empty entries that go through the same lookup, and surrounding
                ' spaces are kept. Split always returns at least one element, so the block below
                ' always runs and SHOWPROGRESS is always sent.
                Dim UUIDsArr() As String = UUIDsmemo.Split(New String() {vbCrLf}, StringSplitOptions.None)
                If UUIDsArr IsNot Nothing AndAlso UUIDsArr.Count > 0 Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWPROGRESS"})
                    For Each uuid In UUIDsArr
                        Dim drR As DataRow = dtResult.NewRow
                        drR("UUID") = uuid
                        drR("XML_Descargado") = False
                        drR("PDF_Descargado") = False
                        gMaestraInfo = Nothing
                        ' Progreso is the number of UUIDs finished before this one. With 3 UUIDs
                        ' the events read 0, 1 and 2 of 3, and the event after the loop reads 3 of
                        ' 3.
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESSEXPORT", .DictionaryList = New List(Of DictionaryEntry) From {New DictionaryEntry("Progreso", Contador), New DictionaryEntry("Total", UUIDsArr.Count)}, .StrValue = String.Format("Consultando información {0}", uuid)})
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = String.Format("Exportando información {0}", uuid)})

                        ' Each attempt calls VerifySelectProject, which rewrites CONFIG and throws
                        ' if that project is missing or unreachable. Such a throw ends the whole
                        ' run through the Catch, not just this UUID. When the record is found,
                        ' CONFIG stays on the project that holds it, and the exports below read
                        ' from there.
                        If Projects IsNot Nothing AndAlso Projects.Count > 0 Then
                            For Each p In Projects
                                VerifySelectProject(p)
                                ' GetEntityObjectByUUID receives the eBook string of the project
                                ' just selected, so each attempt searches a different database.
                                gMaestraInfo = New CLS_gMaestraSAT_BAL().GetEntityObjectByUUID(uuid, CONFIG.CONN_STRING_BOOK)
                                If gMaestraInfo IsNot Nothing Then Exit For
                            Next
                        End If
                        If gMaestraInfo Is Nothing Then
                            ' Fallback for UUIDs found in no half-year project, or for a company
                            ' with none configured.
                            VerifySelectProject(ProjSelect)
                            gMaestraInfo = New CLS_gMaestraSAT_BAL().GetEntityObjectByUUID(uuid, CONFIG.CONN_STRING_BOOK)
                        End If
                        If gMaestraInfo IsNot Nothing Then
                            ' A failed XML or PDF export is swallowed: its flag stays False and
                            ' the loop moves on to the next step.
                            If incluirXML Then
                                Try
                                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = $"{uuid.ToUpper} -Exportando XML"})
                                    ExportXMLFile(finalPath, gMaestraInfo, CONFIG.CONN_STRING_BOOK)
                                    drR("XML_Descargado") = True
                                    XML_Descargados += 1
                                Catch ex As Exception
                                End Try
                            End If
                            If incluirPDF Then
                                Try
                                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = $"{uuid.ToUpper} -Exportando PDF"})
                                    ExportPDFFile(finalPath, gMaestraInfo, CONFIG.CONN_STRING_BOOK)
                                    drR("PDF_Descargado") = True
                                    PDF_Descargados += 1
                                Catch ex As Exception
                                End Try
                            End If
                        Else
                            ' Mensaje is filled only here; rows for found records leave it DBNull.
                            drR("Mensaje") = "Comprobante no encontrado"
                        End If
                        ' Every entry gets a row, found or not, so the table has one row per line
                        ' of the list.
                        dtResult.Rows.Add(drR)
                        XML_PDF_Descargados += 1
                        Contador += 1
                    Next
                End If
                ' The table goes out before the closing progress and message events.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWRESULTS", .TableValue = dtResult})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESSEXPORT", .DictionaryList = New List(Of DictionaryEntry) From {New DictionaryEntry("Progreso", Contador), New DictionaryEntry("Total", UUIDsArr.Count)}, .StrValue = "Proceso Finalizado"})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = "Proceso Finalizado"})
            Catch ex As Exception
                ' Hides the progress display before rethrowing to the outer Catch, which chooses
                ' between CANCELLED and ERROR.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDEPROGRESS"})
                Throw ex
            End Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = ""})
        Catch ex As Exception
            If CallBack.CancellationPending Then CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CANCELLED"}) Else CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("BeginProcessExportacionMasiva_XML_PDF_ByUUIDs: {0}", ex.Message)})
        Finally
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINALLY"})
            ' Puts CONFIG back on the project active at entry, whichever project the last UUID was
            ' found in.
            VerifySelectProject(ProjSelect)
        End Try
    End Sub

    ''' <summary>
    ''' Exports every record of one document type from FechaInicial to FechaFinal, one day at a
    ''' time. On each change of month it selects the company's project for that half-year, or falls
    ''' back to the project active at entry, and then queries that day's records. Days with records
    ''' get a finalPath\&lt;year&gt;_&lt;MM&gt;-&lt;Month&gt;[\RFC] folder, and each record's XML
    ''' and PDF go under &lt;Origen&gt;\&lt;TipoComprobante&gt; inside it. Feedback uses CallBack
    ''' events when CallBack is set and afb through AssemblyFeedBack otherwise, so afb must be
    ''' non-null when CallBack is Nothing.
    ''' </summary>
    Private Sub BeginProcessExportacionMasiva_XML_PDF(CallBack As CLS_BackgroundCallBack, Mes As String, Anio As Integer, Origen As String,
                                                   FechaInicial As Date, FechaFinal As Date, TipoComprobante As String, finalPath As String,
                                                   incluirXML As Boolean, incluirPDF As Boolean, RFC As String, RFCReceptor As String,
                                                   RFCEmisor As String, Optional results As String = "",
                                                   Optional isMulti As Boolean = False, Optional isthelast As Boolean = False,
                                                   Optional numVuelta As Integer = 0, Optional afb As CLS_AssemblyManager.FeedBackInfo = Nothing)
        ' Used only for the fallback. CONFIG is not restored on exit, so after the run it points
        ' at the project the last month selected unless the caller reselects, as
        ' exportTodosTiposComprobantes does in its Finally. Errors are reported here and not
        ' rethrown, and this run sends no FINISHED or FINALLY.
        Dim ProjSelect As String = CONFIG.ProjectCode
        Try
            Dim ConnectionStringModified As String = String.Empty
            Try
                Dim finalPathTMP As String = finalPath
                ' In a four-type batch only the first type (numVuelta 0) opens the progress
                ' display; a single run always does.
                If numVuelta = 0 OrElse Not isMulti Then
                    If CallBack IsNot Nothing Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWPROGRESS"})
                    Else
                        afb.Caption = "Procesando"
                        ' Without a callback, afb's text changes at every step and each change is
                        ' pushed through AssemblyFeedBack.SendFeedBack.
                        afb.Description = String.Format("Procesando {0}-{1}", Origen, TipoComprobante)
                        AssemblyFeedBack.SendFeedBack(afb)
                    End If
                End If
                Dim Contador As Integer = 1
                Dim RegistrosDescargados As Integer = 0
                ' Fecha de inicio y fin del periodo
                Dim FI As Date = FechaInicial
                Dim FF As Date = FechaFinal

                Dim strFechaRegistroProcess As String = String.Empty
                ' Dias + 1 equals the number of loop passes, because the loop adds whole days to
                ' FechaInicial until it passes FechaFinal. A range spanning 9 days 5 hours gives
                ' Dias 9 and 10 passes. A reversed range gives none.
                Dim TimeSpan As TimeSpan = (FF - FI)
                Dim Dias As Integer = TimeSpan.Days
                Dim MesAnteriorSession As Integer = 0
                Dim MesSession As Integer = 0
                ConnectionStringModified = String.Empty
                ' In a batch, each type opens with a MESSAGEMEM header carrying its name in upper
                ' case.
                If isMulti Then
                    If CallBack IsNot Nothing Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGEMEM", .StrValue = $"--{TipoComprobante.ToUpper}{Environment.NewLine}"})
                    Else
                        afb.Caption = "Procesando"
                        afb.Description = $"--{TipoComprobante.ToUpper}"
                        AssemblyFeedBack.SendFeedBack(afb)
                    End If
                End If
                ' Ciclo en donde se hará la exportación por cada día
                Dim Fecha As Date = FI
                While Fecha <= FF
                    Dim DTTMP As DataTable
                    ' Projects are switched only when the month changes. Days advance one at a
                    ' time, so a new year always comes with a new month and comparing the month
                    ' alone is enough. The first pass always switches because MesSession starts at
                    ' 0.
                    If MesSession <> Fecha.Month Then
                        ConnectionStringModified = VerifySelectProject(Fecha.Month, Fecha.Year, RFC.ToUpper())
                        MesSession = Fecha.Month
                    End If
                    ' An empty string means no half-year project is configured for this month. The
                    ' starting project is then reselected and its eBook string is used until the
                    ' month changes.
                    If String.IsNullOrWhiteSpace(ConnectionStringModified) Then
                        VerifySelectProject(ProjSelect)
                        ConnectionStringModified = CONFIG.CONN_STRING_BOOK
                    End If
                    ' Display date such as 5-Marzo-N, used in every message for this day.
                    strFechaRegistroProcess = $"{Fecha.Day}-{GetMonthName(Fecha.Month)}-{Fecha.Year}"
                    If CallBack IsNot Nothing Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = String.Format("Consultando información {0}", strFechaRegistroProcess)})
                    Else
                        afb.Caption = "Procesando"
                        afb.Description = String.Format("Consultando información {0}", strFechaRegistroProcess)
                        AssemblyFeedBack.SendFeedBack(afb)
                    End If
                    If CallBack IsNot Nothing Then
                        ' In a batch, one bar counts the days of all four types. Total is (Dias +
                        ' 1) × 4 and Progreso adds (Dias + 1) × numVuelta. For a 10-day range
                        ' (Dias 9), day 1 of the third type (numVuelta 2) reads 21 of 40; a single
                        ' run reads 1 of 10.
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESSEXPORT", .DictionaryList = New List(Of DictionaryEntry) From {New DictionaryEntry("Progreso", If(isMulti, Contador + ((Dias + 1) * numVuelta), Contador)), New DictionaryEntry("Total", If(isMulti, (Dias + 1) * 4, Dias + 1))}, .StrValue = If(isMulti, String.Format("{0} {1}", TipoComprobante, String.Format("Consultando información {0}", strFechaRegistroProcess)), String.Format("Consultando información {0}", strFechaRegistroProcess))})
                    Else
                        afb.Caption = "Procesando"
                        afb.Description = String.Format("{0} Consultando información {1}", TipoComprobante, strFechaRegistroProcess)
                        AssemblyFeedBack.SendFeedBack(afb)
                    End If

                    ' Mes and Anio are passed along with the day itself. The day's rows come back
                    ' carrying Num_Doc ids, and each full record is loaded below.
                    DTTMP = (New CLS_gMaestraSAT_BAL With {.ConnectionString = ConnectionStringModified}).GetEntityObjectsbyExport_XML_PDF_DaybyDay_FHA_ALTA(Mes, Anio, False, New CLS_gMaestraSATFieldNames, Origen, Fecha, TipoComprobante, RFCEmisor, RFCReceptor, ConnectionStringModified)
                    ' A day with no rows only sends its "Sin Registros" messages and creates no
                    ' folder.
                    If DTTMP IsNot Nothing AndAlso DTTMP.Rows.Count > 0 Then
                        ' The month folder is built only on days that have records, and once per
                        ' month, so months without records leave no folder. finalPath is first
                        ' reset to the original root so that month folders sit side by side
                        ' instead of nesting.
                        If MesAnteriorSession <> Fecha.Month Then
                            finalPath = finalPathTMP
                            ' Two-digit month: 3 gives 03 and 11 stays 11.
                            Dim strNumberMonth As String = If(Fecha.Month.ToString.Length >= 2, Fecha.Month.ToString, String.Format("0{0}", Fecha.Month.ToString))
                            Dim FolderPath As String = $"{Fecha.Year}_{strNumberMonth}-{GetMonthName(Fecha.Month)}\"
                            ' An RFC subfolder is added only when exactly one of emisor and
                            ' receptor is given. With only receptor R in March of year N the
                            ' folder is N_03-Marzo\R; with both or neither it is N_03-Marzo.
                            If String.IsNullOrWhiteSpace(RFCEmisor) AndAlso Not String.IsNullOrWhiteSpace(RFCReceptor) Then FolderPath = Path.Combine(FolderPath, RFCReceptor)
                            If Not String.IsNullOrWhiteSpace(RFCEmisor) AndAlso String.IsNullOrWhiteSpace(RFCReceptor) Then FolderPath = Path.Combine(FolderPath, RFCEmisor)
                            finalPath = Path.Combine(finalPath, FolderPath)
                            If Not Directory.Exists(finalPath) Then
                                Try
                                    Directory.CreateDirectory(finalPath)
                                Catch ex As Exception
                                    Throw ex
                                End Try
                            End If
                            MesAnteriorSession = Fecha.Month
                        End If

                        If CallBack IsNot Nothing Then
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESSEXPORT", .DictionaryList = New List(Of DictionaryEntry) From {New DictionaryEntry("Progreso", If(isMulti, Contador + ((Dias + 1) * numVuelta), Contador)), New DictionaryEntry("Total", If(isMulti, (Dias + 1) * 4, Dias + 1))}, .StrValue = If(isMulti, String.Format("{0} {1}", TipoComprobante, String.Format("Consultando información {0}", strFechaRegistroProcess)), String.Format("Procesando información {0}", strFechaRegistroProcess))})
                        Else
                            afb.Caption = "Procesando"
                            afb.Description = String.Format("{0} Procesando información {1}", TipoComprobante, strFechaRegistroProcess)
                            AssemblyFeedBack.SendFeedBack(afb)
                        End If
                        If CallBack IsNot Nothing Then
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = String.Format("Exportando información {0}", strFechaRegistroProcess)})
                        Else
                            afb.Caption = "Procesando"
                            afb.Description = String.Format("Exportando información {0}", strFechaRegistroProcess)
                            AssemblyFeedBack.SendFeedBack(afb)
                        End If
                        If CallBack IsNot Nothing Then
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGEMEM", .StrValue = String.Format("Procesando información {0} - {1} Registros", strFechaRegistroProcess, DTTMP.Rows.Count)})
                        Else
                            afb.Caption = "Procesando"
                            afb.Description = String.Format("Procesando información {0} - {1} Registros", strFechaRegistroProcess, DTTMP.Rows.Count)
                            AssemblyFeedBack.SendFeedBack(afb)
                        End If


                        ' Per-day counters for the MESSAGEMEM summary. For example, 4 rows with
                        ' one failed PDF read XMLs 4 de 4 and PDFs 3 de 4.
                        Dim ContadorXML_Descargados As Integer = 0
                        Dim ContadorPDF_Descargados As Integer = 0
                        Dim ContadorLog As Integer = 1
                        ' Records are processed in sequence. Each row's Num_Doc loads the full
                        ' record through the month's connection string, and the lambda updates the
                        ' counters declared just above.
                        DTTMP.AsEnumerable.ToList().ForEach(Sub(a As DataRow)
                                                                Dim id As Integer = Convert.ToInt32(a("Num_Doc"))
                                                                Dim gMaestraInfo As CLS_gMaestraInfo = (New CLS_gMaestraSAT_BAL With {.ConnectionString = ConnectionStringModified}).GetEntityObjects(id)
                                                                ' ContadorLog gives the 1-based position within the
                                                                ' day, from [1 de 4] to [4 de 4].
                                                                Dim MessageLine As String = String.Format("Exportando [{0} de {1}] UUID: {2}", ContadorLog, DTTMP.Rows.Count, gMaestraInfo.uuid)
                                                                If CallBack IsNot Nothing Then
                                                                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = MessageLine})
                                                                Else
                                                                    afb.Caption = "Procesando"
                                                                    afb.Description = MessageLine
                                                                    AssemblyFeedBack.SendFeedBack(afb)
                                                                End If
                                                                ' Only successful writes are counted. A failure in
                                                                ' either export is swallowed, so one bad record does
                                                                ' not stop the day.
                                                                If incluirXML Then
                                                                    Try
                                                                        ' Subfolders come from the record's own Origen and
                                                                        ' TipoComprobante, not from the arguments.
                                                                        ' ExportXMLFile and ExportPDFFile then add XMLs or
                                                                        ' PDFs beneath them.
                                                                        Dim DirExport As String = Path.Combine(finalPath, $"{gMaestraInfo.Origen}\{gMaestraInfo.TipoComprobante}")
                                                                        If Not Directory.Exists(DirExport) Then
                                                                            Try
                                                                                Directory.CreateDirectory(DirExport)
                                                                            Catch ex As Exception
                                                                                Throw ex
                                                                            End Try
                                                                        End If
                                                                        If CallBack IsNot Nothing Then
                                                                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = $"{MessageLine} -Exportando XML"})
                                                                        Else
                                                                            afb.Caption = "Procesando"
                                                                            afb.Description = $"{MessageLine} -Exportando XML"
                                                                            AssemblyFeedBack.SendFeedBack(afb)
                                                                        End If
                                                                        ExportXMLFile(DirExport, gMaestraInfo, ConnectionStringModified)
                                                                        ContadorXML_Descargados += 1
                                                                    Catch ex As Exception
                                                                    End Try
                                                                End If
                                                                If incluirPDF Then
                                                                    Try
                                                                        Dim DirExport As String = Path.Combine(finalPath, $"{gMaestraInfo.Origen}\{gMaestraInfo.TipoComprobante}")
                                                                        If Not Directory.Exists(DirExport) Then
                                                                            Try
                                                                                Directory.CreateDirectory(DirExport)
                                                                            Catch ex As Exception
                                                                                Throw ex
                                                                            End Try
                                                                        End If
                                                                        If CallBack IsNot Nothing Then
                                                                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = $"{MessageLine} -Exportando PDF"})
                                                                        Else
                                                                            afb.Caption = "Procesando"
                                                                            afb.Description = $"{MessageLine} -Exportando PDF"
                                                                            AssemblyFeedBack.SendFeedBack(afb)
                                                                        End If
                                                                        ExportPDFFile(DirExport, gMaestraInfo, ConnectionStringModified)
                                                                        ContadorPDF_Descargados += 1
                                                                    Catch ex As Exception
                                                                    End Try
                                                                End If
                                                                ContadorLog += 1
                                                            End Sub)

                        If CallBack IsNot Nothing Then
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGEMEM", .StrValue = $"        --Información Procesada {strFechaRegistroProcess} - [XMLs descargados: {ContadorXML_Descargados} de {DTTMP.Rows.Count}] [PDFs descargados {ContadorPDF_Descargados} de {DTTMP.Rows.Count}]"})
                        Else
                            afb.Caption = "Procesando"
                            afb.Description = $"        --Información Procesada {strFechaRegistroProcess} - [XMLs descargados: {ContadorXML_Descargados} de {DTTMP.Rows.Count}] [PDFs descargados {ContadorPDF_Descargados} de {DTTMP.Rows.Count}]"
                            AssemblyFeedBack.SendFeedBack(afb)
                        End If


                        RegistrosDescargados += 1
                    Else
                        If CallBack IsNot Nothing Then
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = String.Format("{0} - Sin Registros", strFechaRegistroProcess)})
                        Else
                            afb.Caption = "Procesando"
                            afb.Description = String.Format("{0} - Sin Registros", strFechaRegistroProcess)
                            AssemblyFeedBack.SendFeedBack(afb)
                        End If
                        If CallBack IsNot Nothing Then
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGEMEM", .StrValue = String.Format("Procesando información {0} - 0 Registros descargados", strFechaRegistroProcess)})
                        Else
                            afb.Caption = "Procesando"
                            afb.Description = String.Format("Procesando información {0} - 0 Registros descargados", strFechaRegistroProcess)
                            AssemblyFeedBack.SendFeedBack(afb)
                        End If
                    End If
                    Contador += 1
                    Fecha = Fecha.AddDays(1)
                End While
                ' Only a single run, or the last type of a batch, sends the closing progress
                ' event, so the shared bar is finalised once.
                If isthelast OrElse Not isMulti Then
                    If CallBack IsNot Nothing Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESSEXPORT", .DictionaryList = New List(Of DictionaryEntry) From {New DictionaryEntry("Progreso", If(isMulti, Contador + ((Dias + 1) * numVuelta), Contador)), New DictionaryEntry("Total", If(isMulti, (Dias + 1) * 4, Dias + 1))}, .StrValue = If(isMulti, String.Format("{0} {1}", TipoComprobante, "Proceso Finalizado"), "Proceso Finalizado")})
                    Else
                        afb.Caption = "Procesando"
                        afb.Description = $"{TipoComprobante} Proceso Finalizado"
                        AssemblyFeedBack.SendFeedBack(afb)
                    End If
                End If

                If CallBack IsNot Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGEMEM", .StrValue = $"Proceso Finalizado{Environment.NewLine}"})
                Else
                    afb.Caption = "Procesando"
                    afb.Description = "Finalizado Proceso ..."
                    AssemblyFeedBack.SendFeedBack(afb)
                End If
                If CallBack IsNot Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESSAGE", .StrValue = "Proceso Finalizado"})
                Else
                    afb.Caption = "Procesando"
                    afb.Description = "Proceso Finalizado"
                    AssemblyFeedBack.SendFeedBack(afb)
                End If
            Catch ex As Exception
                ' Hides the progress display, or reports the error through afb, before rethrowing
                ' to the outer handler.
                If CallBack IsNot Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDEPROGRESS"})
                Else
                    afb.Caption = "Procesando"
                    afb.Description = $"Error: {ex.Message}"
                    AssemblyFeedBack.SendFeedBack(afb)
                End If
                Throw ex
            End Try
        Catch ex As Exception
            ' Cancellation is inferred: an exception while CancellationPending is set reports
            ' CANCELLED, and any other exception reports ERROR. Either way the exception stops
            ' here, so the caller carries on with its next type or project.
            If CallBack IsNot Nothing AndAlso CallBack.CancellationPending Then
                If CallBack IsNot Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CANCELLED"})
                Else
                    afb.Caption = "Procesando"
                    afb.Description = $"Cancelando: {ex.Message}"
                    AssemblyFeedBack.SendFeedBack(afb)
                End If
            Else
                If CallBack IsNot Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("BeginProcessExportacionMasiva_XML_PDF: {0}", ex.Message)})
                Else
                    afb.Caption = "Procesando"
                    afb.Description = $"Error: {ex.Message}"
                    AssemblyFeedBack.SendFeedBack(afb)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the single-type export four times over the same range as one batch. numVuelta 0–3
    ''' places each type in the shared progress bar, and isthelast is true for traslado only. A
    ''' blank Origen becomes Proveedores. In its Finally it sends FINALLY (or a Finalizado feedback)
    ''' and reselects the project active at entry, since each type run may leave CONFIG on another
    ''' project.
    ''' </summary>
    Private Sub exportTodosTiposComprobantes(CallBack As CLS_BackgroundCallBack, Mes As String, Anio As Integer, Origen As String,
                                                   FechaInicial As Date, FechaFinal As Date, finalPath As String,
                                                   incluirXML As Boolean, incluirPDF As Boolean, RFC As String,
                                                   RFCReceptor As String, RFCEmisor As String, Informacionmemo As String,
                                                    Optional afb As CLS_AssemblyManager.FeedBackInfo = Nothing)
        Dim ProjSelect As String = CONFIG.ProjectCode
        Try
            ' The order matters: numVuelta is the index in this array, so it decides each type's
            ' slice of the progress bar.
            Dim TiposComprobantes() As String = "ingreso,egreso,pago,traslado".Split(",")
            Dim TipoOrigin As String = If(String.IsNullOrWhiteSpace(Origen), "Proveedores", Origen)
            If (TiposComprobantes IsNot Nothing AndAlso TiposComprobantes.Count > 0) And (TipoOrigin IsNot Nothing AndAlso TipoOrigin.Count > 0) Then
                Dim Results As String = String.Empty
                Dim TypeCount As Integer = 1
                For Each tipo In TiposComprobantes
                    ' TypeCount = TiposComprobantes.Count is a Boolean comparison here, true only
                    ' on the fourth pass.
                    BeginProcessExportacionMasiva_XML_PDF(CallBack, Mes, Anio, TipoOrigin, FechaInicial, FechaFinal, tipo, finalPath, incluirXML, incluirPDF, RFC, RFCReceptor, RFCEmisor, Results, True, TypeCount = TiposComprobantes.Count, (TypeCount - 1), afb)
                    Results = Informacionmemo
                    TypeCount += 1
                Next
            End If
        Catch ex As Exception
            ' The type runs report their own errors, so this handler sees only what escapes them.
            If CallBack IsNot Nothing Then
                If CallBack.CancellationPending Then CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CANCELLED"}) Else CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("exportTodosTiposComprobantes: {0}", ex.Message)})
            Else
                afb.Caption = "ERROR"
                afb.Description = $"ERROR: {ex.Message}"
                AssemblyFeedBack.SendFeedBack(afb)
            End If
        Finally
            If CallBack IsNot Nothing Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINALLY"})
            Else
                afb.Caption = "Finalizado"
                afb.Description = "Proceso finalizado"
                AssemblyFeedBack.SendFeedBack(afb)
            End If
            VerifySelectProject(ProjSelect)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one record's XML to filePath\XMLs\&lt;uuid&gt;.xml and logs the download. An empty
    ''' filePath makes it a no-op. Errors are rethrown with an ExportXMLFile prefix, and the exports
    ''' swallow them per file.
    ''' </summary>
    Private Sub ExportXMLFile(filePath As String, gMaestraInfo As CLS_gMaestraInfo, ConnectionString As String)
        Try
            If Not String.IsNullOrEmpty(filePath) Then
                Dim MaestraBAL As CLS_gMaestraSAT_BAL = New CLS_gMaestraSAT_BAL
                MaestraBAL.ConnectionString = ConnectionString
                With MaestraBAL
                    .gMaestraDAL.ConnectionString = ConnectionString
                    ' A standard UUID string is 36 characters. A longer identifier has its XML
                    ' fetched through GetGenericXML; otherwise the XML already on gMaestraInfo is
                    ' written.
                    If gMaestraInfo.uuid.Length > 36 Then
                        gMaestraInfo.XML = .GetGenericXML(gMaestraInfo.uuid)
                    End If
                End With

                If Not gMaestraInfo Is Nothing Then
                    ' The text is trimmed, and the regex then removes whitespace between a closing
                    ' and an opening angle bracket: "<a>", a newline and spaces, then "<b/>"
                    ' becomes "<a><b/>". Whitespace inside text content is kept.
                    Dim StringText As String = gMaestraInfo.XML.Trim
                    StringText = Text.RegularExpressions.Regex.Replace(StringText, ">\s+<", "><", Text.RegularExpressions.RegexOptions.None)
                    Dim FullPathXMLs As String = Path.Combine(filePath, "XMLs")
                    If Not Directory.Exists(FullPathXMLs) Then
                        Try
                            Directory.CreateDirectory(FullPathXMLs)
                        Catch ex As Exception
                            Throw ex
                        End Try
                    End If
                    ' StreamWriter(path) replaces an existing file and writes UTF-8 without a byte
                    ' order mark, whatever encoding the XML declaration states.
                    Dim objWriter As StreamWriter = New StreamWriter(Path.Combine(FullPathXMLs, $"{gMaestraInfo.uuid}.xml"))
                    objWriter.Write(StringText)
                    objWriter.Close()
                    ' The log entry names the file uuid-Serie-Folio.xml, which differs from the
                    ' uuid.xml name written above.
                    CLS_Bitacora_BAL.pushBitacoraSAT("Descargas de XML", $"{gMaestraInfo.uuid}-{gMaestraInfo.Serie}-{gMaestraInfo.Folio}.xml", "", 0, "Descarga OK", gMaestraInfo.Origen, "")
                End If
            End If
        Catch ex As Exception
            Throw New Exception($"ExportXMLFile: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Renders one record to filePath\PDFs\&lt;uuid&gt;.PDF with a Crystal Reports template and
    ''' logs it. Both report definitions are looked up on every call, but only one template is
    ''' loaded: the receipts one for the "Recibos de Nómina" origin and the comprobantes one for all
    ''' others. An empty filePath makes it a no-op. Errors are rethrown with an ExportPDFFile
    ''' prefix.
    ''' </summary>
    Private Sub ExportPDFFile(filePath As String, gMaestraInfo As CLS_gMaestraInfo, ConnectionString As String)
        Try
            If Not String.IsNullOrEmpty(filePath) Then
                Dim ReportBAL As New CLS_ReportBAL() With {.ConnectionString = ConnectionString}
                Dim myReportInfo As CLS_ReportInfo = ReportBAL.GetReport(ReportNamegComprobante)
                Dim myReportInfoRecibos As CLS_ReportInfo = ReportBAL.GetReport(ReportNamegRecibos)
                ' GetRPTFilePath resolves each report id to a template file under the current
                ' directory's RPT folder, and the chosen template is loaded from disk again for
                ' every record.
                Dim FullRPTFileNameRecibos As String = ReportBAL.GetRPTFilePath(Path.Combine(Environment.CurrentDirectory, "RPT"), myReportInfoRecibos.Id)
                Dim FullRPTFileName As String = ReportBAL.GetRPTFilePath(Path.Combine(Environment.CurrentDirectory, "RPT"), myReportInfo.Id)
                ' Leer RPT de la base de datos
                Dim ReportPdfRecibos As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
                Dim ReportPdfComprobantes As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
                ' The comparison is exact and case-sensitive, and the space is trimmed only on the
                ' record side.
                If String.Equals(gMaestraInfo.Origen.Trim(), "Recibos de Nómina") Then ReportPdfRecibos = CLS_Report.LoadRPT(FullRPTFileNameRecibos, Nothing) Else ReportPdfComprobantes = CLS_Report.LoadRPT(FullRPTFileName, Nothing)

                ' Upper-case .PDF extension, unlike the lower-case .xml that ExportXMLFile writes.
                Dim fileNamePDF = $"{gMaestraInfo.uuid}.PDF"

                Dim FullPathPDFs As String = Path.Combine(filePath, "PDFs")
                If Not Directory.Exists(FullPathPDFs) Then
                    Try
                        Directory.CreateDirectory(FullPathPDFs)
                    Catch ex As Exception
                        Throw ex
                    End Try
                End If
                Dim FullNamePDF = Path.Combine(FullPathPDFs, fileNamePDF)
                Dim qrCodeBAL As CLS_QRCodeBAL = New CLS_QRCodeBAL With {.ConnectionString = ConnectionString}
                Dim gComprobanteBAL As CLS_gComprobanteBAL = New CLS_gComproanteSAT_BAL
                gComprobanteBAL.ConnectionString = ConnectionString
                gComprobanteBAL.m_gComprobanteDAL.ConnectionString = ConnectionString
                Dim ReportEscoger As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
                ' Uses the same test as the load above, so the chosen document is the one that was
                ' loaded.
                If String.Equals(gMaestraInfo.Origen.Trim(), "Recibos de Nómina") Then ReportEscoger = ReportPdfRecibos Else ReportEscoger = ReportPdfComprobantes
                ' The report selects its data through @gMaestraIds, which is given the record ID
                ' as a string.
                ReportEscoger.SetParameterValue("@gMaestraIds", gMaestraInfo.ID.ToString)
                ReportEscoger.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat, FullNamePDF)
                CLS_Bitacora_BAL.pushBitacoraSAT("Descargas de PDF", $"{gMaestraInfo.uuid}-{gMaestraInfo.Serie}-{gMaestraInfo.Folio}.PDF", "", 0, "Descarga OK", gMaestraInfo.Origen, "")
                ' Whichever document was loaded is closed and disposed after the export, so each
                ' record starts from a fresh load.
                If Not ReportPdfRecibos Is Nothing Then
                    ReportPdfRecibos.Close()
                    ReportPdfRecibos.Dispose()
                    ReportPdfRecibos = Nothing
                End If
                If Not ReportPdfComprobantes Is Nothing Then
                    ReportPdfComprobantes.Close()
                    ReportPdfComprobantes.Dispose()
                    ReportPdfComprobantes = Nothing
                End If
            End If
        Catch ex As Exception
            Throw New Exception($"ExportPDFFile: {ex.Message}")
        End Try
    End Sub

End Class
End Namespace
