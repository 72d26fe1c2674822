/*
 * Opens the fiscal-documents screen directly over project databases that are rebuilt for each test
 * and seeded by SQL, then drives it as a user would: it ticks grid rows with synthetic mouse
 * events, clicks bar buttons, and reads private fields by reflection to check titles, button
 * visibility, listed rows, exported files and log rows. The constructor deletes the Data folder,
 * loads the configuration and user into the process-wide statics, and inserts three master rows,
 * one tax transfer and one voucher row. Open must run before Grid, Check, Click or Cell, because
 * they all read the form field it sets. Dispose closes the form and removes the temporary folder
 * and any RPT or Temp folder under the startup path.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using AuditaNET.Forms;
using DevExpress.XtraBars;
using DevExpress.XtraGrid;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.MINETRA.WinForms.Common;
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.Classes;
using LORVAVEX.PROCNASA.DataAccess;
using Xunit;
using static LORVAVEX.PROCNASA.GLOBAL;

namespace AuditaNETForms.Tests
{
    /// <summary>
    /// xANC110212 as the start opens it, over fresh project databases holding three CFDI: a customer invoice and a
    /// cancelled supplier invoice of this month, and a customer invoice of the month before.
    /// </summary>
    public sealed class ScreenTests : IDisposable
    {
        /// <summary>
        /// Documents 1 and 2 are named by UUID in exported files and messages; document 3 needs no
        /// constant because it is dated the month before and is never listed.
        /// </summary>
        private const string Uuid1 = "11111111-1111-1111-1111-111111111111", Uuid2 = "22222222-2222-2222-2222-222222222222";
        /// <summary>
        /// A new GUID for each test instance keeps export folders apart; Dispose deletes the
        /// folder.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "syravan-screens", Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Set by Open and closed in Dispose; it stays null in tests that never open the screen.
        /// </summary>
        private xANC110212 form;

        public ScreenTests()
        {
            string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");
            // Data is deleted before the configuration is read, so the rows inserted below are the
            // only documents.
            if (Directory.Exists(data)) Directory.Delete(data, true);
            Directory.CreateDirectory(folder);
            // CONFIG and gUsuario are statics the screen reads; they must be set before Sql, which
            // uses CONFIG.SystemConnectionString.
            CONFIG = new CLS_Config99("LORVAVEX", AppDomain.CurrentDomain.BaseDirectory);
            CONFIG.Read();
            gUsuario = CLS_USUARIO.GetUsuaurioByLogin_("LORVAVEX");
            DateTime now = DateTime.Now;
            // The NUM_DOC values 1 to 3 become the IDs that ListedIds returns and Check takes.
            Document(1, Uuid1, "Clientes", "A", "1", now, false, null);
            Document(2, Uuid2, "Proveedores", "B", "2", now, true, "<Acuse>\n  <Folio/>\n</Acuse>");
            Document(3, "33333333-3333-3333-3333-333333333333", "Clientes", "C", "3", now.AddMonths(-1), false, null);
            // This single 160 transfer on document 1 is what its IVA column shows.
            Sql("INSERT INTO gTraslados (ID, ID_GMAESTRA, TIPO, IMPUESTO, TASA, IMPORTE) VALUES (1, 1, 'Tasa', 'IVA', 0.16, 160)");
            // Only document 1 gets a gComprobante row with a seal.
            Sql("INSERT INTO gComprobante (NUM_DOC, ID_GMAESTRA, UUID, SELLO_CFD) VALUES (1, 1, @UUID, 'SelloDelEmisor12345678')", new SqlParameter("@UUID", Uuid1));
        }

        /// <summary>
        /// Writes one master row with ID_PDF 0; the XML is stored with a newline and an indent,
        /// which the exports are expected to drop, and a null acknowledgement becomes DBNull so the
        /// column holds NULL.
        /// </summary>
        private static void Document(int id, string uuid, string origen, string serie, string folio, DateTime fecha, bool cancelado, string acuse) =>
            Sql("INSERT INTO gMaestra (NUM_DOC, UUID, XML, VERSION_CFDI, SERIE, FOLIO, ORIGEN, TIPO_COMPROBANTE, FECHA_FACTURACION, RFC_EMISOR, RFC_RECEPTOR, " +
                "SUBTOTAL, TOTAL, MONEDA, TIPO_CAMBIO, ID_PDF, CANCELADO, ACUSE_CANCELADO) VALUES (@ID, @UUID, @XML, '3.3', @SERIE, @FOLIO, @ORIGEN, 'ingreso', @FECHA, " +
                "'EDE010101AB1', 'XAXX010101000', 1000, 1160, 'MXN', 1, 0, @CANCELADO, @ACUSE)",
                new SqlParameter("@ID", id), new SqlParameter("@UUID", uuid), new SqlParameter("@XML", $"<Comprobante Folio=\"{folio}\">\n  <Emisor />\n</Comprobante>"),
                new SqlParameter("@SERIE", serie), new SqlParameter("@FOLIO", folio), new SqlParameter("@ORIGEN", origen), new SqlParameter("@FECHA", fecha),
                new SqlParameter("@CANCELADO", cancelado), new SqlParameter("@ACUSE", (object)acuse ?? DBNull.Value));

        /// <summary>
        /// Both helpers use the system connection of the current CONFIG, so they work only after
        /// the constructor has set it.
        /// </summary>
        private static void Sql(string sql, params SqlParameter[] parameters) => SqlHelper.ExecuteNonQuery(sql, CONFIG.SystemConnectionString, parameters);
        private static object Scalar(string sql) => SqlHelper.ExecuteScalar(sql, CONFIG.SystemConnectionString);

        /// <summary>
        /// Reads an instance field by name, public or not, from owner's runtime type and casts it;
        /// the screen's private controls are reached this way.
        /// </summary>
        private static T Field<T>(object owner, string name) =>
            (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(owner);

        private xANC110212 Open(xANC110112.SatelliteType satellite)
        {
            // The satellite is set before Show, because the title and buttons asserted after Open
            // differ by satellite.
            form = new xANC110212 { CurrentSatellite = satellite };
            form.Show();
            // Pumps pending messages so the work queued by showing the screen has run before the
            // caller reads the grid.
            Application.DoEvents();
            return form;
        }

        /// <summary>
        /// The row helpers read the inner DataGridView of the private grid control.
        /// </summary>
        private DataGridView Grid => Field<GridControl>(form, "ImportGrid2Control1").InnerGrid;

        /// <summary>
        /// IDs in display order, taken from each row's bound master object; rows hidden by the find
        /// text are absent.
        /// </summary>
        private int[] ListedIds => Grid.Rows.Cast<DataGridViewRow>().Select(r => ((CLS_gMaestraInfo)r.DataBoundItem).ID).ToArray();

        /// <summary>Clicks the check box of each listed row whose tick differs, as the mouse does: down, up, click.</summary>
        private void Check(params int[] ids)
        {
            // A box counts as ticked only when its value is boolean true, so a null value counts
            // as unticked.
            int box = Grid.Columns["CheckMarkSelection"].Index;
            foreach (DataGridViewRow row in Grid.Rows)
                if (ids.Contains(((CLS_gMaestraInfo)row.DataBoundItem).ID) != row.Cells[box].Value is true)
                {
                    Rectangle cell = Grid.GetCellDisplayRectangle(box, row.Index, false);
                    var click = new MouseEventArgs(MouseButtons.Left, 1, cell.X + cell.Width / 2, cell.Y + cell.Height / 2, 0);
                    // Invoking Control's protected handlers dispatches to the grid's overrides, in
                    // the order a real click raises them; for example, Check(1) with only row 2
                    // ticked clicks both boxes, leaving row 1 ticked and row 2 not.
                    foreach (string handler in new[] { "OnMouseDown", "OnMouseUp", "OnMouseClick" })
                        typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Grid, new object[] { click });
                }
        }

        /// <summary>
        /// An exception from the button's handler reaches the caller, which the licence test relies
        /// on.
        /// </summary>
        private void Click(string button) => Field<BarButtonItem>(form, button).PerformClick();

        /// <summary>
        /// FormattedValue gives the displayed text, so a subtotal of 1000 reads "$1,000.00"; Single
        /// throws if the ID is not listed.
        /// </summary>
        private string Cell(int id, string column) =>
            Convert.ToString(Grid.Rows.Cast<DataGridViewRow>().Single(r => ((CLS_gMaestraInfo)r.DataBoundItem).ID == id).Cells[column].FormattedValue);

        [Fact]
        public void OpensWithEachSatelliteAndListsTheMonthsDocumentsOfTheUsersOrigins()
        {
            using (var dialogs = new DialogAnswerer())
            {
                // Document 3 is missing from the list because it is dated the month before.
                Open(xANC110112.SatelliteType.Guardata);
                Assert.Equal("Comprobantes fiscales", form.Text);
                Assert.Equal(BarItemVisibility.Always, Field<BarButtonItem>(form, "VerPDFBarButtonItem").Visibility);
                Assert.Equal(BarItemVisibility.Never, Field<BarButtonItem>(form, "DescargarACBarButtonItem").Visibility);
                Assert.Equal(new[] { 1, 2 }, ListedIds);
                Assert.Equal("$1,000.00", Cell(1, "SubTotalGridColumn"));
                Assert.Equal("160", Cell(1, "IVA"));
                // The row colours are checked only after a repaint has been processed; the
                // cancelled document 2 sits at index 1.
                Grid.Refresh();
                Application.DoEvents();
                Assert.Equal(Color.Salmon, Grid.Rows[1].DefaultCellStyle.BackColor);
                Assert.NotEqual(Color.Salmon, Grid.Rows[0].DefaultCellStyle.BackColor);
                form.Close();

                // The second satellite lists the same rows but is expected to hide the PDF view
                // button.
                Open(xANC110112.SatelliteType.AuditaNET);
                Assert.Equal("Comprobantes fiscales SAT", form.Text);
                Assert.Equal(BarItemVisibility.Never, Field<BarButtonItem>(form, "VerPDFBarButtonItem").Visibility);
                Assert.Equal(new[] { 1, 2 }, ListedIds);
                Assert.Empty(dialogs.Messages);
            }
        }

        [Fact]
        public void ExportsTheXmlAndThePdfOfTheCheckedDocuments()
        {
            // Document 2 gets a stored attachment; document 1 keeps ID_PDF 0 and is still expected
            // to yield a file that begins with the PDF header.
            int attachment = new CLS_FileAttach().Save(new CLS_FileAttachInfo { IdSec = 2, ProgramSec = "GuardataPDF", FileName = "B2.pdf", AttachDate = DateTime.Today,
                                                                                  ContentType = "PDF", FileData = new byte[] { 37, 80, 68, 70, 1, 2 } });
            Sql("UPDATE gMaestra SET ID_PDF = @PDF WHERE NUM_DOC = 2", new SqlParameter("@PDF", attachment));
            using (var dialogs = new DialogAnswerer { FolderPath = folder })
            {
                Open(xANC110112.SatelliteType.Guardata);
                // With both rows ticked, each export writes one file per document, named by UUID,
                // into the folder DialogAnswerer gives.
                Check(1, 2);
                Click("DownloadXMLbarButtonItem");
                // The stored newline and indent are expected to be gone from the written XML.
                Assert.Equal("<Comprobante Folio=\"1\"><Emisor /></Comprobante>", File.ReadAllText(Path.Combine(folder, Uuid1 + ".xml")));
                Assert.Equal("<Comprobante Folio=\"2\"><Emisor /></Comprobante>", File.ReadAllText(Path.Combine(folder, Uuid2 + ".xml")));

                Click("DownLoadPDFbarButtonItem");
                Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(folder, Uuid1 + ".PDF")));
                Assert.Equal(new byte[] { 37, 80, 68, 70, 1, 2 }, File.ReadAllBytes(Path.Combine(folder, Uuid2 + ".PDF")));
                // The download is logged under the stored attachment's file name.
                Assert.Equal("B2.pdf", Scalar("SELECT ARCHIVO FROM gBitacora WHERE EVENTO = 'Descargas de PDF'"));
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM QRCodes")));
                // After the export no QRCodes row is left and every tick is cleared, so later
                // actions start with nothing selected.
                Assert.Equal(0, Field<GridCheckBoxRowSelector>(form, "TempGridCheckMarkSelection").SelectedCount);
                Assert.Equal(new[] { "Archivos descargados correctamente.", "Archivos descargados correctamente." }, dialogs.Messages);
            }
        }

        [Fact]
        public void ViewsThePdfOfExactlyOneCheckedDocumentOrAttachesOneWhenItHasNone()
        {
            string pdf = Path.Combine(folder, "factura.pdf");
            File.WriteAllBytes(pdf, new byte[] { 37, 80, 68, 70, 9 });
            using (var dialogs = new DialogAnswerer { FilePath = pdf })
            {
                Open(xANC110112.SatelliteType.Guardata);
                // Three clicks: with nothing ticked, with two ticked, and with document 1 alone;
                // only the third reaches the attach question, which Answer's default Yes accepts,
                // and the open dialog then gets FilePath.
                Click("VerPDFBarButtonItem");
                Check(1, 2);
                Click("VerPDFBarButtonItem");
                Check(1);
                Click("VerPDFBarButtonItem");
                Assert.StartsWith("Debe seleccionar al menos un comprobante", dialogs.Messages[0]);
                Assert.StartsWith("Solamente se puede seleccionar un comprobante", dialogs.Messages[1]);
                Assert.Equal(new[] { "Este documento no tiene un PDF adjunto, ¿desea agregar uno?" }, dialogs.Messages.Skip(2));
            }
            // Document 1's ID_PDF now points at the new attachment; its expected name joins series
            // A and folio 1.
            int attached = Convert.ToInt32(Scalar("SELECT ID_PDF FROM gMaestra WHERE NUM_DOC = 1"));
            CLS_FileAttachInfo file = new CLS_FileAttach().GetFileAttach(attached, true);
            Assert.Equal(new object[] { 1, "GuardataPDF", "A1.pdf" }, new object[] { file.IdSec, file.ProgramSec, file.FileName });
            Assert.Equal(new byte[] { 37, 80, 68, 70, 9 }, file.FileData);
        }

        [Fact]
        public void ExportsTheCancellationAcknowledgementsWhenFacturakIsInstalled()
        {
            // This assembly row makes the acknowledgement download button visible.
            Sql("INSERT INTO dbASSEMBLIES (NOMBRE) VALUES ('Facturak')");
            using (var dialogs = new DialogAnswerer { FolderPath = folder })
            {
                Open(xANC110112.SatelliteType.Guardata);
                Assert.Equal(BarItemVisibility.Always, Field<BarButtonItem>(form, "DescargarACBarButtonItem").Visibility);
                // Document 1 has no acknowledgement, so it gives a message and no file; document
                // 2's acknowledgement is written without its whitespace and logged as
                // series-folio.
                Check(1, 2);
                Click("DescargarACBarButtonItem");
                Assert.Equal("<Acuse><Folio/></Acuse>", File.ReadAllText(Path.Combine(folder, Uuid2 + ".xml")));
                Assert.False(File.Exists(Path.Combine(folder, Uuid1 + ".xml")));
                Assert.Equal("B-2.xml", Scalar("SELECT ARCHIVO FROM BitacoraSAT WHERE EVENTO = 'Descargas de XML'"));
                Assert.Equal(new[] { $"La factura con UUID [{Uuid1}] no contiene Acuse de Cancelación.{Environment.NewLine}Verifique si el comprobante fue Importado de Facturak a Guardata" },
                             dialogs.Messages);
            }
        }

        [Fact]
        public void ExportsOnlyTheCheckedRowsToExcel()
        {
            // A fourth listed document lets the test tick a subset (2 and 4) and leave document 1
            // unticked.
            Document(4, "44444444-4444-4444-4444-444444444444", "Clientes", "D", "4", DateTime.Now, false, null);
            string book = Path.Combine(folder, "comprobantes.xlsx");
            using (new DialogAnswerer { FilePath = book })
            {
                Open(xANC110112.SatelliteType.AuditaNET);
                Check(2, 4);
                Click("ExportExcelbarButtonItem");
            }
            // The workbook is a zip archive; searching its first sheet's XML for the UUID text is
            // enough to tell which rows were written.
            using (ZipArchive zip = ZipFile.OpenRead(book))
            using (var reader = new StreamReader(zip.GetEntry("xl/worksheets/sheet1.xml").Open()))
            {
                string sheet = reader.ReadToEnd();
                Assert.Contains(Uuid2, sheet);
                Assert.Contains("44444444-4444-4444-4444-444444444444", sheet);
                Assert.DoesNotContain(Uuid1, sheet);
            }
        }

        [Fact]
        public void GridToolsToggleTheFilterRowAndFindPanelAndPreviewThePrint()
        {
            // Contains compares exact types, so only a window whose type is Form itself is closed;
            // the screen, of a derived type, stays open.
            using (var dialogs = new DialogAnswerer { CloseScreens = new[] { typeof(Form) } })
            {
                Open(xANC110112.SatelliteType.Guardata);
                var view = Field<DevExpress.XtraGrid.Views.Grid.GridView>(form, "ImportGrid1View");
                // A second click on the search button hides the find panel again.
                Click("FilterbarButtonItem");
                Click("SearchbarButtonItem");
                Assert.True(view.OptionsView.ShowAutoFilterRow && view.IsFindPanelVisible);
                Click("SearchbarButtonItem");
                Assert.False(view.IsFindPanelVisible);
                Click("PrintPreviewbarButtonItem");
                // The preview's title is recorded when DialogAnswerer closes it.
                Assert.Equal(new[] { "Vista previa" }, dialogs.Screens);
            }
        }

        [Fact]
        public void TheFindTextHidesTheFocusedRowAndKeepsTheTicks()
        {
            Open(xANC110112.SatelliteType.Guardata);
            Check(1);
            Click("SearchbarButtonItem");
            // The find box is a private TextBox on the grid control, and setting its Text filters
            // the listed rows at once.
            TextBox find = Field<TextBox>(Field<GridControl>(form, "ImportGrid2Control1"), "filter");
            // "2222" matches only document 2's UUID, so document 1 is hidden although it is
            // ticked.
            find.Text = "2222";
            Assert.Equal(new[] { 2 }, ListedIds);
            find.Text = "";
            Assert.Equal(new[] { 1, 2 }, ListedIds);
            // After the text is cleared the row comes back, and the selector still holds document
            // 1 as its first selected row.
            Assert.Equal(1, ((CLS_gMaestraInfo)Field<GridCheckBoxRowSelector>(form, "TempGridCheckMarkSelection").GetSelectedRow(0)).ID);
        }

        [Fact]
        public void RecalculatesTheTaxesPerProductOfTheCheckedDocumentsOrOpensItsDialogWithNone()
        {
            // Gives document 1 one concept with product key 01010101 and a transfer of 160 under
            // tax 002, which the recalculation is expected to store.
            Sql("UPDATE gMaestra SET XML = @XML WHERE NUM_DOC = 1", new SqlParameter("@XML", "<Comprobante><Conceptos><Concepto ClaveProdServ=\"01010101\" Descripcion=\"Servicio\">" +
                "<Impuestos><Traslados><Traslado Base=\"1000\" Impuesto=\"002\" TasaOCuota=\"0.160000\" Importe=\"160\"/></Traslados></Impuestos></Concepto></Conceptos></Comprobante>"));
            // The empty UUID on document 2 is the case the second half checks.
            Sql("UPDATE gMaestra SET UUID = '' WHERE NUM_DOC = 2");
            using (var dialogs = new DialogAnswerer { CloseScreens = new[] { typeof(xANU210010) } })
            {
                Open(xANC110112.SatelliteType.AuditaNET);
                // With nothing ticked, the button opens the per-product taxes dialog, which is
                // closed at once and recorded.
                Click("ImportebarButtonItem");
                Assert.Equal(new[] { "Impuestos por producto" }, dialogs.Screens);
                Check(1);
                Click("ImportebarButtonItem");
                // Waits, pumping messages, until the button is enabled again or 100 rounds of 50
                // ms (5 seconds) have passed.
                for (int wait = 0; wait < 100 && !Field<BarButtonItem>(form, "ImportebarButtonItem").Enabled; wait++)
                {
                    Application.DoEvents();
                    System.Threading.Thread.Sleep(50);
                }
                Assert.Empty(dialogs.Messages);
            }
            Assert.Equal(160m, Convert.ToDecimal(Scalar("SELECT IMPORTE FROM ImpuestosProducto WHERE CLAVE_PROD_SERV = '01010101' AND IMPUESTO = '002'")));

            // A document with no UUID leaves nothing to recalculate, and the wait form closes all the same.
            using (var dialogs = new DialogAnswerer())
            {
                // The screen from the first half is still open; Check(2) leaves only document 2
                // ticked, whatever ticks the first run left.
                Check(2);
                Click("ImportebarButtonItem");
                for (int wait = 0; wait < 100 && !Field<BarButtonItem>(form, "ImportebarButtonItem").Enabled; wait++)
                {
                    Application.DoEvents();
                    System.Threading.Thread.Sleep(50);
                }
                // One more pump lets the splash form finish closing before its visibility is read.
                Application.DoEvents();
                Assert.False(Field<DevExpress.XtraSplashScreen.SplashScreenManager>(form, "splashScreenManager1").IsSplashFormVisible);
                Assert.Empty(dialogs.Messages);
            }
        }

        [Fact]
        public void EspiritInitialLoadStopsAtTheLicenceService()
        {
            Open(xANC110112.SatelliteType.Guardata);
            // Assert.Throws needs the exact type Exception, so the refusal must not be a subclass.
            Exception refused = Assert.Throws<Exception>(() => Click("TrabajadoresEspiritbarButtonItem"));
            Assert.Equal("El servicio de licencias no está disponible.", refused.Message);
            // After the refusal, the export button of that load stays hidden.
            Assert.Equal(BarItemVisibility.Never, Field<BarButtonItem>(form, "ExportarEspiritbarButtonItem").Visibility);
        }

        public void Dispose()
        {
            // form is null when a test never called Open.
            form?.Close();
            form?.Dispose();
            Directory.Delete(folder, true);
            // Any RPT or Temp folder under the startup path is removed so the next test starts
            // without it.
            foreach (string made in new[] { "RPT", "Temp" }.Select(f => Path.Combine(Application.StartupPath, f)).Where(Directory.Exists))
                Directory.Delete(made, true);
        }
    }
}
