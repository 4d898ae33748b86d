// Stand-in for DevExpress.XtraGrid: a GridControl that shows its MainView (a GridView) in a
// Windows Forms DataGridView bound to DataSource. Row handles are the grid's row indexes; GetRow,
// the selection, format conditions and layout save/restore to XML work on them. Written for this
// program from its callers.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid
{
    public enum FormatConditionEnum { None, Equal }

    public class GridControl : UserControl, ISupportInitialize
    {
        private readonly DataGridView _grid;
        private object _dataSource;
        private BaseView _mainView;
        private int _initCount;
        private int _updateCount;
        private bool _binding;
        private int _savedRow = -1;

        public GridControl()
        {
            _grid = new DataGridView
            {
                Dock = DockStyle.Fill,
                AutoGenerateColumns = false,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                BackgroundColor = SystemColors.Window,
            };
            _grid.DataError += (s, e) => e.ThrowException = false;
            _grid.CellFormatting += (s, e) => { if (Shown != null) Shown.FormatCell(_grid, e); };
            _grid.DoubleClick += (s, e) => { if (Shown != null) Shown.OnDoubleClick(); };
            _grid.ColumnWidthChanged += (s, e) => { if (!_binding && e.Column.Tag is GridColumn) ((GridColumn)e.Column.Tag).Width = e.Column.Width; };
            _grid.ColumnDisplayIndexChanged += (s, e) => TakeColumnOrder();
            Controls.Add(_grid);
        }

        public object DataSource
        {
            get { return _dataSource; }
            set
            {
                if (value == _dataSource)
                    return;
                _dataSource = value;
                Rebuild();
            }
        }

        public BaseView MainView
        {
            get { return _mainView; }
            set { _mainView = value; Rebuild(); }
        }

        public DXCollection<BaseView> ViewCollection { get; } = new DXCollection<BaseView>();
        public DXCollection<RepositoryItem> RepositoryItems { get; } = new DXCollection<RepositoryItem>();
        public GridLevelNode LevelTree { get; } = new GridLevelNode();
        public GridNavigator EmbeddedNavigator { get; } = new GridNavigator();
        public bool ShowOnlyPredefinedDetails { get; set; }

        internal DataGridView Grid { get { return _grid; } }

        private GridView Shown { get { return _mainView as GridView; } }

        // While the data changes the DataGridView is let go of it (Mono's DataGridView fails on a
        // list that is reset under it); EndUpdate binds it again on the same row.
        public void BeginUpdate()
        {
            if (_updateCount++ == 0)
            {
                _savedRow = _grid.CurrentCell != null ? _grid.CurrentCell.RowIndex : -1;
                _grid.DataSource = null;
            }
        }

        public void EndUpdate()
        {
            if (_updateCount > 0 && --_updateCount == 0)
                Rebuild();
        }

        public void BeginInit()
        {
            _initCount++;
        }

        public void EndInit()
        {
            if (_initCount > 0 && --_initCount == 0)
                Rebuild();
        }

        // Lays the main view's columns and options onto the DataGridView and binds the data.
        internal void Rebuild()
        {
            if (_initCount > 0 || _updateCount > 0 || Shown == null)
                return;
            _binding = true;
            try
            {
                if (_grid.DataSource != _dataSource || _grid.Columns.Count == 0 || Shown.LayoutChanged)
                {
                    _grid.DataSource = null;
                    _grid.Columns.Clear();
                    Shown.Bind(_grid);
                    _grid.DataSource = _dataSource;
                    Shown.ApplySort(_grid, _dataSource);
                    DataGridViewColumn first = _grid.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.Visible);
                    if (_savedRow >= 0 && _savedRow < _grid.Rows.Count && first != null)
                        _grid.CurrentCell = _grid.Rows[_savedRow].Cells[first.Index];
                    _savedRow = -1;
                }
                else
                {
                    _grid.Invalidate();
                }
            }
            finally
            {
                _binding = false;
            }
        }

        private void TakeColumnOrder()
        {
            if (_binding)
                return;
            foreach (DataGridViewColumn column in _grid.Columns)
            {
                var gridColumn = column.Tag as GridColumn;
                if (gridColumn != null)
                    gridColumn.TakeIndex(column.DisplayIndex);
            }
        }
    }

    public class GridNavigator
    {
        public string Name { get; set; } = "";
    }

    // A detail level of a master-detail grid (kept; the DataGridView shows the master rows only).
    public class GridLevelNode
    {
        public BaseView LevelTemplate { get; set; }
        public string RelationName { get; set; } = "";
        public DXCollection<GridLevelNode> Nodes { get; } = new DXCollection<GridLevelNode>();
    }

    // Styles a cell, or its whole row, whose Column value meets Condition against Value1.
    public class StyleFormatCondition
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public bool ApplyToRow { get; set; }
        public GridColumn Column { get; set; }
        public FormatConditionEnum Condition { get; set; }
        public object Value1 { get; set; }

        internal bool Matches(object value)
        {
            if (Condition != FormatConditionEnum.Equal)
                return false;
            if (value == null || value is DBNull || Value1 == null)
                return (value == null || value is DBNull) && Value1 == null;
            try
            {
                return Equals(Convert.ChangeType(value, Value1.GetType()), Value1);
            }
            catch (InvalidCastException)
            {
                return false;
            }
        }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class BaseView : Component, ISupportInitialize
    {
        public GridControl GridControl { get; set; }
        public string Name { get; set; } = "";
        public string ViewCaption { get; set; } = "";

        // The DataGridView while this view is its grid's main view.
        internal DataGridView ShownGrid
        {
            get { return GridControl != null && GridControl.MainView == this ? GridControl.Grid : null; }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
            if (ShownGrid != null)
                GridControl.Rebuild();
        }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public class GridView : BaseView
    {
        public GridView()
        {
            Columns.Changed += (s, e) => { foreach (GridColumn column in Columns) column.View = this; LayoutChanged = true; };
        }

        public event EventHandler DoubleClick;

        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public DXCollection<GridColumn> Columns { get; } = new DXCollection<GridColumn>();
        public DXCollection<StyleFormatCondition> FormatConditions { get; } = new DXCollection<StyleFormatCondition>();
        public DXCollection<GridColumnSortInfo> SortInfo { get; } = new DXCollection<GridColumnSortInfo>();
        public Rectangle CustomizationFormBounds { get; set; }
        public int GroupCount { get; set; }
        public int HorzScrollStep { get; set; }
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsLayout OptionsLayout { get; } = new GridOptionsLayout();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();

        internal bool LayoutChanged { get; set; }

        // Row handles of the selected rows, or of the focused row when none is selected.
        public int[] GetSelectedRows()
        {
            DataGridView grid = ShownGrid;
            if (grid == null)
                return new int[0];
            int[] rows = grid.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i).ToArray();
            if (rows.Length == 0 && grid.CurrentRow != null)
                rows = new[] { grid.CurrentRow.Index };
            return rows;
        }

        // The data object (list item or DataRowView) shown in a row.
        public object GetRow(int rowHandle)
        {
            DataGridView grid = ShownGrid;
            if (grid == null || rowHandle < 0 || rowHandle >= grid.Rows.Count)
                return null;
            return grid.Rows[rowHandle].DataBoundItem;
        }

        public void SaveLayoutToXml(string xmlFile, OptionsLayoutBase options)
        {
            var layout = new XElement("Layout", new XAttribute("View", Name),
                Columns.Select(c => new XElement("Column", new XAttribute("Name", c.Name), new XAttribute("FieldName", c.FieldName),
                    new XAttribute("VisibleIndex", c.VisibleIndex), new XAttribute("Width", c.Width))),
                SortInfo.Where(s => s.Column != null).Select(s => new XElement("Sort", new XAttribute("Column", s.Column.Name), new XAttribute("Order", s.SortOrder))));
            layout.Save(xmlFile);
        }

        public void RestoreLayoutFromXml(string xmlFile, OptionsLayoutBase options)
        {
            XElement layout = XElement.Load(xmlFile);
            foreach (XElement saved in layout.Elements("Column"))
            {
                GridColumn column = Columns.FirstOrDefault(c => c.Name == (string)saved.Attribute("Name"));
                if (column == null)
                    continue;
                column.VisibleIndex = (int)saved.Attribute("VisibleIndex");
                column.Width = (int)saved.Attribute("Width");
            }
            SortInfo.Clear();
            foreach (XElement saved in layout.Elements("Sort"))
            {
                GridColumn column = Columns.FirstOrDefault(c => c.Name == (string)saved.Attribute("Column"));
                if (column != null)
                    SortInfo.Add(new GridColumnSortInfo(column, (ColumnSortOrder)Enum.Parse(typeof(ColumnSortOrder), (string)saved.Attribute("Order"))));
            }
            LayoutChanged = true;
            if (ShownGrid != null)
                GridControl.Rebuild();
        }

        internal void OnDoubleClick()
        {
            DoubleClick?.Invoke(this, EventArgs.Empty);
        }

        internal void Bind(DataGridView grid)
        {
            LayoutChanged = false;
            grid.AutoGenerateColumns = Columns.Count == 0;
            grid.ReadOnly = !OptionsBehavior.Editable;
            grid.MultiSelect = OptionsSelection.MultiSelect;
            grid.AutoSizeColumnsMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None;
            if (Appearance.Empty.Options.UseBackColor)
                grid.BackgroundColor = Appearance.Empty.BackColor;
            Appearance.Row.ApplyTo(grid.RowsDefaultCellStyle);
            foreach (GridColumn column in Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex))
                grid.Columns.Add(column.CreateGridColumn());
        }

        internal void ApplySort(DataGridView grid, object dataSource)
        {
            GridColumnSortInfo sort = SortInfo.FirstOrDefault(s => s.SortOrder != ColumnSortOrder.None && s.Column != null && s.Column.Visible);
            var list = ListBindingHelper.GetList(dataSource) as IBindingList;
            if (sort == null || list == null || !list.SupportsSorting)
                return;
            DataGridViewColumn column = grid.Columns.Cast<DataGridViewColumn>().First(c => c.Tag == sort.Column);
            grid.Sort(column, sort.SortOrder == ColumnSortOrder.Descending ? ListSortDirection.Descending : ListSortDirection.Ascending);
        }

        internal void FormatCell(DataGridView grid, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || FormatConditions.Count == 0)
                return;
            object row = grid.Rows[e.RowIndex].DataBoundItem;
            if (row == null)
                return;
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(row);
            foreach (StyleFormatCondition condition in FormatConditions)
            {
                if (condition.Column == null || (!condition.ApplyToRow && grid.Columns[e.ColumnIndex].Tag != condition.Column))
                    continue;
                PropertyDescriptor property = properties[condition.Column.FieldName];
                if (property != null && condition.Matches(property.GetValue(row)))
                    condition.Appearance.ApplyTo(e.CellStyle);
            }
        }
    }

    public class GridViewAppearances
    {
        public AppearanceObject Empty { get; } = new AppearanceObject();
        public AppearanceObject GroupPanel { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
    }

    public class GridOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool AllowIncrementalSearch { get; set; }
    }

    public class GridOptionsCustomization
    {
        public bool AllowGroup { get; set; } = true;
    }

    public class GridOptionsFilter
    {
        public bool UseNewCustomFilterDialog { get; set; }
    }

    public class GridOptionsLayout
    {
        public bool StoreAllOptions { get; set; }
        public bool StoreDataSettings { get; set; } = true;
    }

    public class GridOptionsPrint
    {
        public bool AutoWidth { get; set; } = true;
        public bool PrintDetails { get; set; }
    }

    public class GridOptionsSelection
    {
        public bool MultiSelect { get; set; }
    }

    public class GridOptionsView
    {
        public bool ColumnAutoWidth { get; set; } = true;
        public bool ShowGroupPanel { get; set; } = true;
        public bool ShowFooter { get; set; }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    // A column of a grid view; it is shown while VisibleIndex is 0 or more.
    public class GridColumn
    {
        private int _visibleIndex = -1;

        public string Caption { get; set; } = "";
        public string FieldName { get; set; } = "";
        public string Name { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public int Width { get; set; } = 75;
        public int GroupIndex { get; set; } = -1;
        public RepositoryItem ColumnEdit { get; set; }
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public GridSummaryItem SummaryItem { get; } = new GridSummaryItem();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();

        internal GridView View { get; set; }

        public int VisibleIndex
        {
            get { return _visibleIndex; }
            set { _visibleIndex = value; if (View != null) View.LayoutChanged = true; }
        }

        public bool Visible
        {
            get { return _visibleIndex >= 0; }
            set
            {
                if (value && _visibleIndex < 0)
                    VisibleIndex = View == null ? 0 : View.Columns.Count(c => c.Visible);
                else if (!value)
                    VisibleIndex = -1;
            }
        }

        // The user moved the column in the DataGridView: remember it without laying the grid anew.
        internal void TakeIndex(int visibleIndex)
        {
            _visibleIndex = visibleIndex;
        }

        internal DataGridViewColumn CreateGridColumn()
        {
            DataGridViewColumn column = ColumnEdit != null ? ColumnEdit.CreateGridColumn() : new DataGridViewTextBoxColumn();
            column.Tag = this;
            column.Name = Name;
            column.DataPropertyName = FieldName;
            column.HeaderText = Caption.Length > 0 ? Caption : FieldName;
            column.ToolTipText = ToolTip;
            column.Width = Math.Max(Width, 5);
            column.ReadOnly = OptionsColumn.ReadOnly || !OptionsColumn.AllowEdit;
            if (DisplayFormat.FormatType != FormatType.None)
                column.DefaultCellStyle.Format = DisplayFormat.FormatString;
            if (AppearanceCell.Options.UseTextOptions)
                column.DefaultCellStyle.Alignment = Align(AppearanceCell.TextOptions.HAlignment);
            if (AppearanceHeader.Options.UseTextOptions)
                column.HeaderCell.Style.Alignment = Align(AppearanceHeader.TextOptions.HAlignment);
            if (AppearanceHeader.Options.UseFont)
                column.HeaderCell.Style.Font = AppearanceHeader.Font;
            return column;
        }

        private static DataGridViewContentAlignment Align(HorzAlignment alignment)
        {
            return alignment == HorzAlignment.Center ? DataGridViewContentAlignment.MiddleCenter
                : alignment == HorzAlignment.Far ? DataGridViewContentAlignment.MiddleRight : DataGridViewContentAlignment.MiddleLeft;
        }
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder)
        {
            Column = column;
            SortOrder = sortOrder;
        }

        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }

    public class GridSummaryItem
    {
        public SummaryItemType SummaryType { get; set; }
        public string DisplayFormat { get; set; } = "";
    }

    public class OptionsColumn
    {
        public bool ReadOnly { get; set; }
        public bool AllowEdit { get; set; } = true;
        public bool AllowFocus { get; set; } = true;
        public bool AllowIncrementalSearch { get; set; } = true;
        public bool ShowInCustomizationForm { get; set; } = true;
    }
}
