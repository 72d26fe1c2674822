// Stand-in for the maker's framework: the suite's grid helpers (check-mark row selection, saved layouts, Excel export).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;

namespace LORVAVEX.MINETRA.WinForms.Common
{
    /// <summary>A check-mark column in front of the view's rows; the checked rows are the selection.</summary>
    public class GridCheckBoxRowSelector
    {
        private readonly GridView view;
        private readonly DataGridViewCheckBoxColumn column = new DataGridViewCheckBoxColumn { Name = "CheckMarkSelection", HeaderText = "", Width = 30 };

        public GridCheckBoxRowSelector(GridView view)
        {
            this.view = view;
            DataGridView grid = view.GridControl.InnerGrid;
            grid.Columns.Insert(0, column);
            column.DisplayIndex = 0;
            // A click toggles the edited value alone (Mono raises no dirty state for it): it counts once the edit ends.
            grid.CellContentClick += (s, e) => { if (e.ColumnIndex == column.Index) grid.EndEdit(); };
            grid.CellValueChanged += (s, e) => { if (e.RowIndex >= 0 && e.ColumnIndex == column.Index) Select(e.RowIndex, IsChecked(grid.Rows[e.RowIndex])); };
            // The view keeps the selection while the find box rebinds the grid: the boxes show it again.
            grid.DataBindingComplete += (s, e) => { foreach (DataGridViewRow row in grid.Rows) row.Cells[column.Index].Value = view.IsRowSelected(row.Index); };
        }

        private static bool IsChecked(DataGridViewRow row) => row.Cells["CheckMarkSelection"].Value is bool on && on;

        private IEnumerable<DataGridViewRow> Checked => view.GridControl.InnerGrid.Rows.Cast<DataGridViewRow>().Where(IsChecked);

        public int SelectedCount => Checked.Count();

        /// <summary>The data item of the index-th checked row, in the grid's order.</summary>
        public object GetSelectedRow(int index) => Checked.ElementAt(index).DataBoundItem;

        public void SelectRow(int rowHandle, bool select)
        {
            DataGridViewRow row = view.GridControl.InnerGrid.Rows[rowHandle];
            row.Cells[column.Index].Value = select;
            Select(rowHandle, select);
        }

        private void Select(int rowHandle, bool select)
        {
            if (select) view.SelectRow(rowHandle); else view.UnselectRow(rowHandle);
        }

        public void ClearSelection()
        {
            foreach (DataGridViewRow row in view.GridControl.InnerGrid.Rows) SelectRow(row.Index, false);
        }
    }
}

namespace LORVAVEX.MINETRA.WinForms.Common.Classes
{
    /// <summary>The user's grid layouts: which columns show, in which order and width, kept per layout name under Temp beside the program.</summary>
    public class CLS_xtraGridControl
    {
        public static string GetLayoutName(string formName, string key) => $"{formName}_{key}";

        private static string LayoutFile(string layoutName) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Temp", $"v{layoutName}.xml");

        public void SaveDevexpressLayout(string layoutName, GridView view)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(LayoutFile(layoutName)));
            new XElement("Layout", view.Columns.Where(c => c.FieldName != null).Select(c => new XElement("Column",
                new XAttribute("FieldName", c.FieldName), new XAttribute("Visible", c.Visible), new XAttribute("Width", c.Width)))).Save(LayoutFile(layoutName));
        }

        /// <summary>Gives the columns the saved visibility and width; nothing changes while no layout is saved.</summary>
        public void RestoreDevexpressLayout(string layoutName, GridView view)
        {
            if (!File.Exists(LayoutFile(layoutName))) return;
            foreach (XElement saved in XElement.Load(LayoutFile(layoutName)).Elements("Column"))
            {
                var column = view.Columns[(string)saved.Attribute("FieldName")];
                if (column == null) continue;
                column.Visible = (bool)saved.Attribute("Visible");
                column.Width = (int)saved.Attribute("Width");
            }
        }
    }

    public static class CLS_Excel
    {
        /// <summary>Exports the whole grid to a workbook in the temporary folder and opens it.</summary>
        public static void ExportAndOpenExcelFile(GridControl grid)
        {
            string file = Path.Combine(Path.GetTempPath(), $"Exportacion_{DateTime.Now:yyyyMMddHHmmss}.xlsx");
            ((GridView)grid.MainView).ExportToXlsx(file, new DevExpress.XtraPrinting.XlsxExportOptions());
            PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(file);
        }
    }
}

namespace LORVAVEX.PROCNASA.BusinessLayer
{
    public static class CLS_Excel
    {
        /// <summary>Opens the workbook with the desktop's program for it.</summary>
        public static void OpenExcelFile(string filePath) => Process.Start("xdg-open", $"\"{filePath}\"");
    }
}
