Imports AUD_RenviNorCore.BusinessLayer
Imports AUD_RenviNorCore.Entity
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh program folder as a host hands it to CLS_Execute: the system configuration in a folder
''' of its own (SQL stand-in), the interface settings exporting project 1 to Salida, and fresh
''' databases for the projects of Projects.sys.
''' </summary>
Public MustInherit Class ExportFixture
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp path, deleted in Dispose.
    ''' </summary>
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "renvinor-tests", Guid.NewGuid().ToString("N"))
    Protected ReadOnly Salida As String = Path.Combine(Folder, "Salida")
    Private ReadOnly PreviousDirectory As String = Environment.CurrentDirectory

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Dim ProjectsData = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        ' Project databases are found on the server named Data below the runner's folder, as
        ' ProjectConnection shows, so deleting it gives each test fresh databases.
        If Directory.Exists(ProjectsData) Then Directory.Delete(ProjectsData, True)
        ' Lorvavex.xml uses Folder itself as the server, user sa and project code 1; ExecuteOption
        ' and SignIn read it from Folder.
        File.WriteAllText(Path.Combine(Folder, "Lorvavex.xml"), $"<CLS_Config99><Server>{Folder}</Server><DbSystem>Sistema</DbSystem><DbPass>Sistema</DbPass>" &
                          "<DbEstuder>Sistema</DbEstuder><Username>sa</Username><Password>xxxx</Password><ProjectName>Sistema</ProjectName><ProjectCode>1</ProjectCode></CLS_Config99>")
        File.WriteAllText(Path.Combine(Folder, "ConsoftCorp.xml"), "<CLS_ConfigCorp><DbConsoftDataBase>ConsoftCorp</DbConsoftDataBase></CLS_ConfigCorp>")
        ' The interface settings in Folder's Config export project 1 of company EDE010101AB1 into
        ' Salida.
        Call New CLS_ConfigGralBAL().SaveConfiguration(New CLS_ConfigGralInfo With {.DirSalida = Salida, .Detalle = New List(Of CLS_ConfigGralDETInfo) From {
            New CLS_ConfigGralDETInfo With {.IdProyecto = 1, .NombreProyecto = "Proyecto 1", .RFCEmpresa = "EDE010101AB1", .NombreEmpresa = "Empresa Demo SA de CV"}}},
            Path.Combine(Folder, "Config"))
        ' Clearing the configurations and the user makes each test sign in through the code under
        ' test rather than inherit an earlier session.
        [GLOBAL].CONFIG = Nothing
        [GLOBAL].CONFIG_CORP = Nothing
        [GLOBAL].gUsuario = Nothing
        ' Relative paths resolve inside Folder while the test runs.
        Environment.CurrentDirectory = Folder
    End Sub

    ''' <summary>
    ''' Loads the system configuration and signs the user in, as the programs do at start.
    ''' </summary>
    Protected Sub SignIn()
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", Folder)
        [GLOBAL].CONFIG.Read()
        [GLOBAL].gUsuario = Classes.CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX")
    End Sub

    Protected Shared Function ProjectConnection(ProjectId As Integer) As String
        ' Every project database is ProyectoN on the server Data, signed in with the same user as
        ' Lorvavex.xml.
        Return SqlHelper.BuildSQLConnectionString("Data", "sa", "xxxx", $"Proyecto{ProjectId}")
    End Function

    ''' <summary>
    ''' Stores a received CFDI in the project, registered on the given day.
    ''' </summary>
    Protected Shared Function StoreReceipt(ProjectId As Integer, Uuid As String, Tipo As String, Registered As Date) As Integer
        Dim Connection = ProjectConnection(ProjectId)
        ' The explicit connection string sends the row to the project's database.
        Dim Maestra As New CLS_gMaestraBAL With {.ConnectionString = Connection}
        ' The XML has spaces between its tags so that tests can see them removed on export; Serie
        ' and Folio later form the log file names.
        Dim id = Maestra.Save(
            New CLS_gMaestraInfo With {.uuid = Uuid, .XML = $"<cfdi:Comprobante Total=""100"">  <cfdi:Emisor Rfc=""PRO010101AA1"" />  </cfdi:Comprobante>",
                                       .Origen = "Proveedores", .TipoComprobante = Tipo, .Serie = "A", .Folio = "1", .RFCEmisor = "PRO010101AA1"}, Nothing, Nothing)
        ' The registration date is set by a direct UPDATE limited to the new row, so receipts can
        ' be placed on chosen days.
        SqlHelper.ExecuteNonQuery("UPDATE gMaestra SET FHA_ALTA = @FECHA WHERE NUM_DOC = @ID", Connection,
                                  New SqlClient.SqlParameter("@FECHA", Registered), New SqlClient.SqlParameter("@ID", id))
        Return id
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = PreviousDirectory
        ' CONFIG is cleared so that the next test does not see this test's session.
        [GLOBAL].CONFIG = Nothing
        Directory.Delete(Folder, True)
    End Sub

End Class
