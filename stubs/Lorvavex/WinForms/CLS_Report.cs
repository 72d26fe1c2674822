// Stand-in for the maker's framework: loading a report file into a (stand-in) Crystal report.
using CrystalDecisions.CrystalReports.Engine;

namespace LORVAVEX.MINETRA.WinForms.eBook
{
    public static class CLS_Report
    {
        public static ReportDocument LoadRPT(string fileName, object parameters)
        {
            var report = new ReportDocument();
            report.Load(fileName);
            return report;
        }

        /// <summary>The report reads the given database; this stand-in renders no data, so the connection is not needed.</summary>
        public static ReportDocument LoadRPT(string fileName, object parameters, string connectionString) => LoadRPT(fileName, parameters);
    }
}
