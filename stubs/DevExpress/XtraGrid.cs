// Stand-in for DevExpress: the data grid, as a DataGridView over the view's columns, with the view's events (display text,
// unbound columns, row style, layout), a find box, export to xlsx and a print preview.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security;
using System.Text;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.Data
{
    public enum UnboundColumnType { Bound, Integer, Decimal, DateTime, String, Boolean, Object }
}

namespace DevExpress.XtraPrinting
{
    public class XlsxExportOptions { }
}

namespace DevExpress.XtraGrid.Columns
{
    public class GridColumn : Component
    {
        private bool visible;
        internal DataGridViewColumn Column;

        public string Caption { get; set; }
        public string FieldName { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// VisibleIndex and Visible stay separate in this stub, and the index only orders the
        /// columns when they are built. In DevExpress, a non-negative VisibleIndex shows the column
        /// and -1 hides it.
        /// </summary>
        public int VisibleIndex { get; set; } = -1;
        public int Width { get => Column?.Width ?? width; set { width = value; if (Column != null) Column.Width = value; } }
        private int width = 75;
        public UnboundColumnType UnboundType { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public bool Visible { get => visible; set { visible = value; if (Column != null) Column.Visible = value; } }

        /// <summary>The width that shows the caption and every value.</summary>
        public int GetBestWidth() => Column?.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, true) ?? Width;
    }

    public class GridColumnCollection : List<GridColumn>
    {
        /// <summary>The column of that field (or name), or null.</summary>
        public GridColumn this[string fieldName] => this.FirstOrDefault(c => c.FieldName == fieldName) ?? this.FirstOrDefault(c => c.Name == fieldName);
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class BaseView : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public GridControl GridControl { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public GridColumn Column { get; internal set; }
        public object Value { get; internal set; }
        public string DisplayText { get; set; }
    }

    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);

    public class CustomColumnDataEventArgs : EventArgs
    {
        public GridColumn Column { get; internal set; }
        public object Row { get; internal set; }
        public bool IsGetData { get; internal set; }
        public object Value { get; set; }
    }

    public delegate void CustomColumnDataEventHandler(object sender, CustomColumnDataEventArgs e);
}

namespace DevExpress.XtraGrid.Views.Layout
{
    /// <summary>Used by no file: it holds the namespace that xANC110212.Handlers.cs imports (line 11), without which 004 does not build.</summary>
    public class LayoutView : BaseView { }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }

    public class GridOptionsBehavior
    {
        /// <summary>
        /// Neither Editable nor ReadOnly changes anything in this stub, because every grid column
        /// is built read-only. In DevExpress, cells can be edited while Editable is true and
        /// ReadOnly is false.
        /// </summary>
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
    }

    public class GridOptionsView
    {
        internal Action Changed;
        private bool showAutoFilterRow;
        /// <summary>
        /// In this stub the auto filter row only shows or hides the single find box above the grid.
        /// DevExpress instead shows a row of filter cells under the column headers.
        /// </summary>
        public bool ShowAutoFilterRow { get => showAutoFilterRow; set { showAutoFilterRow = value; Changed?.Invoke(); } }
        /// <summary>
        /// ColumnAutoWidth is not applied here, so columns keep their own widths. In DevExpress, a
        /// true value stretches the columns to fill the view's width.
        /// </summary>
        public bool ColumnAutoWidth { get; set; } = true;
    }

    public class GridOptionsPrint
    {
        public bool PrintFooter { get; set; } = true;
        public bool PrintSelectedRowsOnly { get; set; }
    }

    public class RowStyleEventArgs : EventArgs
    {
        public int RowHandle { get; internal set; }
        public AppearanceColors Appearance { get; } = new AppearanceColors();

        public class AppearanceColors
        {
            public Color BackColor { get; set; }
            /// <summary>
            /// Only BackColor is painted in this stub. BackColor2, which DevExpress uses for a
            /// gradient fill, is ignored.
            /// </summary>
            public Color BackColor2 { get; set; }
        }
    }

    public delegate void RowStyleEventHandler(object sender, RowStyleEventArgs e);

    public class GridView : BaseView
    {
        public GridView() { OptionsView.Changed = () => GridControl?.ShowFilter(OptionsView.ShowAutoFilterRow || findPanel); }

        private bool findPanel;
        private readonly HashSet<object> selected = new HashSet<object>();

        public GridColumnCollection Columns { get; } = new GridColumnCollection();
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();

        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;
        public event CustomColumnDataEventHandler CustomUnboundColumnData;
        public event RowStyleEventHandler RowStyle;
        public event EventHandler Layout;

        private DataGridView Grid => GridControl.InnerGrid;

        public int DataRowCount => Grid.Rows.Count;
        public int RowCount => DataRowCount;

        /// <summary>The index of the focused row (the first while none is chosen), or a negative handle when there are no rows.</summary>
        public int FocusedRowHandle
        {
            get => Grid.CurrentRow?.Index ?? (Grid.Rows.Count > 0 ? 0 : GridControl.InvalidRowHandle);
            set { if (value >= 0 && value < Grid.Rows.Count) Grid.CurrentCell = Grid.Rows[value].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible); }
        }

        /// <summary>The data item of the row.</summary>
        public object GetRow(int rowHandle) => rowHandle < 0 || rowHandle >= Grid.Rows.Count ? null : Grid.Rows[rowHandle].DataBoundItem;

        internal static object FieldValue(object row, string fieldName)
        {
            if (row is DataRowView view) return view.Row.Table.Columns.Contains(fieldName) ? view[fieldName] : null;
            return row == null ? null : TypeDescriptor.GetProperties(row)[fieldName]?.GetValue(row);
        }

        public object GetRowCellValue(int rowHandle, string fieldName) => FieldValue(GetRow(rowHandle), fieldName);

        /// <summary>
        /// For an unbound column, a handle outside the rows throws here, whereas DevExpress gives
        /// null.
        /// </summary>
        public object GetRowCellValue(int rowHandle, GridColumn column) =>
            column?.Column != null && column.UnboundType != UnboundColumnType.Bound ? Grid.Rows[rowHandle].Cells[column.Column.Index].Value : GetRowCellValue(rowHandle, column?.FieldName);

        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);

        /// <summary>The selection is of data items, apart from the grid's highlight, which follows the focus.</summary>
        public void SelectRow(int rowHandle) { if (GetRow(rowHandle) is object row) selected.Add(row); }
        public void UnselectRow(int rowHandle) => selected.Remove(GetRow(rowHandle));
        public bool IsRowSelected(int rowHandle) => selected.Contains(GetRow(rowHandle));

        /// <summary>
        /// Only a row of a DataView is deleted in this stub, and any other item stays in its list.
        /// DevExpress removes the row from any data source that allows removal.
        /// </summary>
        public void DeleteRow(int rowHandle) => (GetRow(rowHandle) as DataRowView)?.Delete();

        /// <summary>
        /// This only repaints the grid and does not read the source again. DevExpress reloads the
        /// data from the source.
        /// </summary>
        public void RefreshData() => Grid.Refresh();

        public void BestFitColumns() => Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        public void BestFitColumns(bool applyAutoHeight) => BestFitColumns();

        /// <summary>The grid shows no groups, so there are none to expand or collapse.</summary>
        public void ExpandAllGroups() { }
        public void CollapseAllGroups() { }

        public bool IsFindPanelVisible => findPanel;
        public void ShowFindPanel() { findPanel = true; OptionsView.Changed(); }
        public void HideFindPanel() { findPanel = false; OptionsView.Changed(); }

        internal string DisplayText(GridColumn column, object value)
        {
            var e = new CustomColumnDisplayTextEventArgs { Column = column, Value = value, DisplayText = Convert.ToString(value) };
            CustomColumnDisplayText?.Invoke(this, e);
            return e.DisplayText;
        }

        internal object UnboundValue(GridColumn column, object row)
        {
            var e = new CustomColumnDataEventArgs { Column = column, Row = row, IsGetData = true };
            CustomUnboundColumnData?.Invoke(this, e);
            return e.Value;
        }

        internal RowStyleEventArgs Style(int rowHandle)
        {
            var e = new RowStyleEventArgs { RowHandle = rowHandle };
            RowStyle?.Invoke(this, e);
            return e;
        }

        internal void OnLayout() => Layout?.Invoke(this, EventArgs.Empty);

        /// <summary>The visible columns and rows (only the selected ones when OptionsPrint says so), as shown.</summary>
        private List<string[]> Table()
        {
            var columns = Columns.Where(c => c.Column != null && c.Visible).OrderBy(c => c.Column.DisplayIndex).ToList();
            var table = new List<string[]> { columns.Select(c => c.Caption ?? c.FieldName).ToArray() };
            foreach (DataGridViewRow row in Grid.Rows)
                if (row.Visible && (!OptionsPrint.PrintSelectedRowsOnly || IsRowSelected(row.Index)))
                    table.Add(columns.Select(c => Convert.ToString(row.Cells[c.Column.Index].FormattedValue)).ToArray());
            return table;
        }

        /// <summary>Writes the grid as an Excel workbook of one sheet.</summary>
        public void ExportToXlsx(string filePath, XtraPrinting.XlsxExportOptions options)
        {
            // The options are ignored, and every value is written as inline text in its shown
            // form, so numbers and dates arrive as text. DevExpress exports them as typed cells.
            var sheet = new StringBuilder("<worksheet xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\"><sheetData>");
            foreach (string[] row in Table())
                sheet.Append("<row>").Append(string.Concat(row.Select(v => $"<c t=\"inlineStr\"><is><t>{SecurityElement.Escape(v)}</t></is></c>"))).Append("</row>");
            sheet.Append("</sheetData></worksheet>");
            var parts = new Dictionary<string, string>
            {
                ["[Content_Types].xml"] = "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/>" +
                    "<Default Extension=\"xml\" ContentType=\"application/xml\"/><Override PartName=\"/xl/workbook.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml\"/>" +
                    "<Override PartName=\"/xl/worksheets/sheet1.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml\"/></Types>",
                ["_rels/.rels"] = "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" " +
                    "Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>",
                ["xl/workbook.xml"] = "<workbook xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\" xmlns:r=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships\">" +
                    "<sheets><sheet name=\"Hoja1\" sheetId=\"1\" r:id=\"rId1\"/></sheets></workbook>",
                ["xl/_rels/workbook.xml.rels"] = "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" " +
                    "Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet\" Target=\"worksheets/sheet1.xml\"/></Relationships>",
                ["xl/worksheets/sheet1.xml"] = sheet.ToString()
            };
            if (File.Exists(filePath)) File.Delete(filePath);
            using (ZipArchive zip = ZipFile.Open(filePath, ZipArchiveMode.Create))
                foreach (var part in parts)
                    using (var writer = new StreamWriter(zip.CreateEntry(part.Key).Open(), new UTF8Encoding(false))) writer.Write(part.Value);
        }

        /// <summary>Shows the grid's visible rows as a printed page, in a preview window that needs no printer.</summary>
        public void ShowPrintPreview()
        {
            // All rows are drawn on one image with no page breaks, whereas the DevExpress preview
            // lays the grid out in pages.
            List<string[]> table = Table();
            using (var font = new Font(FontFamily.GenericSansSerif, 8))
            {
                int[] left = new int[table[0].Length + 1];
                for (int c = 0; c < table[0].Length; c++) left[c + 1] = left[c] + table.Max(r => TextRenderer.MeasureText(r[c], font).Width) + 12;
                using (var page = new Bitmap(left.Last() + 80, table.Count * (font.Height + 4) + 80))
                using (var preview = new Form { Text = "Vista previa", Width = 900, Height = 650, AutoScroll = true, BackColor = Color.Gray })
                {
                    using (Graphics g = Graphics.FromImage(page))
                    {
                        g.Clear(Color.White);
                        for (int r = 0; r < table.Count; r++)
                            for (int c = 0; c < table[r].Length; c++) g.DrawString(table[r][c], font, Brushes.Black, 40 + left[c], 40 + r * (font.Height + 4));
                    }
                    preview.Controls.Add(new PictureBox { Image = page, SizeMode = PictureBoxSizeMode.AutoSize });
                    preview.ShowDialog();
                }
            }
        }
    }
}

namespace DevExpress.XtraGrid
{
    public class GridControl : UserControl, ISupportInitialize
    {
        public const int InvalidRowHandle = int.MinValue;

        /// <summary>The grid that shows the main view.</summary>
        public readonly DataGridView InnerGrid = new DataGridView
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            AutoGenerateColumns = false, RowHeadersVisible = false, MultiSelect = true
        };
        private readonly TextBox filter = new TextBox { Dock = DockStyle.Top, Visible = false };
        private bool building;

        public GridControl()
        {
            Controls.Add(InnerGrid);
            Controls.Add(filter);
            filter.TextChanged += (s, e) => Filter();
            InnerGrid.DataBindingComplete += (s, e) => FillUnbound();
            InnerGrid.CellFormatting += (s, e) =>
            {
                GridColumn column = View?.Columns.FirstOrDefault(c => c.Column != null && c.Column.Index == e.ColumnIndex);
                if (column == null || e.RowIndex < 0) return;
                string text = View.DisplayText(column, e.Value);
                if (text != Convert.ToString(e.Value)) { e.Value = text; e.FormattingApplied = true; }
            };
            InnerGrid.RowPrePaint += (s, e) =>
            {
                if (View == null || e.RowIndex < 0) return;
                Color back = View.Style(e.RowIndex).Appearance.BackColor;
                InnerGrid.Rows[e.RowIndex].DefaultCellStyle.BackColor = back.IsEmpty ? InnerGrid.DefaultCellStyle.BackColor : back;
            };
            InnerGrid.ColumnWidthChanged += (s, e) => { if (!building) View?.OnLayout(); };
            InnerGrid.ColumnDisplayIndexChanged += (s, e) => { if (!building) View?.OnLayout(); };
        }

        private GridView View => MainView as GridView;

        public BaseView MainView { get; set; }
        public List<BaseView> ViewCollection { get; } = new List<BaseView>();
        public object MenuManager { get; set; }

        private object source;

        /// <summary>The rows given; the grid shows those that hold the find text.</summary>
        public object DataSource
        {
            get => source;
            set
            {
                source = value;
                building = true;
                BuildColumns();
                InnerGrid.DataSource = filter.Text.Length == 0 || !(value is IList rows) ? value : Matching(rows);
                building = false;
            }
        }

        public void BeginInit() { }
        public void EndInit() => BuildColumns();

        internal void ShowFilter(bool show)
        {
            filter.Visible = show;
            if (!show) filter.Text = "";
        }

        /// <summary>A grid column for each column of the main view, in their visible order; unbound ones take their values from the view.</summary>
        private void BuildColumns()
        {
            if (View == null) return;
            // Only the view's own columns are added, so a view with no columns shows none. In that
            // case DevExpress creates a column for each field of the source.
            foreach (GridColumn column in View.Columns.Where(c => c.Column == null).OrderBy(c => c.VisibleIndex < 0 ? int.MaxValue : c.VisibleIndex))
            {
                DataGridViewColumn gridColumn = column.ColumnEdit is RepositoryItemCheckEdit ? new DataGridViewCheckBoxColumn() : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                gridColumn.Name = column.Name ?? column.FieldName;
                gridColumn.HeaderText = column.Caption ?? column.FieldName;
                gridColumn.Width = column.Width;
                gridColumn.Visible = column.Visible;
                gridColumn.ReadOnly = true;
                if (column.UnboundType == UnboundColumnType.Bound) gridColumn.DataPropertyName = column.FieldName;
                column.Column = gridColumn;
                InnerGrid.Columns.Add(gridColumn);
            }
        }

        private void FillUnbound()
        {
            foreach (GridColumn column in View?.Columns.Where(c => c.Column != null && c.UnboundType != UnboundColumnType.Bound) ?? Enumerable.Empty<GridColumn>())
                foreach (DataGridViewRow row in InnerGrid.Rows)
                    row.Cells[column.Column.Index].Value = View.UnboundValue(column, row.DataBoundItem);
        }

        /// <summary>Mono will not hide the row at the binding's position, so the find text binds the grid to the rows that hold it.</summary>
        private void Filter() => DataSource = source;

        /// <summary>A list of the source's kind with the rows that show a value holding the find text.</summary>
        private IList Matching(IList rows)
        {
            var matching = (IList)Activator.CreateInstance(rows.GetType());
            foreach (object row in rows)
                if (View.Columns.Where(c => c.Column != null && c.Visible).Any(c => View.DisplayText(c, c.UnboundType == UnboundColumnType.Bound
                        ? GridView.FieldValue(row, c.FieldName) : View.UnboundValue(c, row))?.IndexOf(filter.Text, StringComparison.OrdinalIgnoreCase) >= 0))
                    matching.Add(row);
            return matching;
        }
    }
}
