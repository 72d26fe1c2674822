// Stand-in for the maker's AuditaNET.Core library: the SAT variants of Guardata.Core's master and voucher classes,
// the SAT log (table BitacoraSAT), AuditaNET's general settings (table ConfiguracionGeneralSAT), the QR codes the printed
// CFDI show (table QRCodes), the taxes per product (table ImpuestosProducto) and the Espirit database checks.
using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using LORVAVEX.PROCNASA.BackgroundTask;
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
        public string IDProyEspirit { get; set; }
        public bool ImportarEspirit { get; set; }
        public bool MostrarImpuestos { get; set; }
        public bool MostrarImpuestosDet { get; set; }
        public bool MostrarImpuestosSum { get; set; }
        public int TipoMigracion { get; set; }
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
    public class CLS_GruposComprobantesSAT_BAL : CLS_GruposComprobantesBAL { }
    public class CLS_GruposNombresSAT_BAL : CLS_GruposNombresBAL { }
    public class CLS_AgrupacionesSAT_BAL : CLS_AgrupacionesBAL { }
    public class CLS_ReciboSAT_BAL : CLS_ReciboBAL { }

    /// <summary>The text of the QR code a printed CFDI shows (the SAT's verification address), kept per book and document while it prints.</summary>
    public class CLS_QRCodeBAL
    {
        public string ConnectionString { get; set; } = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString;

        public void BuildAndInsertQRCode(int bookId, int id, double total, double tipoCambio, string version, string sello, string rfcEmisor, string rfcReceptor, string uuid, int tipo)
        {
            string texto = string.Format(CultureInfo.InvariantCulture, "https://verificacfdi.facturaelectronica.sat.gob.mx/default.aspx?id={0}&re={1}&rr={2}&tt={3:0.000000}&fe={4}",
                uuid, rfcEmisor, rfcReceptor, total, sello == null || sello.Length < 8 ? sello : sello.Substring(sello.Length - 8));
            DeleteQRCode(bookId, id);
            SqlHelper.ExecuteNonQuery("INSERT INTO QRCodes (BOOK_ID, ID, TIPO, TEXTO) VALUES (@BOOK, @ID, @TIPO, @TEXTO)", ConnectionString,
                new SqlParameter("@BOOK", bookId), new SqlParameter("@ID", id), new SqlParameter("@TIPO", tipo), new SqlParameter("@TEXTO", texto));
        }

        public void DeleteQRCode(int bookId, int id) =>
            SqlHelper.ExecuteNonQuery("DELETE FROM QRCodes WHERE BOOK_ID = @BOOK AND ID = @ID", ConnectionString, new SqlParameter("@BOOK", bookId), new SqlParameter("@ID", id));
    }

    /// <summary>The transferred and withheld taxes of each product (concept) of the CFDI.</summary>
    public class CLS_ImpuestoProductoBAL
    {
        public string ConnectionString { get; set; } = PROCNASA.GLOBAL.CONFIG?.SystemConnectionString;

        /// <summary>UUID and XML of the stored CFDI of a list written like 'uuid1','uuid2'.</summary>
        public DataTable GetXmlsByUuid(string uuids)
        {
            var parameters = uuids.Split(',').Select((u, i) => new SqlParameter($"@U{i}", u.Trim().Trim('\''))).ToArray();
            return SqlHelper.ExecuteDatatable($"SELECT UUID, XML FROM gMaestra WHERE UUID IN ({string.Join(", ", parameters.Select(p => p.ParameterName))})", ConnectionString, parameters);
        }

        /// <summary>Replaces the taxes per product of those CFDI with the ones their XML holds, reporting each CFDI done.</summary>
        public void ImpuestoProductosBradevik(int total, DataTable xmls, CLS_BackgroundCallBack callback)
        {
            int done = 0;
            foreach (DataRow row in xmls.Rows)
            {
                string uuid = Convert.ToString(row["UUID"]);
                SqlHelper.ExecuteNonQuery("DELETE FROM ImpuestosProducto WHERE UUID = @UUID", ConnectionString, new SqlParameter("@UUID", uuid));
                foreach (XElement concepto in XDocument.Parse(Convert.ToString(row["XML"])).Descendants().Where(e => e.Name.LocalName == "Concepto"))
                    foreach (XElement impuesto in concepto.Descendants().Where(e => e.Name.LocalName == "Traslado" || e.Name.LocalName == "Retencion"))
                        SqlHelper.ExecuteNonQuery("INSERT INTO ImpuestosProducto (UUID, CLAVE_PROD_SERV, DESCRIPCION, TIPO, IMPUESTO, BASE, TASA, IMPORTE) " +
                            "VALUES (@UUID, @CLAVE, @DESCRIPCION, @TIPO, @IMPUESTO, @BASE, @TASA, @IMPORTE)", ConnectionString,
                            new SqlParameter("@UUID", uuid), new SqlParameter("@CLAVE", (object)(string)concepto.Attribute("ClaveProdServ") ?? DBNull.Value),
                            new SqlParameter("@DESCRIPCION", (object)(string)concepto.Attribute("Descripcion") ?? DBNull.Value), new SqlParameter("@TIPO", impuesto.Name.LocalName),
                            new SqlParameter("@IMPUESTO", (string)impuesto.Attribute("Impuesto")), new SqlParameter("@BASE", Amount(impuesto, "Base")),
                            new SqlParameter("@TASA", Amount(impuesto, "TasaOCuota")), new SqlParameter("@IMPORTE", Amount(impuesto, "Importe")));
                callback?.FireEvent(new CLS_BackgroundResponseInfo { StepCustom = "PROGRESS", MssgDet = $"{++done} de {total}" });
            }
        }

        private static decimal Amount(XElement element, string attribute) =>
            decimal.TryParse((string)element.Attribute(attribute), NumberStyles.Number, CultureInfo.InvariantCulture, out decimal value) ? value : 0;
    }

    /// <summary>The checks before the initial load into an Espirit database.</summary>
    public class CLS_ExportarEspirit_BAL
    {
        public bool VerificaConexionEspirit(string connectionString) => SqlHelper.VerifyDatabaseConnection(connectionString);

        /// <summary>Whether the database holds no table yet.</summary>
        public bool CompruebaBaseVaciaEspirit(string connectionString) =>
            Convert.ToInt32(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table'", connectionString)) == 0;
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
        public CLS_GeneralConfig_Info GetGeneralConfigInfo()
        {
            DataRow row = SqlHelper.ExecuteDatatable("SELECT * FROM ConfiguracionGeneralSAT", PROCNASA.GLOBAL.CONFIG.SystemConnectionString).Rows.Cast<DataRow>().FirstOrDefault();
            if (row == null) return new CLS_GeneralConfig_Info { FormatOutputName = "" };
            bool yes(string column) => row[column] != DBNull.Value && Convert.ToBoolean(row[column]);
            return new CLS_GeneralConfig_Info
            {
                FormatOutputName = Convert.ToString(row["FORMATO_SALIDA"]), IDProyEspirit = row["ID_PROY_ESPIRIT"] as string, ImportarEspirit = yes("IMPORTAR_ESPIRIT"),
                MostrarImpuestos = yes("MOSTRAR_IMPUESTOS"), MostrarImpuestosDet = yes("MOSTRAR_IMPUESTOS_DET"), MostrarImpuestosSum = yes("MOSTRAR_IMPUESTOS_SUM"),
                TipoMigracion = row["TIPO_MIGRACION"] == DBNull.Value ? 0 : Convert.ToInt32(row["TIPO_MIGRACION"])
            };
        }
    }
}

namespace LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataAccess.SqlServer
{
    /// <summary>The library's data access namespace, imported by the screens.</summary>
    internal static class NamespaceMarker { }
}
