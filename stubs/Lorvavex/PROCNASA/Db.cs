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

        /// <summary>The open structure check's connection, for the system database while one runs.</summary>
        private static CLS_CHKConnections Check(string connectionString) =>
            connectionString == null && SqlHelper.CHKConnections != null && SqlHelper.CHKConnections.IsOpen ? SqlHelper.CHKConnections : null;

        private static Mono.Data.Sqlite.SqliteCommand Command(CLS_CHKConnections check, string sql, object[] args)
        {
            var command = SqlHelper.CreateCommand(check.SystemConnection, sql, Args(args).ToDictionary(p => p.ParameterName, p => p.Value));
            command.Transaction = (Mono.Data.Sqlite.SqliteTransaction)check.SystemTransaction;
            return command;
        }

        internal static DataTable Table(string connectionString, string sql, params object[] args)
        {
            var check = Check(connectionString);
            if (check == null) return SqlHelper.ExecuteDatatable(sql, Conn(connectionString), Args(args));
            var table = new DataTable();
            new Mono.Data.Sqlite.SqliteDataAdapter(Command(check, sql, args)).Fill(table);
            return table;
        }

        internal static int Exec(string connectionString, string sql, params object[] args)
        {
            var check = Check(connectionString);
            return check == null ? SqlHelper.ExecuteNonQuery(sql, Conn(connectionString), Args(args)) : Command(check, sql, args).ExecuteNonQuery();
        }

        internal static object Scalar(string connectionString, string sql, params object[] args)
        {
            var check = Check(connectionString);
            object value = check == null ? SqlHelper.ExecuteScalar(sql, Conn(connectionString), Args(args)) : Command(check, sql, args).ExecuteScalar();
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
