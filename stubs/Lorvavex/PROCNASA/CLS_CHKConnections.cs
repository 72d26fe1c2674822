// Stand-in for the maker's framework: the connection and transaction a structure check runs in (SQL stand-in).
using System.Data;
using Mono.Data.Sqlite;

namespace LORVAVEX.PROCNASA.DataAccess
{
    /// <summary>
    /// The system database's connection and transaction of a structure check. While SqlHelper.CHKConnections holds it open,
    /// the framework's classes write through it, so that CloseWithCommit or CloseWithRollBack settles all they wrote.
    /// Its public properties are the connection objects only (null until started).
    /// </summary>
    public class CLS_CHKConnections
    {
        public SqliteConnection SystemConnection { get; private set; }
        public IDbTransaction SystemTransaction { get; private set; }

        internal bool IsOpen => SystemTransaction != null;

        public void StartConnectionsAndTransactions()
        {
            SystemConnection = SqlHelper.OpenConnection(GLOBAL.CONFIG.SystemConnectionString);
            SystemTransaction = SystemConnection.BeginTransaction();
        }

        public void CloseWithCommit() => Close(true);
        public void CloseWithRollBack() => Close(false);

        private void Close(bool commit)
        {
            if (!IsOpen) return;
            if (commit) SystemTransaction.Commit(); else SystemTransaction.Rollback();
            SystemTransaction = null;
            SystemConnection.Dispose();
        }
    }
}
