Imports AUD_RenviNor
Imports AUD_RenviNorCore.BusinessLayer
Imports AUD_RenviNorCore.Entity
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' The settings screen is driven through its controls and ribbon buttons, with DialogAnswerer
''' answering and recording every message.
''' </summary>
Public Class SettingsScreenTests
    Inherits ScreenFixture

    ''' <summary>
    ''' Opens the screen as option AA does, with the settings of the given folder.
    ''' </summary>
    Private Shared Function Open(ConfigFolder As String) As xANU110010
        ' The settings are loaded from ConfigFolder before Show, and DoEvents lets the load
        ' handlers fill the controls before the test reads them.
        Dim Screen As New xANU110010 With {.ConfigInfo = New CLS_ConfigGralBAL().LoadConfigGral(ConfigFolder)}
        Screen.Show()
        Application.DoEvents()
        Return Screen
    End Function

    Private Shared Function Find(Of T As Control)(Screen As Form, Name As String) As T
        ' Single throws when the name is missing or appears twice, so every name used here must be
        ' unique on the screen.
        Return CType(Screen.Controls.Find(Name, True).Single(), T)
    End Function

    Private Shared Function Descendants(Parent As Control) As IEnumerable(Of Control)
        ' Each control comes before its own children, and the recursion walks every nesting level.
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Private Shared Sub ClickRibbon(Screen As Form, Name As String)
        ' Ribbon buttons are ToolStrip items, not controls, so Controls.Find cannot reach them;
        ' the click's handlers and dialogs run during DoEvents.
        Descendants(Screen).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.OfType(Of ToolStripButton)()).Single(Function(b) b.Name = Name).PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub SaveWithoutFolderOrCompaniesSaysBothAndStaysOpen()
        ' Folder holds no saved settings, so the screen opens with no companies; with the folder
        ' box cleared both checks fail and come as one message, joined by a line break.
        Using Dialogs As New DialogAnswerer(), Screen = Open(Folder)
            Find(Of ButtonEdit)(Screen, "DirSalidaButtonEdit").Text = ""
            ClickRibbon(Screen, "GuardarBarButtonItem")
            Assert.Equal({"No se encontró el detino de salida." & vbNewLine & "No se encontraron empresas configuradas."}, Dialogs.Messages)
            Assert.True(Screen.Visible)
            ' A second try with a folder says only what is still missing.
            Find(Of ButtonEdit)(Screen, "DirSalidaButtonEdit").Text = Folder
            ClickRibbon(Screen, "GuardarBarButtonItem")
            ' With a folder given, only the missing companies are reported.
            Assert.Equal("No se encontraron empresas configuradas.", Dialogs.Messages.Last())
        End Using

        ' With companies but no folder nothing is saved either.
        Call New CLS_ConfigGralBAL().SaveConfiguration(New CLS_ConfigGralInfo With {.DirSalida = Folder, .Detalle = New List(Of CLS_ConfigGralDETInfo) From {
            New CLS_ConfigGralDETInfo With {.IdProyecto = 1, .NombreProyecto = "Proyecto 1", .RFCEmpresa = "EDE010101AB1", .NombreEmpresa = "Empresa Demo SA de CV"}}}, Folder)
        ' Folder now holds settings with one company, so only the empty folder box remains to
        ' report.
        Using Dialogs As New DialogAnswerer(), Screen = Open(Folder)
            Find(Of ButtonEdit)(Screen, "DirSalidaButtonEdit").Text = ""
            ClickRibbon(Screen, "GuardarBarButtonItem")
            Assert.Equal({"No se encontró el detino de salida."}, Dialogs.Messages)
            Assert.True(Screen.Visible)
        End Using
        ' Nothing is written to the settings file beside the program while validation fails.
        Assert.False(File.Exists(Path.Combine(Application.StartupPath, "Config", "ConfigInterfaseTXT.xml")))
    End Sub

    <Fact>
    Public Sub ProjectsAreCheckedAddedAndSavedWithTheirLog()
        ' A successful save writes to the Config folder beside the running program, here the test
        ' runner, not into the folder the screen opened; Finally deletes the file for the other
        ' tests.
        Dim Saved = Path.Combine(Application.StartupPath, "Config", "ConfigInterfaseTXT.xml")
        Dim Proyecto1 = SqlHelper.BuildSQLConnectionString("Data", "sa", "xxxx", "Proyecto1")
        ' An active SATBrowserConfig block in Proyecto1 lets project 1 pass the screen's check,
        ' while project 2, without the row, is refused.
        SqlHelper.ExecuteNonQuery("INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, ESTATUS) VALUES (50, 'SATBrowserConfig', 'A')", Proyecto1)
        Try
            Using Dialogs As New DialogAnswerer(), Screen = Open(Folder)
                Find(Of ButtonEdit)(Screen, "DirSalidaButtonEdit").Text = Path.Combine(Folder, "Salida")
                Dim Proyecto = Find(Of LookUpEdit)(Screen, "IdProjectLookUpEdit")
                Find(Of SimpleButton)(Screen, "AddProjectSimpleButton").PerformClick()
                Assert.True(Find(Of GroupControl)(Screen, "GroupControl2").Visible)
                ' Adding shows the project group with both projects to pick from.
                Assert.Equal(2, Proyecto.Items.Count)

                Proyecto.EditValue = 2
                Assert.Equal("El proyecto Proyecto 2 no pertenece a Auditanet", Dialogs.Messages.Last())
                Proyecto.EditValue = 1
                ' Picking project 1 fills RFC, company, project, key and version from that
                ' project.
                Assert.Equal({"EDE010101AB1", "Empresa Demo SA de CV", "Proyecto 1", "PRY001", "1.0.0"},
                             {"RFCTextEdit", "EmpresatextEdit", "ProyectotextEdit", "ClavetextEdit", "VersiontextEdit"}.Select(Function(n) Find(Of TextEdit)(Screen, n).Text))
                ' Cancel clears the fields and hides the group again.
                Find(Of SimpleButton)(Screen, "CancelSimpleButton").PerformClick()
                Assert.Equal("", Find(Of TextEdit)(Screen, "RFCTextEdit").Text)
                Assert.False(Find(Of GroupControl)(Screen, "GroupControl2").Visible)

                Find(Of SimpleButton)(Screen, "AddProjectSimpleButton").PerformClick()
                Proyecto.EditValue = 1
                ' OK adds the picked project as a row of the grid's DataTable.
                Find(Of SimpleButton)(Screen, "OKSimpleButton").PerformClick()
                Dim Filas = CType(Find(Of GridControl)(Screen, "ProyectosGridControl").DataSource, DataTable)
                Assert.Equal("EDE010101AB1", Filas.Rows.Cast(Of DataRow)().Single()("RFCEmpresa"))
                ' Answering No to the delete confirmation must leave the row in place.
                Dialogs.Answer = DialogResult.No
                Find(Of SimpleButton)(Screen, "RemoveProjectSimpleButton").PerformClick()
                Assert.Equal("¿Desea eliminar el registro con RFC [EDE010101AB1]?", Dialogs.Messages.Last())
                Assert.Equal(1, Filas.Rows.Count)

                ClickRibbon(Screen, "GuardarBarButtonItem")
                Assert.Equal("Configuración guardada correctamente.", Dialogs.Messages.Last())
                ' A successful save confirms and hides the screen.
                Assert.False(Screen.Visible)
            End Using
            Dim Config = New CLS_ConfigGralBAL().LoadConfigGral(Path.GetDirectoryName(Saved))
            Assert.Equal(Path.Combine(Folder, "Salida"), Config.DirSalida)
            Assert.Equal(1, Config.Detalle.Single().IdProyecto)
            ' The first log entry, of key CGPS, holds the full text of the saved settings file.
            Dim Bitacora = New CLS_BitacoraRenviNorBAL().GetEntityObject(1)
            Assert.Equal("CGPS", Bitacora.ClaveEvento)
            Assert.Equal(File.ReadAllText(Saved), Bitacora.Mensaje)
        Finally
            If File.Exists(Saved) Then File.Delete(Saved)
        End Try
    End Sub

    <Fact>
    Public Sub VerifyTablesCreatesTheInterfacesMissingTables()
        ' The table is dropped so that the check has one to create.
        SqlHelper.ExecuteNonQuery("DROP TABLE gMaestra", [GLOBAL].CONFIG.SystemConnectionString)
        ' The check reads the table scripts beside the program, which here is the test runner.
        Dim Scripts = Path.Combine(Application.StartupPath, "Seed")
        ' The check looks for its scripts beside the running program, so the shipped Seed scripts
        ' are copied there first and removed in Finally.
        Directory.CreateDirectory(Scripts)
        For Each Script In Directory.GetFiles(Path.Combine(ProgramFolder, "Seed"))
            File.Copy(Script, Path.Combine(Scripts, Path.GetFileName(Script)), True)
        Next
        Try
            Using Dialogs As New DialogAnswerer(), Screen = Open(Folder)
                ClickRibbon(Screen, "CHKBarButtonItem")
                Assert.Equal("Proceso de verificación terminado correctamente.", Dialogs.Messages.Last())
            End Using
            ' A count of zero shows that the table was created again, empty.
            Assert.Equal(0, SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM gMaestra", [GLOBAL].CONFIG.SystemConnectionString))
        Finally
            Directory.Delete(Scripts, True)
        End Try
    End Sub

End Class
