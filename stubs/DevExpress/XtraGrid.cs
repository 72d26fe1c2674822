// Stand-in for DevExpress: the data grid, as a DataGridView with its columns and the row calls the suite makes.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid.Columns
{
    public class GridColumn : Component
    {
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; }
        public int VisibleIndex { get; set; } = -1;
        public int Width { get; set; } = 75;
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
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }

    public class GridOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
    }

    public class GridView : BaseView
    {
        public List<GridColumn> Columns { get; } = new List<GridColumn>();
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();

        private DataGridView Grid => GridControl.Grid;
        private IEnumerable<DataRowView> Rows => Grid.Rows.Cast<DataGridViewRow>().Select(r => r.DataBoundItem).OfType<DataRowView>();

        public int DataRowCount => Rows.Count();
        public int RowCount => DataRowCount;

        /// <summary>The index of the focused row (the first while none is chosen), or a negative handle when there are no rows.</summary>
        public int FocusedRowHandle
        {
            get => Grid.CurrentRow?.Index ?? (Grid.Rows.Count > 0 ? 0 : GridControl.InvalidRowHandle);
            set { if (value >= 0 && value < Grid.Rows.Count) Grid.CurrentCell = Grid.Rows[value].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible); }
        }

        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);

        public object GetRowCellValue(int rowHandle, string fieldName) =>
            rowHandle < 0 ? null : (Grid.Rows[rowHandle].DataBoundItem as DataRowView)?[fieldName];

        public void DeleteRow(int rowHandle) => (Grid.Rows[rowHandle].DataBoundItem as DataRowView)?.Delete();

        public void RefreshData() => Grid.Refresh();
    }
}

namespace DevExpress.XtraGrid
{
    public class GridControl : UserControl, ISupportInitialize
    {
        internal readonly DataGridView Grid = new DataGridView
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, ReadOnly = true,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, AutoGenerateColumns = false, RowHeadersVisible = false
        };

        public const int InvalidRowHandle = int.MinValue;

        public GridControl() { Controls.Add(Grid); }

        public BaseView MainView { get; set; }
        public List<BaseView> ViewCollection { get; } = new List<BaseView>();
        public object MenuManager { get; set; }

        public object DataSource
        {
            get => Grid.DataSource;
            set
            {
                BuildColumns();
                Grid.DataSource = value;
            }
        }

        public void BeginInit() { }
        public void EndInit() => BuildColumns();

        /// <summary>A column of the grid for each visible column of the main view, in their visible order.</summary>
        private void BuildColumns()
        {
            if (!(MainView is GridView view) || Grid.Columns.Count > 0) return;
            foreach (GridColumn column in view.Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex))
                Grid.Columns.Add(new DataGridViewTextBoxColumn { Name = column.Name ?? column.FieldName, DataPropertyName = column.FieldName, HeaderText = column.Caption, Width = column.Width });
        }
    }
}
