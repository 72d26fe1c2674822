/*
 * Runs the web service's import of one sample invoice XML through its private steps, reached by
 * reflection, against a project whose server setting is a fresh temporary folder. Import copies a
 * sample from the Cfdi folder into UploadFiles, has the XML reader fill a row from it, then passes
 * the row, the log and the processed and error folders to ConfigureConnectionString, which stores
 * the document. The tests then read the system database's tables, and expect the file moved to the
 * processed folder with its year and month appended (Factura33.xml becomes Factura33_202403.xml).
 * Parallel runs are off because CONFIG and gUsuario are process-wide statics.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.DataAccess;
using Lorvavex.GuarDataWS;
using Lorvavex.GuarDataWS.Exceptions;
using Xunit;
using static LORVAVEX.PROCNASA.GLOBAL;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LorvavexGuarDataWS.Tests
{
    /// <summary>
    /// SetCFDI's import, started where the licence check would hand over: the project's configuration set as SetCFDI
    /// sets it (here a project in a fresh folder), the user LORVAVEX signed in, the uploaded file read into its row,
    /// then the service's own ConfigureConnectionString and what follows.
    /// </summary>
    public class ImportTests : IDisposable
    {
        /// <summary>
        /// Unique for each test instance; Dispose deletes it along with every imported file.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "guardataws-tests", Guid.NewGuid().ToString("N"));
        private readonly string processed;

        public ImportTests()
        {
            processed = Path.Combine(folder, "Procesados", "EDE010101AB1");
            Directory.CreateDirectory(Path.Combine(folder, "UploadFiles"));
            // The temporary folder is given as the server and Empresa as every database name;
            // CONFIG is built from this project.
            var project = new CLS_ProjectInfo { Id = 1, PasswordServer = folder, PasswordUser = "sa", PasswordPassword = "x", EbookDatabase = "Empresa", PasswordDatabase = "Empresa", EstuderDatabase = "Empresa" };
            CONFIG = new CLS_Project().GetConnectionStringsObject(project);
            gUsuario = CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX");
        }

        public void Dispose() => Directory.Delete(folder, true);

        private static string Db => CONFIG.SystemConnectionString;

        private static object Scalar(string sql) => SqlHelper.ExecuteScalar(sql, Db);

        private static DataTable Rows(string sql) => SqlHelper.ExecuteDatatable(sql, Db);

        /// <summary>Imports the sample as SaveXml does after the file is uploaded; a GuarDataWSException comes out as it is.</summary>
        private DataRow Import(string sample)
        {
            string file = Path.Combine(folder, "UploadFiles", sample);
            // The copy overwrites an earlier one, so the same sample can be imported twice in one
            // test.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Cfdi", sample), file, true);
            var service = new GuarDataService();
            var io = new CLS_IoXMLBAL();
            var config = new CLS_GeneralConfigBAL().GetGeneralConfig();
            var bitacora = new CLS_BitacoraInfo();
            // The service's own table shape gives the row the columns the reader fills.
            var files = (DataTable)Call(service, "CreateDataTable");
            DataRow row = io.GetXmlFileInfo(config.TipoFecha, file, config.ImportErrorPath, files, ref bitacora);
            // An empty ResultMessage means the reader accepted the file; after the next step it
            // becomes, for example, "Importado ok".
            Assert.Equal("", row["ResultMessage"]);
            // The emitter and receiver come from the row the reader filled; the last two arguments
            // are the processed and error folders.
            Call(service, "ConfigureConnectionString", io.ConnectionString, row["RFCEmisor"].ToString(), row["RFCReceptor"].ToString(),
                io.ComplementoComercioExteriorInfoFile, row, bitacora, processed, Path.Combine(folder, "Errores"));
            return row;
        }

        private static object Call(object target, string method, params object[] args)
        {
            try
            {
                // Invoke wraps a thrown exception in TargetInvocationException; rethrowing the
                // inner one lets Assert.Throws see the service's own exception type.
                return target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, args);
            }
            catch (TargetInvocationException ex)
            {
                throw ex.InnerException;
            }
        }

        [Fact]
        public void Invoice33IsStoredWithItsTaxesAndMovedToTheProcessedFolder()
        {
            DataRow row = Import("Factura33.xml");
            Assert.Equal("Importado ok", row["ResultMessage"]);
            // IdgMaestra in the row is the key of the stored master row.
            var maestra = new CLS_gMaestraBAL().GetEntityObject(Convert.ToInt32(row["IdgMaestra"]));
            Assert.Equal("33333333-AAAA-4AAA-8AAA-000000000001", maestra.uuid);
            // Tuples compare element by element: total 1102 with a discount of 50 and a local
            // lodging tax of 30.
            Assert.Equal(("Proveedores", "ingreso", "PRO010101AA1", 1102.0, 50.0, 30.0),
                (maestra.Origen, maestra.TipoComprobante, maestra.RFCEmisor, maestra.Total, maestra.Descuento, maestra.ISH));
            // Transfers come in insertion order, one federal and one local, with amounts formatted
            // to two decimals.
            Assert.Equal(new[] { "Federal IVA 152.00", "Local ISH 30.00" },
                Rows("SELECT TIPO, IMPUESTO, IMPORTE FROM gTraslados ORDER BY ID").Rows.Cast<DataRow>().Select(r => $"{r[0]} {r[1]} {Convert.ToDecimal(r[2]):0.00}"));
            Assert.Equal("SELLO33", Rows("SELECT SELLO_CFD FROM gComprobante").Rows[0][0]);
            Assert.Equal("Hospedaje", Scalar("SELECT DESCRIPCION FROM gConceptos"));
            Assert.True(File.Exists(Path.Combine(processed, "Factura33_202403.xml")));

            // A second import of the same UUID throws the duplicate message instead of storing the
            // document again.
            var again = Assert.Throws<GuarDataWSException>(() => Import("Factura33.xml"));
            Assert.Equal("El UUID ya se encuentra registrado", again.Message);
        }

        [Fact]
        public void Invoice32KeepsItsWithheldAndTransferredTaxes()
        {
            DataRow row = Import("Factura32.xml");
            Assert.Equal("Importado ok", row["ResultMessage"]);
            // The 3.2 sample is stored as a customer document with one withheld and one
            // transferred tax.
            Assert.Equal("Clientes", Scalar("SELECT ORIGEN FROM gMaestra"));
            Assert.Equal("ISR", Scalar("SELECT IMPUESTO FROM gRetenciones"));
            Assert.Equal(32m, Convert.ToDecimal(Scalar("SELECT IMPORTE FROM gTraslados WHERE IMPUESTO = 'IVA'")));
            Assert.Equal("Servicio", Scalar("SELECT DESCRIPCION FROM gConceptos"));
            Assert.True(File.Exists(Path.Combine(processed, "Factura32_201706.xml")));
        }

        [Fact]
        public void PayrollReceipt33OfTwoEntriesIsLinkedToAMasterRowEach()
        {
            DataRow row = Import("Nomina33.xml");
            Assert.Equal("Importado ok", row["ResultMessage"]);
            // The first master row is the receipt itself; its payroll key is expected to end with
            // the UUID without its dashes.
            var maestra = new CLS_gMaestraBAL().GetEntityObject(Convert.ToInt32(Scalar("SELECT MIN(NUM_DOC) FROM gMaestra")));
            Assert.Equal(("Recibos de Nómina", 10000.0, 8500.0, 1500.0, "04"), (maestra.Origen, maestra.Subtotal, maestra.Total, maestra.Descuento, maestra.PeriodicidadPago));
            Assert.Equal("EMP010101AB2004220240101202401151212121" + "2CCCC4CCC8CCC000000000003", maestra.ClaveNomina);
            // Two entries give two master rows, the second with "-1" appended to the UUID, each
            // joined to its own receipt row.
            Assert.Equal(new[] { "12121212-CCCC-4CCC-8CCC-000000000003 10000.00", "12121212-CCCC-4CCC-8CCC-000000000003-1 2000.00" },
                Rows("SELECT M.UUID, R.TOTAL_PERCEPCIONES FROM gMaestra M JOIN gRecibos R ON R.ID_GMAESTRA = M.NUM_DOC ORDER BY M.NUM_DOC").Rows.Cast<DataRow>()
                    .Select(r => $"{r[0]} {Convert.ToDecimal(r[1]):0.00}"));
            Assert.True(File.Exists(Path.Combine(processed, "Nomina33_202401.xml")));
        }

        [Fact]
        public void PaymentIsStoredOnceForEachOfItsPayments()
        {
            Import("Pago33.xml");
            // Each payment likewise gets its own master row, the second UUID suffixed "-1"; gPagos
            // holds 1102 and 500 under operations 1 and 2.
            Assert.Equal(new[] { "PAPAPAPA-DDDD-4DDD-8DDD-000000000004", "PAPAPAPA-DDDD-4DDD-8DDD-000000000004-1" },
                Rows("SELECT UUID FROM gMaestra ORDER BY NUM_DOC").Rows.Cast<DataRow>().Select(r => r[0]));
            Assert.Equal(new[] { "1 1102.00", "2 500.00" },
                Rows("SELECT OPERACION_ID, MONTO FROM gPagos ORDER BY ID").Rows.Cast<DataRow>().Select(r => $"{r[0]} {Convert.ToDecimal(r[1]):0.00}"));
            Assert.Equal("44444444-AAAA-4AAA-8AAA-000000000009", Scalar("SELECT ID_DOCUMENTO FROM gPagosDocumentos WHERE OPERACION_ID = 2"));
            Assert.True(File.Exists(Path.Combine(processed, "Pago33_202404.xml")));
        }

        [Fact]
        public void ForeignTradeComplementIsStoredWithItsGoods()
        {
            Import("ComercioExterior33.xml");
            int master = Convert.ToInt32(Scalar("SELECT NUM_DOC FROM gMaestra"));
            // The complement row is keyed by the master's NUM_DOC in OPERACION_ID.
            Assert.Equal("FOB", Scalar($"SELECT INCOTERM FROM gComercioExterior WHERE OPERACION_ID = {master}"));
            Assert.Equal("84713001", Scalar("SELECT FRACCION_ARANCELARIA FROM gMercancias"));
            Assert.Equal("S-1", Scalar("SELECT NUMERO_SERIE FROM gDescripcionesEspecificas"));
        }

        [Fact]
        public void AFileTheReaderRejectsComesBackAsTheServicesError()
        {
            string file = Path.Combine(folder, "UploadFiles", "Roto.xml");
            File.WriteAllText(file, "<Comprobante");
            // SaveXml is called directly, and the reader's rejection of the truncated file is
            // expected to come out of it as the service's exception.
            var ex = Assert.Throws<GuarDataWSException>(() => Call(new GuarDataService(), "SaveXml", "EDE010101AB1", file));
            Assert.StartsWith("El archivo Roto.xml no es un CFDI válido", ex.Message);
        }

        [Fact]
        public void Version40IsNotTaken()
        {
            // Version 4.0 is rejected with the supported versions listed, and no master row is
            // stored.
            var ex = Assert.Throws<GuarDataWSException>(() => Import("Factura40.xml"));
            Assert.Equal("El XML no se encuentra configurado en la versión 2.2, 3.2 o 3.3  [4.0]", ex.Message);
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM gMaestra")));
        }
    }
}
