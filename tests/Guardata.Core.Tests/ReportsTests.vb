Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' Exercises the report catalogue against the fresh database that TestDatabase sets up for each
''' test: report groups with their stored SQL and questions, version headers in queries, and the
''' helpers and filters that questions point to. Each test builds its data through the
''' business-layer GetOrCreate calls. It then reads the data back through CLS_ReportBAL, CLS_HELP or
''' direct SQL on dbREPORTES, dbREPORTES_PREG, TAB_EST and dbFILTROS. Many GetOrCreate calls are
''' made twice and the ids compared, because a second call must find the existing row rather than
''' insert another.
''' </summary>
Public Class ReportsTests
    Inherits TestDatabase

    <Fact>
    Public Sub ReportGroupsAreStoredWithTheirSqlAndFoundAgainByName()
        Dim reports As New CLS_ReportsBAL()
        ' Helpers are made before the groups, since the closing AYUDA_ID check expects the
        ' questions to hold the help ids these calls created.
        reports.CreateGroupHelpers()
        reports.GetOrCreateGroupReportsDashboardVisorSAT()
        reports.CreateGroupReportsDashboardVisoresSAT()

        ' Reading back by name through a separate CLS_ReportBAL shows what was persisted, not
        ' state held inside `reports`.
        Dim master = New CLS_ReportBAL().GetReport(CLS_ReportsBAL.ReportDashboardVisorSATMaster)
        Assert.StartsWith("(V1.0.0) Reporte para el dashboard", master.Description)
        Assert.Contains("-- RPT_VISOR_SAT_COMMON:", master.Query)
        Dim monitor = New CLS_ReportBAL().GetReport(CLS_ReportsBAL.ReportDashboardVisoresSATMonitor)
        Assert.Contains("RPT_VISORES_SAT_VERSUS_SUMMARY", monitor.Query)
        ' After the groups exist, GetOrCreate must answer the stored id instead of inserting a
        ' second copy.
        Assert.Equal(master.Id, reports.GetOrCreateReportDashboardVisorSATMaster())
        Assert.Equal(monitor.Id, reports.GetOrCreateReportDashboardVisoresSATMonitor())
        ' The count of 11 reports named RPT_% pins down the whole set made above; a duplicate
        ' insert or a missing report would change it.
        Assert.Equal(11, SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM dbREPORTES WHERE NOMBRE LIKE 'RPT_%'", [GLOBAL].CONFIG.SystemConnectionString))

        ' The questions keep the help that CreateGroupHelpers made for them.
        Dim helpId = New CLS_HELP().GetHelpId("AYUDA-gOrigenFiltradoSinNomina")
        Assert.True(helpId > 0)
        ' The question filtered on '@ORIGEN' must carry the same help id that CLS_HELP finds by
        ' its code.
        Assert.Equal(helpId, SqlHelper.ExecuteScalar("SELECT AYUDA_ID FROM dbREPORTES_PREG WHERE REPORTE_ID = @ID AND FILTRO = '@ORIGEN'",
                                                     [GLOBAL].CONFIG.SystemConnectionString, New SqlParameter("@ID", reports.GetOrCreateReportDashboardVisoresSATMaster())))
    End Sub

    <Fact>
    Public Sub StoredReportSqlRunsWithTheParametersItsQuestionsName()
        Dim visores As New CLS_VisoresSATBAL()
        ' A 2023 row of 50 is saved next to the 2024 row of 100, so only a working 2024 date
        ' window leaves a single row totalling 100.
        visores.Save(New CLS_VisoresSATInfo With {.Ejercicio = 2024, .FacturaDireccion = "Emitidas", .CFDITipo = "Ingreso", .Regimen = "Todos", .Periodo = "Enero", .Total = 100})
        visores.Save(New CLS_VisoresSATInfo With {.Ejercicio = 2023, .FacturaDireccion = "Emitidas", .CFDITipo = "Ingreso", .Regimen = "Todos", .Periodo = "Enero", .Total = 50})
        Dim reports As New CLS_ReportsBAL()
        reports.GetOrCreateReportDashboardVisorSATMaster()
        Dim sql = New CLS_ReportBAL().GetReport(CLS_ReportsBAL.ReportDashboardVisorSATMaster).Query
        ' The stored SQL runs as plain text, with parameters bound under the names its questions
        ' use: @TIPO, @ORIGEN, @FHA_INIT, @FHA_END, @MODULO and @OUTPUTABLE.
        Dim rows = SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString,
                                              New SqlParameter("@TIPO", "I"), New SqlParameter("@ORIGEN", "C"), New SqlParameter("@FHA_INIT", New Date(2024, 1, 1)),
                                              New SqlParameter("@FHA_END", New Date(2024, 12, 31)), New SqlParameter("@MODULO", 1), New SqlParameter("@OUTPUTABLE", "S"))
        Assert.Equal(100.0, CDbl(rows.Rows.Cast(Of DataRow)().Single()("TOTAL")))
    End Sub

    <Fact>
    Public Sub QueryVersionComesFromTheHeaderLine()
        Dim dal As New CLS_ReportsDAL()
        ' The version is read from a leading "--VERSION: !" header, giving "V2.1.3" here; SQL
        ' without a header gets the lowercase default "v1.0.0".
        Assert.Equal("V2.1.3", dal.GetQueryVersion("--VERSION: !V2.1.3" & vbCrLf & "SELECT 1"))
        Assert.Equal("v1.0.0", dal.GetQueryVersion("SELECT 1"))
        Dim id = dal.GetOrCreateReport("RPT_PRUEBA", "--VERSION: !V1.0.0" & vbCrLf & "SELECT 1", "Prueba")
        ' Saving the same name again with different SQL and version returns the existing id, and
        ' the description prefix is refreshed to "(V1.1.0)".
        Assert.Equal(id, dal.GetOrCreateReport("RPT_PRUEBA", "--VERSION: !V1.1.0" & vbCrLf & "SELECT 2", "Prueba"))
        Assert.Equal("(V1.1.0) Prueba", New CLS_ReportBAL().GetReport("RPT_PRUEBA").Description)
    End Sub

    <Fact>
    Public Sub HelpersAndTheirFiltersAreReusedNotCopied()
        Dim reports As New CLS_ReportsBAL()
        ' The second identical call must return this id, and the help is found under "AYUDA-Anios"
        ' plus the third argument.
        Dim helper = reports.GetOrCreateHelperEjercicioEntre(2022, 0, "FiltradoVisorER_IE", "FiltroAAnioEntreVisorER_IE")
        Dim tipos = reports.GetOrCreateHelpergTipoCFDIIngresoEgresoPago()
        Assert.Equal(helper, reports.GetOrCreateHelperEjercicioEntre(2022, 0, "FiltradoVisorER_IE", "FiltroAAnioEntreVisorER_IE"))
        Assert.Equal(tipos, reports.GetOrCreateHelpergTipoCFDIIngresoEgresoPago())
        Assert.Equal(helper, New CLS_HELP().GetHelpId("AYUDA-AniosFiltradoVisorER_IE"))

        ' The filter is looked up by description under the "Anios" template; Single fails if the
        ' helper made it twice.
        Dim filtro = CLS_TemplateFilters.FindBy(New CLS_TemplateFilters With {.FilterDescription = "FiltroAAnioEntreVisorER_IE", .TemplateId = New CLS_Template("Anios").Id}).Single()
        Assert.Equal("(NumeroAnio >= @ftro1) AND (NumeroAnio <= @ftro2)", filtro.FilterSelection)
        ' The lower bound defaults to the literal 2022, while the upper bound is the SQL
        ' expression YEAR(GETDATE()).
        Assert.Equal({"2022", "YEAR(GETDATE())"}, filtro.FilterCollection.Select(Function(d) d.DefValue))
        Dim ayuda = SqlHelper.ExecuteDatatable("SELECT CODIGO, TABLA, FILTER_ID FROM TAB_EST WHERE ID = @ID", [GLOBAL].CONFIG.SystemConnectionString, New SqlParameter("@ID", tipos)).Rows(0)
        Assert.Equal("AF4-3FiltradoIEP", ayuda("CODIGO"))
        Assert.Equal("gTipoComprobante_ENC", ayuda("TABLA"))
        ' Exactly one dbFILTROS row after two helper calls shows that the filter was reused.
        Assert.Equal(1, SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM dbFILTROS WHERE DESCRIPCION = 'FiltroATipoCFDIIEP'", [GLOBAL].CONFIG.SystemConnectionString))

        ' A helper over a book that does not exist fails with the helper's message.
        Dim ex = Assert.Throws(Of Exception)(Function() GetOrCreateHelper("NoExiste", New CLS_TabEstInfo()))
        Assert.StartsWith("GetOrCreateHelper: No existe info de la entidad del book", ex.Message)
    End Sub

End Class
