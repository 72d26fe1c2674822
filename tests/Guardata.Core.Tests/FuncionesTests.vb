Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports NetLib
Imports System.Reflection
Imports System.Reflection.Emit

Public Class FuncionesTests
    Inherits TestDatabase

    <Fact>
    Public Sub CreateBookMakesItsTemplateFieldsAndTables()
        Dim conn = [GLOBAL].CONFIG.SystemConnectionString
        ' CreateBook returns the new book's Id, which the lookups below must give back.
        Dim bookId = CreateBook("Ventas", "Ventas del mes", True, False, 120, conn)
        Dim templateId = New CLS_Template("Ventas").Id
        ' CheckFieldinTemplate returns a positive value when it adds the field, and 0 when the
        ' template already has a field of that name.
        Assert.True(CheckFieldinTemplate(1, FieldType.Texto, "Cliente", templateId, "Cliente", 80) > 0)
        Assert.Equal(0, CheckFieldinTemplate(1, FieldType.Texto, "Cliente", templateId, "Cliente", 80))
        Assert.True(CheckFieldinTemplate(2, FieldType.Numero, "Importe", "Importe", templateId, "Importe", 0, 100, True, 0, "") > 0)
        Assert.True(CheckFieldinTemplate(3, FieldType.SINO, "Pagado", "Pagado", templateId, "Pagado", 1, 100, True, 0, "") > 0)
        Assert.Equal("3", CLS_DOC_GRL01.SimpleHelp_FindBy(New CLS_DOC_GRL01 With {.Nombre = "Pagado", .Cve_Doc = templateId}).Single().F_Obs)

        Assert.Equal(bookId, GetBookIdConcentrador("Ventas", conn))
        ' The header table is the book name plus _ENC, found either by name or by book Id.
        Assert.Equal("Ventas_ENC", GetHeaderTableNameConcentrador("Ventas", conn))
        Assert.Equal("Ventas_ENC", GetHeaderTableNameConcentrador(bookId, conn))
        ' A new book's header table has exactly these three columns in this order, and its details
        ' table starts with NUM_DOC.
        Assert.Equal({"NUM_DOC", "USUARIO", "CVE_BLOQ"}, GetHeaderTableSchema("Ventas").Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        Assert.Equal("NUM_DOC", GetDetailsTableSchema("Ventas").Columns(0).ColumnName)
        ' A second book with an existing name is refused with this message.
        Dim ex = Assert.Throws(Of Exception)(Function() CreateBook("Ventas", "Otra vez", True, False, 120, conn))
        Assert.Equal("Ya existe un book con ese nombre.", ex.Message)

        ' A book made from a template with fields gets a column per field.
        Dim fijos = CreateBookOnlyWithFixedFields("VentasMes", "Solo campos fijos", True, templateId, conn)
        ' Book Ids are consecutive here, so the next book gets bookId + 1.
        Assert.Equal(bookId + 1, fijos)
        Assert.Equal(3, GetHeaderTableSchema("VentasMes").Columns.Count)
        Dim plantilla = New CLS_Template With {.Description = "Compras", .TemplateType = 2}
        ' Save returns the new Id, which must be set on the template before fields are added to
        ' it.
        plantilla.Id = plantilla.Save()
        CheckFieldinTemplate(1, FieldType.Numero, "Importe", plantilla.Id, "Importe", 0)
        CreateBook("Compras", "Compras", True, plantilla, False, conn)
        Assert.Contains("Importe", GetHeaderTableSchema("Compras").Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))
        ' An empty template object is refused before any book is made.
        Assert.Equal("No ha especificado los datos de la plantilla.", Assert.Throws(Of Exception)(Function() CreateBook("Gastos", "", True, New CLS_Template, False, conn)).Message)

        ' An internal book goes to the database that was asked for.
        Dim otra = $"server={Folder};uid=sa;pwd=x;database=Otra"
        CreateBook("Internos", "Internos", True, True, 120, otra)
        ' The book is found only through a CLS_Book on the Otra connection string, and not through
        ' the default one.
        Assert.True(New CLS_Book With {.ConnectionString = otra}.GetBook("Internos").IsInternalBook)
        Assert.False(New CLS_Book().ChkifBookExists("Internos"))
    End Sub

    <Fact>
    Public Sub LockAndAlterWorkOnABooksTables()
        Dim conn = [GLOBAL].CONFIG.SystemConnectionString
        CreateBook("Ventas", "Ventas", True, False, 120, conn)
        SqlHelper.ExecuteNonQuery("INSERT INTO Ventas_ENC (NUM_DOC) VALUES (7)", conn)
        SqlHelper.ExecuteNonQuery("INSERT INTO Ventas_DET (NUM_DOC, RENGLON) VALUES (7, 1)", conn)
        ' Header and detail rows with NUM_DOC 7 exist, so the lock changes rows and returns a
        ' positive count. Commit ends the transaction before Using disposes it.
        Using transaction As New CLS_SqlCommandWithTransaction(conn)
            Assert.True(LockBookByUpdate("Ventas", 7, transaction) > 0)
            transaction.Commit()
        End Using
        ' An unknown book with no transaction returns 0 instead of throwing.
        Assert.Equal(0, LockBookByUpdate("NoExiste", 7, Nothing))

        ' After USUARIO is widened to 5000, a 5000-character value must be stored and read back
        ' whole.
        AlterColumnVarchar("Ventas_ENC", "USUARIO", 5000)
        SqlHelper.ExecuteNonQuery($"UPDATE Ventas_ENC SET USUARIO = '{New String("x"c, 5000)}'", conn)
        Assert.Equal(5000, CStr(SqlHelper.ExecuteScalar("SELECT USUARIO FROM Ventas_ENC", conn)).Length)
    End Sub

    <Fact>
    Public Sub ProjectConnectionComesFromProjectsSysAndSatelliteAlertsSayWhy()
        ' Project 0 gives the system connection string itself.
        Assert.Equal([GLOBAL].CONFIG.SystemConnectionString, GetProjectConnectionString(0))
        Assert.Equal("server=Data;uid=sa;pwd=xxxx;database=Proyecto1", GetProjectConnectionString(1))
        ' A project missing from Projects.sys goes to the licence service, which refuses.
        Assert.Null(GetProjectConnectionString(99))

        ' GetSatelliteAlert names the reason while the satellite row is missing or inactive, and
        ' returns Nothing once ACTIVO is 1.
        Assert.Equal("El proyecto configurado no tiene instalado Guardata.", GetSatelliteAlert(0, "Guardata"))
        SqlHelper.ExecuteNonQuery("INSERT INTO dbSATELITES (CODIGO, ACTIVO) VALUES ('Guardata', 0)", [GLOBAL].CONFIG.SystemConnectionString)
        Assert.Equal("El proyecto configurado no tiene activado Guardata.", GetSatelliteAlert(0, "Guardata"))
        SqlHelper.ExecuteNonQuery("UPDATE dbSATELITES SET ACTIVO = 1", [GLOBAL].CONFIG.SystemConnectionString)
        Assert.Null(GetSatelliteAlert(0, "Guardata"))
        ' Given a connection string that cannot connect, it reports the failed connection.
        Assert.StartsWith("No se pudo establecer la conexión", GetSatelliteAlert("uid=sa", "Guardata"))
    End Sub

    <Fact>
    Public Sub ReferenceVersionDllIsTheNewestVersionThatTheProgramBesideTheLibraryReferences()
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        ' Saves Herramienta.v1 and Herramienta.v2 into the base directory and loads each back from
        ' its file, so the program's fields refer to the saved assemblies.
        Dim tools = {1, 2}.Select(Function(v)
                                      Dim name As New AssemblyName($"Herramienta.v{v}") With {.Version = New Version(v, 0)}
                                      Dim tool = AppDomain.CurrentDomain.DefineDynamicAssembly(name, AssemblyBuilderAccess.Save, bin)
                                      tool.DefineDynamicModule(name.Name, $"{name.Name}.dll").DefineType("Herramienta", TypeAttributes.Public).CreateType()
                                      tool.Save($"{name.Name}.dll")
                                      Return Assembly.LoadFile(Path.Combine(bin, $"{name.Name}.dll")).GetType("Herramienta")
                                  End Function).ToList()
        ' Programa.exe gets one public field per tool type, so it references both tool versions.
        Dim program = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Programa"), AssemblyBuilderAccess.Save, bin)
        Dim main = program.DefineDynamicModule("Programa", "Programa.exe").DefineType("Programa")
        tools.ForEach(Sub(t) main.DefineField(t.Assembly.GetName().Name, t, FieldAttributes.Public))
        main.CreateType()
        program.Save("Programa.exe")
        Try
            ' Of the two referenced versions, the newer library's file name is returned.
            Assert.Equal("Herramienta.v2.dll", GetReferenceVersionDll("Programa", "Herramienta"))
            ' A program that does not exist gives Nothing.
            Assert.Null(GetReferenceVersionDll("NoExiste", "Herramienta"))
        Finally
            ' The generated files are deleted in Finally, whatever the assertions did.
            For Each made In {"Programa.exe", "Herramienta.v1.dll", "Herramienta.v2.dll"}
                IO.File.Delete(Path.Combine(bin, made))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub SmallHelpers()
        ' Spaces and dashes are dropped from the RFC.
        Assert.Equal("AAA010101AAA", ParseRfcString(" AAA-010101 AAA "))
        Assert.True(gfncIsTimeValid("23:59"))
        ' An empty time passes by default and fails when the second argument is False.
        Assert.True(gfncIsTimeValid(""))
        Assert.False(gfncIsTimeValid("", False))
        ' 24:00 is out of range, and 12-30 uses a dash instead of a colon.
        Assert.False(gfncIsTimeValid("24:00"))
        Assert.False(gfncIsTimeValid("12-30"))
        ' A major version of 8 counts as lower than 2005, and 15 does not.
        Assert.True(SQLIsLowerThan2005("8.00.2039"))
        Assert.False(SQLIsLowerThan2005("15.0.2000"))

        Dim file = Path.Combine(Folder, "texto.txt")
        IO.File.WriteAllText(file, "hola")
        Assert.Equal("hola", GetFileContents(file))
        Dim errInfo As String = ""
        ' A missing file gives Nothing and fills errInfo instead of throwing.
        Assert.Null(GetFileContents(Path.Combine(Folder, "no.txt"), errInfo))
        Assert.NotEmpty(errInfo)

        Dim ds As New DataSet()
        Dim dt = ds.Tables.Add("t")
        dt.Columns.Add("Texto", GetType(String))
        dt.Columns.Add("Numero", GetType(Integer))
        dt.Columns.Add("Fecha", GetType(DateTime))
        dt.Columns.Add("Largo", GetType(Long))
        dt.Columns.Add("Simple", GetType(Single))
        ' One row that is null in each of the five column types.
        dt.Rows.Add(DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
        Assert.Equal(1, SetNullToDefaultValues(ds))
        ' Each null is replaced by a per-type default: "." for text, 0 for the numeric types, and
        ' 1 January 2000 for dates.
        Assert.Equal({".", 0, New DateTime(2000, 1, 1), 0L, 0.0F}, dt.Rows(0).ItemArray)
    End Sub

End Class
