Imports AUD_RenviNor
Imports AUD_RenviNorCore.BusinessLayer
Imports AUD_RenviNorCore.Entity
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' The tests drive OpcionesMenu options against the fixture's signed-in session and working Folder;
''' DialogAnswerer records every message box, so each test checks what the user would be told.
''' </summary>
Public Class OpcionesMenuTests
    Inherits ScreenFixture

    ''' <summary>
    ''' No connection string is set on the business layer here, while the tests then change gMaestra
    ''' through GLOBAL.CONFIG.SystemConnectionString, so both must reach the same database; the
    ''' returned value is the new row's id.
    ''' </summary>
    Private Shared Function Store(Info As CLS_gMaestraInfo) As Integer
        Return New CLS_gMaestraBAL().Save(Info, Nothing, Nothing)
    End Function

    <Fact>
    Public Sub TestRunsTheHeadlessExportWithTheFixedCredentials()
        Dim Config = Path.Combine(ProgramFolder, "Config")
        ' The settings go into the Config folder beside the program, which the headless option
        ' reads, with Folder as output and project 1 as the only company; Finally removes that
        ' folder so later tests do not pick it up.
        Call New CLS_ConfigGralBAL().SaveConfiguration(New CLS_ConfigGralInfo With {.DirSalida = Folder, .Detalle = New List(Of CLS_ConfigGralDETInfo) From {
            New CLS_ConfigGralDETInfo With {.IdProyecto = 1}}}, Config)
        Try
            Dim Id = Store(New CLS_gMaestraInfo With {.uuid = "44444444-4444-4444-4444-444444444444", .XML = "<cfdi:Comprobante />", .Origen = "Proveedores", .TipoComprobante = "ingreso"})
            ' The UPDATE has no WHERE, so every gMaestra row is dated the day before; the export
            ' selects by that registration date.
            SqlHelper.ExecuteNonQuery("UPDATE gMaestra SET FHA_ALTA = @AYER", [GLOBAL].CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@AYER", Date.Now.AddDays(-1)))
            ' Clearing CONFIG and moving to ProgramFolder makes the option load its configuration
            ' itself, as a headless run does, instead of reusing the fixture's.
            [GLOBAL].CONFIG = Nothing
            Environment.CurrentDirectory = ProgramFolder

            Call New OpcionesMenu(" test ").PerformOption()

            ' The XML is searched in every subfolder of Folder, since the layout below it is the
            ' export's own; Single also fails if it was written twice.
            Assert.Single(Directory.GetFiles(Folder, "44444444-4444-4444-4444-444444444444.xml", SearchOption.AllDirectories))
        Finally
            Directory.Delete(Config, True)
        End Try
    End Sub

    <Fact>
    Public Sub UnknownKeysAndExportsWithoutSelectionSayWhy()
        Using Dialogs As New DialogAnswerer()
            ' ZZ is no option, which gives the first message.
            Call New OpcionesMenu("ZZ").PerformOption()
            ' Without a session id the export does nothing.
            Call New OpcionesMenu("EXPORTAR_PDFXML_PAGOS_RAMIFICACION_SID").PerformOption()
            ' A session with no SESS_VARS rows still asks for confirmation (answered Yes) and then
            ' reports that nothing was selected.
            Call New OpcionesMenu("EXPORTAR_PDFXML_PAGOS_RAMIFICACION_SID") With {.ParameterList = New List(Of String) From {"SESION-VACIA"}}.PerformOption()
            ' Only these three messages, in this order, show that the call without a session id
            ' opened no dialog.
            Assert.Equal({"KioskoProveedores_InterfaseTXT.exe Opción seleccionada no existe.",
                          "¿Desea exportar los XMLs y PDFs seleccionados?.",
                          "OpcionesMenu.PeformDescargarPDFXMLTaskRamificacion_v2 : No se seleccionó ningún elemento a exportar"}, Dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ExportOfTheSessionsReceiptsFollowsTheFolderLayout()
        Const Uuid As String = "55555555-5555-5555-5555-555555555555"
        Store(New CLS_gMaestraInfo With {.uuid = Uuid, .Origen = "Recibos de Nómina", .TipoComprobante = "nomina", .FechaPago = New Date(2025, 3, 15),
                                         .RFCReceptor = "EMP010101AB2", .RazonSocialReceptor = "Empleado Uno",
                                         .XML = "<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/4"" xmlns:nomina12=""http://www.sat.gob.mx/nomina12"">" & vbLf &
                                                "  <nomina12:Receptor NumEmpleado=""0042"" /></cfdi:Comprobante>"})
        ' The option learns what to export from SESS_VARS rows of the session named EXE.&UUID, one
        ' UUID per row.
        SqlHelper.ExecuteNonQuery("INSERT INTO SESS_VARS (SESSION_ID, NOMBRE, VALOR) VALUES ('S1', 'EXE.&UUID', @UUID)", [GLOBAL].CONFIG.SystemConnectionString,
                                  New SqlClient.SqlParameter("@UUID", Uuid))
        Dim Salida = Path.Combine(Folder, "Salida")
        Directory.CreateDirectory(Salida)
        ' The receipt folders are built beside the chosen file name, under Salida, not under a
        ' folder called Save Here.
        Using Dialogs As New DialogAnswerer With {.SavePath = Path.Combine(Salida, "Save Here")}
            Call New OpcionesMenu("EXPORTAR_PDFXML_PAGOS_RAMIFICACION_SID") With {.ParameterList = New List(Of String) From {"S1"}}.PerformOption()
            Assert.Equal("Archivos descargados correctamente.", Dialogs.Messages.Last())
        End Using
        ' The path is year, two-digit month with its Spanish name, the full payment day as
        ' yyyyMMdd, receiver RFC and employee number joined by a hyphen, then the UUID.
        Dim Recibo = Path.Combine(Salida, "2025", "03-Marzo", "20250315", "EMP010101AB2-0042", Uuid)
        Assert.StartsWith("%PDF-", File.ReadAllText(Path.Combine(Recibo, Uuid & ".PDF")))
        Assert.Contains("Reporte: GetRecibosSAT", File.ReadAllText(Path.Combine(Recibo, Uuid & ".PDF")))
        ' The stored XML had a line feed and indentation between the tags; the saved one ends
        ' without them, so the export removes whitespace between elements.
        Assert.EndsWith("><nomina12:Receptor NumEmpleado=""0042"" /></cfdi:Comprobante>", File.ReadAllText(Path.Combine(Recibo, Uuid & ".xml")))
    End Sub

    <Fact>
    Public Sub AFailedExportClosesTheWaitForm()
        ' The session names a UUID with no gMaestra row, so the export fails after the save
        ' dialog.
        SqlHelper.ExecuteNonQuery("INSERT INTO SESS_VARS (SESSION_ID, NOMBRE, VALOR) VALUES ('S2', 'EXE.&UUID', 'NO-EXISTE')", [GLOBAL].CONFIG.SystemConnectionString)
        Dim Menu As New OpcionesMenu("EXPORTAR_PDFXML_PAGOS_RAMIFICACION_SID") With {.ParameterList = New List(Of String) From {"S2"}}
        Using Dialogs As New DialogAnswerer With {.SavePath = Path.Combine(Folder, "Save Here")}
            Menu.PerformOption()
            Assert.StartsWith("OpcionesMenu.PeformDescargarPDFXMLTaskRamificacion_v2 : ", Dialogs.Messages.Last())
        End Using
        ' The private field splash is read by reflection; it must be Nothing after the failure,
        ' and renaming it breaks this test.
        Assert.Null(GetType(OpcionesMenu).GetField("splash", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Menu))
    End Sub

    <Fact>
    Public Sub MonthFolderAndEmployeeNumber()
        Dim Menu As New OpcionesMenu("AA")
        ' Month 3 becomes "03-Marzo"; 13 is outside 1 to 12 and yields a text instead of an
        ' exception.
        Assert.Equal("03-Marzo", Menu.ObtenerNombreMes(3))
        Assert.Equal("Mes inválido", Menu.ObtenerNombreMes(13))
        ' The employee number is found by the nomina12 namespace, not by its prefix, here n; a
        ' document without that Receptor gives Nothing.
        Assert.Equal("7", OpcionesMenu.ObtenerNumEmpleadoDesdeCadena("<r xmlns:n=""http://www.sat.gob.mx/nomina12""><n:Receptor NumEmpleado=""7"" /></r>"))
        Assert.Null(OpcionesMenu.ObtenerNumEmpleadoDesdeCadena("<cfdi:Comprobante xmlns:cfdi=""http://www.sat.gob.mx/cfd/4"" />"))
    End Sub

End Class
