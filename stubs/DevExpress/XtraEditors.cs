// Stand-in for DevExpress: editors (text, button, lookup), buttons, group and panel controls, and XtraMessageBox.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Glyph, Ellipsis, Combo, Close, Delete, Search, OK }
    public enum BestFitMode { None, BestFit, BestFitResizePopup }
    public enum SearchMode { OnlyInPopup, AutoComplete, AutoFilter, AutoSearch }

    public class EditorButton
    {
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public ButtonPredefines Kind { get; set; }
    }

    public class EditorButtonCollection : Collection<EditorButton>
    {
        public void AddRange(EditorButton[] buttons) { foreach (var b in buttons) Add(b); }
    }

    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }

    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);
}

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        private bool readOnly;

        public bool ReadOnly { get => readOnly; set { readOnly = value; Changed?.Invoke(); } }
        internal event Action Changed;

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RepositoryItemTextEdit : RepositoryItem { }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
    }

    public class RepositoryItemLookUpEdit : RepositoryItemButtonEdit
    {
        private object dataSource;

        private string valueMember, displayMember;

        public object DataSource { get => dataSource; set { dataSource = value; DataSourceChanged?.Invoke(); } }
        public string ValueMember { get => valueMember; set { valueMember = value; DataSourceChanged?.Invoke(); } }
        public string DisplayMember { get => displayMember; set { displayMember = value; DataSourceChanged?.Invoke(); } }
        public BestFitMode BestFitMode { get; set; }
        public int DropDownRows { get; set; }
        public SearchMode SearchMode { get; set; }
        public int AutoSearchColumnIndex { get; set; }
        /// <summary>The text shown while the value is null.</summary>
        public string NullText { get; set; } = "[EditValue is null]";
        internal event Action DataSourceChanged;
    }

    public class RepositoryItemProgressBar : RepositoryItem { }

    public class RepositoryItemCheckEdit : RepositoryItem { }

    public class RepositoryItemMemoEdit : RepositoryItem { }

    public class RepositoryItemDateEdit : RepositoryItem
    {
        public string DisplayFormatString { get; set; }
    }
}

namespace DevExpress.XtraEditors
{
    /// <summary>A text box whose value is its text.</summary>
    public class TextEdit : TextBox
    {
        private readonly RepositoryItemTextEdit properties;

        public TextEdit() : this(new RepositoryItemTextEdit()) { }

        protected TextEdit(RepositoryItemTextEdit properties)
        {
            this.properties = properties;
            properties.Changed += () => ReadOnly = properties.ReadOnly;
            TextChanged += (s, e) => EditValueChanged?.Invoke(this, EventArgs.Empty);
        }

        public RepositoryItemTextEdit Properties => properties;
        public object MenuManager { get; set; }
        public object StyleController { get; set; }
        /// <summary>
        /// Values are stored as text, so reading back a number gives its string and null gives an
        /// empty string, unlike DevExpress, where EditValue keeps the object that was set.
        /// </summary>
        public object EditValue { get => Text; set => Text = value == null ? "" : Convert.ToString(value); }
        public event EventHandler EditValueChanged;
    }

    /// <summary>A text box with buttons at its right that raise ButtonPressed.</summary>
    public class ButtonEdit : TextEdit
    {
        public ButtonEdit() : base(new RepositoryItemButtonEdit()) { }

        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;
        public event ButtonPressedEventHandler ButtonPressed;

        public void PerformClick(EditorButton button) => ButtonPressed?.Invoke(this, new ButtonPressedEventArgs(button));

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            foreach (EditorButton editorButton in Properties.Buttons)
            {
                // Every button shows "..." whatever its Kind, and buttons added after the control
                // is created get none, unlike DevExpress, which draws the Kind's glyph and follows
                // the collection.
                var button = new Button { Text = "...", Dock = DockStyle.Right, Width = 24, Cursor = Cursors.Default };
                button.Click += (s, e) => PerformClick(editorButton);
                Controls.Add(button);
            }
        }
    }

    /// <summary>A drop-down list over a data source: EditValue is the value member of the chosen row, null until one is chosen.</summary>
    public class LookUpEdit : ComboBox
    {
        private object editValue;
        private bool filling;

        public LookUpEdit()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
            // Only the data source and the value and display members are followed here;
            // Properties.ReadOnly is not applied, unlike DevExpress, where a read-only lookup
            // cannot be changed.
            Properties.DataSourceChanged += Fill;
            SelectedIndexChanged += (s, e) => { if (!filling) EditValue = SelectedIndex < 0 ? null : ((Entry)SelectedItem).Value; };
        }

        public RepositoryItemLookUpEdit Properties { get; } = new RepositoryItemLookUpEdit();
        public object MenuManager { get; set; }
        public object StyleController { get; set; }
        public event EventHandler EditValueChanged;

        public object EditValue
        {
            get => editValue;
            set
            {
                if (Equals(editValue, value)) return;
                editValue = value;
                filling = true;
                SelectedIndex = value == null ? -1 : Items.Cast<Entry>().ToList().FindIndex(i => Equals(i.Value, value));
                filling = false;
                EditValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>The display text of the value, or the null text while there is none.</summary>
        public override string Text
        {
            get => editValue == null ? Properties.NullText : Items.Cast<Entry>().FirstOrDefault(i => Equals(i.Value, editValue))?.Display ?? Convert.ToString(editValue);
            set => base.Text = value;
        }

        private void Fill()
        {
            filling = true;
            Items.Clear();
            if (Properties.DataSource is DataTable table && Properties.ValueMember != null)
                foreach (DataRow row in table.Rows)
                    Items.Add(new Entry(row[Properties.ValueMember], Convert.ToString(row[Properties.DisplayMember ?? Properties.ValueMember])));
            SelectedIndex = -1;
            filling = false;
        }

        private class Entry
        {
            public Entry(object value, string display) { Value = value; Display = display; }
            public object Value { get; }
            public string Display { get; }
            public override string ToString() => Display;
        }
    }

    public class SimpleButton : Button
    {
        public SimpleButton() { ImageOptions = new ButtonImageOptions(this); }

        public ButtonImageOptions ImageOptions { get; }
        public object StyleController { get; set; }

        public class ButtonImageOptions
        {
            private readonly Button button;
            internal ButtonImageOptions(Button button) { this.button = button; }
            public Image Image { get => button.Image; set => button.Image = value; }
        }
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
    }

    /// <summary>A date picker whose value is DateTime.</summary>
    public class DateEdit : DateTimePicker
    {
        /// <summary>
        /// Dates always show as month and year, and Properties.DisplayFormatString is not used,
        /// unlike DevExpress, which formats the date by it.
        /// </summary>
        public DateEdit() { Format = DateTimePickerFormat.Custom; CustomFormat = "MMMM yyyy"; }

        public RepositoryItemDateEdit Properties { get; } = new RepositoryItemDateEdit();
        public object MenuManager { get; set; }
        public DateTime DateTime { get => Value; set => Value = value; }
        public object EditValue { get => Value; set => Value = Convert.ToDateTime(value); }
    }

    /// <summary>Two panels, one above the other (or side by side when Horizontal).</summary>
    public class SplitContainerControl : SplitContainer, ISupportInitialize
    {
        public bool Horizontal { get => Orientation == Orientation.Vertical; set => Orientation = value ? Orientation.Vertical : Orientation.Horizontal; }
        public int SplitterPosition { get => SplitterDistance; set => SplitterDistance = value; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class GroupControl : GroupBox, ISupportInitialize
    {
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class PanelControl : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public static class XtraMessageBox
    {
        public static DialogResult Show(string text) => MessageBox.Show(text);
        public static DialogResult Show(string text, string caption) => MessageBox.Show(text, caption);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(text, caption, buttons, icon);
    }
}
