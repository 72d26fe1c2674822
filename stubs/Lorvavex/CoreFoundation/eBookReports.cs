// Stand-in for the maker's framework: eBook helps (lookups), template filters and reports, on the SQL stand-in.
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
{
    /// <summary>A help: a lookup over a book's header table, optionally narrowed by a template filter.</summary>
    public class CLS_TabEstInfo
    {
        public int Id { get; set; }
        public string Code { get; set; }
        public string Description { get; set; }
        public string TableName { get; set; }
        public string Header1 { get; set; }
        public string Field1 { get; set; }
        public string Header2 { get; set; }
        public string Field2 { get; set; }
        public int FilterId { get; set; }
    }

    public class CLS_TemplateFilters_Detail
    {
        public string VariableName { get; set; }
        public string FieldName { get; set; }
        public string FieldDescription { get; set; }
        public string FieldBookType { get; set; }
        public string DefValue { get; set; }
        public string SectionType { get; set; }
        /// <summary>How the condition joins the next one: Y (and) or O (or).</summary>
        public string Concatena { get; set; }
        public string Operator { get; set; }
    }

    /// <summary>A named filter over a template's fields, kept with its conditions.</summary>
    public class CLS_TemplateFilters
    {
        public int FilterId { get; set; }
        public int TemplateId { get; set; }
        public string FilterDescription { get; set; }
        public string FilterSelection { get; set; }
        public List<CLS_TemplateFilters_Detail> FilterCollection { get; set; } = new List<CLS_TemplateFilters_Detail>();

        /// <summary>The filters with that description in that template.</summary>
        public static List<CLS_TemplateFilters> FindBy(CLS_TemplateFilters filter)
        {
            var table = Db.Table(null, "SELECT FILTER_ID, CVE_DOC, DESCRIPCION, SELECCION FROM dbFILTROS WHERE DESCRIPCION = @p0 AND CVE_DOC = @p1",
                filter.FilterDescription, filter.TemplateId);
            return table.Rows.Cast<DataRow>().Select(r => new CLS_TemplateFilters
            {
                FilterId = Db.Int(r["FILTER_ID"]), TemplateId = Db.Int(r["CVE_DOC"]), FilterDescription = Db.Str(r["DESCRIPCION"]), FilterSelection = Db.Str(r["SELECCION"]),
                FilterCollection = Db.Table(null, "SELECT * FROM dbFILTROS_DET WHERE FILTER_ID = @p0", Db.Int(r["FILTER_ID"])).Rows.Cast<DataRow>().Select(d => new CLS_TemplateFilters_Detail
                {
                    VariableName = Db.Str(d["VARIABLE"]), FieldName = Db.Str(d["CAMPO"]), FieldDescription = Db.Str(d["DESCRIPCION"]), FieldBookType = Db.Str(d["TIPO"]),
                    DefValue = Db.Str(d["VALOR"]), SectionType = Db.Str(d["SECCION"]), Concatena = Db.Str(d["CONCATENA"]), Operator = Db.Str(d["OPERADOR"])
                }).ToList()
            }).ToList();
        }

        /// <summary>The WHERE text of the conditions, as "(FIELD op @var) AND (...)", or with the default values in place of the variables.</summary>
        public static string GenerateFilterString(List<CLS_TemplateFilters_Detail> details, bool useVariables)
        {
            var text = new System.Text.StringBuilder();
            for (int i = 0; i < details.Count; i++)
            {
                var d = details[i];
                string value = useVariables ? d.VariableName : d.FieldBookType == "NUMERO" ? d.DefValue : "'" + (d.DefValue ?? "").Replace("'", "''") + "'";
                if (i > 0) text.Append(details[i - 1].Concatena == "O" ? " OR " : " AND ");
                text.Append($"({d.FieldName} {d.Operator} {value})");
            }
            return text.ToString();
        }

        /// <summary>Writes the filter and replaces its conditions; returns its Id.</summary>
        public int Save()
        {
            if (FilterId > 0)
                Db.Exec(null, "UPDATE dbFILTROS SET CVE_DOC = @p0, DESCRIPCION = @p1, SELECCION = @p2 WHERE FILTER_ID = @p3", TemplateId, FilterDescription, FilterSelection, FilterId);
            else
            {
                FilterId = Db.NextId(null, "dbFILTROS", "FILTER_ID");
                Db.Exec(null, "INSERT INTO dbFILTROS (FILTER_ID, CVE_DOC, DESCRIPCION, SELECCION) VALUES (@p0, @p1, @p2, @p3)", FilterId, TemplateId, FilterDescription, FilterSelection);
            }
            Db.Exec(null, "DELETE FROM dbFILTROS_DET WHERE FILTER_ID = @p0", FilterId);
            foreach (var d in FilterCollection)
                Db.Exec(null, "INSERT INTO dbFILTROS_DET (FILTER_ID, VARIABLE, CAMPO, DESCRIPCION, TIPO, VALOR, SECCION, CONCATENA, OPERADOR) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                    FilterId, d.VariableName, d.FieldName, d.FieldDescription, d.FieldBookType, d.DefValue, d.SectionType, d.Concatena, d.Operator);
            return FilterId;
        }
    }

    public class CLS_ReportQuestionInfo
    {
        public string FilterName { get; set; }
        public string FilterPrompt { get; set; }
        public string FieldType { get; set; }
        public string CompareOperator { get; set; }
        public string DefaultValue { get; set; }
        public bool Obligatorio { get; set; }
        public int HelpId { get; set; }
    }

    public class CLS_ReportInfo
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        /// <summary>The report's SQL.</summary>
        public string Query { get; set; }
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
{
    public class CLS_HELP
    {
        /// <summary>The Id of the help with that description, 0 when there is none.</summary>
        public int GetHelpId(string description) => Db.Int(Db.Scalar(null, "SELECT ID FROM TAB_EST WHERE DESCRIPCION = @p0", description));

        /// <summary>Writes the help (a new one when its Id is 0); returns its Id.</summary>
        public int Save(CLS_TabEstInfo help)
        {
            if (help.Id <= 0)
            {
                help.Id = Db.NextId(null, "TAB_EST", "ID");
                Db.Exec(null, "INSERT INTO TAB_EST (ID) VALUES (@p0)", help.Id);
            }
            Db.Exec(null, "UPDATE TAB_EST SET CODIGO = @p0, DESCRIPCION = @p1, TABLA = @p2, HEADER1 = @p3, FIELD1 = @p4, HEADER2 = @p5, FIELD2 = @p6, FILTER_ID = @p7 WHERE ID = @p8",
                help.Code, help.Description, help.TableName, help.Header1, help.Field1, help.Header2, help.Field2, help.FilterId, help.Id);
            return help.Id;
        }
    }

    /// <summary>The project's reports, kept with their SQL and questions.</summary>
    public class CLS_ReportBAL
    {
        public string ConnectionString { get; set; }

        public CLS_ReportInfo GetReport(string name)
        {
            var table = Db.Table(ConnectionString, "SELECT ID, NOMBRE, DESCRIPCION, CONSULTA FROM dbREPORTES WHERE NOMBRE = @p0", name);
            if (table.Rows.Count == 0) return null;
            DataRow r = table.Rows[0];
            return new CLS_ReportInfo { Id = Db.Int(r["ID"]), Name = Db.Str(r["NOMBRE"]), Description = Db.Str(r["DESCRIPCION"]), Query = Db.Str(r["CONSULTA"]) };
        }

        /// <summary>Writes the report's file (its RPT, or its SQL when it has none) into the folder and returns the file's path.</summary>
        public string GetRPTFilePath(string folder, int reportId)
        {
            DataRow r = Db.Table(ConnectionString, "SELECT NOMBRE, CONSULTA, RPT FROM dbREPORTES WHERE ID = @p0", reportId).Rows[0];
            Directory.CreateDirectory(folder);
            string file = Path.Combine(folder, Db.Str(r["NOMBRE"]) + ".rpt");
            File.WriteAllText(file, Db.Str(r["RPT"]) ?? Db.Str(r["CONSULTA"]) ?? "");
            return file;
        }

        /// <summary>Writes the report (a new one when its Id is 0) and replaces its questions; returns its Id.</summary>
        public int Save(CLS_ReportInfo report, List<CLS_ReportQuestionInfo> questions)
        {
            if (report.Id <= 0)
            {
                report.Id = Db.NextId(ConnectionString, "dbREPORTES", "ID");
                Db.Exec(ConnectionString, "INSERT INTO dbREPORTES (ID) VALUES (@p0)", report.Id);
            }
            Db.Exec(ConnectionString, "UPDATE dbREPORTES SET NOMBRE = @p0, DESCRIPCION = @p1, CONSULTA = @p2 WHERE ID = @p3", report.Name, report.Description, report.Query, report.Id);
            Db.Exec(ConnectionString, "DELETE FROM dbREPORTES_PREG WHERE REPORTE_ID = @p0", report.Id);
            int order = 1;
            foreach (var q in questions ?? new List<CLS_ReportQuestionInfo>())
                Db.Exec(ConnectionString, "INSERT INTO dbREPORTES_PREG (REPORTE_ID, ORDEN, FILTRO, PROMPT, TIPO, OPERADOR, VALOR_DEFAULT, OBLIGATORIO, AYUDA_ID) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                    report.Id, order++, q.FilterName, q.FilterPrompt, q.FieldType, q.CompareOperator, q.DefaultValue, q.Obligatorio, q.HelpId);
            return report.Id;
        }
    }
}
