// Stand-in for the maker's framework: the SQL Server data access, over SQLite files (Mono.Data.Sqlite).
// A connection string's server names a folder and its database a file <folder>/<database>.db.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;

namespace LORVAVEX.PROCNASA.DataAccess
{
    public static class SqlHelper
    {
        /// <summary>The open structure check, whose transaction the framework's classes write through.</summary>
        public static CLS_CHKConnections CHKConnections { get; set; }

        /// <summary>Folder beside the program whose .sql files, in name order, fill a database file the first time it is opened.</summary>
        public const string SeedFolder = "Seed";

        public static string BuildSQLConnectionString(string server, string user, string password, string database)
        {
            return string.Format("server={0};uid={1};pwd={2};database={3}", server, user, password, database);
        }

        /// <summary>The database file a connection string names: server is the folder (relative ones start at the program's folder), database the file name.</summary>
        private static string GetDatabaseFile(string connectionString)
        {
            // Only the server (or data source) and database (or initial catalog) keys are read, so
            // user, password and integrated-security settings are ignored and never checked,
            // unlike SQL Server, which refuses a login with wrong credentials.
            var parts = (connectionString ?? "").Split(';').Select(p => p.Split(new[] { '=' }, 2)).Where(p => p.Length == 2)
                .ToDictionary(p => p[0].Trim().ToLowerInvariant(), p => p[1].Trim());
            string server, database;
            if (!parts.TryGetValue("server", out server) && !parts.TryGetValue("data source", out server))
                throw new ArgumentException("La cadena de conexión no indica el servidor.");
            if (!parts.TryGetValue("database", out database) && !parts.TryGetValue("initial catalog", out database))
                throw new ArgumentException("La cadena de conexión no indica la base de datos.");
            string folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, server.Replace('\\', Path.DirectorySeparatorChar));
            return Path.GetFullPath(Path.Combine(folder, database + ".db"));
        }

        /// <summary>Opens the database file, creating and seeding it when it does not exist yet.</summary>
        public static SqliteConnection OpenConnection(string connectionString)
        {
            string file = GetDatabaseFile(connectionString);
            bool isNew = !File.Exists(file);
            if (isNew) Directory.CreateDirectory(Path.GetDirectoryName(file));
            var connection = new SqliteConnection("Data Source=" + file + ";Version=3");
            connection.Open();
            if (isNew)
            {
                string seeds = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, SeedFolder);
                if (Directory.Exists(seeds))
                    foreach (string script in Directory.GetFiles(seeds, "*.sql").OrderBy(f => f, StringComparer.Ordinal))
                        using (var command = new SqliteCommand(File.ReadAllText(script), connection)) command.ExecuteNonQuery();
            }
            return connection;
        }

        public static SqliteCommand CreateCommand(SqliteConnection connection, string sql, IDictionary<string, object> parameters = null)
        {
            var command = new SqliteCommand(SqlTranslator.Translate(sql), connection);
            if (parameters != null)
                foreach (var p in parameters) command.Parameters.AddWithValue(p.Key, p.Value ?? DBNull.Value);
            return command;
        }

        private static Dictionary<string, object> Values(System.Data.SqlClient.SqlParameter[] parameters) =>
            parameters.ToDictionary(p => p.ParameterName, p => p.Value);

        public static DataTable ExecuteDatatable(string sql, string connectionString) => ExecuteDatatable(sql, connectionString, new System.Data.SqlClient.SqlParameter[0]);

        public static int ExecuteNonQuery(string sql, string connectionString) => ExecuteNonQuery(sql, connectionString, new System.Data.SqlClient.SqlParameter[0]);

        public static object ExecuteScalar(string sql, string connectionString) => ExecuteScalar(sql, connectionString, new System.Data.SqlClient.SqlParameter[0]);

        public static DataTable ExecuteDatatable(string sql, string connectionString, params System.Data.SqlClient.SqlParameter[] parameters)
        {
            using (var connection = OpenConnection(connectionString))
            using (var adapter = new SqliteDataAdapter(CreateCommand(connection, sql, Values(parameters))))
            {
                var table = new DataTable();
                adapter.Fill(table);
                return table;
            }
        }

        public static int ExecuteNonQuery(string sql, string connectionString, params System.Data.SqlClient.SqlParameter[] parameters)
        {
            using (var connection = OpenConnection(connectionString))
            using (var command = CreateCommand(connection, sql, Values(parameters))) return command.ExecuteNonQuery();
        }

        public static object ExecuteScalar(string sql, string connectionString, params System.Data.SqlClient.SqlParameter[] parameters)
        {
            using (var connection = OpenConnection(connectionString))
            using (var command = CreateCommand(connection, sql, Values(parameters))) return command.ExecuteScalar();
        }

        /// <summary>True when the database the connection string names can be opened.</summary>
        public static bool VerifyDatabaseConnection(string connectionString)
        {
            try
            {
                // OpenConnection creates and seeds a missing database file, so in this stub any
                // connection string that names a server and a database gives true, unlike SQL
                // Server, where connecting to a database that does not exist fails.
                using (OpenConnection(connectionString)) return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
