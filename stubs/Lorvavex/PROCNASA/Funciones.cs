// Stand-in for the maker's framework: small helpers, and the encryption class, which holds no key and decodes nothing.
using System;

namespace LORVAVEX.PROCNASA
{
    public static class Funciones
    {
        public static bool IsBase64String(string value)
        {
            if (string.IsNullOrWhiteSpace(value) || value.Length % 4 != 0) return false;
            try
            {
                Convert.FromBase64String(value);
                return true;
            }
            catch (FormatException)
            {
                return false;
            }
        }
    }
}

namespace LORVAVEX.PROCNASA.BusinessLayer
{
    /// <summary>Without the maker's key nothing is encrypted or decrypted: the input comes back unchanged.</summary>
    public static class CLS_Encryption
    {
        public static string AES256_Decrypt(string value) => value;

        public static string Encrypt(string value) => value;
    }
}

namespace NetLib
{
    /// <summary>SQL run inside one transaction on the SQL stand-in.</summary>
    public class CLS_SqlCommandWithTransaction : IDisposable
    {
        private readonly Mono.Data.Sqlite.SqliteConnection connection;
        private readonly System.Data.IDbTransaction transaction;

        public CLS_SqlCommandWithTransaction(string connectionString)
        {
            connection = LORVAVEX.PROCNASA.DataAccess.SqlHelper.OpenConnection(connectionString);
            transaction = connection.BeginTransaction();
        }

        public int ExecuteNonQuery(string sql) => LORVAVEX.PROCNASA.DataAccess.SqlHelper.CreateCommand(connection, sql).ExecuteNonQuery();

        public void Commit() => transaction.Commit();

        /// <summary>Rolls back what was not committed.</summary>
        public void Dispose()
        {
            transaction.Dispose();
            connection.Dispose();
        }
    }
}
