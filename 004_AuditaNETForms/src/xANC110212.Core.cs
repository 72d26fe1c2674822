/*
 * Recalculates product taxes for the invoices whose UUIDs are held in ListUuid, and reports
 * progress to the form through callback events. UpdateTaxs first signals SHOWLOADING, loads the
 * invoice XML rows for those UUIDs, and hands them, with the same callback, to the business layer.
 * When IsUpdate is true it then signals HIDELOADING and UPDATEGRID, in that order. Any exception
 * becomes an ERROR event instead of propagating. The file also asks the user for an Excel save
 * path and disposes the designer components.
 */
using System;
using System.Data;
using System.Runtime;
using System.Windows.Forms;
using LORVAVEX.MINETRA;
using LORVAVEX.MINETRA.Crystal;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.WinForms;
using LORVAVEX.PROCNASA;
using LORVAVEX.PROCNASA.BackgroundTask;

namespace AuditaNET.Forms
{
    public partial class xANC110212 : eBookGeneralRibbonForm
    {
        #region Metodos Core de la clase
        /// <summary>
        /// Total is passed unchanged to the business-layer recalculation.
        /// </summary>
        private void UpdateTaxs(int Total, bool IsUpdate)
        {
            try
            {
                // Realizamos el llamado
                callback.FireEvent(new CLS_BackgroundResponseInfo
                {
                    StepCustom = "SHOWLOADING",
                    MssgGral = "Espere un momento",
                    MssgDet = "Procesando..."
                });
                //Classes
                CLS_ImpuestoProductoBAL bal = new CLS_ImpuestoProductoBAL();
                // An empty or null UUID list skips the query entirely.
                if (!string.IsNullOrEmpty(this.ListUuid))
                {
                    DataTable dataTbl = bal.GetXmlsByUuid(this.ListUuid);
                    // A null or empty table means there are no invoices to recalculate.
                    if (dataTbl != null && dataTbl.Rows.Count > 0)
                    {
                        // The callback is shared so the business layer can report its own progress
                        // events.
                        bal.ImpuestoProductosBradevik(Total, dataTbl, this.callback);
                    }
                }

                // When IsUpdate is set, the loading screen is hidden and the grid refreshed
                // even if no invoices were found or recalculated, or the UUID list was empty.
                if (IsUpdate)
                {
                    // Realizamos el llamado
                    callback.FireEvent(new CLS_BackgroundResponseInfo
                    {
                        StepCustom = "HIDELOADING"
                    });

                    // Realizamos el llamado con la información del registro
                    callback.FireEvent(new CLS_BackgroundResponseInfo
                    {
                        StepCustom = "UPDATEGRID"
                    });
                }
            }
            catch (Exception ex)
            {
                // The message is prefixed with the method name so the source of the error is
                // visible.
                callback.FireEvent(new CLS_BackgroundResponseInfo
                {
                    StepCustom = "ERROR",
                    MssgError = string.Format("UpdateTaxs: {0}", ex.Message)
                });
            }
        }

        private string GetFileName()
        {
            SaveFileDialog saveDialog = new SaveFileDialog()
            {
                DefaultExt = "xlsx",
                Filter = "Documentos de Excel(*.xlsx)|*.xlsx",
                RestoreDirectory = true,
                Title = "Indique el nombre del archivo a guardar."
            };

            // The dialog result is not checked, so callers must treat an empty string as a
            // cancelled dialog.
            saveDialog.ShowDialog();

            return saveDialog.FileName;
        }
        #endregion

        #region Codigo generado por el diseñador
        protected override void Dispose(bool disposing)
        {
            // components stays null when the designer created no components.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
    }
}
