// Stand-in for the maker's framework: the project's company (default book), table dbCOMPANIA.
using System.Data;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
{
    public class CLS_CompaniaInfo
    {
        public string Rfc { get; set; }
        public string RazonSocial { get; set; }
    }
}

namespace LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
{
    public class CLS_CompaniaBAL
    {
        public string ConnectionString { get; set; }

        /// <summary>The company of the project, or Nothing when none is recorded.</summary>
        public CLS_CompaniaInfo GetCompaniaInfo()
        {
            DataTable table = Db.Table(ConnectionString, "SELECT RFC, RAZON_SOCIAL FROM dbCOMPANIA");
            if (table.Rows.Count == 0) return null;
            return new CLS_CompaniaInfo { Rfc = Db.Str(table.Rows[0]["RFC"]), RazonSocial = Db.Str(table.Rows[0]["RAZON_SOCIAL"]) };
        }
    }
}
