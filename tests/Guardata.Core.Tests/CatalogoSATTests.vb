Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer.CatalogoSAT
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CatalogoSAT

Public Class CatalogoSATTests
    Inherits TestDatabase

    <Fact>
    Public Sub EstadoCatalogListsFindsUpdatesAndSoftDeletes()
        ' Insert returns the new row's Id, and the listing below is expected in insertion order.
        Dim dal As New CLS_EstadoDAL()
        Dim agu = dal.Insert(New CLS_EstadoInfo With {.C_Estado = "AGU", .C_Pais = "MEX", .NombreEstado = "Aguascalientes"})
        Dim jal = dal.Insert(New CLS_EstadoInfo With {.C_Estado = "JAL", .C_Pais = "MEX", .NombreEstado = "Jalisco"})
        Assert.Equal({agu, jal}, dal.GetEntityObjects().Select(Function(e) e.Id))

        ' FindBy filters on the fields set in the sample object; only NombreEstado is set here.
        Dim found = dal.FindBy(New CLS_EstadoInfo With {.NombreEstado = "Jalisco"}).Single()
        Assert.Equal(jal, found.Id)
        ' The apostrophe checks that text with a quote survives both the update and the later
        ' lookup by that text.
        found.NombreEstado = "Jalisco de O'Campo"
        ' Update returns the number of rows changed.
        Assert.Equal(1, dal.Update(found))
        Assert.Equal("JAL", dal.FindBy(New CLS_EstadoInfo With {.NombreEstado = "Jalisco de O'Campo"}).Single().C_Estado)

        ' Soft delete flips the sign: the row leaves every read, a second call changes nothing,
        ' and the negative Id brings it back.
        Assert.Equal(1, dal.Delete(agu))
        Assert.Equal(0, dal.Delete(agu))
        ' A filter on the positive Id finds nothing once the row is marked.
        Assert.Empty(dal.FindBy(New CLS_EstadoInfo With {.Id = agu}))
        Assert.Equal(1, dal.Delete(-agu))
        ' GetSimpleDatatable counts only active rows, so 2 shows that agu is active again.
        Assert.Equal(2, dal.GetSimpleDatatable().Rows.Count)

        ' DeleteAll marks only active rows, so a row already marked stays marked; Destroy needs
        ' the exact (negative) NUM_DOC; DestroyAll empties the table.
        dal.Delete(jal)
        ' jal is already marked, so only agu is counted.
        Assert.Equal(1, dal.DeleteAll())
        ' agu's stored number is now negative, so the positive Id matches nothing.
        Assert.Equal(0, dal.Destroy(agu))
        Assert.Equal(1, dal.Destroy(-agu))
        dal.DestroyAll()
        ' DestroyAll removed jal's marked row too, so restoring it with -jal finds no row.
        Assert.Equal(0, dal.Delete(-jal))
    End Sub

    <Fact>
    Public Sub MunicipioAndLocalidadCatalogsFindByEachField()
        Dim municipios As New CLS_MunicipioDAL()
        ' Both municipios share code 039, so C_Estado tells them apart, and the code alone matches
        ' both.
        municipios.Insert(New CLS_MunicipioInfo With {.C_Estado = "JAL", .C_Municipio = "039", .Descripcion = "Guadalajara"})
        Dim mty = municipios.Insert(New CLS_MunicipioInfo With {.C_Estado = "NLE", .C_Municipio = "039", .Descripcion = "Monterrey"})
        Dim found = municipios.FindBy(New CLS_MunicipioInfo With {.C_Municipio = "039", .C_Estado = "NLE"}).Single()
        Assert.Equal(mty, found.Id)
        Assert.Equal("Monterrey", found.Descripcion)
        Assert.Equal(2, municipios.FindBy(New CLS_MunicipioInfo With {.C_Municipio = "039"}).Count)

        Dim localidades As New CLS_LocalidadDAL()
        Dim gdl = localidades.Insert(New CLS_LocalidadInfo With {.C_Estado = "JAL", .C_Localidad = "01", .Descripcion = "Guadalajara"})
        Dim entity = localidades.FindBy(New CLS_LocalidadInfo With {.Descripcion = "Guadalajara"}).Single()
        ' Changing the locality code through Update keeps the row's Id, as the lookup by the new
        ' code checks.
        entity.C_Localidad = "02"
        Assert.Equal(1, localidades.Update(entity))
        Assert.Equal(gdl, localidades.FindBy(New CLS_LocalidadInfo With {.C_Localidad = "02"}).Single().Id)
        Assert.Equal(1, localidades.Delete(gdl))
        ' Deleting the only row leaves none among the active rows.
        Assert.Equal(0, localidades.GetSimpleDatatable().Rows.Count)
    End Sub

    <Fact>
    Public Sub CodigoPostalFiltersOnTheBorderStimulusFlag()
        Dim dal As New CLS_CodigoPostalDAL()
        dal.Insert(New CLS_CodigoPostalInfo With {.C_CodigoPostal = "44100", .C_Estado = "JAL", .C_Municipio = "039", .C_Localidad = "01"})
        ' Only this row sets the border flag.
        Dim tij = dal.Insert(New CLS_CodigoPostalInfo With {.C_CodigoPostal = "22000", .C_Estado = "BCN", .C_Municipio = "004", .C_Localidad = "01", .EstimuloFranjaFronteriza = True})
        Dim frontera = dal.FindBy(New CLS_CodigoPostalInfo With {.EstimuloFranjaFronteriza = True}).Single()
        Assert.Equal(tij, frontera.Id)
        Assert.Equal("22000", frontera.C_CodigoPostal)
        ' False is the default value, so it adds no condition and every active row is listed.
        Assert.Equal(2, dal.FindBy(New CLS_CodigoPostalInfo With {.EstimuloFranjaFronteriza = False}).Count)
        frontera.EstimuloFranjaFronteriza = False
        dal.Update(frontera)
        ' With the flag cleared, a True filter matches no row.
        Assert.Empty(dal.FindBy(New CLS_CodigoPostalInfo With {.EstimuloFranjaFronteriza = True}))
    End Sub

    <Fact>
    Public Sub EmptyCatalogReadsGiveEmptyResultsAndAMissingFilterFails()
        Dim dal As New CLS_EstadoDAL()
        ' An empty table gives an empty, non-null list rather than Nothing.
        Assert.Equal(0, dal.GetSimpleDatatable().Rows.Count)
        Assert.NotNull(dal.GetEntityObjects())
        Assert.Empty(dal.GetEntityObjects())
        Dim ex = Assert.Throws(Of Exception)(Function() dal.FindBy(Nothing))
        ' The message chains the FindBy and GetSimpleDatatableBy names ahead of the text.
        Assert.StartsWith("CLS_EstadoDAL.FindBy: CLS_EstadoDAL.GetSimpleDatatableBy: Sin datos en la entidad", ex.Message)
    End Sub

    <Fact>
    Public Sub UnzipCatalogoFallsBackToTheBundledArchive()
        Dim previous = Environment.CurrentDirectory
        ' The archive is looked for with Folder as the current directory. Finally restores the old
        ' directory so other tests are not affected.
        Environment.CurrentDirectory = Folder
        Try
            Assert.True(New CLS_CodigoPostalDAL().UnzipCatalogo())
            Dim temp = Path.Combine(Folder, "Temp")
            ' An ordinal sort gives a fixed order to compare with the four expected CSV names,
            ' whatever order the folder lists them in.
            Assert.Equal({"c_CodigoPostal.csv", "c_Estado.csv", "c_Localidad.csv", "c_Municipio.csv"},
                         Directory.GetFiles(temp).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
            ' The Estado CSV must begin with its header row.
            Assert.StartsWith("c_Estado,c_Pais,NombreEstado", File.ReadAllText(Path.Combine(temp, "c_Estado.csv")))
        Finally
            Environment.CurrentDirectory = previous
        End Try
    End Sub

End Class
