// Stand-in for the maker's framework: the suite's base ribbon form, its wait form and the progress form of the structure checks.
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraBars;
using DevExpress.XtraBars.Ribbon;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;

namespace LORVAVEX.MINETRA.WinForms
{
    /// <summary>The ribbon form of the suite's screens: the ribbon on top, the screen's panel, and a status bar with the form's name and a message.</summary>
    public class eBookGeneralRibbonForm : RibbonForm
    {
        protected RibbonControl RibbonControl = new RibbonControl();
        protected PanelControl ClientPanel = new PanelControl { Dock = DockStyle.Fill };
        protected ImageCollection GeneralSmallImageCollection = new ImageCollection();
        protected RepositoryItemProgressBar RepositoryItemProgressBar1 = new RepositoryItemProgressBar();
        protected BarStaticItem FormNameBarStaticItem = new BarStaticItem();
        /// <summary>Lets a screen ignore its control events while it fills them itself.</summary>
        protected bool bEnableEvents = true;
        protected bool bStart;

        private readonly ToolStripStatusLabel formName = new ToolStripStatusLabel();
        private readonly ToolStripStatusLabel message = new ToolStripStatusLabel { Spring = true, TextAlign = ContentAlignment.MiddleLeft };

        public eBookGeneralRibbonForm()
        {
            var status = new StatusStrip();
            status.Items.AddRange(new ToolStripItem[] { formName, message });
            Controls.Add(ClientPanel);
            Controls.Add(RibbonControl);
            Controls.Add(status);
            ClientPanel.BringToFront();
        }

        protected override void OnLoad(System.EventArgs e)
        {
            base.OnLoad(e);
            formName.Text = FormNameBarStaticItem.Caption;
        }

        /// <summary>Shows the message in the status bar.</summary>
        public void SetProgramMessage(string text)
        {
            message.Text = text;
            Refresh();
        }
    }

    /// <summary>The suite's wait form: a caption and a description.</summary>
    public class WaitForm1 : DevExpress.XtraWaitForm.WaitForm
    {
        private readonly Label caption = new Label { Dock = DockStyle.Top, Height = 28, Font = new Font(FontFamily.GenericSansSerif, 11, FontStyle.Bold), Text = "Por favor espere" };
        private readonly Label description = new Label { Dock = DockStyle.Fill, Text = "Cargando..." };

        public WaitForm1()
        {
            FormBorderStyle = FormBorderStyle.FixedSingle;
            ControlBox = false;
            ShowInTaskbar = false;
            TopMost = true;
            ClientSize = new Size(320, 70);
            Padding = new Padding(10);
            Controls.Add(description);
            Controls.Add(caption);
        }

        public override void SetCaption(string text) => caption.Text = text;
        public override void SetDescription(string text) => description.Text = text;
    }

    /// <summary>Shows the progress table of a structure check while it runs.</summary>
    public class xFrmProgress : Form
    {
        public xFrmProgress(DataTable progressTable)
        {
            Text = "Verificación de estructuras";
            ClientSize = new Size(520, 300);
            StartPosition = FormStartPosition.CenterScreen;
            Controls.Add(new DataGridView { Dock = DockStyle.Fill, DataSource = progressTable, ReadOnly = true, AllowUserToAddRows = false, RowHeadersVisible = false });
        }
    }
}
