// Stand-in for the maker's framework: turns the T-SQL shapes that the suite's SQL uses into SQLite with the same effect.
// Each rule names the line of the suite that needs it; it is no general T-SQL engine.
using System.Text.RegularExpressions;

namespace LORVAVEX.PROCNASA.DataAccess
{
    public static class SqlTranslator
    {
        public static string Translate(string sql)
        {
            // CLS_DefaultProceduresDAL.vb:27-32 (SP_BulkInsertToTables), CLS_ProceduresDbBAL.UpdateBaseStoredProcedure:
            // CREATE / ALTER PROCEDURE name ... keeps the procedure where sysobjects lists it
            var procedure = Regex.Match(sql, @"^(?:\s*--[^\n]*\n)*\s*(CREATE|ALTER)\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?", RegexOptions.IgnoreCase);
            if (procedure.Success)
            {
                string name = procedure.Groups[2].Value, text = sql.Trim().Replace("'", "''");
                return procedure.Groups[1].Value.ToUpperInvariant() == "CREATE"
                    ? $"INSERT INTO sys_procedures (name, definition) VALUES ('{name}', '{text}')"
                    : $"UPDATE sys_procedures SET definition = '{text}' WHERE name = '{name}'";
            }
            // CLS_DefaultProceduresDAL.vb:40-45: IF EXISTS (...) BEGIN SELECT a END ELSE BEGIN SELECT b END
            sql = Regex.Replace(sql, @"^\s*IF\s+EXISTS\s*(\(.*\))\s*BEGIN\s+SELECT\s+(\d+)\s+END\s+ELSE\s+BEGIN\s+SELECT\s+(\d+)\s+END\s*$",
                "SELECT CASE WHEN EXISTS $1 THEN $2 ELSE $3 END", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            // MOD_Funciones.vb:892-907 (AlterColumnVarchar): declare @length ... alter table t alter column c nvarchar(n).
            // SQLite keeps text of any length in any column, so widening a column leaves nothing to change.
            if (Regex.IsMatch(sql, @"^\s*declare\s+@length\s+int\s+select\s+@length\s*=\s*character_maximum_length\b.*\balter\s+table\s+\w+\s+alter\s+column\b", RegexOptions.IgnoreCase | RegexOptions.Singleline))
                return "SELECT 0";
            // MOD_Funciones.vb:934-935 (LockBookByUpdate): two UPDATE statements on separate lines, with no ';'
            sql = Regex.Replace(sql, @"(?<=[^;\s])\s*\r?\n\s*(?=UPDATE\s)", ";\n", RegexOptions.IgnoreCase);
            // CLS_ReportsBAL.vb:292,296: YEAR(GETDATE()), and YEAR(@date) in the reports that 003's resources hold
            sql = Regex.Replace(sql, @"\bGETDATE\(\)", "datetime('now', 'localtime')", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"\bYEAR\((@\w+|datetime\('now', 'localtime'\))\)", "CAST(strftime('%Y', $1) AS INTEGER)", RegexOptions.IgnoreCase);
            // CLS_EstadoDAL.vb:218, CLS_MunicipioDAL.vb:218, CLS_LocalidadDAL.vb:185, CLS_CodigoPostalDAL.vb:236: TRUNCATE TABLE t
            sql = Regex.Replace(sql, @"\bTRUNCATE\s+TABLE\s+", "DELETE FROM ", RegexOptions.IgnoreCase);
            // CLS_CodigoPostalDAL.vb:102: a bit column compared with the text 'True' / 'False'
            sql = Regex.Replace(sql, @"=\s*'True'", "= 1");
            sql = Regex.Replace(sql, @"=\s*'False'", "= 0");
            return sql;
        }
    }
}
