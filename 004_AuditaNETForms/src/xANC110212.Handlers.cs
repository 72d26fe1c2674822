/*
 * Handles the ribbon buttons and grid-view events of a form that lists document records
 * (CLS_gMaestraInfo) in ImportGrid1View. Most button handlers act on the rows checked in
 * TempGridCheckMarkSelection. They open or attach a stored PDF, write XML or
 * cancellation-acknowledgment files into a folder the user picks, render PDFs with Crystal
 * Reports, export to Excel, or send the checked UUIDs in batches to UpdateTaxs. Several handlers
 * share the bEnableEvents flag: they clear it on entry and restore it in finally, so a click that
 * arrives while one of them runs is ignored. Grid events format money columns, fill unbound tax
 * columns from dtFacturasImpuestos, colour cancelled rows and save the layout on every change.
 */
namespace AuditaNET.Forms
{
  using AuditaNET.Forms.Utilerias;
  using DevExpress.Data;
  using DevExpress.Utils;
  using DevExpress.XtraBars;
  using DevExpress.XtraGrid;
  using DevExpress.XtraGrid.Columns;
  using DevExpress.XtraGrid.Views.Base;
  using DevExpress.XtraGrid.Views.Grid;
  using DevExpress.XtraGrid.Views.Layout;
  using DevExpress.XtraLayout;
  using DevExpress.XtraSplashScreen;
  using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects;
  using LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer;
  using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
  using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
  using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
  using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
  using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
  using LORVAVEX.MINETRA.WinForms.Common;
  using LORVAVEX.MINETRA.WinForms.Common.Classes;
  using LORVAVEX.MINETRA.WinForms.eBook;
  using LORVAVEX.PROCNASA.BusinessLayer;
  using static LORVAVEX.PROCNASA.GLOBAL;
  using System;
  using System.Data;
  using System.Data.SqlClient;
  using System.Diagnostics;
  using System.Drawing;
  using System.Globalization;
  using System.IO;
  using System.Threading;
  using System.Threading.Tasks;
  using System.Windows.Forms;
  using System.Text.RegularExpressions;

  public partial class xANC110212 : LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
  {
    /// <summary>
    /// Opens the one checked document's stored PDF in the program the system associates with the
    /// file. When no PDF is stored, it offers to attach one from disk and links it to the document.
    /// Everything runs on the UI thread, so the form does not respond while the viewer is open.
    /// </summary>
    private void VerPDFBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      // Re-entrancy guard: while another guarded handler is running the flag is false, and this
      // click does nothing.
      if (this.bEnableEvents)
      {
        this.bEnableEvents = false;
        this.Cursor = Cursors.WaitCursor;
        try
        {
          // Exactly one checked row is required. A null selection object, zero rows and more than
          // one row each raise an exception whose message the catch block shows.
          if(TempGridCheckMarkSelection == null)
          {
            throw new Exception("Debe seleccionar al menos un comprobante");
          }
          if (TempGridCheckMarkSelection.SelectedCount == 0)
          {
            throw new Exception("Debe seleccionar al menos un comprobante");
          }
          if(TempGridCheckMarkSelection.SelectedCount != 1)
          {
            throw new Exception("Solamente se puede seleccionar un comprobante");
          }
          var doc = TempGridCheckMarkSelection.GetSelectedRow(0) as CLS_gMaestraInfo;
          if(doc == null)
          {
            throw new Exception("El comprobante no existe");
          }
          // IdPDF greater than zero means an attachment record exists; zero or a negative value
          // goes to the attach branch.
          if (doc.IdPDF > 0)
          {
            CLS_FileAttachInfo fileinfo = new CLS_FileAttach().GetFileAttach(doc.IdPDF, true);
            if (fileinfo == null)
            {
              throw new Exception("No se puede obtener el archivo adjunto");
            }
            // The PDF is written under a Temp folder next to the executable with its stored file
            // name, so an existing file of the same name there is replaced.
            string path = Path.Combine(Application.StartupPath, "Temp");
            if (!Directory.Exists(path))
            {
              Directory.CreateDirectory(path);
            }
            string filename = Path.Combine(path, fileinfo.FileName);
            CLS_FileAccess.WriteFile(filename, fileinfo.FileData);
            // A start request with only a file name lets the shell choose the program registered
            // for the extension.
            Process process = new Process()
            {
              StartInfo = { FileName = filename }
            };
            // A viewer already running may take the file over, and then no new process starts.
            bool started = process.Start();
            // The first pause gives the viewer time to open the file before the wait begins. The
            // second, after the viewer exits, gives it time to release the file before deletion.
            Thread.Sleep(3000);
            // If no new process started, WaitForExit is skipped and the file is deleted after the
            // two pauses, about six seconds in all.
            if (started) process.WaitForExit();
            Thread.Sleep(3000);
            // A failed delete, for example while another program still holds the file, is ignored
            // so it never reaches the error message.
            try
            {
              File.Delete(filename);
            }
            catch { }
            // Returning here still runs the finally block, which restores the flag and the cursor.
            return;
          }
          else
          {
            // Cancelling either the question or the file dialog leaves the document unchanged.
            if (MessageBox.Show("Este documento no tiene un PDF adjunto, ¿desea agregar uno?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == DialogResult.Yes)
            {
              OpenFileDialog d = new OpenFileDialog();
              d.Filter = "Pdf files (*.pdf)|*.pdf";
              d.RestoreDirectory = true;

              if (d.ShowDialog() == DialogResult.OK)
              {

                CLS_FileAttachInfo fileinfo = new CLS_FileAttachInfo();
                CLS_FileAttach filedal = new CLS_FileAttach();
                // The new attachment is saved through a data object bound to the system connection
                // string.
                filedal.ConnectionString = CONFIG.SystemConnectionString;
                fileinfo.AttachDate = DateTime.Today;
                fileinfo.IdSec = doc.ID;
                fileinfo.ProgramSec = "GuardataPDF";
                // The stored name joins Serie and Folio with no separator, so Serie "A" and Folio
                // "123" give "A123.pdf".
                fileinfo.FileName = string.Format("{0}{1}.pdf", doc.Serie, doc.Folio);
                fileinfo.FileData = File.ReadAllBytes(d.FileName);
                fileinfo.ContentType = "PDF";
                // The attachment must be saved first, because the id that Save returns is what
                // links the document to it in the following save.
                int idfile = filedal.Save(fileinfo);
                doc.IdPDF = idfile;
                CurrentSettings.m_gMaestraBAL.Save(doc, null, null);
              }
            }
          }

        }
        catch (Exception ex)
        {
          // Every failure above ends here, including the validation messages, and is shown as the
          // message followed by the stack trace.
          MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
          return;
        }
        finally
        {
          this.bEnableEvents = true;
          this.Cursor = Cursors.Default;
        }
      }
    }

    /// <summary>
    /// Writes the XML of every checked document into a folder the user picks, one file per
    /// document. Each file is named by GetMaestraOutputFileName with the configured
    /// OutputNameFormat. A wait form shows progress, and a failure on one document does not stop
    /// the others.
    /// </summary>
    private void DownloadXMLbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      if (this.bEnableEvents)
      {
        this.bEnableEvents = false;
        this.Cursor = Cursors.WaitCursor;
        try
        {
          string msg = "";
          if (TempGridCheckMarkSelection != null)
          {
            if (TempGridCheckMarkSelection.SelectedCount > 0)
            {
              // The wait form appears before the folder dialog. If the dialog is cancelled,
              // SelectedPath is empty, nothing is written, and finally closes the wait form.
              if (!this.splashScreenManager1.IsSplashFormVisible)
              {
                this.splashScreenManager1.ShowWaitForm();
              }
              this.splashScreenManager1.SetWaitFormDescription("Iniciando la exportacion...");
              string destino = "";
              FolderBrowserDialog folderpath = new FolderBrowserDialog();
              // For one specific license serial the dialog starts at the user profile folder;
              // otherwise it keeps its default root.
              if (CONFIG.LicenseSerial == "XXXX-XXXX-XXX0-0000") { folderpath.RootFolder = Environment.SpecialFolder.UserProfile; }
              folderpath.ShowDialog();
              destino = folderpath.SelectedPath;
              if (!string.IsNullOrEmpty(destino))
              {

                for (int i = 0; i < TempGridCheckMarkSelection.SelectedCount; i++)
                {
                  // Rows that are not CLS_gMaestraInfo are skipped without a message.
                  var row = TempGridCheckMarkSelection.GetSelectedRow(i) as CLS_gMaestraInfo;
                  if (row != null)
                  {
                    try
                    {
                      this.splashScreenManager1.SetWaitFormCaption(string.Format("Exportando [{0} de {1}]", i + 1, TempGridCheckMarkSelection.SelectedCount));
                      this.splashScreenManager1.SetWaitFormDescription(string.Format("Exportando [{0}] ...", row.uuid));
                      string xml = CurrentSettings.m_gMaestraBAL.GetGenericXML(row.uuid);
                      // Whitespace between tags is removed, so "<a>\n  <b/>" becomes "<a><b/>";
                      // whitespace inside text content is untouched.
                      xml = Regex.Replace(xml, ">\\s+<", "><", RegexOptions.None);
                      // An existing file with the same name in the chosen folder is overwritten.
                      using (StreamWriter writer = new StreamWriter(Path.Combine(destino, string.Format("{0}.xml", CurrentSettings.m_gMaestraBAL.GetMaestraOutputFileName(row, CurrentSettings.OutputNameFormat)))))
                      {
                        writer.Write(xml);
                        writer.Close();
                      }
                    }
                    catch (Exception ex)
                    {
                      // Each failure replaces msg, so after the loop only the text of the last
                      // failing document remains, with its exception message and stack trace.
                      msg = string.Format("La factura con UUID [{0}] no contiene XML. Algunas veces el SAT no devuelve el XML de las facturas. Favor de revisar en el portal de contribuyente del SAT. {1} {2}", row.uuid, ex.Message, ex.StackTrace);

                    }
                  }
                }
                // Throwing after the loop sends the text to the outer catch, which skips the
                // success message. Files written before the failure stay on disk.
                if (!string.IsNullOrEmpty(msg))
                {
                  throw new Exception(msg);
                }
                if (this.splashScreenManager1.IsSplashFormVisible)
                {
                  this.splashScreenManager1.CloseWaitForm();
                }
                MessageBox.Show("Archivos descargados correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
              }
            }
          }
        }
        catch (Exception ex)
        {
          MessageBox.Show(ex.Message);
        }
        finally
        {
          // Closing the wait form here covers cancelled dialogs and thrown errors alike.
          if (this.splashScreenManager1.IsSplashFormVisible)
          {
            this.splashScreenManager1.CloseWaitForm();
          }
          this.bEnableEvents = true;
          this.Cursor = Cursors.Default;
        }
      }
    }

    /// <summary>
    /// Produces a PDF for every checked document in a chosen folder. A document with a stored PDF
    /// attachment gets a copy of that file. Any other document is rendered from a Crystal Reports
    /// template, either the payroll-receipt one or the general one, both loaded once before the
    /// loop and reused for every row.
    /// </summary>
    private void DownLoadPDFbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {

      if (this.bEnableEvents)
      {
        this.bEnableEvents = false;
        Cursor.Current = Cursors.WaitCursor;
        try
        {
          string msg = "";
          if (TempGridCheckMarkSelection != null)
          {
            if (TempGridCheckMarkSelection.SelectedCount > 0)
            {
              string destino = "";
              FolderBrowserDialog folderpath = new FolderBrowserDialog();
              folderpath.ShowDialog();
              destino = folderpath.SelectedPath;
              if (!string.IsNullOrEmpty(destino))
              {
                if (!this.splashScreenManager1.IsSplashFormVisible)
                {
                  this.splashScreenManager1.ShowWaitForm();
                  this.splashScreenManager1.SetWaitFormCaption("Exportando PDF");
                  this.splashScreenManager1.SetWaitFormDescription("...");
                }
                CLS_ReportBAL reportBAL = new CLS_ReportBAL();
                // Both report definitions are looked up by configured name, and their .rpt files
                // are resolved under the RPT folder next to the executable.
                CLS_ReportInfo gComprobante = reportBAL.GetReport(CurrentSettings.ReportNamegComprobante);
                CLS_ReportInfo gRecibos = reportBAL.GetReport(CurrentSettings.ReportNamegRecibos);
                string rptRecibos = reportBAL.GetRPTFilePath(Path.Combine(Application.StartupPath, "RPT"), gRecibos.Id);
                string rptComprobante = reportBAL.GetRPTFilePath(Path.Combine(Application.StartupPath, "RPT"), gComprobante.Id);
                // Because both templates are loaded before the loop, each row only needs a
                // parameter change and an export, not a load per document.
                CrystalDecisions.CrystalReports.Engine.ReportDocument classicRptRecibos = CLS_Report.LoadRPT(rptRecibos, null);
                CrystalDecisions.CrystalReports.Engine.ReportDocument classicRptComprobante = CLS_Report.LoadRPT(rptComprobante, null);


                for (int i = 0; i < TempGridCheckMarkSelection.SelectedCount; i++)
                {
                  this.splashScreenManager1.SetWaitFormDescription(string.Format("{0} de {1}", i + 1, TempGridCheckMarkSelection.SelectedCount));
                  var row = TempGridCheckMarkSelection.GetSelectedRow(i) as CLS_gMaestraInfo;//Recibir documento
                  string filename = string.Format("{0}.PDF", CurrentSettings.m_gMaestraBAL.GetMaestraOutputFileName(row, CurrentSettings.OutputNameFormat));
                  string destinoAttach = Path.Combine(destino, filename);
                  // A QR code is built from the row's data and inserted before export, then
                  // deleted after it, so it exists only while this row is exported. The deletion
                  // runs for every row, whether or not an insertion happened.
                  CLS_QRCodeBAL codigo = new CLS_QRCodeBAL();
                  var XmlDet = CurrentSettings.ComprobanteBAL.GetEntityObject(row.ID);
                  if ((XmlDet != null))
                  {
                    codigo.BuildAndInsertQRCode(this.BookId, row.ID, row.Total, row.TipoDeCambio, row.VersionCFDI, XmlDet.SelloCFD, row.RFCEmisor, row.RFCReceptor, row.uuid, 2);
                  }
                  if (row.IdPDF > 0) //Si tiene archivo adjunto, Crystal se pierde
                  {
                    CLS_FileAttachInfo FileInfo = new CLS_FileAttach().GetFileAttach(row.IdPDF, true);
                    // The attachment is written only if it loads with a positive Id; otherwise
                    // nothing is written for the row and no log entry is made.
                    if (FileInfo != null && FileInfo.Id > 0)
                    {
                      CLS_FileAccess.WriteFile(destinoAttach, FileInfo.FileData);
                      // The log entry names the file by Serie and Folio, not by the output name
                      // used on disk.
                      CLS_BitacoraBAL.PushBitacora("Descargas de PDF", string.Format("{0}{1}.pdf", row.Serie, row.Folio), "", 0, "Descarga OK", row.TipoComprobante, "");
                    }
                  }
                  else
                  {
                    CrystalDecisions.CrystalReports.Engine.ReportDocument classicRpt = null;
                    //Recibos de Nómina
                    if (string.Equals(row.Origen.Trim(), "Recibos de Nómina"))
                    {
                      classicRpt = classicRptRecibos;
                    }
                    else //Cualquier otro comprobante
                    {
                      classicRpt = classicRptComprobante;
                    }
                    // The template receives the document id as a string in @gMaestraIds, and the
                    // export overwrites any file of the same name.
                    classicRpt.SetParameterValue("@gMaestraIds", row.ID.ToString());
                    classicRpt.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, destinoAttach);
                  }
                  codigo.DeleteQRCode(this.BookId, row.ID);
                }
                // Both report documents are closed and disposed only after every row has been
                // exported.
                classicRptRecibos.Close();
                classicRptRecibos.Dispose();
                classicRptRecibos = null;
                classicRptComprobante.Close();
                classicRptComprobante.Dispose();
                classicRptComprobante = null;

                if (this.splashScreenManager1.IsSplashFormVisible)
                {
                  this.splashScreenManager1.CloseWaitForm();
                }
                if (!string.IsNullOrEmpty(msg))
                {
                  throw new Exception(msg);
                }
                MessageBox.Show("Archivos descargados correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
              }
            }
          }
        }
        catch (Exception ex)
        {
          MessageBox.Show(ex.Message + "\n" + ex.StackTrace, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
        finally
        {
          // The check-mark selection is cleared whether the export succeeded, failed or was
          // cancelled.
          TempGridCheckMarkSelection?.ClearSelection();
          this.bEnableEvents = true;
          this.Cursor = Cursors.Default;
          if (this.splashScreenManager1.IsSplashFormVisible)
          {
            this.splashScreenManager1.CloseWaitForm();
          }
        }
      }
    }

    /// <summary>
    /// Writes the cancellation-acknowledgment XML of each checked document into a chosen folder,
    /// one file per document. Names come from the same GetMaestraOutputFileName call and ".xml"
    /// suffix as the XML export, so choosing the same folder replaces those files.
    /// </summary>
    private void DescargarACBarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {

      if (this.bEnableEvents)
      {
        this.bEnableEvents = false;
        this.Cursor = Cursors.WaitCursor;
        try
        {

          if (TempGridCheckMarkSelection != null)
          {
            if (TempGridCheckMarkSelection.SelectedCount > 0)
            {
              string destino = "";
              FolderBrowserDialog folderpath = new FolderBrowserDialog();
              folderpath.ShowDialog();
              destino = folderpath.SelectedPath;
              string msgerror = "";
              if (!string.IsNullOrEmpty(destino))
              {
                for (int i = 0; i < TempGridCheckMarkSelection.SelectedCount; i++)
                {
                  CLS_gMaestraInfo row = TempGridCheckMarkSelection.GetSelectedRow(i) as CLS_gMaestraInfo;
                  if (row != null)
                  {
                    try
                    {
                      // The acknowledgment is fetched fresh by document id and stored back on the
                      // row object before it is used.
                      row.AcuseCancelado = CurrentSettings.m_gMaestraBAL.GetAcuseCancelado(row.ID);
                      string Acuse = row.AcuseCancelado.Trim();
                      // An empty acknowledgment shows a message for that document at once, and the
                      // loop goes on with the next one.
                      if (!string.IsNullOrEmpty(Acuse))
                      {
                        Acuse = Regex.Replace(Acuse, ">\\s+<", "><", RegexOptions.None);
                        var writer = new StreamWriter(Path.Combine(destino, string.Format("{0}.xml", CurrentSettings.m_gMaestraBAL.GetMaestraOutputFileName(row, CurrentSettings.OutputNameFormat))));
                        writer.Write(Acuse);
                        writer.Close();
                        // The log entry names the file as Serie-Folio, such as "A-123.xml",
                        // together with the row's Origen.
                        CLS_Bitacora_BAL.pushBitacoraSAT("Descargas de XML", string.Format("{0}-{1}.xml", row.Serie, row.Folio), "", 0, "Descarga OK", row.Origen, "");
                      }
                      else
                      {
                        msgerror = string.Format("La factura con UUID [{0}] no contiene Acuse de Cancelación.{1}Verifique si el comprobante fue Importado de Facturak a Guardata", row.uuid, Environment.NewLine);
                        MessageBox.Show(msgerror);
                      }
                    }
                    catch (Exception ex)
                    {
                      // Any other failure is rethrown with only its message, which stops the loop.
                      // Files already written stay, and the outer catch shows the message.
                      throw new Exception(ex.Message);
                    }
                  }
                }
                // msgerror is never cleared, so one document without an acknowledgment is enough
                // to suppress the final success message.
                if (string.IsNullOrEmpty(msgerror))
                {
                  MessageBox.Show("Archivos descargados correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
              }
            }
          }
        }
        catch (Exception ex)
        {
          MessageBox.Show(ex.Message);
        }
        finally
        {
          TempGridCheckMarkSelection?.ClearSelection();
          this.bEnableEvents = true;
          this.Cursor = Cursors.Default;
        }
      }
    }

    private void ExpandbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      ImportGrid1View.ExpandAllGroups();
    }

    private void ColapsebarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      ImportGrid1View.CollapseAllGroups();
    }

    private void FilterbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      // Each click toggles the auto-filter row between shown and hidden.
      ImportGrid1View.OptionsView.ShowAutoFilterRow = !ImportGrid1View.OptionsView.ShowAutoFilterRow;
    }

    private void SearchbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {

      if (ImportGrid1View.IsFindPanelVisible)
      {
        ImportGrid1View.HideFindPanel();
      }
      else
      {
        ImportGrid1View.ShowFindPanel();
      }
    }

    /// <summary>
    /// Exports the grid to Excel and opens the result. With checked rows the user picks a file and
    /// only selected rows are exported. With none, the whole grid control is exported through a
    /// shared helper.
    /// </summary>
    private void ExportExcelbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      try
      {
        if (TempGridCheckMarkSelection != null && TempGridCheckMarkSelection.SelectedCount > 0)
        {
          int columnCount = 0;
          string path = GetFileName();
          if (!string.IsNullOrEmpty(path))
          {
            columnCount = ImportGrid1View.Columns.Count;
            int i;
            for (i = 0; i <= columnCount - 1; i++)
            {
              // Each column is widened to its best width plus 70 before the export.
              ImportGrid1View.Columns[i].Width = ImportGrid1View.Columns[i].GetBestWidth() + 70;
            }
            ImportGrid1View.OptionsPrint.PrintFooter = false;
            // PrintSelectedRowsOnly limits the export to the view's selected rows; finally sets
            // both print options back.
            ImportGrid1View.OptionsPrint.PrintSelectedRowsOnly = true;
            ImportGrid1View.ExportToXlsx(path, new DevExpress.XtraPrinting.XlsxExportOptions());
            LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(path);
          }
        }
        else
        {
          LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(ImportGrid2Control1);
        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message);
        return;
      }
      finally
      {
        // The finally block runs on both branches, even when no file name was chosen. Every path
        // therefore ends with the check-mark selection cleared, auto width off and the columns
        // best-fitted.
        ImportGrid1View.OptionsPrint.PrintFooter = true;
        ImportGrid1View.OptionsPrint.PrintSelectedRowsOnly = false;
        TempGridCheckMarkSelection?.ClearSelection();
        ImportGrid1View.OptionsView.ColumnAutoWidth = false;
        ImportGrid1View.BestFitColumns(true);
      }
    }

    private void PrintPreviewbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      ImportGrid1View.ShowPrintPreview();
    }

    /// <summary>
    /// Shows the listed money columns as en-US currency with two decimals; all other columns keep
    /// their own text.
    /// </summary>
    private void ImportGrid1View_CustomColumnDisplayText(object sender, CustomColumnDisplayTextEventArgs e)
    {
      // The format info is a clone, so changing its negative pattern affects only this formatting.
      // Pattern 14 puts negatives in parentheses with a space after the symbol: -1234.5 shows as
      // "($ 1,234.50)", while 1234.5 shows as "$1,234.50".
      NumberFormatInfo nfi = (NumberFormatInfo)CultureInfo.CreateSpecificCulture("en-US").NumberFormat.Clone();
      nfi.CurrencyNegativePattern = 14;
      // The text is formatted on every call for every column, before the field name is checked.
      string monto = string.Format(nfi, "{0:c2}", e.Value);
      if (e.Column.FieldName == "TotalMovimientoMXM" ||
          e.Column.FieldName == "Subtotal" ||
          e.Column.FieldName == "Iva" ||
          e.Column.FieldName == "Descuento_MXN" ||
          e.Column.FieldName == "RET_ISR_MXM" ||
          e.Column.FieldName == "RET_IVA_MXM" ||
          e.Column.FieldName == "SubTotal_Mon_Doc" ||
          e.Column.FieldName == "Iva_Mon_Doc" ||
          e.Column.FieldName == "Descuento_Mon_Doc" ||
          e.Column.FieldName == "Total_Mon_Doc" ||
          e.Column.FieldName == "RET_ISR_ORIGINAL" ||
          e.Column.FieldName == "RET_IVA_ORIGINAL"
      )
      {
        e.DisplayText = monto;
      }
    }


    /// <summary>
    /// Supplies values for the unbound columns named in columnasNuevas by looking up each
    /// document's tax amount in dtFacturasImpuestos.
    /// </summary>
    private void ImportGrid1View_CustomUnboundColumnData(object sender, CustomColumnDataEventArgs e)
    {
      if (columnasNuevas.Contains(e.Column.FieldName) && e.IsGetData)
      {
        CLS_gMaestraInfo row = (CLS_gMaestraInfo)e.Row;
        if (row != null && dtFacturasImpuestos != null && dtFacturasImpuestos.Rows.Count > 0)
        {
          // The filter matches the document id and uses the column's field name as the tax key;
          // for ID 42 and column "IVA" it reads ID=42 AND IMP='IVA'. Only the first match is used,
          // and with no match the cell gets no value.
          DataRow[] rows = dtFacturasImpuestos.Select(string.Format("ID={0} AND IMP='{1}'",
                                                                      row.ID,
                                                                      e.Column.FieldName.Trim()));
          if (rows.Length > 0)
          {
            // IMPORTE goes through its string form and is parsed with the current culture before
            // ToCurrency receives it together with the row.
            double importe = Convert.ToDouble(rows[0]["IMPORTE"].ToString());
            e.Value = ToCurrency(importe, row);
          }
        }
      }
    }


    private void ImportGrid1View_RowStyle(object sender, RowStyleEventArgs e)
    {
      // Negative row handles, such as group rows, are skipped. A null Cancelado converts to false,
      // so only rows whose value converts to true get the salmon-to-seashell background.
      if (e.RowHandle >= 0 && Convert.ToBoolean(ImportGrid1View.GetRowCellValue(e.RowHandle, ImportGrid1View.Columns["Cancelado"])))
      {
        e.Appearance.BackColor = Color.Salmon;
        e.Appearance.BackColor2 = Color.SeaShell;
      }
    }

    /// <summary>
    /// Saves the view's layout under a name derived from OrigenSeleccionado each time the layout
    /// changes; a failed save is ignored so it cannot interrupt the grid.
    /// </summary>
    private void ImportGrid1View_Layout(object sender, EventArgs e)
    {
      try
      {
        CLS_xtraGridControl gridDal = new CLS_xtraGridControl();
        gridDal.SaveDevexpressLayout(GetNameLayout(OrigenSeleccionado), ImportGrid1View);
      }
      catch
      {

      }
    }

    private void ExportarEspiritbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
    }
    private void ProcesoCreaIndices(string StringConexionEspirit, string Operacion)
    {
    }

    /// <summary>
    /// Resolves a project's system connection string through the license service. Returns an empty
    /// string when the service returns no project, and rethrows any failure with only its message.
    /// </summary>
    private string BuscaConexionEspirit(int IDproy)
    {
      try
      {
        CLS_Project project = new CLS_Project();
        CLS_LicenseServiceProxy licenseService = new CLS_LicenseServiceProxy();
        licenseService.LicenseServiceActive();
        CLS_ProjectInfo proj = new CLS_ProjectInfo();
        proj = licenseService.GetProject(IDproy);
        if (proj != null)
        {
          new CLS_Config99();
          return project.GetConnectionStringsObject(proj).SystemConnectionString;
        }
        return "";
      }
      catch (Exception ex)
      {
        throw new Exception(ex.Message);
      }
    }
    /// <summary>
    /// Same lookup as BuscaConexionEspirit, but returns the project's DbSystem value instead of the
    /// connection string.
    /// </summary>
    private string BuscaBaseDatosEspirit(int IDproy)
    {
      try
      {
        CLS_Project project = new CLS_Project();
        CLS_LicenseServiceProxy licenseService = new CLS_LicenseServiceProxy();
        licenseService.LicenseServiceActive();
        CLS_ProjectInfo proj = new CLS_ProjectInfo();
        proj = licenseService.GetProject(IDproy);
        if (proj != null)
        {
          new CLS_Config99();
          return project.GetConnectionStringsObject(proj).DbSystem;
        }
        return "";
      }
      catch (Exception ex)
      {
        throw new Exception(ex.Message);
      }
    }
    private bool VerificaConexionEspirit(string StringConexionEspirit)
    {
      CLS_ExportarEspirit_BAL espiritBAL = new CLS_ExportarEspirit_BAL();
      return espiritBAL.VerificaConexionEspirit(StringConexionEspirit);
    }
    private bool CompruebaBaseVaciaEspirit(string StringConexionEspirit)
    {
      CLS_ExportarEspirit_BAL espiritBAL = new CLS_ExportarEspirit_BAL();
      return espiritBAL.CompruebaBaseVaciaEspirit(StringConexionEspirit);
    }

    /// <summary>
    /// Runs three checks in order: a connection string, a working connection, then an empty target
    /// database. Each failure shows its own error. Only when all three pass does the handler run
    /// the export steps and make the ExportarEspirit button visible and enabled.
    /// </summary>
    private void TrabajadoresEspiritbarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {

      // IdEspirit goes through Convert.ToInt32, so a value that cannot be converted throws here.
      string StringConexionEspirit = BuscaConexionEspirit(System.Convert.ToInt32(CurrentSettings.IdEspirit));
      if (!string.IsNullOrEmpty(StringConexionEspirit))
      {
        ExisteConexion = VerificaConexionEspirit(StringConexionEspirit);
        if (ExisteConexion)
        {
          BaseVacia = CompruebaBaseVaciaEspirit(StringConexionEspirit);
          if (BaseVacia)
          {

            ProcesoCreaIndices(StringConexionEspirit, "C");
            ProcesoExportarCatalogos(StringConexionEspirit);
            ProcesoExportarTrabajadores(StringConexionEspirit);
            ProcesoCreaIndices(StringConexionEspirit, "B");

            ExportarEspiritbarButtonItem.Visibility = BarItemVisibility.Always;
            ExportarEspiritbarButtonItem.Enabled = true;
          }
          else
          {
            MessageBox.Show("Error la Base de Datos Espirit no Esta Vacia o no es la Base para Exportar XML.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error);
          }
        }
        else
        {
          MessageBox.Show("Error en Conexion a Base de Datos Espirit.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
      }
      else
      {
        MessageBox.Show("No fue Posible Obtener la Información del Proyecto Espirit.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }

    private void ClientPanel_Paint(object sender, PaintEventArgs e)
    {

    }

    private void ImportGrid2Control1_Click(object sender, EventArgs e)
    {

    }

    /// <summary>
    /// Sends the UUIDs of the checked documents to UpdateTaxs in batches, awaiting each batch, or
    /// opens xANU210010 when nothing is checked. This handler does not use bEnableEvents; keeping
    /// the button disabled until the work ends is what prevents a second run.
    /// </summary>
    private async void ImportebarButtonItem_ItemClick(object sender, ItemClickEventArgs e)
    {
      try
      {
        ImportebarButtonItem.Enabled = false;
        int count = 0;

        // A null Source returns at once, and finally still re-enables the button.
        if (Source == null) { return; }
        if (TempGridCheckMarkSelection != null)
        {
          if (TempGridCheckMarkSelection.SelectedCount > 0)
          {
            for (int i = 0; i < TempGridCheckMarkSelection.SelectedCount; i++)
            {
              var row = TempGridCheckMarkSelection.GetSelectedRow(i) as CLS_gMaestraInfo;
              // ListUuid is a comma-separated list of quoted UUIDs, such as "'u1','u2'". A UUID
              // already contained in the text is not added again.
              if (!ListUuid.Contains(row.uuid))
              {
                ListUuid += string.IsNullOrEmpty(ListUuid) ? string.Format("'{0}'", row.uuid) : string.Format(",'{0}'", row.uuid);
              }
              // count is 0 on the first row and is reset to 0 just before its increment. So the
              // first batch closes after 25,000 rows and each later one after 24,999, and the last
              // checked row always closes a batch.
              if (count == 24999 || i == (TempGridCheckMarkSelection.SelectedCount - 1))
              {
                // UpdateTaxs runs in a task from Task.Factory.StartNew and is awaited, so the UI
                // stays responsive while the loop pauses until the batch ends; ListUuid is cleared
                // only afterwards.
                await Task.Factory.StartNew(() =>
                {
                  // lastBatch is true only for the batch closed by the final checked row.
                  bool lastBatch = i == (TempGridCheckMarkSelection.SelectedCount - 1);
                  UpdateTaxs(TempGridCheckMarkSelection.SelectedCount, lastBatch);
                });
                ListUuid = string.Empty;
                count = 0;
              }
              count++;
            }
          }
          else
          {
            xANU210010 f = new xANU210010();
            f.ShowDialog();
          }
        }
        else
        {
          xANU210010 f = new xANU210010();
          f.ShowDialog();
        }
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message + Environment.NewLine + ex.StackTrace, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
      }
      finally
      {
        ImportebarButtonItem.Enabled = true;
      }
    }


    private void ProcesoExportarTrabajadores(string StringConexionEspirit)
    {
    }
    private void ProcesoExportarCatalogos(string StringConexionEspirit)
    {
    }
  }
}
