Imports AUD_RenviNorCore.BusinessLayer
Imports AUD_RenviNorCore.Classes
Imports AUD_RenviNorCore.Entity
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' Each call passes the login, password, option key and any further words in one command line, with
''' Folder as the place where the configuration files lie.
''' </summary>
Public Class ExecuteTests
    Inherits ExportFixture

    <Fact>
    Public Sub OptionAAReportsWhetherParametersCameWithIt()
        Dim withParameters = New CLS_Execute().ExecuteOption("", "LORVAVEX xxxx AA GENERAL", Folder)
        Assert.True(withParameters.OK)
        Assert.Equal("Proceso terminado.", withParameters.Description)
        ' A lower-case aa still reaches option AA and fails only for lacking parameters, so keys
        ' are matched without regard to case.
        Dim withoutParameters = New CLS_Execute().ExecuteOption("", "LORVAVEX xxxx aa", Folder)
        Assert.False(withoutParameters.OK)
        Assert.Equal("error - No se encontraron parámetros configurados.", withoutParameters.Description)
    End Sub

    <Fact>
    Public Sub OptionBBExportsYesterdaysReceiptsOfEachConfiguredProject()
        Dim Yesterday = Date.Now.AddDays(-1)
        ' Two receipts are registered yesterday and one the day before; only yesterday's are
        ' exported, and the type text is kept as given in the folder names.
        StoreReceipt(1, "11111111-1111-1111-1111-111111111111", "Ingreso", Yesterday)
        StoreReceipt(1, "22222222-2222-2222-2222-222222222222", "pago", Yesterday)
        StoreReceipt(1, "33333333-3333-3333-3333-333333333333", "Ingreso", Yesterday.AddDays(-1))
        Dim execute As New CLS_Execute()
        Dim messages As New List(Of String)
        ' The progress messages sent through FeedBackSent are collected to check the closing one.
        AddHandler execute.AssemblyFeedBack.FeedBackSent, Sub(info) messages.Add(info.Description)

        Dim response = execute.ExecuteOption("", "LORVAVEX xxxx BB", Folder)

        Assert.True(response.OK, response.Description)
        Assert.Equal("Proceso terminado.", response.Description)
        Dim mes = {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"}(Yesterday.Month - 1)
        ' Each project's files go under company RFC, then year and two-digit month with its
        ' Spanish name, then Origen and type, then XMLs or PDFs.
        Dim periodo = Path.Combine(Salida, "EDE010101AB1", $"{Yesterday.Year}_{Yesterday.Month:00}-{mes}")
        ' The stored XML had spaces between the tags; the exported file has none.
        Assert.Equal("<cfdi:Comprobante Total=""100""><cfdi:Emisor Rfc=""PRO010101AA1"" /></cfdi:Comprobante>",
                     File.ReadAllText(Path.Combine(periodo, "Proveedores", "Ingreso", "XMLs", "11111111-1111-1111-1111-111111111111.xml")))
        Assert.StartsWith("%PDF-", File.ReadAllText(Path.Combine(periodo, "Proveedores", "pago", "PDFs", "22222222-2222-2222-2222-222222222222.PDF")))
        ' Four files means an XML and a PDF for each of yesterday's two receipts and nothing for
        ' the older one.
        Assert.Equal(4, Directory.GetFiles(Salida, "*", SearchOption.AllDirectories).Length)
        Dim bitacora = SqlHelper.ExecuteDatatable("SELECT EVENTO, ARCHIVO FROM BitacoraSAT ORDER BY ID", ProjectConnection(1)).Rows.Cast(Of DataRow)().
            Select(Function(r) $"{r("EVENTO")}: {r("ARCHIVO")}").ToList()
        ' Each download is logged in the project's BitacoraSAT as UUID, Serie and Folio joined by
        ' hyphens plus the extension, XML before PDF for each receipt.
        Assert.Equal({"Descargas de XML: 11111111-1111-1111-1111-111111111111-A-1.xml", "Descargas de PDF: 11111111-1111-1111-1111-111111111111-A-1.PDF",
                      "Descargas de XML: 22222222-2222-2222-2222-222222222222-A-1.xml", "Descargas de PDF: 22222222-2222-2222-2222-222222222222-A-1.PDF"}, bitacora)
        Assert.Contains("Terminando Proceso", messages)
    End Sub

    <Fact>
    Public Sub OptionBBReportsAFailedExportAsNotOK()
        ' Settings with no project to export.
        Call New CLS_ConfigGralBAL().SaveConfiguration(New CLS_ConfigGralInfo With {.DirSalida = Salida}, Path.Combine(Folder, "Config"))
        ' Settings with no project make the export fail, and its error comes back with the name of
        ' the failing step.
        Dim response = New CLS_Execute().ExecuteOption("", "LORVAVEX xxxx BB", Folder)
        Assert.False(response.OK)
        Assert.StartsWith("error - ExportProcessXMLPDF_ConfigDET: ", response.Description)
    End Sub

    <Fact>
    Public Sub ProjectIdSwitchesTheSessionToThatProject()
        ' The bracketed ProjectId switches the project code and the system connection to project 2
        ' while the same user stays signed in.
        Dim response = New CLS_Execute().ExecuteOption("", "LORVAVEX xxxx AA [ProjectId=2]", Folder)
        Assert.True(response.OK, response.Description)
        Assert.Equal("2", [GLOBAL].CONFIG.ProjectCode)
        Assert.Equal(ProjectConnection(2), [GLOBAL].CONFIG.SystemConnectionString)
        Assert.Equal("LORVAVEX", [GLOBAL].gUsuario.Login)
    End Sub

    <Fact>
    Public Sub SignInDatabaseAndOptionFailuresComeBackAsNotOK()
        ' A wrong password stops before any option runs.
        Dim wrongPassword = New CLS_Execute().ExecuteOption("", "LORVAVEX otra BB", Folder)
        Assert.False(wrongPassword.OK)
        Assert.Equal("El usuario especificado no existe, favor de verificar los datos.", wrongPassword.Description)

        Dim unknown = New CLS_Execute().ExecuteOption("", "LORVAVEX xxxx ZZ", Folder)
        Assert.False(unknown.OK)
        Assert.Equal("No se encontró la opción: ZZ.", unknown.Description)

        ' A server folder that cannot be made (it would sit under a file) is an unreachable database.
        [GLOBAL].CONFIG = Nothing
        ' The server path is this file itself, so no folder can be made under it; the failure
        ' names the ProjectName from the file.
        File.WriteAllText(Path.Combine(Folder, "Lorvavex.xml"), $"<CLS_Config99><Server>{Path.Combine(Folder, "Lorvavex.xml")}</Server><DbSystem>Sistema</DbSystem>" &
                          "<Username>sa</Username><ProjectName>Sin servidor</ProjectName></CLS_Config99>")
        Dim unreachable = New CLS_Execute().ExecuteOption("", "LORVAVEX xxxx AA", Folder)
        Assert.False(unreachable.OK)
        Assert.Equal("No fue posible conectarse con los datos de conexión: Sin servidor", unreachable.Description)
    End Sub

End Class
