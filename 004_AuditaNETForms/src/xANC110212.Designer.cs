namespace AuditaNET.Forms
{
    partial class xANC110212
    {
        /// <summary>
        /// Creates the ribbon, the period and origin bar, and the grid of the stored CFDI, and wires the form's handlers.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.splashScreenManager1 = new DevExpress.XtraSplashScreen.SplashScreenManager(this, typeof(global::LORVAVEX.MINETRA.WinForms.WaitForm1), true, true);
            this.Largeimage = new DevExpress.Utils.ImageCollection();
            this.RibbonPage1 = new DevExpress.XtraBars.Ribbon.RibbonPage { Name = "RibbonPage1", Text = "Comprobantes" };
            this.OpcionesribbonPage = new DevExpress.XtraBars.Ribbon.RibbonPage { Name = "OpcionesribbonPage", Text = "Opciones" };
            this.VisoresribbonPageGroup = new DevExpress.XtraBars.Ribbon.RibbonPageGroup { Name = "VisoresribbonPageGroup", Text = "Visores" };
            this.DownloadsribbonPageGroup = new DevExpress.XtraBars.Ribbon.RibbonPageGroup { Name = "DownloadsribbonPageGroup", Text = "Descargas" };
            this.ToolsribbonPageGroup = new DevExpress.XtraBars.Ribbon.RibbonPageGroup { Name = "ToolsribbonPageGroup", Text = "Herramientas" };
            this.ValidacionesRibbonPageGroup = new DevExpress.XtraBars.Ribbon.RibbonPageGroup { Name = "ValidacionesRibbonPageGroup", Text = "Validaciones", Visible = false };
            this.GruposRibbonPageGroup = new DevExpress.XtraBars.Ribbon.RibbonPageGroup { Name = "GruposRibbonPageGroup", Text = "Grupos" };
            this.OptionsribbonPageGroup = new DevExpress.XtraBars.Ribbon.RibbonPageGroup { Name = "OptionsribbonPageGroup", Text = "Opciones" };
            this.ribbonPageGroup1 = new DevExpress.XtraBars.Ribbon.RibbonPageGroup { Name = "ribbonPageGroup1", Text = "Espirit" };
            DevExpress.XtraBars.BarButtonItem Button(string name, string caption) => new DevExpress.XtraBars.BarButtonItem { Name = name, Caption = caption };
            this.VerXMLbarButtonItem = Button("VerXMLbarButtonItem", "Ver XML");
            this.VerPrintFormatBarButtonItem = Button("VerPrintFormatBarButtonItem", "Ver formato");
            this.VerPDFBarButtonItem = Button("VerPDFBarButtonItem", "Ver PDF");
            this.VerACBarButtonItem = Button("VerACBarButtonItem", "Ver acuse");
            this.ShowCancelledbarButtonItem = Button("ShowCancelledbarButtonItem", "Cancelados");
            this.ShowInfobarButtonItem = Button("ShowInfobarButtonItem", "Información");
            this.ReportesBarButtonItem = Button("ReportesBarButtonItem", "Reportes");
            this.DownloadXMLbarButtonItem = Button("DownloadXMLbarButtonItem", "Descargar XML");
            this.DownLoadPDFbarButtonItem = Button("DownLoadPDFbarButtonItem", "Descargar PDF");
            this.DescargarACBarButtonItem = Button("DescargarACBarButtonItem", "Descargar acuse");
            this.ExportExcelbarButtonItem = Button("ExportExcelbarButtonItem", "Excel");
            this.PrintPreviewbarButtonItem = Button("PrintPreviewbarButtonItem", "Vista previa");
            this.ExpandbarButtonItem = Button("ExpandbarButtonItem", "Expandir");
            this.ColapsebarButtonItem = Button("ColapsebarButtonItem", "Contraer");
            this.FilterbarButtonItem = Button("FilterbarButtonItem", "Filtro");
            this.SearchbarButtonItem = Button("SearchbarButtonItem", "Buscar");
            this.ValidarVsSATBarButtonItem = Button("ValidarVsSATBarButtonItem", "Validar vs SAT");
            this.CancelarbarButtonItem = Button("CancelarbarButtonItem", "Cancelar");
            this.DesmarcarPolizaBarButtonItem = Button("DesmarcarPolizaBarButtonItem", "Desmarcar póliza");
            this.VerGruposBarButtonItem = Button("VerGruposBarButtonItem", "Ver grupos");
            this.CrearGrupoBarButtonItem = Button("CrearGrupoBarButtonItem", "Crear grupo");
            this.SeleccionarSINFbarButtonItem = Button("SeleccionarSINFbarButtonItem", "Seleccionar SINF");
            this.SelectSINFBarButtonItem = Button("SelectSINFBarButtonItem", "SINF");
            this.CambiarañoBarButtonItem = Button("CambiarañoBarButtonItem", "Cambiar año");
            this.AgrupacionBarButtonItem = Button("AgrupacionBarButtonItem", "Agrupación");
            this.TrabajadoresEspiritbarButtonItem = Button("TrabajadoresEspiritbarButtonItem", "Carga inicial Espirit");
            this.ExportarEspiritbarButtonItem = Button("ExportarEspiritbarButtonItem", "Exportar a Espirit");
            this.ExportarEspiritbarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never;
            this.ImportebarButtonItem = Button("ImportebarButtonItem", "Impuestos por producto");
            this.splitContainerControl1 = new DevExpress.XtraEditors.SplitContainerControl();
            this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.AnioSpinEdit = new DevExpress.XtraEditors.DateEdit();
            this.MonthComboBoxEdit = new DevExpress.XtraEditors.DateEdit();
            this.SearchSimpleButton = new DevExpress.XtraEditors.SimpleButton();
            this.OrigenlabelControl = new DevExpress.XtraEditors.LabelControl();
            this.ctrL_GeneralAgrupacion1 = new AuditaNET.Controls.CTRL_GeneralAgrupacion();
            this.ImportGrid2Control1 = new DevExpress.XtraGrid.GridControl();
            this.ImportGrid1View = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.AgrupacionRepositoryItemLookUpEdit = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.RPTRepositoryItemLookUpEdit = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.IsCancelledRepositoryItemCheckEdit = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.IsValidRepositoryItemCheckEdit = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.PolizaGeneradaRepositoryItemCheckEdit = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.repositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.RepositoryItemMemoEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit();
            int visibleIndex = 0;
            DevExpress.XtraGrid.Columns.GridColumn Column(string name, string caption, string fieldName, bool visible = false) =>
                new DevExpress.XtraGrid.Columns.GridColumn { Name = name, Caption = caption, FieldName = fieldName, Visible = visible, VisibleIndex = visible ? visibleIndex++ : -1, Width = 90 };
            this.IdGridColumn = Column("IdGridColumn", "Id", "ID", true);
            this.OrigenGridColumn = Column("OrigenGridColumn", "Origen", "Origen", true);
            this.TipoComprobanteGridColumn = Column("TipoComprobanteGridColumn", "Tipo", "TipoComprobante", true);
            this.VersionGridColumn = Column("VersionGridColumn", "Versión", "VersionCFDI", true);
            this.SerieGridColumn = Column("SerieGridColumn", "Serie", "Serie", true);
            this.FolioGridColumn = Column("FolioGridColumn", "Folio", "Folio", true);
            this.FechaEmisiongridColumn = Column("FechaEmisiongridColumn", "Fecha de emisión", "FechaFacturacion", true);
            this.FechaTimbradoGridColumn = Column("FechaTimbradoGridColumn", "Fecha de timbrado", "FechaTimbrado");
            this.RFCEmisorGridColumn = Column("RFCEmisorGridColumn", "RFC emisor", "RFCEmisor", true);
            this.RazonSocialEmisorGridColumn = Column("RazonSocialEmisorGridColumn", "Razón social emisor", "RazonSocialEmisor", true);
            this.RFCReceptorGridColumn = Column("RFCReceptorGridColumn", "RFC receptor", "RFCReceptor", true);
            this.RazonSocialReceptorGridColumn = Column("RazonSocialReceptorGridColumn", "Razón social receptor", "RazonSocialReceptor", true);
            this.UUIDGridColumn = Column("UUIDGridColumn", "UUID", "uuid", true);
            this.MonedaGridColumn = Column("MonedaGridColumn", "Moneda", "Moneda", true);
            this.TipoCambioGridColumn = Column("TipoCambioGridColumn", "Tipo de cambio", "TipoDeCambio", true);
            this.SubTotalGridColumn = Column("SubTotalGridColumn", "Subtotal", "Subtotal", true);
            this.DescuentoGridColumn = Column("DescuentoGridColumn", "Descuento", "Descuento_MXN");
            this.IvaGridColumn = Column("IvaGridColumn", "IVA", "Iva");
            this.TotalMovimientogridColumn = Column("TotalMovimientogridColumn", "Total", "Total", true);
            this.TotalMovimientoMXMgridColumn = Column("TotalMovimientoMXMgridColumn", "Total MXN", "TotalMovimientoMXM");
            this.RET_IVA_MXMgridColumn = Column("RET_IVA_MXMgridColumn", "Ret. IVA MXN", "RET_IVA_MXM");
            this.RET_ISR_MXMgridColumn = Column("RET_ISR_MXMgridColumn", "Ret. ISR MXN", "RET_ISR_MXM");
            this.RET_IEPS_MXMgridColumn = Column("RET_IEPS_MXMgridColumn", "Ret. IEPS MXN", "RET_IEPS_MXM");
            this.RETORIGINAgridColumn = Column("RETORIGINAgridColumn", "Ret. IVA original", "RET_IVA_ORIGINAL");
            this.RETISRgridColumn = Column("RETISRgridColumn", "Ret. ISR original", "RET_ISR_ORIGINAL");
            this.gridColumn = Column("gridColumn", "Subtotal moneda doc.", "SubTotal_Mon_Doc");
            this.gridColumn1 = Column("gridColumn1", "IVA moneda doc.", "Iva_Mon_Doc");
            this.gridColumn2 = Column("gridColumn2", "Descuento moneda doc.", "Descuento_Mon_Doc");
            this.gridColumn3 = Column("gridColumn3", "Total moneda doc.", "Total_Mon_Doc");
            this.PorcentajeISHGridColumn = Column("PorcentajeISHGridColumn", "% ISH", "PorcentajeISH");
            this.ImporteISHGridColumn = Column("ImporteISHGridColumn", "ISH", "ISH");
            this.FormaDePagoGridColumn = Column("FormaDePagoGridColumn", "Forma de pago", "FormaDePago");
            this.MetodoDePagoGridColumn = Column("MetodoDePagoGridColumn", "Método de pago", "MetodoDePago");
            this.MontoPagoGridColumn = Column("MontoPagoGridColumn", "Monto del pago", "MontoPago");
            this.FechaPagoGridColumn = Column("FechaPagoGridColumn", "Fecha de pago", "FechaPago");
            this.TipoNominaGridColumn = Column("TipoNominaGridColumn", "Tipo de nómina", "TipoNomina");
            this.PeriodicidadGridColumn = Column("PeriodicidadGridColumn", "Periodicidad", "PeriodicidadPago");
            this.ClaveProdServgridColumn = Column("ClaveProdServgridColumn", "Clave prod./serv.", "ClaveProdServ");
            this.noIdentificaciongridColumn = Column("noIdentificaciongridColumn", "No. identificación", "noIdentificacion");
            this.DescripciongridColumn = Column("DescripciongridColumn", "Descripción", "Descripcion");
            this.CantidadgridColumn = Column("CantidadgridColumn", "Cantidad", "Cantidad");
            this.unidadgridColumn = Column("unidadgridColumn", "Unidad", "unidad");
            this.ClaveUnidadgridColumn = Column("ClaveUnidadgridColumn", "Clave unidad", "ClaveUnidad");
            this.valorUnitariogridColumn = Column("valorUnitariogridColumn", "Valor unitario", "valorUnitario");
            this.ImportegridColumn = Column("ImportegridColumn", "Importe", "Importe");
            this.TrasladoTasaoCuotagridColumn = Column("TrasladoTasaoCuotagridColumn", "Traslado tasa o cuota", "TrasladoTasaoCuota");
            this.TrasladoImportegridColumn = Column("TrasladoImportegridColumn", "Traslado importe", "TrasladoImporte");
            this.IvaTrasladogridColumn = Column("IvaTrasladogridColumn", "IVA trasladado", "IvaTraslado");
            this.IEPSTrasladogridColumn = Column("IEPSTrasladogridColumn", "IEPS trasladado", "IEPSTraslado");
            this.RetencionBasegridColumn = Column("RetencionBasegridColumn", "Retención base", "RetencionBase");
            this.RetencionTasaoCuotagridColumn = Column("RetencionTasaoCuotagridColumn", "Retención tasa o cuota", "RetencionTasaoCuota");
            this.RetencionImportegridColumn = Column("RetencionImportegridColumn", "Retención importe", "RetencionImporte");
            this.AgrupacionGridColumn = Column("AgrupacionGridColumn", "Agrupación", "Agrupacion");
            this.AgrupacionGridColumn.ColumnEdit = this.AgrupacionRepositoryItemLookUpEdit;
            this.AddendagridColumn = Column("AddendagridColumn", "Addenda", "Addenda");
            this.AddendagridColumn.ColumnEdit = this.repositoryItemCheckEdit1;
            this.PolizaGeneradaGridColumn = Column("PolizaGeneradaGridColumn", "Póliza generada", "PolizaGenerada");
            this.PolizaGeneradaGridColumn.ColumnEdit = this.PolizaGeneradaRepositoryItemCheckEdit;
            this.IsValidGridColumn = Column("IsValidGridColumn", "Válido", "IsValid");
            this.IsValidGridColumn.ColumnEdit = this.IsValidRepositoryItemCheckEdit;
            this.MessageGridColumn = Column("MessageGridColumn", "Mensaje", "Message");
            this.MessageGridColumn.ColumnEdit = this.RepositoryItemMemoEdit1;
            this.IsCancelledGridColumn = Column("IsCancelledGridColumn", "Cancelado", "Cancelado", true);
            this.IsCancelledGridColumn.ColumnEdit = this.IsCancelledRepositoryItemCheckEdit;
            this.SuspendLayout();
            //
            // RibbonControl
            //
            this.RibbonControl.Items.AddRange(new DevExpress.XtraBars.BarItem[] {
                this.VerXMLbarButtonItem, this.VerPrintFormatBarButtonItem, this.VerPDFBarButtonItem, this.VerACBarButtonItem, this.ShowCancelledbarButtonItem,
                this.ShowInfobarButtonItem, this.ReportesBarButtonItem, this.DownloadXMLbarButtonItem, this.DownLoadPDFbarButtonItem, this.DescargarACBarButtonItem,
                this.ExportExcelbarButtonItem, this.PrintPreviewbarButtonItem, this.ExpandbarButtonItem, this.ColapsebarButtonItem, this.FilterbarButtonItem,
                this.SearchbarButtonItem, this.ValidarVsSATBarButtonItem, this.CancelarbarButtonItem, this.DesmarcarPolizaBarButtonItem, this.VerGruposBarButtonItem,
                this.CrearGrupoBarButtonItem, this.SeleccionarSINFbarButtonItem, this.SelectSINFBarButtonItem, this.CambiarañoBarButtonItem, this.AgrupacionBarButtonItem,
                this.TrabajadoresEspiritbarButtonItem, this.ExportarEspiritbarButtonItem, this.ImportebarButtonItem });
            this.RibbonControl.Pages.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPage[] { this.RibbonPage1, this.OpcionesribbonPage });
            this.RibbonPage1.Groups.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPageGroup[] {
                this.VisoresribbonPageGroup, this.DownloadsribbonPageGroup, this.ToolsribbonPageGroup, this.ValidacionesRibbonPageGroup, this.GruposRibbonPageGroup });
            this.OpcionesribbonPage.Groups.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPageGroup[] { this.OptionsribbonPageGroup, this.ribbonPageGroup1 });
            foreach (var item in new DevExpress.XtraBars.BarItem[] { this.VerXMLbarButtonItem, this.VerPrintFormatBarButtonItem, this.VerPDFBarButtonItem, this.VerACBarButtonItem,
                this.ShowCancelledbarButtonItem, this.ShowInfobarButtonItem, this.ReportesBarButtonItem })
                this.VisoresribbonPageGroup.ItemLinks.Add(item);
            foreach (var item in new DevExpress.XtraBars.BarItem[] { this.DownloadXMLbarButtonItem, this.DownLoadPDFbarButtonItem, this.DescargarACBarButtonItem,
                this.ExportExcelbarButtonItem, this.PrintPreviewbarButtonItem })
                this.DownloadsribbonPageGroup.ItemLinks.Add(item);
            foreach (var item in new DevExpress.XtraBars.BarItem[] { this.ExpandbarButtonItem, this.ColapsebarButtonItem, this.FilterbarButtonItem, this.SearchbarButtonItem })
                this.ToolsribbonPageGroup.ItemLinks.Add(item);
            foreach (var item in new DevExpress.XtraBars.BarItem[] { this.ValidarVsSATBarButtonItem, this.CancelarbarButtonItem, this.DesmarcarPolizaBarButtonItem })
                this.ValidacionesRibbonPageGroup.ItemLinks.Add(item);
            this.GruposRibbonPageGroup.ItemLinks.Add(this.VerGruposBarButtonItem);
            this.GruposRibbonPageGroup.ItemLinks.Add(this.CrearGrupoBarButtonItem);
            foreach (var item in new DevExpress.XtraBars.BarItem[] { this.SeleccionarSINFbarButtonItem, this.SelectSINFBarButtonItem, this.CambiarañoBarButtonItem, this.AgrupacionBarButtonItem })
                this.OptionsribbonPageGroup.ItemLinks.Add(item);
            foreach (var item in new DevExpress.XtraBars.BarItem[] { this.TrabajadoresEspiritbarButtonItem, this.ExportarEspiritbarButtonItem, this.ImportebarButtonItem })
                this.ribbonPageGroup1.ItemLinks.Add(item);
            this.RibbonControl.EndInit();
            this.VerPDFBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.VerPDFBarButtonItem_ItemClick);
            this.DownloadXMLbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.DownloadXMLbarButtonItem_ItemClick);
            this.DownLoadPDFbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.DownLoadPDFbarButtonItem_ItemClick);
            this.DescargarACBarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.DescargarACBarButtonItem_ItemClick);
            this.ExpandbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.ExpandbarButtonItem_ItemClick);
            this.ColapsebarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.ColapsebarButtonItem_ItemClick);
            this.FilterbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.FilterbarButtonItem_ItemClick);
            this.SearchbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.SearchbarButtonItem_ItemClick);
            this.ExportExcelbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.ExportExcelbarButtonItem_ItemClick);
            this.PrintPreviewbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.PrintPreviewbarButtonItem_ItemClick);
            this.TrabajadoresEspiritbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.TrabajadoresEspiritbarButtonItem_ItemClick);
            this.ExportarEspiritbarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.ExportarEspiritbarButtonItem_ItemClick);
            this.ImportebarButtonItem.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.ImportebarButtonItem_ItemClick);
            //
            // splitContainerControl1: the period and origins above, the grid below
            //
            this.splitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerControl1.Horizontal = false;
            this.splitContainerControl1.Name = "splitContainerControl1";
            this.splitContainerControl1.Size = new System.Drawing.Size(1100, 520);
            this.splitContainerControl1.SplitterPosition = 40;
            this.LabelControl1.Location = new System.Drawing.Point(10, 12);
            this.LabelControl1.Text = "Año:";
            this.AnioSpinEdit.Location = new System.Drawing.Point(45, 8);
            this.AnioSpinEdit.Name = "AnioSpinEdit";
            this.AnioSpinEdit.CustomFormat = "yyyy";
            this.AnioSpinEdit.Size = new System.Drawing.Size(80, 20);
            this.LabelControl2.Location = new System.Drawing.Point(140, 12);
            this.LabelControl2.Text = "Mes:";
            this.MonthComboBoxEdit.Location = new System.Drawing.Point(175, 8);
            this.MonthComboBoxEdit.Name = "MonthComboBoxEdit";
            this.MonthComboBoxEdit.CustomFormat = "MMMM";
            this.MonthComboBoxEdit.Size = new System.Drawing.Size(120, 20);
            this.SearchSimpleButton.Location = new System.Drawing.Point(310, 6);
            this.SearchSimpleButton.Name = "SearchSimpleButton";
            this.SearchSimpleButton.Size = new System.Drawing.Size(90, 24);
            this.SearchSimpleButton.Text = "Buscar";
            this.SearchSimpleButton.Click += new System.EventHandler(this.SearchSimpleButton_Click);
            this.OrigenlabelControl.Location = new System.Drawing.Point(420, 12);
            this.OrigenlabelControl.Name = "OrigenlabelControl";
            this.OrigenlabelControl.Text = "";
            this.ctrL_GeneralAgrupacion1.Name = "ctrL_GeneralAgrupacion1";
            this.ctrL_GeneralAgrupacion1.Visible = false;
            this.splitContainerControl1.Panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
                this.LabelControl1, this.AnioSpinEdit, this.LabelControl2, this.MonthComboBoxEdit, this.SearchSimpleButton, this.OrigenlabelControl, this.ctrL_GeneralAgrupacion1 });
            this.splitContainerControl1.Panel2.Controls.Add(this.ImportGrid2Control1);
            //
            // ImportGrid2Control1 / ImportGrid1View
            //
            this.ImportGrid2Control1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ImportGrid2Control1.Name = "ImportGrid2Control1";
            this.ImportGrid2Control1.MainView = this.ImportGrid1View;
            this.ImportGrid2Control1.ViewCollection.Add(this.ImportGrid1View);
            this.ImportGrid2Control1.Click += new System.EventHandler(this.ImportGrid2Control1_Click);
            this.ImportGrid1View.GridControl = this.ImportGrid2Control1;
            this.ImportGrid1View.Name = "ImportGrid1View";
            this.ImportGrid1View.OptionsBehavior.Editable = false;
            this.ImportGrid1View.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
                this.IdGridColumn, this.OrigenGridColumn, this.TipoComprobanteGridColumn, this.VersionGridColumn, this.SerieGridColumn, this.FolioGridColumn,
                this.FechaEmisiongridColumn, this.FechaTimbradoGridColumn, this.RFCEmisorGridColumn, this.RazonSocialEmisorGridColumn, this.RFCReceptorGridColumn,
                this.RazonSocialReceptorGridColumn, this.UUIDGridColumn, this.MonedaGridColumn, this.TipoCambioGridColumn, this.SubTotalGridColumn, this.DescuentoGridColumn,
                this.IvaGridColumn, this.TotalMovimientogridColumn, this.TotalMovimientoMXMgridColumn, this.RET_IVA_MXMgridColumn, this.RET_ISR_MXMgridColumn,
                this.RET_IEPS_MXMgridColumn, this.RETORIGINAgridColumn, this.RETISRgridColumn, this.gridColumn, this.gridColumn1, this.gridColumn2, this.gridColumn3,
                this.PorcentajeISHGridColumn, this.ImporteISHGridColumn, this.FormaDePagoGridColumn, this.MetodoDePagoGridColumn, this.MontoPagoGridColumn,
                this.FechaPagoGridColumn, this.TipoNominaGridColumn, this.PeriodicidadGridColumn, this.ClaveProdServgridColumn, this.noIdentificaciongridColumn,
                this.DescripciongridColumn, this.CantidadgridColumn, this.unidadgridColumn, this.ClaveUnidadgridColumn, this.valorUnitariogridColumn, this.ImportegridColumn,
                this.TrasladoTasaoCuotagridColumn, this.TrasladoImportegridColumn, this.IvaTrasladogridColumn, this.IEPSTrasladogridColumn, this.RetencionBasegridColumn,
                this.RetencionTasaoCuotagridColumn, this.RetencionImportegridColumn, this.AgrupacionGridColumn, this.AddendagridColumn, this.PolizaGeneradaGridColumn,
                this.IsValidGridColumn, this.MessageGridColumn, this.IsCancelledGridColumn });
            this.ImportGrid1View.CustomColumnDisplayText += new DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventHandler(this.ImportGrid1View_CustomColumnDisplayText);
            this.ImportGrid1View.CustomUnboundColumnData += new DevExpress.XtraGrid.Views.Base.CustomColumnDataEventHandler(this.ImportGrid1View_CustomUnboundColumnData);
            this.ImportGrid1View.RowStyle += new DevExpress.XtraGrid.Views.Grid.RowStyleEventHandler(this.ImportGrid1View_RowStyle);
            this.ImportGrid1View.Layout += new System.EventHandler(this.ImportGrid1View_Layout);
            this.ImportGrid2Control1.EndInit();
            //
            // ClientPanel
            //
            this.ClientPanel.Controls.Add(this.splitContainerControl1);
            this.ClientPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.ClientPanel_Paint);
            //
            // xANC110212
            //
            this.ClientSize = new System.Drawing.Size(1100, 650);
            this.FormNameBarStaticItem.Caption = "xANC110212";
            this.Name = "xANC110212";
            this.Text = "Comprobantes fiscales";
            this.Activated += new System.EventHandler(this.xANC110212_Activated);
            this.Load += new System.EventHandler(this.xANC110212_Load);
            this.ResumeLayout(false);
        }
    }
}
