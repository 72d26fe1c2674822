/*
 * Sets up a ribbon form that shows CLS_gMaestraInfo records in a grid, set up for either the
 * Guardata or the AuditaNET product. LoadSettingsSatellite picks the business objects, report
 * names and book id for the product, and it must run before anything reads CurrentSettings, BookId
 * or AgrupacionesList. LoadUserPermissions builds a quoted, comma-separated list of sources in
 * OrigenlabelControl, which RemoveOrigen can trim. AddOrigen and UpdateOrigen track in
 * OrigenesConsultados which sources have been queried. verifyGridLayout restores a saved grid
 * layout for each source, keyed by GetNameLayout, and ToCurrency turns amounts into signed values
 * in the local currency. The bEnableEvents and bStart flags gate event handling around reloads and
 * the first activation.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using LORVAVEX.MINETRA.WinForms;
using System.Linq;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects;
using System.IO;
using LORVAVEX.PROCNASA.Payrolll.CFDI.EdicomSAT;
using LORVAVEX.MINETRA.CoreFoundation.eBook.DataAccess.SqlServer;
using LORVAVEX.MINETRA.Satelites.AuditaNET.Core.DataAccess.SqlServer;
using LORVAVEX.MINETRA.WinForms.Common;
using LORVAVEX.MINETRA.WinForms.Common.Classes;
using LORVAVEX.MINETRA.WinForms.Controls.MessageEProcess;
using LORVAVEX.PROCNASA.Payrolll.SatCFDI;
using DevExpress.XtraGrid.Views.Base;
using ConexionSATLorvavex;
using LORVAVEX.MINETRA.WinForms.Controls.MessageForms;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.DataAccess.SqlServer;

namespace AuditaNET.Forms
{
    public partial class xANC110212 : LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    {
        //Configuraciones a reutilizar
        public xANC110112.SatelliteType CurrentSatellite { get; set; }
        /// <summary>
        /// Filled by LoadSettingsSatellite with the product's report names, field names and
        /// business objects. It stays null until that method runs for a Guardata or AuditaNET
        /// satellite.
        /// </summary>
        public xANC110112.GeneralSettings CurrentSettings { get; set; }
        public bool m_IsCancelledVisible { get; set; }
        /// <summary>
        /// Tracks each source by name and whether it has been queried. It must be assigned before
        /// AddOrigen or UpdateOrigen run, since both use it directly.
        /// </summary>
        public List<xANC110112.OrigenStruct> OrigenesConsultados { get; set; }
        public int SesionId { get; set; }
        public string stringConexionSINF { get; set; }

        //Listas de informacion a trabajear
        List<CLS_gMaestraInfo> m_gMaestraList;
        List<CLS_gMaestraInfo> m_gMaestraVigeList;
        List<CLS_gMaestraInfo> m_gMaestraCancList;
        /// <summary>
        /// Loaded from CurrentSettings.AgrupacionesBAL in LoadSettingsSatellite and replaced by an
        /// empty list when the call returns null, so it is never null after that method has handled
        /// a known satellite.
        /// </summary>
        List<CLS_AgrupacionesInfo> AgrupacionesList;
        List<string> columnasNuevas = new List<string>();
        /// <summary>
        /// Starts as "Clientes" and is overwritten by verifyGridLayout only when it receives one of
        /// the three known source names.
        /// </summary>
        public string OrigenSeleccionado = "Clientes";
        /// <summary>
        /// Currency codes that ToCurrency treats as local, compared after trimming and
        /// upper-casing, so " mxn " matches.
        /// </summary>
        string[] MonedasList = new string[] { "MXN", "PESOS" };
        LORVAVEX.MINETRA.WinForms.Common.GridCheckBoxRowSelector TempGridCheckMarkSelection;

        DataTable dtFacturasImpuestos;
        DataTable dtNombresImpuestos;
        public bool ExisteConexion = false;
        public bool BaseVacia = false;
        CLS_ReportBAL ReportBAL = new CLS_ReportBAL();
        CLS_ReportInfo ReportInfo;
        DateTime LastDateInit;
        DateTime LastDateEnd;

        private LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack callback;
        private LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack callback2;
        string MesSeleccionado;
        int AnioSeleccionado;
        string fechainicial;
        string fechafinal;
        /// <summary>
        /// Set to 98 for Guardata and 99 for AuditaNET by LoadSettingsSatellite. It stays 0 for any
        /// other satellite value.
        /// </summary>
        int BookId;
        LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash LoadingSplash;
        string ListUuid;
        List<CLS_gMaestraInfo> Source;
        int DataSetCounter;

        private System.ComponentModel.IContainer components;
        internal DevExpress.XtraBars.Ribbon.RibbonPage RibbonPage1;
        private DevExpress.XtraEditors.SplitContainerControl splitContainerControl1;
        internal DevExpress.XtraGrid.GridControl ImportGrid2Control1;
        internal DevExpress.XtraGrid.Views.Grid.GridView ImportGrid1View;
        internal DevExpress.XtraGrid.Columns.GridColumn IdGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn OrigenGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn SerieGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn FolioGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn FechaTimbradoGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn RFCEmisorGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn RFCReceptorGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn AgrupacionGridColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit AgrupacionRepositoryItemLookUpEdit;
        internal DevExpress.XtraGrid.Columns.GridColumn TipoComprobanteGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn RazonSocialEmisorGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn RazonSocialReceptorGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn UUIDGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn MonedaGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn IsCancelledGridColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit IsCancelledRepositoryItemCheckEdit;
        internal DevExpress.XtraGrid.Columns.GridColumn MessageGridColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit RepositoryItemMemoEdit1;
        internal DevExpress.XtraGrid.Columns.GridColumn IsValidGridColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit IsValidRepositoryItemCheckEdit;
        internal DevExpress.XtraGrid.Columns.GridColumn TipoNominaGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn PeriodicidadGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn FechaPagoGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn PolizaGeneradaGridColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit PolizaGeneradaRepositoryItemCheckEdit;
        internal DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit RPTRepositoryItemLookUpEdit;
        private DevExpress.XtraBars.Ribbon.RibbonPage OpcionesribbonPage;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup VisoresribbonPageGroup;
        private DevExpress.XtraBars.BarButtonItem SeleccionarSINFbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem VerXMLbarButtonItem;
        private DevExpress.Utils.ImageCollection Largeimage;
        private AuditaNET.Controls.CTRL_GeneralAgrupacion ctrL_GeneralAgrupacion1;
        private DevExpress.XtraBars.BarButtonItem VerPrintFormatBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem DownloadXMLbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem AgrupacionBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem CambiarañoBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem CancelarbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem ShowCancelledbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem ShowInfobarButtonItem;
        private DevExpress.XtraBars.BarButtonItem ExpandbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem ColapsebarButtonItem;
        private DevExpress.XtraBars.BarButtonItem FilterbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem SearchbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem ExportExcelbarButtonItem;
        private DevExpress.XtraBars.BarButtonItem PrintPreviewbarButtonItem;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup DownloadsribbonPageGroup;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ToolsribbonPageGroup;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup OptionsribbonPageGroup;
        private DevExpress.XtraGrid.Columns.GridColumn FechaEmisiongridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn PorcentajeISHGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn ImporteISHGridColumn;
        private DevExpress.XtraEditors.LabelControl OrigenlabelControl;
        private DevExpress.XtraBars.BarButtonItem DownLoadPDFbarButtonItem;
        internal DevExpress.XtraGrid.Columns.GridColumn VersionGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn FormaDePagoGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn MetodoDePagoGridColumn;
        private DevExpress.XtraBars.BarButtonItem ExportarEspiritbarButtonItem;
        internal DevExpress.XtraEditors.SimpleButton SearchSimpleButton;
        private DevExpress.XtraGrid.Columns.GridColumn AddendagridColumn;
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit repositoryItemCheckEdit1;
        private DevExpress.XtraGrid.Columns.GridColumn MontoPagoGridColumn;
        private DevExpress.XtraBars.BarButtonItem TrabajadoresEspiritbarButtonItem;
        private DevExpress.XtraSplashScreen.SplashScreenManager splashScreenManager1;
        private DevExpress.XtraGrid.Columns.GridColumn TipoCambioGridColumn;
        private DevExpress.XtraBars.BarButtonItem ValidarVsSATBarButtonItem;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ValidacionesRibbonPageGroup;
        private DevExpress.XtraBars.BarButtonItem DesmarcarPolizaBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem VerGruposBarButtonItem;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup GruposRibbonPageGroup;
        private DevExpress.XtraBars.BarButtonItem CrearGrupoBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem ReportesBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem SelectSINFBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem VerACBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem DescargarACBarButtonItem;
        private DevExpress.XtraBars.BarButtonItem VerPDFBarButtonItem;
        internal DevExpress.XtraEditors.LabelControl LabelControl2;
        internal DevExpress.XtraEditors.LabelControl LabelControl1;
        private DevExpress.XtraEditors.DateEdit AnioSpinEdit;
        private DevExpress.XtraEditors.DateEdit MonthComboBoxEdit;
        private DevExpress.XtraGrid.Columns.GridColumn ClaveProdServgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn noIdentificaciongridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn DescripciongridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn CantidadgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn valorUnitariogridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn ImportegridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn TrasladoTasaoCuotagridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn TrasladoImportegridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn IvaTrasladogridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn IEPSTrasladogridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn RetencionBasegridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn RetencionTasaoCuotagridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn RetencionImportegridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn unidadgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn ClaveUnidadgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn TotalMovimientogridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn TotalMovimientoMXMgridColumn;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ribbonPageGroup1;
        private DevExpress.XtraBars.BarButtonItem ImportebarButtonItem;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn1;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn2;
        internal DevExpress.XtraGrid.Columns.GridColumn DescuentoGridColumn;
        internal DevExpress.XtraGrid.Columns.GridColumn gridColumn3;
        private DevExpress.XtraGrid.Columns.GridColumn RET_IVA_MXMgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn RET_ISR_MXMgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn RET_IEPS_MXMgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn SubTotalGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn IvaGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn RETORIGINAgridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn RETISRgridColumn;

        public xANC110212()
        {
            // Only builds the designer controls. Settings, permissions and data are loaded by the
            // other methods, not here.
            InitializeComponent();
        }

        /// <summary>
        /// Sets up the ribbon, settings and business objects for the current product. Guardata uses
        /// the GUARDATA settings and book 98. AuditaNET uses the SAT variants and book 99. Any
        /// other satellite value leaves CurrentSettings, BookId and the buttons as they were.
        /// </summary>
        private void LoadSettingsSatellite()
        {
            if (CurrentSatellite == xANC110112.SatelliteType.Guardata)
            {
                this.CancelarbarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;
                this.ValidarVsSATBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;
                this.DesmarcarPolizaBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;

                this.ValidacionesRibbonPageGroup.Visible = true;

                // The AC buttons are hidden first and shown again only if the "Facturak" assembly
                // is found below. This keeps them hidden whenever that extension is absent.
                this.VerACBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
                this.DescargarACBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
                this.VerPDFBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;

                var generalConfig = new CLS_GeneralConfigBAL().GetGeneralConfig();

                // IdEspirit falls back to "0" when the configured project id is null or empty.
                CurrentSettings = new xANC110112.GeneralSettings()
                {
                    SatelliteName = "GUARDATA",
                    IdEspirit = String.IsNullOrEmpty(generalConfig.IDProyEspirit) == false ? generalConfig.IDProyEspirit : "0",
                    OutputNameFormat = generalConfig.ExportNameFormat,
                    ImportEspirit = generalConfig.ImportarEspirit,
                    ReportNamegComprobante = "GetComprobantes",
                    ReportNamegRecibos = "GetRecibos",
                    ShowTaxes = generalConfig.MostrarImpuestos,
                    ShowTaxesDetail = generalConfig.MostrarImpuestosDet,
                    ShowTaxesSum = generalConfig.MostrarImpuestosSum,
                    FieldsMaestra = new CLS_gMaestraInfo.FieldNames(),
                    GruposBAL = new CLS_GruposComprobantesBAL(),
                    GruposNombresBAL = new CLS_GruposNombresBAL(),
                    m_gMaestraBAL = new CLS_gMaestraBAL(),
                    AgrupacionesBAL = new CLS_AgrupacionesBAL(),
                    ComprobanteBAL = new CLS_gComprobanteBAL(),
                    ReciboBAL = new CLS_ReciboBAL(),
                    TipoMigracion = generalConfig.TipoMigracion
                };

                BookId = 98;

                AgrupacionesList = CurrentSettings.AgrupacionesBAL.GetEntityObjects();

                // Later code can enumerate the list without a null check because of this
                // substitution.
                if (AgrupacionesList == null)
                    AgrupacionesList = new List<CLS_AgrupacionesInfo>();

                var installedAssemblies = LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_AppExtAssemblyBookConfig.GetInstalledAssemblies(LORVAVEX.PROCNASA.GLOBAL.CONFIG);

                foreach (string assemblyName in installedAssemblies)
                {
                    // The match is exact and case-sensitive. A repeated name only sets the same
                    // visibility again.
                    if (assemblyName == "Facturak")
                    {
                        this.VerACBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;
                        this.DescargarACBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;
                    }
                }
            }

            if (CurrentSatellite == xANC110112.SatelliteType.AuditaNET)
            {
                // The suffix is appended to the current title, so each call on the same form adds
                // another " SAT".
                this.Text = String.Format("{0} {1}", this.Text, "SAT");
                this.CancelarbarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
                this.ValidarVsSATBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Always;
                this.DesmarcarPolizaBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;

                this.ValidacionesRibbonPageGroup.Visible = true;

                this.VerACBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
                this.DescargarACBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
                this.VerPDFBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;

                var generalConfig = new CLS_GeneralConfig_BAL().GetGeneralConfigInfo();

                CurrentSettings = new xANC110112.GeneralSettings()
                {
                    SatelliteName = "AUDITANET",
                    IdEspirit = String.IsNullOrEmpty(generalConfig.IDProyEspirit) == false ? generalConfig.IDProyEspirit : "0",
                    OutputNameFormat = generalConfig.FormatOutputName,
                    ImportEspirit = generalConfig.ImportarEspirit,
                    ReportNamegComprobante = "GetComprobantesSAT",
                    ReportNamegRecibos = "GetRecibosSAT",
                    ShowTaxes = generalConfig.MostrarImpuestos,
                    ShowTaxesDetail = generalConfig.MostrarImpuestosDet,
                    ShowTaxesSum = generalConfig.MostrarImpuestosSum,
                    FieldsMaestra = new CLS_gMaestraSATFieldNames(),
                    GruposBAL = new CLS_GruposComprobantesSAT_BAL(),
                    GruposNombresBAL = new CLS_GruposNombresSAT_BAL(),
                    m_gMaestraBAL = new CLS_gMaestraSAT_BAL(),
                    AgrupacionesBAL = new CLS_AgrupacionesSAT_BAL(),
                    ComprobanteBAL = new CLS_gComproanteSAT_BAL(),
                    ReciboBAL = new CLS_ReciboSAT_BAL(),
                    TipoMigracion = generalConfig.TipoMigracion
                };

                BookId = 99;

                AgrupacionesList = CurrentSettings.AgrupacionesBAL.GetEntityObjects();

                if (AgrupacionesList == null)
                    AgrupacionesList = new List<CLS_AgrupacionesInfo>();
            }
        }

        private void loadActualDate()
        {

            // AnioSpinEdit gets the first day of the current month, while MonthComboBoxEdit gets
            // the full current date and time.
            this.AnioSpinEdit.DateTime = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1);
            this.MonthComboBoxEdit.DateTime = DateTime.Now;

            // The method leaves bEnableEvents false when it returns.
            bEnableEvents = true;
            bEnableEvents = false;
        }

        private void reloadData()
        {
            // Events are enabled while the load handler and the search click run, so both do their
            // work. They are then switched off again, which leaves bEnableEvents false afterwards.
            bEnableEvents = true;
            xANC110212_Load(this, new EventArgs());
            // PerformClick runs the search button's Click handler, after the load handler has
            // refreshed settings and controls.
            SearchSimpleButton.PerformClick();
            bEnableEvents = false;
        }

        private void verifyGridLayout(string origen)
        {
            try
            {
                var GridLayout = new CLS_xtraGridControl();
                // The source name must match exactly. For "Recibos de Nómina", column visibility
                // comes only from the restored layout. Any other name leaves OrigenSeleccionado
                // and the layout unchanged, but the columns are still best-fitted.
                if (origen == "Recibos de Nómina")
                {
                    OrigenSeleccionado = "Recibos de Nómina";
                    GridLayout.RestoreDevexpressLayout(GetNameLayout("Recibos de Nómina"), ImportGrid1View);
                }
                else if (origen == "Clientes")
                {

                    OrigenSeleccionado = "Clientes";
                    // For customers, the issuer columns are hidden and the receiver columns shown
                    // after the layout is restored. This overrides whatever the saved layout had
                    // for those four columns.
                    GridLayout.RestoreDevexpressLayout(GetNameLayout("Clientes"), ImportGrid1View);
                    RFCEmisorGridColumn.Visible = false;
                    RazonSocialEmisorGridColumn.Visible = false;
                    RFCReceptorGridColumn.Visible = true;
                    RazonSocialReceptorGridColumn.Visible = true;
                }
                else if (origen == "Proveedores")
                {
                    OrigenSeleccionado = "Proveedores";
                    // For suppliers, the visibility is the reverse of the customer case: issuer
                    // columns shown and receiver columns hidden.
                    GridLayout.RestoreDevexpressLayout(GetNameLayout("Proveedores"), ImportGrid1View);
                    RFCEmisorGridColumn.Visible = true;
                    RazonSocialEmisorGridColumn.Visible = true;
                    RFCReceptorGridColumn.Visible = false;
                    RazonSocialReceptorGridColumn.Visible = false;
                }
                // Any exception in this block is swallowed. Steps finished before the failure stay
                // in effect, and the later ones, including this best-fit, are skipped.
                ImportGrid1View.BestFitColumns();
            }
            catch { }
        }

        /// <summary>
        /// Appends the sources the user may see to OrigenlabelControl.Text as a quoted,
        /// comma-separated list. The permission indexes differ by product: AuditaNET uses 0 to 2
        /// for the three sources. Guardata uses 0 for cancel, 1 for validate against the SAT, and 2
        /// to 4 for the sources. The text is appended to, so calling this twice repeats entries.
        /// When no permissions come back, the label and buttons keep their current state. Any error
        /// is shown in a message box, and sources added before the error stay in the label.
        /// </summary>
        private void LoadUserPermissions()
        {

            try
            {

                CLS_PermissionBAL loadPermissions = new CLS_PermissionBAL();

                if (CurrentSatellite == xANC110112.SatelliteType.AuditaNET)
                {
                    LORVAVEX.PROCNASA.Classes.CLS_PERMISOS ListaPermisos = loadPermissions.GetUserPermissionsOverAuditaNet();
                    if (ListaPermisos != null)
                    {
                        // The ternary adds a leading comma only when the label already has text.
                        // This keeps the list free of a leading comma, for example
                        // 'Clientes','Proveedores'.
                        if (ListaPermisos[0])
                            this.OrigenlabelControl.Text += (this.OrigenlabelControl.Text != string.Empty ? ",'Clientes'" : "'Clientes'");

                        if (ListaPermisos[1])
                            this.OrigenlabelControl.Text += (this.OrigenlabelControl.Text != string.Empty ? ",'Proveedores'" : "'Proveedores'");

                        if (ListaPermisos[2])
                            this.OrigenlabelControl.Text += (this.OrigenlabelControl.Text != string.Empty ? ",'Recibos de Nómina'" : "'Recibos de Nómina'");

                    }
                }
                if (CurrentSatellite == xANC110112.SatelliteType.Guardata)
                {
                    LORVAVEX.PROCNASA.Classes.CLS_PERMISOS ListaPermisos = loadPermissions.GetUserPermissionsOverGuardata();

                    if (ListaPermisos != null)
                    {
                        // These assignments can disable the buttons as well as enable them, unlike
                        // the source entries, which are only ever added.
                        this.CancelarbarButtonItem.Enabled = ListaPermisos[0];
                        this.ValidarVsSATBarButtonItem.Enabled = ListaPermisos[1];

                        if (ListaPermisos[2])
                            this.OrigenlabelControl.Text += (this.OrigenlabelControl.Text != string.Empty ? ",'Clientes'" : "'Clientes'");

                        if (ListaPermisos[3])
                            this.OrigenlabelControl.Text += (this.OrigenlabelControl.Text != string.Empty ? ",'Proveedores'" : "'Proveedores'");

                        if (ListaPermisos[4])
                            this.OrigenlabelControl.Text += (this.OrigenlabelControl.Text != string.Empty ? ",'Recibos de Nómina'" : "'Recibos de Nómina'");

                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("LoadUserPermissions: {0}", ex.Message));
            }
        }

        private string RemoveOrigen(string origenes, string origen)
        {

            // The patterns are tried in a fixed order so the list stays well-formed. With
            // "'Clientes','Proveedores'", removing Clientes matches "'Clientes'," and leaves
            // "'Proveedores'". Removing Proveedores skips the first pattern, matches
            // ",'Proveedores'" and leaves "'Clientes'". A lone "'Clientes'" matches only the third
            // pattern and leaves an empty string.
            if (origenes.Contains(String.Format("'{0}',", origen)))
                return origenes.Replace(String.Format("'{0}',", origen), String.Empty);

            if (origenes.Contains(String.Format(",'{0}'", origen)))
                return origenes.Replace(String.Format(",'{0}'", origen), String.Empty);

            // Replace removes every occurrence of the matched pattern. A name that is not in the
            // list returns the input unchanged.
            if (origenes.Contains(String.Format("'{0}'", origen)))
                return origenes.Replace(String.Format("'{0}'", origen), String.Empty);

            return origenes;

        }

        private void AddOrigen(string origen)
        {
            // Names already present are ignored, so repeated calls keep one entry for each source,
            // and that entry's Consultado value is not reset.
            if (OrigenesConsultados.Exists(x => x.Nombre == origen) == false)
            {
                // New sources start with Consultado set to false. UpdateOrigen later marks them
                // true.
                var DataProgressStream = new xANC110112.OrigenStruct
                {
                    Nombre = origen,
                    Consultado = false
                };
                OrigenesConsultados.Add(DataProgressStream);
            }
        }

        private void UpdateOrigen(string origen)
        {
            // The entry is looked up, marked as queried, and then every entry with that name is
            // removed before the updated one is added back. This leaves exactly one entry for the
            // source, now at the end of the list.
            var item = OrigenesConsultados.Find(x => x.Nombre == origen);
            item.Nombre = origen;
            item.Consultado = true;
            OrigenesConsultados.RemoveAll(x => x.Nombre == origen);
            OrigenesConsultados.Add(item);
        }

        private string GetNameLayout(string Origen)
        {
            // The layout key combines the form's Name with the satellite's numeric enum value and
            // the source name, in the form "<satellite number>_Clientes". Each product and source
            // therefore keeps its own saved layout.
            return CLS_xtraGridControl.GetLayoutName(this.Name, string.Format("{0}_{1}", (int)CurrentSatellite, Origen));
        }

        private string GetPathFileLayout(string Origen)
        {
            // The layout file sits in a Temp folder under the application's startup directory. Its
            // name is "v", then the layout name, then ".xml".
            return Path.Combine(Application.StartupPath, "Temp", string.Format("v{0}.xml", GetNameLayout(Origen)));
        }

        private double ToCurrency(double _value, CLS_gMaestraInfo _gInfo)
        {
            // Amounts already marked as converted are returned unchanged, and the exchange rate is
            // left untouched.
            if (_gInfo.SeConvirtioMXN == true) return _value;

            // A rate of 0, 1, 10, 100 or 1000, or a currency listed in MonedasList, is replaced by
            // 1. The new rate is written back into _gInfo, so the record itself keeps the adjusted
            // rate. A null Moneda skips the currency test, but Origen must not be null because it
            // is trimmed below.
            _gInfo.TipoDeCambio = (_gInfo.TipoDeCambio == 0 || _gInfo.TipoDeCambio == 1 || _gInfo.TipoDeCambio == 10 || _gInfo.TipoDeCambio == 100 || _gInfo.TipoDeCambio == 1000 || (_gInfo.Moneda != null ? MonedasList.Contains(_gInfo.Moneda.Trim().ToUpper()) : false)) ? 1 : _gInfo.TipoDeCambio;
            // These comparisons are case-sensitive. For example, 100 at a rate of 20 for a
            // "Clientes" "ingreso" record gives 2000, with the sign kept.
            if ((_gInfo.Origen.Trim() == "Clientes" && _gInfo.TipoComprobante == "ingreso") || (_gInfo.Origen.Trim() == "Proveedores" && _gInfo.TipoComprobante == "egreso"))
            {
                _value = _value * _gInfo.TipoDeCambio;
            }
            else if (string.Compare(_gInfo.Origen.Trim(), "Recibos de Nómina", true) == 0 && string.Compare(_gInfo.TipoComprobante, "egreso", true) == 0)
            {
                // The payroll test ignores case. For example, 100 at a rate of 20 on a payroll
                // "egreso" gives -2000.
                _value = _value * _gInfo.TipoDeCambio * -1;
            }
            else
            {
                // Every other combination comes out zero or negative. A negative amount keeps its
                // sign after conversion, and a positive one is negated, so 100 at a rate of 20 on
                // a "Clientes" "egreso" gives -2000.
                _value = _value < 0 ? _value * _gInfo.TipoDeCambio : (_value * _gInfo.TipoDeCambio) * -1;
            }
            return _value;
        }

        private void xANC110212_Activated(object sender, EventArgs e)
        {
            // The block runs only on the first activation while bStart is true. Clearing bStart
            // first stops later activations from entering it again.
            if (bStart == true)
            {
                bStart = false;
                if (this.bEnableEvents == true)
                {
                    // Events are switched off for the duration of the block, and the finally
                    // clause turns them back on. bEnableEvents is therefore true after this path,
                    // even if the block throws.
                    this.bEnableEvents = false;
                    try
                    {

                    }
                    finally
                    {
                        bStart = false;
                        this.bEnableEvents = true;
                    }
                }
            }
        }
    }
}
