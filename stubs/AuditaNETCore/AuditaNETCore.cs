// Stand-in for the maker's AuditaNET.Core library: the SAT variants of Guardata.Core's master and voucher classes,
// the SAT log (table BitacoraSAT) and AuditaNET's general settings (table ConfiguracionGeneralSAT).
using System;
using System.Data;
using System.Data.SqlClient;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
{
    public class CLS_gMaestraSATFieldNames : CLS_gMaestraInfo.FieldNames { }

    public class CLS_GeneralConfig_Info
    {
        /// <summary>The output file name format of exported CFDI (see CLS_gMaestraBAL.GetMaestraOutputFileName).</summary>
        public string FormatOutputName { get; set; }
    }
}

namespace LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
{
    public class CLS_gMaestraSAT_BAL : CLS_gMaestraBAL
    {
        public CLS_gMaestraInfo GetEntityObjectByUUID(string uuid, string connectionString)
        {
            ConnectionString = connectionString;
            return gMaestraDAL.GetEntityObjectByUUID(uuid);
        }

        public CLS_gMaestraInfo GetEntityObjectsByUUID(string uuid, CLS_gMaestraSATFieldNames fields) => gMaestraDAL.GetEntityObjectByUUID(uuid);

        public CLS_gMaestraInfo GetEntityObjects(int id) => gMaestraDAL.GetEntityObject(id);

        public string GetXML(int id) => gMaestraDAL.GetEntityObject(id)?.XML;

        /// <summary>
        /// The CFDI registered on that day, of the origin, type, issuer and receiver given (a blank one does not filter), with their Num_Doc.
        /// Month and year name the period the day belongs to.
        /// </summary>
        public DataTable GetEntityObjectsbyExport_XML_PDF_DaybyDay_FHA_ALTA(string mes, int anio, bool soloValidos, CLS_gMaestraSATFieldNames fields, string origen,
            DateTime fecha, string tipoComprobante, string rfcEmisor, string rfcReceptor, string connectionString)
        {
            ConnectionString = connectionString;
            string condition = $"{fields.FechaAlta} >= @DIA AND {fields.FechaAlta} < @SIGUIENTE" +
                (string.IsNullOrWhiteSpace(origen) ? "" : $" AND LOWER({fields.Origen}) = LOWER(@ORIGEN)") +
                (string.IsNullOrWhiteSpace(tipoComprobante) ? "" : $" AND LOWER({fields.TipoComprobante}) = LOWER(@TIPO)") +
                (string.IsNullOrWhiteSpace(rfcEmisor) ? "" : $" AND {fields.RFCEmisor} = @EMISOR") +
                (string.IsNullOrWhiteSpace(rfcReceptor) ? "" : $" AND {fields.RFCReceptor} = @RECEPTOR");
            DataTable rows = gMaestraDAL.GetSimpleDatatable(condition, new SqlParameter("@DIA", fecha.Date), new SqlParameter("@SIGUIENTE", fecha.Date.AddDays(1)),
                new SqlParameter("@ORIGEN", origen ?? ""), new SqlParameter("@TIPO", tipoComprobante ?? ""), new SqlParameter("@EMISOR", rfcEmisor ?? ""),
                new SqlParameter("@RECEPTOR", rfcReceptor ?? ""));
            rows.Columns[fields.Id].ColumnName = "Num_Doc";
            return rows;
        }
    }

    public class CLS_gComproanteSAT_BAL : CLS_gComprobanteBAL { }

    public class CLS_QRCodeBAL
    {
        public string ConnectionString { get; set; }
    }

    /// <summary>The SAT log of the suite (downloads, imports...).</summary>
    public static class CLS_Bitacora_BAL
    {
        public static void pushBitacoraSAT(string evento, string archivo, string detalle, int cantidad, string estado, string origen, string observaciones)
        {
            string connection = PROCNASA.GLOBAL.CONFIG.SystemConnectionString;
            int id = Convert.ToInt32(SqlHelper.ExecuteScalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM BitacoraSAT", connection));
            SqlHelper.ExecuteNonQuery("INSERT INTO BitacoraSAT (ID, FECHA, EVENTO, ARCHIVO, DETALLE, CANTIDAD, ESTADO, ORIGEN, OBSERVACIONES, USUARIO) " +
                "VALUES (@ID, @FECHA, @EVENTO, @ARCHIVO, @DETALLE, @CANTIDAD, @ESTADO, @ORIGEN, @OBSERVACIONES, @USUARIO)", connection,
                new SqlParameter("@ID", id), new SqlParameter("@FECHA", DateTime.Now), new SqlParameter("@EVENTO", evento), new SqlParameter("@ARCHIVO", archivo),
                new SqlParameter("@DETALLE", detalle), new SqlParameter("@CANTIDAD", cantidad), new SqlParameter("@ESTADO", estado), new SqlParameter("@ORIGEN", (object)origen ?? DBNull.Value),
                new SqlParameter("@OBSERVACIONES", observaciones), new SqlParameter("@USUARIO", (object)PROCNASA.GLOBAL.gUsuario?.Login ?? DBNull.Value));
        }
    }

    public class CLS_GeneralConfig_BAL
    {
        public CLS_GeneralConfig_Info GetGeneralConfigInfo() => new CLS_GeneralConfig_Info
        {
            FormatOutputName = Convert.ToString(SqlHelper.ExecuteScalar("SELECT FORMATO_SALIDA FROM ConfiguracionGeneralSAT", PROCNASA.GLOBAL.CONFIG.SystemConnectionString)) ?? ""
        };
    }
}
