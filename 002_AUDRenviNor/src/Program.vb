Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

''' <summary>
''' AUDRenviNor.exe &lt;user&gt; &lt;password&gt; &lt;OPTION&gt; [params...]: loads the configuration of the
''' program's folder, signs the user in and performs the option, as CLS_Execute.Login does for a
''' host process.
''' </summary>
Module Program

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for the MessageBox used on failure.
    ''' </summary>
    <STAThread>
    Public Sub Main(Args As String())
        ' Both settings must be applied before any window is created.
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Try
            ' Args(0) is the login and Args(1) the password. The two checks give different
            ' messages depending on which arguments are missing.
            If Args.Length < 2 Then Throw New Exception("No se extablecieron los datos de usuario.")
            If Args.Length < 3 Then Throw New Exception("No se ha especificado la opción a ejecutar")

            CONFIG = New CLS_Config99("LORVAVEX", Application.StartupPath)
            CONFIG.Read()
            ' The CONN_STRING fields are copied from values that only exist after Read, so they
            ' must come after it.
            CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
            CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
            CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
            CONFIG_CORP = New CLS_ConfigCorp("ConsoftCorp", Application.StartupPath)
            CONFIG_CORP.Read()

            If Not SqlHelper.VerifyDatabaseConnection(CONFIG.SystemConnectionString) Then
                Throw New Exception($"No fue posible conectarse con los datos de conexión: {CONFIG.ProjectName}")
            End If
            If Not CLS_USUARIO.ExistUsuario_(Args(0), Args(1)) Then
                Throw New Exception("El usuario especificado no existe, favor de verificar los datos.")
            End If
            ' gUsuario's Login is what CLS_BitacoraRenviNorBAL.Save and PushBitacora store as
            ' USUARIO.
            gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(Args(0))

            ' Everything after the option becomes its parameters. With exactly three arguments the
            ' list is empty.
            Dim Menu As New OpcionesMenu(Args(2)) With {.ParameterList = Args.Skip(3).ToList()}
            Menu.PerformOption()
        Catch ex As Exception
            ' Every failure, including bad arguments, ends in a dialog and exit code 1. A normal
            ' run leaves the exit code at 0.
            MessageBox.Show(ex.Message, "AUDRenviNor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.ExitCode = 1
        End Try
    End Sub

End Module
