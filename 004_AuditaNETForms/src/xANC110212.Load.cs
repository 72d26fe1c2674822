/*
 * Loads the form and runs its search: settings, period and permissions come first, the row
 * selector and callback are made only when absent, the user's origins are registered, and
 * bEnableEvents is set only after the first search has run. The search reads the period from the
 * date editors and re-parses the origins from OrigenlabelControl's comma-separated text on each
 * run. It then fetches that period's CFDI and adds one unbound decimal column for each tax name
 * not seen before. Background events are queued onto the form's thread, where they drive the wait
 * form, a repeat search on UPDATEGRID or an error message.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.XtraGrid.Columns;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.MINETRA.WinForms.Common;
using LORVAVEX.PROCNASA.BackgroundTask;

namespace AuditaNET.Forms
{
    public partial class xANC110212
    {
        /// <summary>
        /// Loads the chosen satellite's settings, the current period and the user's origins, restores the grid layout of
        /// the first origin and searches.
        /// </summary>
        private void xANC110212_Load(object sender, EventArgs e)
        {
            LoadSettingsSatellite();
            loadActualDate();
            LoadUserPermissions();
            // These are made only when absent, so an existing selector or callback, with the
            // handler already attached to it, is reused rather than doubled.
            if (TempGridCheckMarkSelection == null)
                TempGridCheckMarkSelection = new GridCheckBoxRowSelector(ImportGrid1View);
            if (callback == null)
            {
                callback = new CLS_BackgroundCallBack();
                // BeginInvoke queues the handler on the form's thread and returns at once, so
                // events reach the controls only on that thread, even ones raised from a worker
                // thread.
                callback.BackgroundEvent += info => BeginInvoke(new Action(() => OnBackgroundEvent(info)));
            }
            ListUuid = string.Empty;
            if (OrigenesConsultados == null)
                OrigenesConsultados = new List<xANC110112.OrigenStruct>();
            List<string> origenes = Origenes();
            origenes.ForEach(AddOrigen);
            // Origins written as 'A', 'B','A' give A and B, and A's layout is restored; with no
            // origins, OrigenSeleccionado's layout is used.
            verifyGridLayout(origenes.DefaultIfEmpty(OrigenSeleccionado).First());
            SearchSimpleButton.PerformClick();
            bEnableEvents = true;
        }

        /// <summary>The origins the user may see, as listed in OrigenlabelControl.</summary>
        private List<string> Origenes() =>
            OrigenlabelControl.Text.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(o => o.Trim().Trim('\'')).Distinct().ToList();

        /// <summary>
        /// Lists the stored CFDI of the chosen year and month and of the user's origins, with their taxes as unbound columns
        /// when the settings show them.
        /// </summary>
        private void SearchSimpleButton_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            try
            {
                AnioSeleccionado = AnioSpinEdit.DateTime.Year;
                // The month is kept as two digits, so month 3 is stored as "03"; the queries get
                // the plain number.
                MesSeleccionado = MonthComboBoxEdit.DateTime.Month.ToString("00");
                List<string> origenes = Origenes();
                m_gMaestraList = CurrentSettings.m_gMaestraBAL.GetEntityObjectsByPeriod(AnioSeleccionado, MonthComboBoxEdit.DateTime.Month, origenes);
                origenes.ForEach(UpdateOrigen);
                dtFacturasImpuestos = CurrentSettings.ShowTaxes ? CurrentSettings.m_gMaestraBAL.GetImpuestos(AnioSeleccionado, MonthComboBoxEdit.DateTime.Month, origenes) : null;
                // A tax already in columnasNuevas from an earlier search is skipped, so each tax
                // column is added once and stays for later periods.
                foreach (string impuesto in dtFacturasImpuestos?.Rows.Cast<DataRow>().Select(r => Convert.ToString(r["IMP"])).Distinct() ?? Enumerable.Empty<string>())
                    if (!columnasNuevas.Contains(impuesto))
                    {
                        columnasNuevas.Add(impuesto);
                        // As an unbound column it takes no values from Source; DevExpress supplies
                        // them through an UnboundExpression or the view's CustomUnboundColumnData
                        // event, and no expression is set here.
                        ImportGrid1View.Columns.Add(new GridColumn { Name = impuesto, Caption = impuesto, FieldName = impuesto, UnboundType = UnboundColumnType.Decimal, Visible = true, Width = 90 });
                    }
                Source = m_gMaestraList;
                ImportGrid2Control1.DataSource = Source;
                ImportGrid1View.BestFitColumns();
            }
            catch (Exception ex)
            {
                // Steps done before the failure keep their effect, such as tax columns already
                // added.
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        /// <summary>The steps UpdateTaxs reports: the wait form, the refreshed grid and the error.</summary>
        private void OnBackgroundEvent(CLS_BackgroundResponseInfo info)
        {
            switch (info.StepCustom)
            {
                case "SHOWLOADING":
                    // The check keeps a repeated SHOWLOADING from opening a second wait form; the
                    // caption and description update either way.
                    if (!splashScreenManager1.IsSplashFormVisible) splashScreenManager1.ShowWaitForm();
                    splashScreenManager1.SetWaitFormCaption(info.MssgGral);
                    splashScreenManager1.SetWaitFormDescription(info.MssgDet);
                    break;
                case "PROGRESS":
                    splashScreenManager1.SetWaitFormDescription(info.MssgDet);
                    break;
                case "HIDELOADING":
                    if (splashScreenManager1.IsSplashFormVisible) splashScreenManager1.CloseWaitForm();
                    break;
                case "UPDATEGRID":
                    SearchSimpleButton.PerformClick();
                    break;
                case "ERROR":
                    // The wait form is closed first so it does not stay over the message box.
                    if (splashScreenManager1.IsSplashFormVisible) splashScreenManager1.CloseWaitForm();
                    MessageBox.Show(info.MssgError, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    break;
            }
        }
    }
}
