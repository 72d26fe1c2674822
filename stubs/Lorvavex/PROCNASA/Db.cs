// Stand-in for the maker's framework: the parameterized queries its own classes run on the SQL stand-in.
using System;
using System.Data;
using System.Linq;

namespace LORVAVEX.PROCNASA.DataAccess
{
    /// <summary>Plain SQL with positional values @p0, @p1, ... on a connection string (the system one when none is given).</summary>
    internal static class Db
    {
        internal static string Conn(string connectionString) =>
            string.IsNullOrEmpty(connectionString) ? PROCNASA.GLOBAL.CONFIG.SystemConnectionString : connectionString;

        private static System.Data.SqlClient.SqlParameter[] Args(object[] args) =>
            args.Select((a, i) => new System.Data.SqlClient.SqlParameter("@p" + i, a ?? DBNull.Value)).ToArray();

        internal static DataTable Table(string connectionString, string sql, params object[] args) => SqlHelper.ExecuteDatatable(sql, Conn(connectionString), Args(args));

        internal static int Exec(string connectionString, string sql, params object[] args) => SqlHelper.ExecuteNonQuery(sql, Conn(connectionString), Args(args));

        internal static object Scalar(string connectionString, string sql, params object[] args)
        {
            object value = SqlHelper.ExecuteScalar(sql, Conn(connectionString), Args(args));
            return value == DBNull.Value ? null : value;
        }

        /// <summary>The next key of a table: one more than the largest.</summary>
        internal static int NextId(string connectionString, string table, string key) =>
            Convert.ToInt32(Scalar(connectionString, $"SELECT COALESCE(MAX({key}), 0) + 1 FROM {table}"));

        internal static int Int(object value) => value == null || value == DBNull.Value ? 0 : Convert.ToInt32(value);
        internal static string Str(object value) => value == null || value == DBNull.Value ? null : Convert.ToString(value);
        internal static bool Bool(object value) => value != null && value != DBNull.Value && Convert.ToBoolean(value);
    }
}
