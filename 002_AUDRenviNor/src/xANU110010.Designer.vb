<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xANU110010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xANU110010))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.GuardarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.CHKBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LayoutControl2 = New DevExpress.XtraLayout.LayoutControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.LayoutControl3 = New DevExpress.XtraLayout.LayoutControl()
        Me.OKSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.VersiontextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ClavetextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.ProyectotextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.EmpresatextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.RFCTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.IdProjectLookUpEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem8 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem9 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem10 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem11 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem12 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem3 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem13 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem14 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem4 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.EmptySpaceItem5 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.EmptySpaceItem6 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.RemoveProjectSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AddProjectSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ProyectosGridControl = New DevExpress.XtraGrid.GridControl()
        Me.ProyectosGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.IdProjGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RFCEmpGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NomEmpGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NomProjGridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.CapturaDeDatosLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.DirSalidaButtonEdit = New DevExpress.XtraEditors.ButtonEdit()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.SimpleSeparator1 = New DevExpress.XtraLayout.SimpleSeparator()
        CType(Me.RibbonControl,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ClientPanel,System.ComponentModel.ISupportInitialize).BeginInit
        Me.ClientPanel.SuspendLayout
        CType(Me.GeneralSmallImageCollection,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.RepositoryItemProgressBar1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControl1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.LayoutControl1.SuspendLayout
        CType(Me.GroupControl1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.GroupControl1.SuspendLayout
        CType(Me.LayoutControl2,System.ComponentModel.ISupportInitialize).BeginInit
        Me.LayoutControl2.SuspendLayout
        CType(Me.GroupControl2,System.ComponentModel.ISupportInitialize).BeginInit
        Me.GroupControl2.SuspendLayout
        CType(Me.LayoutControl3,System.ComponentModel.ISupportInitialize).BeginInit
        Me.LayoutControl3.SuspendLayout
        CType(Me.VersiontextEdit.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ClavetextEdit.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ProyectotextEdit.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.EmpresatextEdit.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.RFCTextEdit.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.IdProjectLookUpEdit.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlGroup2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem7,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.EmptySpaceItem2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem8,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem9,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem10,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem11,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem12,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.EmptySpaceItem3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem13,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem14,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.EmptySpaceItem4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.EmptySpaceItem5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.EmptySpaceItem6,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ProyectosGridControl,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ProyectosGridView,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlGroup1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.CapturaDeDatosLayoutControlItem,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.DirSalidaButtonEdit.Properties,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Root,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.LayoutControlItem2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.EmptySpaceItem1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.SimpleSeparator1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"),System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.GuardarBarButtonItem, Me.CHKBarButtonItem})
        Me.RibbonControl.MaxItemId = 12
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(908, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = false
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(908, 374)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"),DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(4, "1412975925_Revert.png")
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.GuardarBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "General"
        '
        'GuardarBarButtonItem
        '
        Me.GuardarBarButtonItem.Caption = "Guardar"
        Me.GuardarBarButtonItem.Id = 10
        Me.GuardarBarButtonItem.ImageOptions.Image = CType(resources.GetObject("GuardarBarButtonItem.ImageOptions.Image"),System.Drawing.Image)
        Me.GuardarBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("GuardarBarButtonItem.ImageOptions.LargeImage"),System.Drawing.Image)
        Me.GuardarBarButtonItem.Name = "GuardarBarButtonItem"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.CHKBarButtonItem)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Procesos"
        '
        'CHKBarButtonItem
        '
        Me.CHKBarButtonItem.Caption = "Verificar Tablas"
        Me.CHKBarButtonItem.Id = 11
        Me.CHKBarButtonItem.ImageOptions.Image = CType(resources.GetObject("CHKBarButtonItem.ImageOptions.Image"),System.Drawing.Image)
        Me.CHKBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("CHKBarButtonItem.ImageOptions.LargeImage"),System.Drawing.Image)
        Me.CHKBarButtonItem.Name = "CHKBarButtonItem"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.GroupControl1)
        Me.LayoutControl1.Controls.Add(Me.DirSalidaButtonEdit)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(-1003, 166, 650, 400))
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(908, 374)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.LayoutControl2)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 49)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(884, 313)
        Me.GroupControl1.TabIndex = 5
        Me.GroupControl1.Text = "Configuración Empresas"
        '
        'LayoutControl2
        '
        Me.LayoutControl2.Controls.Add(Me.GroupControl2)
        Me.LayoutControl2.Controls.Add(Me.RemoveProjectSimpleButton)
        Me.LayoutControl2.Controls.Add(Me.AddProjectSimpleButton)
        Me.LayoutControl2.Controls.Add(Me.ProyectosGridControl)
        Me.LayoutControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl2.Location = New System.Drawing.Point(2, 20)
        Me.LayoutControl2.Name = "LayoutControl2"
        Me.LayoutControl2.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(-1082, 163, 650, 400))
        Me.LayoutControl2.Root = Me.LayoutControlGroup1
        Me.LayoutControl2.Size = New System.Drawing.Size(880, 291)
        Me.LayoutControl2.TabIndex = 0
        Me.LayoutControl2.Text = "LayoutControl2"
        '
        'GroupControl2
        '
        Me.GroupControl2.AppearanceCaption.FontStyleDelta = System.Drawing.FontStyle.Bold
        Me.GroupControl2.AppearanceCaption.Options.UseFont = true
        Me.GroupControl2.Controls.Add(Me.LayoutControl3)
        Me.GroupControl2.Location = New System.Drawing.Point(564, 12)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(304, 267)
        Me.GroupControl2.TabIndex = 7
        Me.GroupControl2.Text = "Captura de datos"
        '
        'LayoutControl3
        '
        Me.LayoutControl3.Controls.Add(Me.OKSimpleButton)
        Me.LayoutControl3.Controls.Add(Me.CancelSimpleButton)
        Me.LayoutControl3.Controls.Add(Me.VersiontextEdit)
        Me.LayoutControl3.Controls.Add(Me.ClavetextEdit)
        Me.LayoutControl3.Controls.Add(Me.ProyectotextEdit)
        Me.LayoutControl3.Controls.Add(Me.EmpresatextEdit)
        Me.LayoutControl3.Controls.Add(Me.RFCTextEdit)
        Me.LayoutControl3.Controls.Add(Me.IdProjectLookUpEdit)
        Me.LayoutControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl3.Location = New System.Drawing.Point(2, 20)
        Me.LayoutControl3.Name = "LayoutControl3"
        Me.LayoutControl3.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(-1096, 149, 650, 400))
        Me.LayoutControl3.Root = Me.LayoutControlGroup2
        Me.LayoutControl3.Size = New System.Drawing.Size(300, 245)
        Me.LayoutControl3.TabIndex = 0
        Me.LayoutControl3.Text = "LayoutControl3"
        '
        'OKSimpleButton
        '
        Me.OKSimpleButton.ImageOptions.Image = CType(resources.GetObject("OKSimpleButton.ImageOptions.Image"),System.Drawing.Image)
        Me.OKSimpleButton.Location = New System.Drawing.Point(132, 172)
        Me.OKSimpleButton.Name = "OKSimpleButton"
        Me.OKSimpleButton.Size = New System.Drawing.Size(72, 22)
        Me.OKSimpleButton.StyleController = Me.LayoutControl3
        Me.OKSimpleButton.TabIndex = 11
        Me.OKSimpleButton.Text = "Aceptar"
        '
        'CancelSimpleButton
        '
        Me.CancelSimpleButton.ImageOptions.Image = CType(resources.GetObject("CancelSimpleButton.ImageOptions.Image"),System.Drawing.Image)
        Me.CancelSimpleButton.Location = New System.Drawing.Point(218, 172)
        Me.CancelSimpleButton.Name = "CancelSimpleButton"
        Me.CancelSimpleButton.Size = New System.Drawing.Size(70, 22)
        Me.CancelSimpleButton.StyleController = Me.LayoutControl3
        Me.CancelSimpleButton.TabIndex = 10
        Me.CancelSimpleButton.Text = "Cancelar"
        '
        'VersiontextEdit
        '
        Me.VersiontextEdit.Location = New System.Drawing.Point(75, 132)
        Me.VersiontextEdit.MenuManager = Me.RibbonControl
        Me.VersiontextEdit.Name = "VersiontextEdit"
        Me.VersiontextEdit.Properties.ReadOnly = true
        Me.VersiontextEdit.Size = New System.Drawing.Size(120, 20)
        Me.VersiontextEdit.StyleController = Me.LayoutControl3
        Me.VersiontextEdit.TabIndex = 9
        '
        'ClavetextEdit
        '
        Me.ClavetextEdit.Location = New System.Drawing.Point(75, 108)
        Me.ClavetextEdit.MenuManager = Me.RibbonControl
        Me.ClavetextEdit.Name = "ClavetextEdit"
        Me.ClavetextEdit.Properties.ReadOnly = true
        Me.ClavetextEdit.Size = New System.Drawing.Size(120, 20)
        Me.ClavetextEdit.StyleController = Me.LayoutControl3
        Me.ClavetextEdit.TabIndex = 8
        '
        'ProyectotextEdit
        '
        Me.ProyectotextEdit.Location = New System.Drawing.Point(75, 84)
        Me.ProyectotextEdit.MenuManager = Me.RibbonControl
        Me.ProyectotextEdit.Name = "ProyectotextEdit"
        Me.ProyectotextEdit.Properties.ReadOnly = true
        Me.ProyectotextEdit.Size = New System.Drawing.Size(213, 20)
        Me.ProyectotextEdit.StyleController = Me.LayoutControl3
        Me.ProyectotextEdit.TabIndex = 7
        '
        'EmpresatextEdit
        '
        Me.EmpresatextEdit.Location = New System.Drawing.Point(75, 60)
        Me.EmpresatextEdit.MenuManager = Me.RibbonControl
        Me.EmpresatextEdit.Name = "EmpresatextEdit"
        Me.EmpresatextEdit.Properties.ReadOnly = true
        Me.EmpresatextEdit.Size = New System.Drawing.Size(213, 20)
        Me.EmpresatextEdit.StyleController = Me.LayoutControl3
        Me.EmpresatextEdit.TabIndex = 6
        '
        'RFCTextEdit
        '
        Me.RFCTextEdit.Location = New System.Drawing.Point(75, 36)
        Me.RFCTextEdit.MenuManager = Me.RibbonControl
        Me.RFCTextEdit.Name = "RFCTextEdit"
        Me.RFCTextEdit.Properties.ReadOnly = true
        Me.RFCTextEdit.Size = New System.Drawing.Size(213, 20)
        Me.RFCTextEdit.StyleController = Me.LayoutControl3
        Me.RFCTextEdit.TabIndex = 5
        '
        'IdProjectLookUpEdit
        '
        Me.IdProjectLookUpEdit.Location = New System.Drawing.Point(75, 12)
        Me.IdProjectLookUpEdit.MenuManager = Me.RibbonControl
        Me.IdProjectLookUpEdit.Name = "IdProjectLookUpEdit"
        Me.IdProjectLookUpEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.IdProjectLookUpEdit.Size = New System.Drawing.Size(213, 20)
        Me.IdProjectLookUpEdit.StyleController = Me.LayoutControl3
        Me.IdProjectLookUpEdit.TabIndex = 4
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup2.GroupBordersVisible = false
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem7, Me.EmptySpaceItem2, Me.LayoutControlItem8, Me.LayoutControlItem9, Me.LayoutControlItem10, Me.LayoutControlItem11, Me.LayoutControlItem12, Me.EmptySpaceItem3, Me.LayoutControlItem13, Me.LayoutControlItem14, Me.EmptySpaceItem4, Me.EmptySpaceItem5, Me.EmptySpaceItem6})
        Me.LayoutControlGroup2.Name = "Root"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(300, 245)
        Me.LayoutControlGroup2.TextVisible = false
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.IdProjectLookUpEdit
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(280, 24)
        Me.LayoutControlItem7.Text = "Id Proyecto:"
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(60, 13)
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = false
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(187, 96)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(93, 48)
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.RFCTextEdit
        Me.LayoutControlItem8.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem8.Name = "LayoutControlItem8"
        Me.LayoutControlItem8.Size = New System.Drawing.Size(280, 24)
        Me.LayoutControlItem8.Text = "RFC:"
        Me.LayoutControlItem8.TextSize = New System.Drawing.Size(60, 13)
        '
        'LayoutControlItem9
        '
        Me.LayoutControlItem9.Control = Me.EmpresatextEdit
        Me.LayoutControlItem9.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem9.Name = "LayoutControlItem9"
        Me.LayoutControlItem9.Size = New System.Drawing.Size(280, 24)
        Me.LayoutControlItem9.Text = "Empresa:"
        Me.LayoutControlItem9.TextSize = New System.Drawing.Size(60, 13)
        '
        'LayoutControlItem10
        '
        Me.LayoutControlItem10.Control = Me.ProyectotextEdit
        Me.LayoutControlItem10.Location = New System.Drawing.Point(0, 72)
        Me.LayoutControlItem10.Name = "LayoutControlItem10"
        Me.LayoutControlItem10.Size = New System.Drawing.Size(280, 24)
        Me.LayoutControlItem10.Text = "Proyecto:"
        Me.LayoutControlItem10.TextSize = New System.Drawing.Size(60, 13)
        '
        'LayoutControlItem11
        '
        Me.LayoutControlItem11.Control = Me.ClavetextEdit
        Me.LayoutControlItem11.Location = New System.Drawing.Point(0, 96)
        Me.LayoutControlItem11.Name = "LayoutControlItem11"
        Me.LayoutControlItem11.Size = New System.Drawing.Size(187, 24)
        Me.LayoutControlItem11.Text = "Clave:"
        Me.LayoutControlItem11.TextSize = New System.Drawing.Size(60, 13)
        '
        'LayoutControlItem12
        '
        Me.LayoutControlItem12.Control = Me.VersiontextEdit
        Me.LayoutControlItem12.Location = New System.Drawing.Point(0, 120)
        Me.LayoutControlItem12.Name = "LayoutControlItem12"
        Me.LayoutControlItem12.Size = New System.Drawing.Size(187, 24)
        Me.LayoutControlItem12.Text = "Versión:"
        Me.LayoutControlItem12.TextSize = New System.Drawing.Size(60, 13)
        '
        'EmptySpaceItem3
        '
        Me.EmptySpaceItem3.AllowHotTrack = false
        Me.EmptySpaceItem3.Location = New System.Drawing.Point(0, 160)
        Me.EmptySpaceItem3.Name = "EmptySpaceItem3"
        Me.EmptySpaceItem3.Size = New System.Drawing.Size(120, 26)
        Me.EmptySpaceItem3.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem13
        '
        Me.LayoutControlItem13.Control = Me.CancelSimpleButton
        Me.LayoutControlItem13.Location = New System.Drawing.Point(206, 160)
        Me.LayoutControlItem13.MaxSize = New System.Drawing.Size(74, 26)
        Me.LayoutControlItem13.MinSize = New System.Drawing.Size(74, 26)
        Me.LayoutControlItem13.Name = "LayoutControlItem13"
        Me.LayoutControlItem13.Size = New System.Drawing.Size(74, 26)
        Me.LayoutControlItem13.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem13.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem13.TextVisible = false
        '
        'LayoutControlItem14
        '
        Me.LayoutControlItem14.Control = Me.OKSimpleButton
        Me.LayoutControlItem14.Location = New System.Drawing.Point(120, 160)
        Me.LayoutControlItem14.MaxSize = New System.Drawing.Size(76, 26)
        Me.LayoutControlItem14.MinSize = New System.Drawing.Size(76, 26)
        Me.LayoutControlItem14.Name = "LayoutControlItem14"
        Me.LayoutControlItem14.Size = New System.Drawing.Size(76, 26)
        Me.LayoutControlItem14.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem14.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem14.TextVisible = false
        '
        'EmptySpaceItem4
        '
        Me.EmptySpaceItem4.AllowHotTrack = false
        Me.EmptySpaceItem4.Location = New System.Drawing.Point(0, 144)
        Me.EmptySpaceItem4.MaxSize = New System.Drawing.Size(273, 0)
        Me.EmptySpaceItem4.MinSize = New System.Drawing.Size(273, 10)
        Me.EmptySpaceItem4.Name = "EmptySpaceItem4"
        Me.EmptySpaceItem4.Size = New System.Drawing.Size(280, 16)
        Me.EmptySpaceItem4.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.EmptySpaceItem4.TextSize = New System.Drawing.Size(0, 0)
        '
        'EmptySpaceItem5
        '
        Me.EmptySpaceItem5.AllowHotTrack = false
        Me.EmptySpaceItem5.Location = New System.Drawing.Point(196, 160)
        Me.EmptySpaceItem5.MaxSize = New System.Drawing.Size(10, 0)
        Me.EmptySpaceItem5.MinSize = New System.Drawing.Size(10, 10)
        Me.EmptySpaceItem5.Name = "EmptySpaceItem5"
        Me.EmptySpaceItem5.Size = New System.Drawing.Size(10, 26)
        Me.EmptySpaceItem5.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.EmptySpaceItem5.TextSize = New System.Drawing.Size(0, 0)
        '
        'EmptySpaceItem6
        '
        Me.EmptySpaceItem6.AllowHotTrack = false
        Me.EmptySpaceItem6.Location = New System.Drawing.Point(0, 186)
        Me.EmptySpaceItem6.Name = "EmptySpaceItem6"
        Me.EmptySpaceItem6.Size = New System.Drawing.Size(280, 39)
        Me.EmptySpaceItem6.TextSize = New System.Drawing.Size(0, 0)
        '
        'RemoveProjectSimpleButton
        '
        Me.RemoveProjectSimpleButton.ImageOptions.Image = CType(resources.GetObject("RemoveProjectSimpleButton.ImageOptions.Image"),System.Drawing.Image)
        Me.RemoveProjectSimpleButton.Location = New System.Drawing.Point(520, 54)
        Me.RemoveProjectSimpleButton.Name = "RemoveProjectSimpleButton"
        Me.RemoveProjectSimpleButton.Size = New System.Drawing.Size(40, 38)
        Me.RemoveProjectSimpleButton.StyleController = Me.LayoutControl2
        Me.RemoveProjectSimpleButton.TabIndex = 6
        '
        'AddProjectSimpleButton
        '
        Me.AddProjectSimpleButton.ImageOptions.Image = CType(resources.GetObject("AddProjectSimpleButton.ImageOptions.Image"),System.Drawing.Image)
        Me.AddProjectSimpleButton.Location = New System.Drawing.Point(520, 12)
        Me.AddProjectSimpleButton.Name = "AddProjectSimpleButton"
        Me.AddProjectSimpleButton.Size = New System.Drawing.Size(40, 38)
        Me.AddProjectSimpleButton.StyleController = Me.LayoutControl2
        Me.AddProjectSimpleButton.TabIndex = 5
        '
        'ProyectosGridControl
        '
        Me.ProyectosGridControl.Location = New System.Drawing.Point(12, 12)
        Me.ProyectosGridControl.MainView = Me.ProyectosGridView
        Me.ProyectosGridControl.MenuManager = Me.RibbonControl
        Me.ProyectosGridControl.Name = "ProyectosGridControl"
        Me.ProyectosGridControl.Size = New System.Drawing.Size(504, 267)
        Me.ProyectosGridControl.TabIndex = 4
        Me.ProyectosGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ProyectosGridView})
        '
        'ProyectosGridView
        '
        Me.ProyectosGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.IdProjGridColumn, Me.RFCEmpGridColumn, Me.NomEmpGridColumn, Me.NomProjGridColumn4})
        Me.ProyectosGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.ProyectosGridView.GridControl = Me.ProyectosGridControl
        Me.ProyectosGridView.Name = "ProyectosGridView"
        Me.ProyectosGridView.OptionsBehavior.Editable = false
        Me.ProyectosGridView.OptionsBehavior.ReadOnly = true
        '
        'IdProjGridColumn
        '
        Me.IdProjGridColumn.Caption = "Id Proyecto"
        Me.IdProjGridColumn.FieldName = "IdProyecto"
        Me.IdProjGridColumn.Name = "IdProjGridColumn"
        Me.IdProjGridColumn.Visible = true
        Me.IdProjGridColumn.VisibleIndex = 0
        '
        'RFCEmpGridColumn
        '
        Me.RFCEmpGridColumn.Caption = "RFC Empresa"
        Me.RFCEmpGridColumn.FieldName = "RFCEmpresa"
        Me.RFCEmpGridColumn.Name = "RFCEmpGridColumn"
        Me.RFCEmpGridColumn.Visible = true
        Me.RFCEmpGridColumn.VisibleIndex = 1
        '
        'NomEmpGridColumn
        '
        Me.NomEmpGridColumn.Caption = "Nombre Empresa"
        Me.NomEmpGridColumn.FieldName = "NombreEmpresa"
        Me.NomEmpGridColumn.Name = "NomEmpGridColumn"
        Me.NomEmpGridColumn.Visible = true
        Me.NomEmpGridColumn.VisibleIndex = 2
        '
        'NomProjGridColumn4
        '
        Me.NomProjGridColumn4.Caption = "Nombre Proyecto"
        Me.NomProjGridColumn4.FieldName = "NombreProyecto"
        Me.NomProjGridColumn4.Name = "NomProjGridColumn4"
        Me.NomProjGridColumn4.Visible = true
        Me.NomProjGridColumn4.VisibleIndex = 3
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = false
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.CapturaDeDatosLayoutControlItem})
        Me.LayoutControlGroup1.Name = "Root"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(880, 291)
        Me.LayoutControlGroup1.TextVisible = false
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.ProyectosGridControl
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(508, 271)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = false
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.AddProjectSimpleButton
        Me.LayoutControlItem4.Location = New System.Drawing.Point(508, 0)
        Me.LayoutControlItem4.MaxSize = New System.Drawing.Size(44, 42)
        Me.LayoutControlItem4.MinSize = New System.Drawing.Size(44, 42)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(44, 42)
        Me.LayoutControlItem4.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = false
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.RemoveProjectSimpleButton
        Me.LayoutControlItem5.Location = New System.Drawing.Point(508, 42)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(44, 229)
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem5.TextVisible = false
        '
        'CapturaDeDatosLayoutControlItem
        '
        Me.CapturaDeDatosLayoutControlItem.Control = Me.GroupControl2
        Me.CapturaDeDatosLayoutControlItem.Location = New System.Drawing.Point(552, 0)
        Me.CapturaDeDatosLayoutControlItem.MaxSize = New System.Drawing.Size(308, 0)
        Me.CapturaDeDatosLayoutControlItem.MinSize = New System.Drawing.Size(308, 5)
        Me.CapturaDeDatosLayoutControlItem.Name = "CapturaDeDatosLayoutControlItem"
        Me.CapturaDeDatosLayoutControlItem.Size = New System.Drawing.Size(308, 271)
        Me.CapturaDeDatosLayoutControlItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.CapturaDeDatosLayoutControlItem.TextSize = New System.Drawing.Size(0, 0)
        Me.CapturaDeDatosLayoutControlItem.TextVisible = false
        '
        'DirSalidaButtonEdit
        '
        Me.DirSalidaButtonEdit.Location = New System.Drawing.Point(67, 12)
        Me.DirSalidaButtonEdit.MenuManager = Me.RibbonControl
        Me.DirSalidaButtonEdit.Name = "DirSalidaButtonEdit"
        Me.DirSalidaButtonEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.DirSalidaButtonEdit.Size = New System.Drawing.Size(829, 20)
        Me.DirSalidaButtonEdit.StyleController = Me.LayoutControl1
        Me.DirSalidaButtonEdit.TabIndex = 4
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = false
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.EmptySpaceItem1, Me.SimpleSeparator1})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(908, 374)
        Me.Root.TextVisible = false
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.DirSalidaButtonEdit
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(888, 24)
        Me.LayoutControlItem1.Text = "Dir. Salida:"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(52, 13)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.GroupControl1
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 37)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(888, 317)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = false
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = false
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 26)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(888, 11)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'SimpleSeparator1
        '
        Me.SimpleSeparator1.AllowHotTrack = false
        Me.SimpleSeparator1.Location = New System.Drawing.Point(0, 24)
        Me.SimpleSeparator1.Name = "SimpleSeparator1"
        Me.SimpleSeparator1.Size = New System.Drawing.Size(888, 2)
        '
        'xANU110010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(908, 535)
        Me.IconOptions.Icon = CType(resources.GetObject("xANU110010.IconOptions.Icon"),System.Drawing.Icon)
        Me.Name = "xANU110010"
        Me.Text = "xANU110010"
        CType(Me.RibbonControl,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ClientPanel,System.ComponentModel.ISupportInitialize).EndInit
        Me.ClientPanel.ResumeLayout(false)
        CType(Me.GeneralSmallImageCollection,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.RepositoryItemProgressBar1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControl1,System.ComponentModel.ISupportInitialize).EndInit
        Me.LayoutControl1.ResumeLayout(false)
        CType(Me.GroupControl1,System.ComponentModel.ISupportInitialize).EndInit
        Me.GroupControl1.ResumeLayout(false)
        CType(Me.LayoutControl2,System.ComponentModel.ISupportInitialize).EndInit
        Me.LayoutControl2.ResumeLayout(false)
        CType(Me.GroupControl2,System.ComponentModel.ISupportInitialize).EndInit
        Me.GroupControl2.ResumeLayout(false)
        CType(Me.LayoutControl3,System.ComponentModel.ISupportInitialize).EndInit
        Me.LayoutControl3.ResumeLayout(false)
        CType(Me.VersiontextEdit.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ClavetextEdit.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ProyectotextEdit.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.EmpresatextEdit.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.RFCTextEdit.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.IdProjectLookUpEdit.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlGroup2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem7,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.EmptySpaceItem2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem8,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem9,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem10,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem11,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem12,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.EmptySpaceItem3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem13,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem14,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.EmptySpaceItem4,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.EmptySpaceItem5,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.EmptySpaceItem6,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ProyectosGridControl,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ProyectosGridView,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlGroup1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem4,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem5,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.CapturaDeDatosLayoutControlItem,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.DirSalidaButtonEdit.Properties,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Root,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.LayoutControlItem2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.EmptySpaceItem1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.SimpleSeparator1,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents GuardarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CHKBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents DirSalidaButtonEdit As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LayoutControl2 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LayoutControl3 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents OKSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents VersiontextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ClavetextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProyectotextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EmpresatextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RFCTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents IdProjectLookUpEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LayoutControlItem8 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem9 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem10 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem11 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem12 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem3 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LayoutControlItem13 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem14 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem4 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents EmptySpaceItem5 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents RemoveProjectSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AddProjectSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ProyectosGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents ProyectosGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents IdProjGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RFCEmpGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NomEmpGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NomProjGridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents CapturaDeDatosLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents SimpleSeparator1 As DevExpress.XtraLayout.SimpleSeparator
    Friend WithEvents EmptySpaceItem6 As DevExpress.XtraLayout.EmptySpaceItem
End Class
