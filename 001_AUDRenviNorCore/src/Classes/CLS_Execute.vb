' Runs a command-line style request: an argument string holding a user, a password, an option key
' and extra tokens is authenticated against the configured database, can be redirected to another
' project, and is then dispatched to one of two export routines. ExecuteOption drives the
' sequence: LoadConfig, the list-based Login, VerifySelectProject, and then VerifyParameters,
' which loads configuration again, logs in a second time and returns the option key. The shared
' global CONFIG holds the connection strings that each step reads or overwrites, so later steps
' see the project chosen earlier. ParameterList carries the tokens after the third to the option
' routines. Initialize must run after CurrentDirectory is set, because it reads the Config folder
' beneath it.
Imports System.IO
Imports ConsoftCore.v5._2._3._7.Classes
Imports ConsoftCore.v5._2._3._7.Classes.GRLCAT.Category
Imports Guardata.GuardataCore.EntityObjects
Imports LORVAVEX.ACADEMICO
Imports LORVAVEX.AUDITANET
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.RH
Imports AUD_RenviNorCore.Entity

Namespace Classes
Public Class CLS_Execute

    ''' <summary>
    ''' Handed to CLS_Utilerias in PerformExpMasiva, so progress messages from the export reach the
    ''' same receiver as the ones sent here.
    ''' </summary>
    Public Property AssemblyFeedBack As New CLS_AssemblyManager.FeedBack()
    ''' <summary>
    ''' Holds the tokens after user, password and option key. Login fills it, VerifyParameters fills
    ''' it again, and it loses the path= and [ProjectId= tokens as they are consumed.
    ''' </summary>
    Protected ParameterList As New List(Of String)
    ''' <summary>
    ''' Set by Initialize from the Config folder; PerformExpMasiva falls back to the working
    ''' directory when it is Nothing or lacks DirSalida.
    ''' </summary>
    Private GralConfigInfo As CLS_ConfigGralInfo
    Private GralConfigBAL As BusinessLayer.CLS_ConfigGralBAL

    Public Const GralConfigName As String = "InterfaseTXTKiosko"

    ''' <summary>
    ''' Shared across instances; Login appends a time-stamped line to it each time the database
    ''' connection check fails.
    ''' </summary>
    Private Shared MessageProgress As String
    Private OptionKey As String
    ''' <summary>
    ''' Shared across instances; holds the message returned by the list-based Login in
    ''' ExecuteOption, which is empty on success.
    ''' </summary>
    Public Shared ErrorMessage As String
    ''' <summary>
    ''' Root folder for Initialize's Config subfolder; ExecuteOption sets it from its Path argument
    ''' before anything reads it.
    ''' </summary>
    Public CurrentDirectory As String

#Region "Verify Parameters"
    ''' <summary>
    ''' Splits Args on single spaces, so consecutive spaces produce empty tokens and shift
    ''' positions, unlike the split in ExecuteOption. Tokens 0 and 1 are login and password, and
    ''' token 2 is the option. For "user pass aa x y" it adds x and y to ParameterList,
    ''' authenticates, and returns "AA". Every failure is rethrown with a "VerifyParameters:"
    ''' prefix.
    ''' </summary>
    Private Function VerifyParameters(Args As String, Path As String) As String
        Try

            If String.IsNullOrWhiteSpace(Args) Then
                Throw New Exception("No se recibieron los parámetros necesarios")
            End If

            Dim parameters As String() = Args.Split(" "c)

            If parameters Is Nothing OrElse parameters.Length < 2 Then
                Throw New Exception("No se recibieron las credenciales del usuario.")
            End If

            If parameters Is Nothing OrElse parameters.Length < 3 Then
                Throw New Exception("No se recibió la opción a ejecutar.")
            End If

            If ParameterList Is Nothing Then
                ParameterList = New List(Of String)
            End If

            ' Adds to ParameterList without clearing it, so entries Login already stored stay
            ' ahead of these.
            For index = 3 To parameters.Length - 1
                ParameterList.Add(parameters(index))
            Next

            ' Configuration must exist before Login, which checks the system connection first.
            LoadConfig(Path)

            Login(parameters(0), parameters(1)) 'authenticate user

            Return parameters(2).ToUpper().Trim()
        Catch ex As Exception
            Throw New Exception($"VerifyParameters: {ex.Message}")
        End Try
    End Function
#End Region

#Region "Config"
    ''' <summary>
    ''' Records the product name and the executing assembly's file version in globals. It then
    ''' builds CONFIG only when none exists or it has no system connection string; otherwise the
    ''' current CONFIG is kept, including one set by VerifySelectProject.
    ''' </summary>
    Private Sub LoadConfig(Path As String)
        Try

            SateliteProductName = "KioskoProvInterfaseTXT"
            SateliteProductVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion

            If CONFIG Is Nothing OrElse String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                ' An empty path lets CLS_Config99 use its own default location; a given path is
                ' passed through.
                If String.IsNullOrWhiteSpace(Path) Then
                    CONFIG = New CLS_Config99("LORVAVEX")
                Else
                    CONFIG = New CLS_Config99("LORVAVEX", Path)
                End If

                CONFIG.Read()

                ' Copies the read connection strings into the CONN_STRING slots: SIST takes the
                ' Estuder string, PASS the Pass string and BOOK the System string.
                CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
                CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
                CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
                CONFIG.CLAVE_SISTEMA = SateliteProductName

            End If

        Catch ex As Exception
            Throw New Exception($"LoadConfig: {ex.Message}")
        End Try
    End Sub
#End Region

#Region "Login"
    ''' <summary>
    ''' Returns an error message instead of throwing for expected failures, and String.Empty on
    ''' success; only unexpected exceptions are rethrown with a "Login:" prefix. A token containing
    ''' "path=" anywhere in the list sets the working directory and is removed first. The remaining
    ''' indices then shift: user is 0, password 1, option 2, and extras start at 3.
    ''' </summary>
    Private Function Login(parameters As List(Of String), path As String) As String
        Try
            Dim dir = parameters.Find(Function(x) x.Contains("path="))
            If Not String.IsNullOrEmpty(dir) Then
                Environment.CurrentDirectory = dir.Replace("path=", "")
                parameters.Remove(dir)
            Else
                Environment.CurrentDirectory = path
            End If

            ' Normally skipped because ExecuteOption has already called LoadConfig; this branch
            ' tags CLAVE_SISTEMA as "CancelaNET" rather than the product name.
            If CONFIG Is Nothing OrElse String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then
                CONFIG = New CLS_Config99("Lorvavex", path)
                CONFIG.Read()

                CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
                CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
                CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
                CONFIG.CLAVE_SISTEMA = "CancelaNET"
            End If

            ' Corporate configuration is read from the same path only when it is missing or has no
            ' database name.
            If CONFIG_CORP Is Nothing OrElse String.IsNullOrWhiteSpace(CONFIG_CORP.DbConsoftDataBase) Then
                CONFIG_CORP = New CLS_ConfigCorp("ConsoftCorp", path)
                CONFIG_CORP.Read()
            End If

            ' The connection is checked before the user lookup, so a bad configuration reports the
            ' project name instead of a lookup error.
            If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                MessageProgress &= $"{DateTime.Now} - No fue posible conectarse a los datos de conexión: {CONFIG.ProjectName}{Environment.NewLine}"
                Return $"No fue posible conectarse con los datos de conexión: {CONFIG.ProjectName}"
            End If

            If parameters.Count > 1 Then
                If CLS_USUARIO.ExistUsuario_(parameters(0), parameters(1)) Then
                    gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(parameters(0))
                Else
                    Return "El usuario especificado no existe, favor de verificar los datos."
                End If
            Else
                Return "No se extablecieron los datos de usuario."
            End If

            'Get key option
            If parameters.Count > 2 Then
                OptionKey = parameters(2)

                If parameters.Count > 3 Then
                    ' Replaces ParameterList only when extra tokens exist; with three or fewer
                    ' tokens the earlier list is left as is.
                    ParameterList = New List(Of String)
                    For index = 3 To parameters.Count - 1
                        ParameterList.Add(parameters(index))
                    Next
                End If
            Else
                Return "No se ha especificado la opción a ejecutar"
            End If

            Return String.Empty
        Catch ex As Exception
            Throw New Exception($"Login: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Throwing counterpart of the list-based Login, used by VerifyParameters. It checks the
    ''' connection, rejects a blank login or an empty password, and sets the global gUsuario on a
    ''' match.
    ''' </summary>
    Private Sub Login(Login As String, Password As String)
        Try

            If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                Throw New Exception($"No fue posible conectarse a la base de datos.")
            End If

            If String.IsNullOrWhiteSpace(Login) OrElse String.IsNullOrEmpty(Password) Then
                Throw New Exception("No se recibieron las credenciales del usuario.")
            End If

            If CLS_USUARIO.ExistUsuario_(Login, Password) Then
                gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(Login)
            Else
                Throw New Exception("El usuario especificado no existe, favor de verificar los datos.")
            End If
        Catch ex As Exception
            Throw New Exception($"Login: {ex.Message}")
        End Try
    End Sub
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Loads the general configuration parameters.
    ''' </summary>
    Public Function Initialize() As CLS_ConfigGralInfo
        Try
            ' Path.Combine throws when CurrentDirectory is Nothing, so ExecuteOption's assignment
            ' must come first.
            Dim configDirectory As String = Path.Combine(CurrentDirectory, "Config")

            If Not Directory.Exists(configDirectory) Then
                Directory.CreateDirectory(configDirectory)
            End If

            GralConfigBAL = New BusinessLayer.CLS_ConfigGralBAL()

            ' The returned object is also kept in GralConfigInfo for PerformExpMasiva.
            GralConfigInfo = GralConfigBAL.LoadConfigGral(configDirectory)
            Return GralConfigInfo
        Catch ex As Exception
            Throw New Exception($"Initialize: {ex.Message}")
        End Try
    End Function
#End Region

#Region "Execute Option"

    ''' <summary>
    ''' Any exception, including too few tokens in Args, is caught and becomes a Response with OK
    ''' set to False and the message as Description. The option is matched after upper-casing and
    ''' trimming, so "aa" selects the same branch as "AA".
    ''' </summary>
    Public Function ExecuteOption(Key As String, Args As String, Path As String) As CLS_ServerZeroClient.Response
        Dim response As New CLS_ServerZeroClient.Response

        Try
            ' Loads configuration from the process working directory before Login can change it
            ' through a path= token.
            LoadConfig(Environment.CurrentDirectory)
            Dim parameters As String() = Args.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
            Dim formatResponse As String

            CurrentDirectory = Path

            'First login
            Dim userAccount As String = parameters(0)
            ' Indexing here throws when Args has fewer than two tokens, and the Catch turns that
            ' into a failed response.
            Dim password As String = parameters(1)

            ErrorMessage = Login(Args.Split(" "c).ToList(), Path)

            If Not String.IsNullOrEmpty(ErrorMessage) Then
                Throw New Exception(ErrorMessage)
            End If

            ' Must follow Login, which fills ParameterList, and precede VerifyParameters, so that
            ' its second login runs against the selected project's database.
            VerifySelectProject()

            'after login verify option to be executed
            formatResponse = VerifyParameters(Args, Path)

            Dim messageFeedback As String = String.Empty
            Select Case formatResponse
                Case "AA"
                    messageFeedback = PerformInterfaseTXT()
                    ' An empty string from the routine means success; any text is reported as the
                    ' failure description.
                    If String.IsNullOrEmpty(messageFeedback) Then
                        response.Description = "Proceso terminado."
                        response.OK = True
                    Else
                        response.Description = messageFeedback
                        response.OK = False
                    End If
                Case "BB"
                    messageFeedback = PerformExpMasiva()
                    If String.IsNullOrEmpty(messageFeedback) Then
                        response.Description = "Proceso terminado."
                        response.OK = True
                    Else
                        response.Description = messageFeedback
                        response.OK = False
                    End If
                Case Else
                    Throw New Exception($"No se encontró la opción: {formatResponse}.")
            End Select

        Catch ex As Exception
            response.Description = ex.Message
            response.OK = False
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Loads the general configuration and returns an "error - " message when no extra parameters
    ''' were supplied; otherwise it returns String.Empty, which ExecuteOption treats as success.
    ''' </summary>
    Public Function PerformInterfaseTXT() As String

        Dim Response As String = String.Empty

        Try
            Initialize()
            If IsNothing(ParameterList) OrElse ParameterList.Count <= 0 Then
                Response = "error - No se encontraron parámetros configurados."
            End If

        Catch ex As Exception
            Response = $"error - {ex.Message}"
        End Try

        Return Response

    End Function

    Public Function PerformExpMasiva() As String
        Dim Response As String = String.Empty
        Try
            ' Sends two progress messages, the second carrying the working directory, with
            ' two-second pauses before the export starts.
            Dim fb As New LORVAVEX.PROCNASA.BusinessLayer.CLS_AssemblyManager.FeedBackInfo
            fb.Caption = "Proceso"
            fb.Description = ""
            AssemblyFeedBack.SendFeedBack(fb)
            System.Threading.Thread.Sleep(2000)
            fb.Caption = "Proceso"
            fb.Description = System.Environment.CurrentDirectory
            AssemblyFeedBack.SendFeedBack(fb)
            System.Threading.Thread.Sleep(2000)

            GralConfigInfo = Initialize()

            ' Both period bounds are yesterday, so the fiscal year and month come from the
            ' previous day. A run on the first of a month reports the previous month, and a run on
            ' the first of January reports the previous year.
            Dim FechaPeriodoIni As DateTime = Now.AddDays(-1)
            Dim FechaPeriodoFin As DateTime = Now.AddDays(-1)

            Dim EjercicioFiscal As Integer = FechaPeriodoIni.Year
            Dim PeriodoFiscal As String = GetMonthName(FechaPeriodoIni.Month)

            Dim StatusDocumento As String = ""
            Dim NCRegional As String = ""
            Dim NombreArchSubida As String = ""
            Dim Transaccion As String = ""

            Dim Copiar As Boolean = True
            Dim Export As Boolean = True
            Dim SaveAsPDF As Boolean = False

            ' Output goes to the configured DirSalida when present, otherwise to the working
            ' directory.
            Dim PathSalida As String = If(GralConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(GralConfigInfo.DirSalida), GralConfigInfo.DirSalida, Environment.CurrentDirectory)

            Dim BLL As New AUD_RenviNorCore.Business.CLS_Utilerias With {.AssemblyFeedBack = AssemblyFeedBack}
            ' Copy and export are on and PDF saving is off. The returned text becomes this
            ' method's result, and an empty result means success to ExecuteOption.
            Response = BLL.ExportProcessXMLPDF_ConfigDET(GralConfigInfo,
             NombreArchSubida, Transaccion, PeriodoFiscal,
             EjercicioFiscal, StatusDocumento,
             FechaPeriodoIni, FechaPeriodoFin,
             Copiar, Export, SaveAsPDF,
             NCRegional, PathSalida, "", "")

        Catch ex As Exception
            Response = $"error - {ex.Message}"
        End Try

        Return Response
    End Function

    ''' <summary>
    ''' Maps 1 to 12 to Spanish month names, so 3 gives "Marzo"; any other number returns Nothing.
    ''' </summary>
    Private Function GetMonthName(MonthNum As Integer) As String
        Dim Retorno As String

        Select Case MonthNum
            Case 1
                Retorno = "Enero"
            Case 2
                Retorno = "Febrero"
            Case 3
                Retorno = "Marzo"
            Case 4
                Retorno = "Abril"
            Case 5
                Retorno = "Mayo"
            Case 6
                Retorno = "Junio"
            Case 7
                Retorno = "Julio"
            Case 8
                Retorno = "Agosto"
            Case 9
                Retorno = "Septiembre"
            Case 10
                Retorno = "Octubre"
            Case 11
                Retorno = "Noviembre"
            Case 12
                Retorno = "Diciembre"
            Case Else
                Retorno = Nothing
        End Select

        Return Retorno
    End Function




    ''' <summary>
    ''' Verifies that the <see cref="ParameterList"/> has the projectId of the corresponding company.
    ''' If the projectId is found the <see cref="GLOBAL.CONFIG"/> is set according to the connection string
    ''' in the <see cref="CLS_ProjectInfo"/>.
    ''' </summary>
    Private Sub VerifySelectProject()
        Try
            If Not ParameterList Is Nothing AndAlso ParameterList.Count > 0 Then
                ' Matches the first token containing "[ProjectId=". For "[ProjectId=12]" the regex
                ' takes the first run of digits, 12. A token with no digits gives an empty match,
                ' so Convert.ToInt32 fails and the error is rethrown with the method prefix.
                Dim strProjectId = ParameterList.Find(Function(x) x.Contains("[ProjectId="))

                If Not String.IsNullOrEmpty(strProjectId) Then
                    'find all numbers in the string and select the first one
                    Dim projectId = Text.RegularExpressions.Regex.Match(strProjectId, "\d+").Value
                    Dim projectInfo = New CLS_Project().GetProjectFromSys(Convert.ToInt32(projectId))
                    ' The token is removed whether or not a project was found; with no project,
                    ' CONFIG is left unchanged.
                    ParameterList.Remove(strProjectId)

                    If Not projectInfo Is Nothing Then
                        'Verificar conexion de la configuracion general
                        CONFIG.DbEstuder = projectInfo.EstuderDatabase
                        CONFIG.DbPass = projectInfo.PasswordDatabase
                        CONFIG.DbSystem = projectInfo.EbookDatabase
                        CONFIG.Password = projectInfo.PasswordPassword
                        CONFIG.ProjectName = projectInfo.ConfigurationName
                        CONFIG.Server = projectInfo.PasswordServer
                        CONFIG.Username = projectInfo.PasswordUser
                        CONFIG.LicenseCode = projectInfo.IdSerial.ToString
                        CONFIG.ProjectCode = projectInfo.Id.ToString
                        CONFIG.LicenseObjectId = projectInfo.LicenseObjectId
                        CONFIG.LicenseSerial = projectInfo.LicenseSerial

                        ' A non-empty user name puts SQL logins in all three connection strings;
                        ' otherwise integrated Windows security is used, with only server and
                        ' database.
                        If Not String.IsNullOrEmpty(CONFIG.Username) Then
                            CONFIG.SystemConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim, CONFIG.Username.ToString.Trim, CONFIG.Password.ToString.Trim, CONFIG.DbSystem.ToString.Trim)
                            CONFIG.PassConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim, CONFIG.Username.ToString.Trim, CONFIG.Password.ToString.Trim, CONFIG.DbPass.ToString.Trim)
                            CONFIG.EstuderConnectionString = String.Format("server={0};uid={1};pwd={2};database={3}", CONFIG.Server.ToString.Trim, CONFIG.Username.ToString.Trim, CONFIG.Password.ToString.Trim, CONFIG.DbEstuder.ToString.Trim)
                        Else
                            CONFIG.SystemConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbSystem.ToString.Trim, CONFIG.Server.ToString.Trim)
                            CONFIG.PassConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbPass.ToString.Trim, CONFIG.Server.ToString.Trim)
                            CONFIG.EstuderConnectionString = String.Format("Persist Security Info=False; Integrated Security=True; Initial Catalog={0}; Server={1}", CONFIG.DbEstuder.ToString.Trim, CONFIG.Server.ToString.Trim)
                        End If

                        CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
                        CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
                        CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
                        CONFIG.CLAVE_SISTEMA = "CancelaNET"

                        ' The system connection is tested after being rebuilt, so an unreachable
                        ' project fails before the second login runs against it.
                        If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                            Throw New Exception($"No fue posible conectarse al proyecto especificado: {projectId}")
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            Throw New Exception($"VerifySelectProject: {ex.Message}")
        End Try
    End Sub


#End Region

End Class
End Namespace
