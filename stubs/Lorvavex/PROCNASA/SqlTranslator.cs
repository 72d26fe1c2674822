// Stand-in for the maker's framework: turns the T-SQL shapes that the suite's SQL uses into SQLite with the same effect.
// Each rule names the line of the suite that needs it; it is no general T-SQL engine.
using System.Text.RegularExpressions;

namespace LORVAVEX.PROCNASA.DataAccess
{
    public static class SqlTranslator
    {
        public static string Translate(string sql)
        {
            // CLS_EstadoDAL.vb:218, CLS_MunicipioDAL.vb:218, CLS_LocalidadDAL.vb:185, CLS_CodigoPostalDAL.vb:236: TRUNCATE TABLE t
            sql = Regex.Replace(sql, @"\bTRUNCATE\s+TABLE\s+", "DELETE FROM ", RegexOptions.IgnoreCase);
            // CLS_CodigoPostalDAL.vb:102: a bit column compared with the text 'True' / 'False'
            sql = Regex.Replace(sql, @"=\s*'True'", "= 1");
            sql = Regex.Replace(sql, @"=\s*'False'", "= 0");
            return sql;
        }
    }
}
