Imports System.Threading
Imports AUD_RenviNorCore.Business
Imports AUD_RenviNorCore.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask

Public Class UtileriasTests
    Inherits ExportFixture

    ''' <summary>
    ''' Two fixed UUIDs, so each test can store receipts under a known UUID and then look for the
    ''' exported files by that name.
    ''' </summary>
    Private Const Uuid1 As String = "11111111-1111-1111-1111-111111111111"
    Private Const Uuid2 As String = "22222222-2222-2222-2222-222222222222"

    ''' <summary>
    ''' A callback that keeps every step, and a signal for the last step of a run on its thread: FINALLY, or
    ''' the MESSAGE "Proceso Finalizado" of a one-type export, which fires no FINALLY.
    ''' </summary>
    Private Shared Function Listen(Steps As List(Of CLS_BackgroundResponseInfo), Finished As ManualResetEventSlim, Optional LastStep As String = "FINALLY") As CLS_BackgroundCallBack
        Dim CallBack As New CLS_BackgroundCallBack()
        AddHandler CallBack.BackgroundEvent, Sub(info)
                                                 ' The steps are appended under a lock because the
                                                 ' callback can fire on the export's own thread while
                                                 ' the test thread is waiting.
                                                 SyncLock Steps
                                                     Steps.Add(info)
                                                 End SyncLock
                                                 ' With the default LastStep, only FINALLY sets the
                                                 ' signal. With LastStep "MESSAGE", a MESSAGE sets it
                                                 ' only when its text is "Proceso Finalizado", so
                                                 ' earlier progress messages do not end the wait.
                                                 If info.StepCustom = LastStep AndAlso (LastStep = "FINALLY" OrElse info.StrValue = "Proceso Finalizado") Then Finished.Set()
                                             End Sub
        Return CallBack
    End Function

    <Fact>
    Public Sub CallbackExportByUuidListReportsEachUuid()
        StoreReceipt(1, Uuid1, "ingreso", Date.Now)
        SignIn()
        CLS_Utilerias.VerifySelectProject("1")
        Dim Steps As New List(Of CLS_BackgroundResponseInfo)
        Dim Finished As New ManualResetEventSlim()
        ' The UUID list joins a stored UUID and one never stored with vbCrLf. The assertions below
        ' expect one SHOWRESULTS row per UUID, in the same order.
        Call New CLS_Utilerias().ExportProcessXMLPDF_CALLBACK(Listen(Steps, Finished), "", "", "Enero", 2025, "", Date.Today, Date.Today, True, True, True, "",
                                                         Salida, Uuid1 & vbCrLf & "99999999-9999-9999-9999-999999999999", "")
        ' Wait returns False after 30 seconds, so the test fails instead of hanging when the end
        ' step never arrives.
        Assert.True(Finished.Wait(30000))
        Dim results = Steps.Single(Function(s) s.StepCustom = "SHOWRESULTS").TableValue
        ' Row 0 is the stored UUID and is marked downloaded. Row 1, the unknown UUID, is not.
        Assert.Equal({True, False}, results.Rows.Cast(Of DataRow)().Select(Function(r) CBool(r("XML_Descargado"))))
        Assert.Equal("Comprobante no encontrado", results.Rows(1)("Mensaje"))
        ' With a UUID list the files go straight under the RFC folder, with no month, origin or
        ' type folders, unlike the date-range runs in the next test.
        Assert.True(File.Exists(Path.Combine(Salida, "EDE010101AB1", "XMLs", Uuid1 & ".xml")))
        ' The PDF is expected with an upper-case .PDF extension, while the XML uses lower-case
        ' .xml.
        Assert.True(File.Exists(Path.Combine(Salida, "EDE010101AB1", "PDFs", Uuid1 & ".PDF")))
        Assert.Contains("FINISHED", Steps.Select(Function(s) s.StepCustom))
    End Sub

    <Fact>
    Public Sub CallbackExportOfOneTypeAndOfAllTypesWalksTheDaysOfTheStartingProject()
        ' The receipts are dated 2 and 3 March and the range starts on 1 March, so the first day
        ' of the range has nothing to export.
        StoreReceipt(1, Uuid1, "egreso", New Date(2025, 3, 2, 10, 0, 0))
        StoreReceipt(1, Uuid2, "traslado", New Date(2025, 3, 3, 10, 0, 0))
        SignIn()
        Dim Steps As New List(Of CLS_BackgroundResponseInfo)
        Dim Finished As New ManualResetEventSlim()
        ' Only "egreso" is asked for, with origin "Proveedores". A one-type run ends with MESSAGE
        ' "Proceso Finalizado", so Listen is told to wait for that instead of FINALLY.
        Call New CLS_Utilerias().ExportProcessXMLPDF_CALLBACK(Listen(Steps, Finished, "MESSAGE"), "", "", "Marzo", 2025, "Proveedores", New Date(2025, 3, 1), New Date(2025, 3, 3),
                                                         True, False, False, "egreso", Salida, "", "")
        Assert.True(Finished.Wait(30000))
        Dim marzo = Path.Combine(Salida, "EDE010101AB1", "2025_03-Marzo", "Proveedores")
        Assert.True(File.Exists(Path.Combine(marzo, "egreso", "XMLs", Uuid1 & ".xml")))
        ' The traslado receipt is inside the date range but of another type, so no folder may be
        ' made for it.
        Assert.False(Directory.Exists(Path.Combine(marzo, "traslado")))
        ' Day 1 has no receipt, and the export reports it with a per-day message in exactly this
        ' form.
        Assert.Contains("1-Marzo-2025 - Sin Registros", Steps.Select(Function(s) s.StrValue))

        ' With no type, the four types are exported, with a FINALLY after the last.
        Steps.Clear()
        ' The first run already set this event; without Reset, the next Wait would return at once.
        Finished.Reset()
        ' The origin is left empty here, yet the traslado file is still expected under the
        ' Proveedores folder held in marzo.
        Call New CLS_Utilerias().ExportProcessXMLPDF_CALLBACK(Listen(Steps, Finished), "", "", "Marzo", 2025, "", New Date(2025, 3, 1), New Date(2025, 3, 3),
                                                         True, False, False, "", Salida, "", "")
        Assert.True(Finished.Wait(30000))
        Assert.True(File.Exists(Path.Combine(marzo, "traslado", "XMLs", Uuid2 & ".xml")))
        ' Trim drops the padding around each type header, and the expected order is ingreso,
        ' egreso, pago, traslado.
        Assert.Equal({"--INGRESO", "--EGRESO", "--PAGO", "--TRASLADO"}, Steps.Where(Function(s) s.StepCustom = "MESSAGEMEM" AndAlso s.StrValue.StartsWith("--")).Select(Function(s) s.StrValue.Trim()))
    End Sub

    <Fact>
    Public Sub ConfigDetCallbackExportsEveryConfiguredProject()
        StoreReceipt(1, Uuid1, "ingreso", New Date(2025, 3, 2, 10, 0, 0))
        SignIn()
        ' The rest of the test relies on the settings read from the Config folder pointing at
        ' Salida and holding exactly one detail, for project 1.
        Dim config = New CLS_ConfigGralBAL().LoadConfigGral(Path.Combine(Folder, "Config"))
        Assert.Equal(Salida, config.DirSalida)
        Assert.Equal(1, config.Detalle.Single().IdProyecto)
        Dim Steps As New List(Of CLS_BackgroundResponseInfo)
        Dim Finished As New ManualResetEventSlim()
        ' The assertions after this call read Steps at once, without waiting on Finished.
        Call New CLS_Utilerias().ExportProcessXMLPDF_ConfigDET_CALLBACK(Listen(Steps, Finished), config, "", "", "Marzo", 2025, "", New Date(2025, 3, 2), New Date(2025, 3, 2),
                                                                   True, False, False, "ingreso", Salida, "", "")
        ' The first MESSAGEMEM names the RFC, then the project id in brackets.
        Assert.Equal("-- EDE010101AB1 - [1]", Steps.First(Function(s) s.StepCustom = "MESSAGEMEM").StrValue)
        Assert.True(File.Exists(Path.Combine(Salida, "EDE010101AB1", "2025_03-Marzo", "Proveedores", "ingreso", "XMLs", Uuid1 & ".xml")))
        ' Exactly one Log_*.txt file is expected in Folder, and it must hold the company's RFC
        ' line.
        Assert.Contains("Empresa RFC: EDE010101AB1", File.ReadAllText(Directory.GetFiles(Folder, "Log_*.txt").Single()))
        ' FINALLY must be the very last step, after the work for every project.
        Assert.Equal("FINALLY", Steps.Last().StepCustom)

        ' Settings with no project end in an ERROR and still a FINALLY.
        Steps.Clear()
        ' A new CLS_ConfigGralInfo carries no detail rows.
        Call New CLS_Utilerias().ExportProcessXMLPDF_ConfigDET_CALLBACK(Listen(Steps, Finished), New AUD_RenviNorCore.Entity.CLS_ConfigGralInfo(), "", "", "Marzo", 2025, "",
                                                                   New Date(2025, 3, 2), New Date(2025, 3, 2), True, False, False, "ingreso", Salida, "", "")
        ' Exactly two steps are expected: nothing is exported before the error.
        Assert.Equal({"ERROR", "FINALLY"}, Steps.Select(Function(s) s.StepCustom))
    End Sub

    <Fact>
    Public Sub ConfigDetExportWithoutCallbackTakesAUuidListOrOneType()
        StoreReceipt(1, Uuid1, "ingreso", New Date(2025, 3, 2, 10, 0, 0))
        SignIn()
        Dim config = New CLS_ConfigGralBAL().LoadConfigGral(Path.Combine(Folder, "Config"))
        Dim utilerias As New CLS_Utilerias()
        ' Without a callback, a UUID list sends the files to the RFC's XMLs folder, just as the
        ' callback export does.
        utilerias.ExportProcessXMLPDF_ConfigDET(config, "", "", "Marzo", 2025, "", Date.Today, Date.Today, True, False, True, "", Salida, Uuid1, "")
        Assert.True(File.Exists(Path.Combine(Salida, "EDE010101AB1", "XMLs", Uuid1 & ".xml")))

        Dim messages As New List(Of String)
        ' Without a callback, progress comes through AssemblyFeedBack.FeedBackSent. The handler is
        ' attached only after the first export, so messages holds only the second run's.
        AddHandler utilerias.AssemblyFeedBack.FeedBackSent, Sub(info) messages.Add(info.Description)
        utilerias.ExportProcessXMLPDF_ConfigDET(config, "", "", "Marzo", 2025, "Proveedores", New Date(2025, 3, 2), New Date(2025, 3, 2), True, False, False, "ingreso", Salida, "", "")
        Assert.True(File.Exists(Path.Combine(Salida, "EDE010101AB1", "2025_03-Marzo", "Proveedores", "ingreso", "XMLs", Uuid1 & ".xml")))
        Assert.Contains("Proceso Finalizado", messages)
    End Sub

    <Fact>
    Public Sub MultiProjectLookupReadsTheCompaniesSemesters()
        SignIn()
        Directory.CreateDirectory(Path.Combine(Folder, "Temp"))
        ' Builds empresasConfig.xml in Temp with one row per RFC and one integer column per
        ' semester. The test's RFC has no value for the first semester of 2026.
        Dim empresas As New DataSet("EMPRESAS")
        Dim companies = empresas.Tables.Add("COMPANIES")
        companies.Columns.Add("RFC")
        companies.Columns.Add("Semestre1_2025", GetType(Integer))
        companies.Columns.Add("Semestre2_2025", GetType(Integer))
        companies.Columns.Add("Semestre1_2026", GetType(Integer))
        companies.Rows.Add("EDE010101AB1", 1, 2, DBNull.Value)
        ' WriteSchema stores the column types with the data, so the semester columns read back as
        ' integers.
        empresas.WriteXml(Path.Combine(Folder, "Temp", "empresasConfig.xml"), XmlWriteMode.WriteSchema)

        ' The expected list holds the non-null semester values with the later semester first, so 1
        ' and 2 come back as {2, 1}.
        Assert.Equal({2, 1}, CLS_Utilerias.GetProjectsMultiProjectByRFC("EDE010101AB1"))
        ' An RFC with no row gives an empty list, not an error.
        Assert.Empty(CLS_Utilerias.GetProjectsMultiProjectByRFC("XAXX010101000"))
        ' August 2025 falls in the second semester, whose value is 2. The call returns that
        ' project's connection string and also changes the global project code.
        Assert.Equal(ProjectConnection(2), CLS_Utilerias.VerifySelectProject(8, 2025, "EDE010101AB1"))
        Assert.Equal("2", [GLOBAL].CONFIG.ProjectCode)
        ' 2024 has no semester column, so an empty string comes back.
        Assert.Equal("", CLS_Utilerias.VerifySelectProject(3, 2024, "EDE010101AB1"))
        ' A project missing from Projects.sys goes to the licence service, which refuses.
        Assert.Throws(Of InvalidOperationException)(Sub() CLS_Utilerias.VerifySelectProject("7"))
    End Sub

End Class
