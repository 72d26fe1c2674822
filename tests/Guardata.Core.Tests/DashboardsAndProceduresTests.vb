Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Public Class DashboardsAndProceduresTests
    Inherits TestDatabase

    ''' <summary>
    ''' The version sits in the VERSION_DASH parameter as a quoted expression. The stored
    ''' description shows it without the quotes.
    ''' </summary>
    Private Const DashboardXml As String = "<Dashboard><Parameter Name=""VERSION_DASH"" Expression=""'v2.0.1'"" /></Dashboard>"

    <Fact>
    Public Sub DashboardIsCreatedOnceWithTheVersionOfItsXml()
        Dim dal As New CLS_Dashboards_DAL()
        Dim id = dal.GetOrCreateDefaultDashboard("Visores", DashboardXml, New List(Of CLS_DashboardQuestionInfo), "Visores SAT")
        Assert.True(id > 0)
        ' A second call with the same name returns the existing Id and adds no dashboard.
        Assert.Equal(id, dal.GetOrCreateDefaultDashboard("Visores", DashboardXml, New List(Of CLS_DashboardQuestionInfo), "Visores SAT"))
        Dim stored = New CLS_DashboardBAL().GetEntityObject(id)
        ' The description is the version in parentheses followed by the given text, and XMLName is
        ' the name plus .xml.
        Assert.Equal("(v2.0.1) Visores SAT", stored.Description)
        Assert.Equal("Visores.xml", stored.XMLName)
        ' XML without VERSION_DASH gives v1.0.0.
        Assert.Equal("v1.0.0", dal.GetDashVersion("<Dashboard />"))
    End Sub

    <Fact>
    Public Sub LauncherButtonKeepsTheCallersDataAndItsIcon()
        Dim previous = Environment.CurrentDirectory
        ' The icon file is expected under Folder, so the current directory is pointed there and
        ' restored in Finally.
        Environment.CurrentDirectory = Folder
        Try
            [GLOBAL].gUsuario = Classes.CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX")
            Dim dal As New CLS_Dashboards_DAL()
            Dim id = dal.GetOrCreateProcessIntoDashboard("PDF", New CLS_ButtonInfo With {.Prompt = "Visores SAT", .IdConfiguracion = 4, .ExeParameters = "VISORES"})
            Dim button = New CLS_Button().FindBy(New CLS_ButtonInfo With {.Prompt = "Visores SAT"}).Single()
            Assert.Equal(id, button.Id)
            Assert.Equal(4, button.IdConfiguracion)
            ' "&USR &PASS " is put in front of the caller's ExeParameters.
            Assert.Equal("&USR &PASS VISORES", button.ExeParameters)
            Assert.True(File.Exists(Path.Combine(Folder, button.IconPath)))
            ' Besides the file, the icon bytes are stored in the ICONO_DATOS column of the
            ' button's row.
            Assert.IsType(Of Byte())(SqlHelper.ExecuteScalar("SELECT ICONO_DATOS FROM dbBOTONES WHERE ID = @ID", [GLOBAL].CONFIG.SystemConnectionString, New SqlClient.SqlParameter("@ID", id)))

            ' A second call finds the button and keeps its icon file.
            Assert.Equal(id, dal.GetOrCreateProcessIntoDashboard("PDF", New CLS_ButtonInfo With {.Prompt = "Visores SAT", .IdConfiguracion = 4, .ExeParameters = "VISORES"}))
            Assert.Equal(button.IconPath, New CLS_Button().FindBy(New CLS_ButtonInfo With {.Prompt = "Visores SAT"}).Single().IconPath)
            Assert.Single(Directory.GetFiles(Path.Combine(Folder, "G_Icons")))
        Finally
            Environment.CurrentDirectory = previous
        End Try
    End Sub

    <Fact>
    Public Sub BulkUploadProcedureIsCreatedThenAltered()
        Dim dal As New CLS_DefaultProceduresDAL()
        ' The first call creates the procedure. The second finds it and alters it, so the stored
        ' definition then starts with ALTER.
        dal.VerifyBulkUploadProcedure()
        Assert.Equal(1, SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM sysobjects WHERE name = 'SP_BULKINSERTTOTABLES'", [GLOBAL].CONFIG.SystemConnectionString))
        dal.VerifyBulkUploadProcedure()
        Assert.StartsWith("ALTER PROCEDURE SP_BulkInsertToTables", SqlHelper.ExecuteScalar("SELECT definition FROM sys_procedures", [GLOBAL].CONFIG.SystemConnectionString))
    End Sub

    <Fact>
    Public Sub DefaultProcedureIsKeptWithItsParametersAndInstalled()
        Dim dal As New CLS_DefaultProceduresDAL()
        ' The first line carries the version marker; "!V1.2.0" becomes "(V1.2.0)" in front of the
        ' description.
        Dim sql = "--VERSION: !V1.2.0" & vbCrLf & "CREATE PROCEDURE usp_PROC_VISORES_SAT_LAST_UPDATE @LAST_UPDATE_DATE DATE OUTPUT AS SELECT 1"
        ' A function, so each call below gets its own new parameter list.
        Dim parametros = Function() New List(Of CLS_ProgramParametersInfo) From {New CLS_ProgramParametersInfo With {.Name = "@LAST_UPDATE_DATE"}}
        Dim id = dal.GetOrCreateDefaultProcedure("usp_PROC_VISORES_SAT_LAST_UPDATE", sql, parametros(), "Fecha de corte")
        ' A second call with the same name returns the existing Id.
        Assert.Equal(id, dal.GetOrCreateDefaultProcedure("usp_PROC_VISORES_SAT_LAST_UPDATE", sql, parametros(), "Fecha de corte"))
        Assert.Equal("(V1.2.0) Fecha de corte", New CLS_ProceduresDbBAL().GetEntityObjectsByName("usp_PROC_VISORES_SAT_LAST_UPDATE").Description)
        Assert.Equal(id, New CLS_ProgramParametersBAL().GetEntityObjects("@LAST_UPDATE_DATE", id).ProcedureId)
        ' One parameter row after two calls means the second call added no duplicate.
        Assert.Equal(1, SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM dbPROC_PARAMETROS", [GLOBAL].CONFIG.SystemConnectionString))

        ' Executing installs the stored SQL, after which the procedure exists in sysobjects.
        Assert.True(dal.ExecuteDefaultProcedure("usp_PROC_VISORES_SAT_LAST_UPDATE"))
        Assert.Equal(1, SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM sysobjects WHERE name = 'usp_PROC_VISORES_SAT_LAST_UPDATE'", [GLOBAL].CONFIG.SystemConnectionString))
    End Sub

End Class
