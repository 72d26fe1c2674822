Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects

''' <summary>
''' Exercises the SAT viewer books on a fresh database per test: saving, finding, hiding and
''' destroying rows, the versus and monitor queries built on them, and the last-update environment
''' variable. Rows are made with the Visor factory and saved through the business objects. They are
''' then read back through FindBy, GetEntityObjects or the datatable queries. The tests show that
''' hidden rows are addressed by negated ids, and that the data book upserts on five key fields.
''' </summary>
Public Class VisoresSATTests
    Inherits TestDatabase

    Private Shared Function Visor(Ejercicio As Integer, Direccion As String, Tipo As String, Periodo As String, Total As Double) As CLS_VisoresSATInfo
        Return New CLS_VisoresSATInfo With {.Ejercicio = Ejercicio, .FacturaDireccion = Direccion, .CFDITipo = Tipo, .Regimen = "Todos", .Periodo = Periodo,
                                            .Vigentes = 9, .Canceladas = 1, .CFDITotal = 10, .Total = Total, .Subtotal = Total / 1.16}
    End Function

    <Fact>
    Public Sub ViewerBookSavesQueriesAndKeepsTheLastUpdate()
        Dim bal As New CLS_VisoresSATBAL()
        ' Save answers the row id on insert, and the same id again when that saved object is saved
        ' later.
        Dim enero = bal.Save(Visor(2024, "Emitidas", "Ingreso", "Enero", 1160.5))
        bal.Save(Visor(2024, "Recibidas", "Ingreso", "Enero", 580))
        bal.Save(Visor(2025, "Emitidas", "Ingreso", "Febrero", 2320))
        bal.Save(Visor(2025, "Emitidas", "Pago", "Febrero", 100))

        Dim saved = bal.FindBy(New CLS_VisoresSATInfo With {.Id = enero}).Single()
        Assert.Equal(1160.5, saved.Total)
        Assert.Equal(10, saved.CFDITotal)
        saved.Total = 1200
        Assert.Equal(enero, bal.Save(saved))
        ' Year 2024 with Emitidas matches only the Enero row, so its 1200 shows the save updated
        ' the row instead of adding one.
        Assert.Equal(1200.0, bal.FindBy(New CLS_VisoresSATInfo With {.Ejercicio = 2024, .FacturaDireccion = "Emitidas"}).Single().Total)

        ' The test data ties Clientes to Emitidas and Proveedores to Recibidas. The Pago row is
        ' left out, and periods come back as Enero then Febrero.
        Dim versus = bal.GetEntityObjectsVersusVisoresSAT(2024, 2025, CLS_VisoresSATInfo.OrigenSATEnum.Clientes, CLS_VisoresSATInfo.CFDITipoEnum.Ingreso)
        Assert.Equal({"Enero", "Febrero"}, versus.Select(Function(v) v.Periodo))
        Assert.Equal(580.0, bal.GetSimpleDatatableVersusVisoresSAT(2024, 2024, CLS_VisoresSATInfo.OrigenSATEnum.Proveedores, CLS_VisoresSATInfo.CFDITipoEnum.Ingreso).Rows(0)("TOTAL"))
        ' Four rows are expected, matching the four rows saved across 2024 and 2025.
        Assert.Equal(4, bal.GetSimpleDatatableMonitorOfVisoresSAT(2024, 2025).Rows.Count)
        ' Only years in the range that hold data are listed, so 2025–2030 yields just 2025.
        Assert.Equal({2025}, bal.GetEjercicios(2025, 2030).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("EJERCICIO"))))

        ' Before the variable exists the date reads as DateTime.MinValue. Create answers 1 the
        ' first time and 0 after that, so repeated calls add no duplicate.
        Assert.Equal(DateTime.MinValue, bal.GetVarEnvLastUpdate())
        Assert.Equal(1, bal.CreateVarEnvLastUpdate())
        Assert.Equal(0, bal.CreateVarEnvLastUpdate())
        bal.SetVarEnvLastUpdate(New DateTime(2025, 3, 31, 18, 30, 0))
        Assert.Equal(New DateTime(2025, 3, 31, 18, 30, 0), bal.GetVarEnvLastUpdate())
    End Sub

    <Fact>
    Public Sub DeleteHidesRowsAndDestroyRemovesThem()
        Dim bal As New CLS_VisoresSATBAL()
        Dim a = bal.Save(Visor(2024, "Emitidas", "Ingreso", "Enero", 1))
        Dim b = bal.Save(Visor(2024, "Emitidas", "Ingreso", "Febrero", 2))
        bal.Save(Visor(2025, "Emitidas", "Ingreso", "Enero", 3))

        ' DeleteByYear hides both 2024 rows, and hidden rows drop out of GetEntityObjects.
        Assert.Equal(2, bal.DeleteByYear(2024))
        Assert.Equal({2025}, bal.GetEntityObjects().Select(Function(v) v.Ejercicio))
        ' Hidden rows are reached by negated id: Destroy(b) affects nothing because b is hidden,
        ' while Destroy(-b) removes it.
        Assert.Equal(1, bal.Delete(-a))
        Assert.Equal(0, bal.Destroy(b))
        Assert.Equal(1, bal.Destroy(-b))
        ' DestroyByYear removes the remaining hidden 2024 row and the visible 2025 row, one each.
        Assert.Equal(2, bal.DestroyByYear(2024) + bal.DestroyByYear(2025))
        Assert.Empty(bal.GetEntityObjects())
        Assert.Equal(0, bal.GetSimpleDatatable().Rows.Count)

        ' Saving Nothing throws with a message that names the method.
        Dim ex = Assert.Throws(Of Exception)(Function() bal.Save(Nothing))
        Assert.StartsWith("CLS_VisoresSATBAL.Save: Sin datos en la entidad", ex.Message)
    End Sub

    <Fact>
    Public Sub ViewerDataFindAndSaveUpsertsOnItsFiveKeys()
        Dim bal As New CLS_VisoresSATDataBAL()
        ' The lambda makes a fresh key on each call, so changing otherKey leaves the other keys
        ' alone. The five key fields are year, direction, CFDI type, regime and viewer type.
        Dim Llave = Function() New CLS_VisoresSATDataInfo With {.Ejercicio = 2024, .FacturaDireccion = "Emitidas", .CFDITipo = "Ingreso", .Regimen = "Todos", .VisorTipo = "RegGeneralI"}
        Dim first = bal.FindAndSave(Llave(), New CLS_VisoresSATDataInfo With {.FechaDeCorte = New Date(2024, 6, 30)})
        ' The same key updates the row instead of inserting one, and the later cut date overwrites
        ' June 30.
        Dim again = bal.FindAndSave(Llave(), New CLS_VisoresSATDataInfo With {.FechaDeCorte = New Date(2024, 7, 31), .FechaDeGeneracion = New Date(2024, 8, 1)})
        Assert.Equal(first, again)
        Dim stored = bal.GetEntityObjects().Single()
        Assert.Equal(New Date(2024, 7, 31), stored.FechaDeCorte.Value)
        Assert.Equal("RegGeneralI", stored.VisorTipo)

        Dim otherKey = Llave()
        otherKey.VisorTipo = "RegSimplificadoConfianzaER"
        ' Changing only VisorTipo makes a new key, so a second row is inserted.
        Assert.NotEqual(first, bal.FindAndSave(otherKey, New CLS_VisoresSATDataInfo()))
        Assert.Equal(2, bal.GetEntityObjects().Count)
        Assert.Equal(1, bal.Delete(first))
        Assert.Single(bal.FindBy(New CLS_VisoresSATDataInfo With {.Ejercicio = 2024}))
        Assert.Throws(Of Exception)(Function() bal.FindAndSave(Nothing, New CLS_VisoresSATDataInfo()))
    End Sub

    <Fact>
    Public Sub PortalViewerSaveInsertsAndUpdates()
        Dim bal As New CLS_VisorPortalSATBAL()
        ' An insert answers -1 (saved) and keeps the new Id on the object.
        Dim nuevo = New CLS_VisorPortalSATInfo With {.Ejercicio = 2024, .Periodo = "Enero", .Vigentes = 5, .Cancelados = 1, .Total = 6000, .TrasladadoIVA = 827.59}
        Assert.Equal(-1, bal.Save(nuevo))
        Dim id = bal.FindBy(New CLS_VisorPortalSATInfo With {.Periodo = "Enero"}).Single().Id
        Assert.Equal(id, nuevo.Id)
        Dim saved = bal.GetEntityObject(id)
        Assert.Equal(827.59, saved.TrasladadoIVA)
        saved.Vigentes = 6
        ' An update answers 1, unlike the -1 of an insert.
        Assert.Equal(1, bal.Save(saved))
        Assert.Equal(6, bal.FindBy(New CLS_VisorPortalSATInfo With {.Periodo = "Enero"}).Single().Vigentes)
        Assert.Equal(1, bal.GetSimpleHelpTable().Rows.Count)
        ' Delete answers True once and False for an id already gone, and afterwards
        ' GetEntityObject gives Nothing.
        Assert.True(bal.Delete(id))
        Assert.False(bal.Delete(id))
        Assert.Null(bal.GetEntityObject(id))
    End Sub

    <Fact>
    Public Sub BookStructuresDescribeEachViewerBook()
        Dim visores = New CLS_VisoresSATBAL().GetBookStructure("Guardata")
        Assert.Equal("VisoresSAT_ENC", visores.Book.HeaderTableName)
        Assert.Equal("VisoresSAT_DET", visores.Book.DetailTableName)
        Assert.Equal("1.0.0.0", visores.Template.Version)
        Assert.Equal(30, visores.Template.Fields.Count)
        ' The comparison is ordered, so the 30 base fields must run 1 to 30 with no gaps or
        ' reordering.
        Assert.Equal(Enumerable.Range(1, 30), visores.Template.Fields.Select(Function(f) f.BaseField))
        Assert.Equal(7, New CLS_VisoresSATDataBAL().GetTemplateFieldCollection().Count)
        Dim portal = New CLS_VisorPortalSATBAL().GetBookStructure("Guardata")
        Assert.Equal("VisorIngresoPortalSAT", portal.Book.Name)
        Assert.Equal(14, portal.Template.Fields.Count)
        ' Distinct counts equal to the field count mean that no two portal fields share a base
        ' field or a tab index.
        Assert.Equal(14, portal.Template.Fields.Select(Function(f) f.BaseField).Distinct().Count())
        Assert.Equal(14, portal.Template.Fields.Select(Function(f) f.TabIndex).Distinct().Count())
    End Sub

End Class
