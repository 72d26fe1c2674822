// Stand-in for the maker's framework: its internal books (stored procedures, program parameters, dashboards, launcher buttons), on the SQL stand-in.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
{
    public class CLS_ProceduresDbInfo
    {
        public int Id { get; set; }
        public string Code { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        /// <summary>The procedure's SQL (CREATE PROCEDURE ...).</summary>
        public string StoredProcedure { get; set; }
    }

    public class CLS_ProgramParametersInfo
    {
        public int Id { get; set; }
        public int ProcedureId { get; set; }
        public string Name { get; set; }
    }

    public class CLS_DashboardInfo
    {
        public enum eDashboardType { Dashboard = 1 }

        public int Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string XMLName { get; set; }
        public string XMLContent { get; set; }
        public eDashboardType DashboardType { get; set; }
        /// <summary>Whether the structure check may write the dashboard; a new one may.</summary>
        public bool UpdateByChk { get; set; } = true;
    }

    public class CLS_DashboardQuestionInfo { }
}

namespace LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
{
    public class CLS_OptionTypeInfo
    {
        public enum eConsoftElement { dashboars = 1 }
    }

    /// <summary>A launcher button of the suite's shell.</summary>
    public class CLS_ButtonInfo
    {
        public int Id { get; set; }
        public string ProgramName { get; set; }
        public string ProgramSectionName { get; set; }
        public string Prompt { get; set; }
        public string IconPath { get; set; }
        public string ExeParameters { get; set; }
        public int IdConfiguracion { get; set; }
        public CLS_OptionTypeInfo.eConsoftElement ConsoftOptionType { get; set; }
        public bool Enabled { get; set; }
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
{
    public class CLS_ProceduresDbBAL
    {
        public CLS_ProceduresDbInfo GetEntityObjectsByName(string name) =>
            Read(Db.Table(null, "SELECT * FROM dbPROCEDIMIENTOS WHERE NOMBRE = @p0", name));

        /// <summary>The procedure with that code.</summary>
        public CLS_ProceduresDbInfo GetEntityObjects(string code) =>
            Read(Db.Table(null, "SELECT * FROM dbPROCEDIMIENTOS WHERE CODIGO = @p0", code));

        private static CLS_ProceduresDbInfo Read(DataTable table) => table.Rows.Cast<DataRow>().Select(r => new CLS_ProceduresDbInfo
        {
            Id = Db.Int(r["ID"]), Code = Db.Str(r["CODIGO"]), Name = Db.Str(r["NOMBRE"]), Description = Db.Str(r["DESCRIPCION"]), StoredProcedure = Db.Str(r["PROCEDIMIENTO"])
        }).FirstOrDefault();

        public int Save(CLS_ProceduresDbInfo procedure)
        {
            if (procedure.Id <= 0)
            {
                procedure.Id = Db.NextId(null, "dbPROCEDIMIENTOS", "ID");
                Db.Exec(null, "INSERT INTO dbPROCEDIMIENTOS (ID) VALUES (@p0)", procedure.Id);
            }
            Db.Exec(null, "UPDATE dbPROCEDIMIENTOS SET CODIGO = @p0, NOMBRE = @p1, DESCRIPCION = @p2, PROCEDIMIENTO = @p3 WHERE ID = @p4",
                procedure.Code, procedure.Name, procedure.Description, procedure.StoredProcedure, procedure.Id);
            return procedure.Id;
        }

        /// <summary>Installs the kept procedure in the database (ALTER when it exists already).</summary>
        public bool UpdateBaseStoredProcedure(CLS_ProceduresDbInfo procedure)
        {
            if (procedure == null || string.IsNullOrEmpty(procedure.StoredProcedure)) return false;
            string sql = procedure.StoredProcedure;
            if (Db.Int(Db.Scalar(null, "SELECT COUNT(*) FROM sysobjects WHERE name = @p0", procedure.Name)) > 0)
                sql = System.Text.RegularExpressions.Regex.Replace(sql, @"\bCREATE\s+PROC(EDURE)?\b", "ALTER PROCEDURE", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            SqlHelper.ExecuteNonQuery(sql, PROCNASA.GLOBAL.CONFIG.SystemConnectionString);
            return true;
        }
    }

    public class CLS_ProgramParametersBAL
    {
        public CLS_ProgramParametersInfo GetEntityObjects(string name, int procedureId) =>
            Db.Table(null, "SELECT ID, PROC_ID, NOMBRE FROM dbPROC_PARAMETROS WHERE NOMBRE = @p0 AND PROC_ID = @p1", name, procedureId).Rows.Cast<DataRow>()
                .Select(r => new CLS_ProgramParametersInfo { Id = Db.Int(r["ID"]), ProcedureId = Db.Int(r["PROC_ID"]), Name = Db.Str(r["NOMBRE"]) }).FirstOrDefault();

        public int Save(CLS_ProgramParametersInfo parameter)
        {
            if (parameter.Id <= 0)
            {
                parameter.Id = Db.NextId(null, "dbPROC_PARAMETROS", "ID");
                Db.Exec(null, "INSERT INTO dbPROC_PARAMETROS (ID) VALUES (@p0)", parameter.Id);
            }
            Db.Exec(null, "UPDATE dbPROC_PARAMETROS SET PROC_ID = @p0, NOMBRE = @p1 WHERE ID = @p2", parameter.ProcedureId, parameter.Name, parameter.Id);
            return parameter.Id;
        }
    }

    public class CLS_DashboardBAL
    {
        public int GetId(string name) => Db.Int(Db.Scalar(null, "SELECT ID FROM dbDASHBOARDS WHERE NOMBRE = @p0", name));

        public CLS_DashboardInfo GetEntityObject(int id) =>
            Db.Table(null, "SELECT * FROM dbDASHBOARDS WHERE ID = @p0", id).Rows.Cast<DataRow>().Select(r => new CLS_DashboardInfo
            {
                Id = Db.Int(r["ID"]), Name = Db.Str(r["NOMBRE"]), Description = Db.Str(r["DESCRIPCION"]), XMLName = Db.Str(r["XML_NOMBRE"]),
                XMLContent = Db.Str(r["XML_CONTENIDO"]), DashboardType = (CLS_DashboardInfo.eDashboardType)Db.Int(r["TIPO"]), UpdateByChk = Db.Bool(r["UPDATE_BY_CHK"])
            }).FirstOrDefault();

        /// <summary>Writes the dashboard (a new one when its Id is 0); returns its Id.</summary>
        public int Save(CLS_DashboardInfo dashboard, List<CLS_DashboardQuestionInfo> questions)
        {
            if (dashboard.Id <= 0)
            {
                dashboard.Id = Db.NextId(null, "dbDASHBOARDS", "ID");
                Db.Exec(null, "INSERT INTO dbDASHBOARDS (ID) VALUES (@p0)", dashboard.Id);
            }
            Db.Exec(null, "UPDATE dbDASHBOARDS SET NOMBRE = @p0, DESCRIPCION = @p1, XML_NOMBRE = @p2, XML_CONTENIDO = @p3, TIPO = @p4, UPDATE_BY_CHK = @p5 WHERE ID = @p6",
                dashboard.Name, dashboard.Description, dashboard.XMLName, dashboard.XMLContent, (int)dashboard.DashboardType, dashboard.UpdateByChk, dashboard.Id);
            return dashboard.Id;
        }
    }

    public class CLS_Button
    {
        /// <summary>The buttons that match every non-empty field of the filter.</summary>
        public List<CLS_ButtonInfo> FindBy(CLS_ButtonInfo filter) =>
            Db.Table(null, "SELECT * FROM dbBOTONES WHERE (@p0 = 0 OR ID_CONFIGURACION = @p0) AND (@p1 IS NULL OR PROMPT = @p1) AND (@p2 IS NULL OR PROGRAMA = @p2) AND (@p3 IS NULL OR SECCION = @p3)",
                filter.IdConfiguracion, filter.Prompt, filter.ProgramName, filter.ProgramSectionName).Rows.Cast<DataRow>().Select(r => new CLS_ButtonInfo
            {
                Id = Db.Int(r["ID"]), ProgramName = Db.Str(r["PROGRAMA"]), ProgramSectionName = Db.Str(r["SECCION"]), Prompt = Db.Str(r["PROMPT"]), IconPath = Db.Str(r["ICONO"]),
                ExeParameters = Db.Str(r["PARAMETROS"]), IdConfiguracion = Db.Int(r["ID_CONFIGURACION"]),
                ConsoftOptionType = (CLS_OptionTypeInfo.eConsoftElement)Db.Int(r["TIPO"]), Enabled = Db.Bool(r["HABILITADO"])
            }).ToList();

        public int Save(CLS_ButtonInfo button)
        {
            if (button.Id <= 0)
            {
                button.Id = Db.NextId(null, "dbBOTONES", "ID");
                Db.Exec(null, "INSERT INTO dbBOTONES (ID) VALUES (@p0)", button.Id);
            }
            Db.Exec(null, "UPDATE dbBOTONES SET PROGRAMA = @p0, SECCION = @p1, PROMPT = @p2, ICONO = @p3, PARAMETROS = @p4, ID_CONFIGURACION = @p5, TIPO = @p6, HABILITADO = @p7 WHERE ID = @p8",
                button.ProgramName, button.ProgramSectionName, button.Prompt, button.IconPath, button.ExeParameters, button.IdConfiguracion, (int)button.ConsoftOptionType, button.Enabled, button.Id);
            return button.Id;
        }

        /// <summary>Keeps the icon file's image with the button, marked with the user's initials.</summary>
        public void UploadIconImageFile(int id, string path, string initials)
        {
            Db.Exec(null, "UPDATE dbBOTONES SET ICONO_DATOS = @p0, ICONO_USUARIO = @p1 WHERE ID = @p2", File.ReadAllBytes(path), initials, id);
        }
    }
}
