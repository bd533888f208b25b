// Stand-in for Infragistics' UltraWinGrid (Infragistics.Win.UltraWinGrid), which can't be had
// here: a DataGridView that shows one DataTable through the layout, band, column, row and cell
// objects the callers use. Rows follow the table's changes, edits go back to the table, column
// errors of the table are shown in their cells, and the caption and group headers are drawn over
// the header row.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>
    /// Shows one DataTable in a DataGridView through look-alike layout, band, column, row and cell
    /// objects. Binding builds one column per table column and one row per live table row, and the
    /// table's row events then add, refresh or remove grid rows. Setters on columns, headers and
    /// appearances re-apply their settings to the grid at once, and cell edits are written back to
    /// the table. Many of the layout and override settings are only stored and never read, whereas
    /// the real UltraGrid acts on them.
    /// </summary>
    public enum AutoFitStyle
    {
        None,
        ResizeAllColumns,
        ExtendLastColumn
    }

    public enum Activation
    {
        AllowEdit,
        ActivateOnly,
        NoEdit,
        Disabled
    }

    public enum AllowColMoving
    {
        Default,
        NotAllowed
    }

    public enum AllowColSizing
    {
        Default,
        None
    }

    public enum AllowRowSummaries
    {
        Default,
        False
    }

    public enum RowSizing
    {
        Default,
        AutoFixed
    }

    public enum SelectType
    {
        Default,
        None
    }

    public enum SupportDataErrorInfo
    {
        None,
        RowsAndCells
    }

    public enum ScrollBounds
    {
        ScrollToLastItem,
        ScrollToFill
    }

    public enum ScrollStyle
    {
        Deferred,
        Immediate
    }

    public enum MergedCellStyle
    {
        Default,
        Never
    }

    public enum LabelPosition
    {
        Default,
        None
    }

    public enum RowLayoutStyle
    {
        None,
        GroupLayout
    }

    public enum SortIndicator
    {
        None,
        Ascending,
        Descending
    }

    public enum PerformAutoSizeType
    {
        None,
        VisibleRows
    }

    public delegate void InitializeLayoutEventHandler(object sender, InitializeLayoutEventArgs e);

    public class InitializeLayoutEventArgs : EventArgs
    {
        private UltraGridLayout _layout;

        public InitializeLayoutEventArgs(UltraGridLayout layout)
        {
            _layout = layout;
        }

        public UltraGridLayout Layout
        {
            get { return _layout; }
        }
    }

    public class UltraGridOverride
    {
        private Appearance _dataErrorCellAppearance = new Appearance();

        /// <summary>
        /// Of these override settings, the grid reads only RowSelectors (from both layout and band
        /// override), plus AllowColSizing, SupportDataErrorInfo and DataErrorCellAppearance from
        /// the layout override. The rest are stored and never used, unlike the real UltraGrid,
        /// which honours them at either level.
        /// </summary>
        public DefaultableBoolean RowSelectors { get; set; }
        public DefaultableBoolean CellMultiLine { get; set; }
        public AllowColMoving AllowColMoving { get; set; }
        public AllowColSizing AllowColSizing { get; set; }
        public AllowRowSummaries AllowRowSummaries { get; set; }
        public int CellPadding { get; set; }
        public int CellSpacing { get; set; }
        public RowSizing RowSizing { get; set; }
        public SelectType SelectTypeCell { get; set; }
        public SelectType SelectTypeCol { get; set; }
        public SelectType SelectTypeRow { get; set; }
        public Appearance RowAppearance { get; set; }
        public Appearance ActiveCellAppearance { get; set; }
        public TextOrientationInfo ColumnHeaderTextOrientation { get; set; }
        public SupportDataErrorInfo SupportDataErrorInfo { get; set; }

        /// <summary>
        /// Its ForeColor colours the text of cells whose table column has an error.
        /// </summary>
        public Appearance DataErrorCellAppearance
        {
            get { return _dataErrorCellAppearance; }
        }
    }

    public class ColumnHeader
    {
        private UltraGridColumn _column;
        private string _caption;
        private int _visiblePosition;

        internal ColumnHeader(UltraGridColumn column)
        {
            _column = column;
        }

        /// <summary>
        /// The column's key until a caption is set.
        /// </summary>
        public string Caption
        {
            get { return _caption ?? _column.Key; }
            set
            {
                _caption = value;
                _column.Changed();
            }
        }

        public int VisiblePosition
        {
            get { return _visiblePosition; }
            set
            {
                _visiblePosition = value;
                if (_column.Grid != null) _column.Grid.ApplyColumnOrder();
            }
        }
    }

    public class RowLayoutColumnInfo
    {
        /// <summary>
        /// Only ParentGroupKey and PreferredCellSize.Width are read by the grid. The origins and
        /// spans are ignored here, so a group layout does not place cells on a grid of rows and
        /// columns as the real UltraGrid does; it only draws group captions over the normal column
        /// strip.
        /// </summary>
        public int OriginX { get; set; }
        public int OriginY { get; set; }
        public int SpanX { get; set; }
        public int SpanY { get; set; }
        public int ParentGroupIndex { get; set; }
        public string ParentGroupKey { get; set; }
        public Size PreferredCellSize { get; set; }
        public LabelPosition LabelPosition { get; set; }
    }

    public class UltraGridColumn
    {
        private string _key;
        private ColumnHeader _header;
        private Appearance _cellAppearance;
        private RowLayoutColumnInfo _rowLayoutColumnInfo = new RowLayoutColumnInfo();
        private Activation _cellActivation;
        private int _width;
        private int _minWidth;
        private bool _hidden;
        private SortIndicator _sortIndicator;

        internal UltraGrid Grid;
        internal DataGridViewColumn View;

        public UltraGridColumn(string key)
        {
            _key = key;
            _header = new ColumnHeader(this);
        }

        /// <summary>
        /// The index is ignored in this stub; column order comes from the table and from
        /// Header.VisiblePosition.
        /// </summary>
        public UltraGridColumn(string key, int index)
            : this(key)
        {
        }

        public string Key
        {
            get { return _key; }
        }

        public ColumnHeader Header
        {
            get { return _header; }
        }

        public RowLayoutColumnInfo RowLayoutColumnInfo
        {
            get { return _rowLayoutColumnInfo; }
        }

        public Activation CellActivation
        {
            get { return _cellActivation; }
            set
            {
                _cellActivation = value;
                Changed();
            }
        }

        public Appearance CellAppearance
        {
            get
            {
                if (_cellAppearance == null) CellAppearance = new Appearance();
                return _cellAppearance;
            }
            set
            {
                if (_cellAppearance != null) _cellAppearance.Changed -= CellAppearance_Changed;
                _cellAppearance = value;
                _cellAppearance.Changed += CellAppearance_Changed;
                Changed();
            }
        }

        public int Width
        {
            get { return _width; }
            set
            {
                _width = value;
                Changed();
            }
        }

        public int MinWidth
        {
            get { return _minWidth; }
            set
            {
                _minWidth = value;
                Changed();
            }
        }

        /// <summary>
        /// Kept only: DataGridView columns have no maximum width.
        /// </summary>
        public int MaxWidth { get; set; }

        public bool Hidden
        {
            get { return _hidden; }
            set
            {
                _hidden = value;
                Changed();
                if (Grid != null) Grid.ApplyColumnOrder();
            }
        }

        public DefaultableBoolean CellMultiLine { get; set; }
        public MergedCellStyle MergedCellStyle { get; set; }
        public string ForceApplyResources { get; set; }

        /// <summary>
        /// Ascending or Descending sorts the grid's rows by this column.
        /// </summary>
        public SortIndicator SortIndicator
        {
            get { return _sortIndicator; }
            set
            {
                _sortIndicator = value;
                if (Grid != null) Grid.ApplySort();
            }
        }

        /// <summary>
        /// Sets Width to fit the caption and the text of the visible rows.
        /// </summary>
        public void PerformAutoResize(PerformAutoSizeType type)
        {
            if (Grid == null) return;
            int width = TextRenderer.MeasureText(Header.Caption, Grid.Font).Width;
            foreach (UltraGridRow row in Grid.DisplayLayout.Rows)
            {
                if (!row.Hidden)
                {
                    width = Math.Max(width, TextRenderer.MeasureText(Convert.ToString(row.Cells[_key].Value), Grid.Font).Width);
                }
            }
            Width = width + 8;
        }

        private void CellAppearance_Changed(object sender, EventArgs e)
        {
            Changed();
        }

        internal void Changed()
        {
            if (Grid != null) Grid.ApplyColumn(this);
        }
    }

    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private List<UltraGridColumn> _columns = new List<UltraGridColumn>();

        public int Count
        {
            get { return _columns.Count; }
        }

        public UltraGridColumn this[int index]
        {
            get { return _columns[index]; }
        }

        public UltraGridColumn this[string key]
        {
            get
            {
                UltraGridColumn column = Find(key);
                if (column == null) throw new ArgumentException("No column with the key " + key);
                return column;
            }
        }

        public void AddRange(object[] columns)
        {
            foreach (UltraGridColumn column in columns)
            {
                _columns.Add(column);
            }
        }

        internal UltraGridColumn Find(string key)
        {
            return _columns.Find(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// One column per table column, in table order; designer columns with a matching key are
        /// kept with their settings.
        /// </summary>
        internal void Bind(DataTable table)
        {
            List<UltraGridColumn> columns = new List<UltraGridColumn>();
            foreach (DataColumn dataColumn in table.Columns)
            {
                columns.Add(Find(dataColumn.ColumnName) ?? new UltraGridColumn(dataColumn.ColumnName));
            }
            _columns = columns;
        }

        public IEnumerator<UltraGridColumn> GetEnumerator()
        {
            return _columns.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _columns.GetEnumerator();
        }
    }

    public class GroupHeader
    {
        public string Caption { get; set; }
    }

    public class RowLayoutGroupInfo
    {
        public int LabelSpan { get; set; }
        public int OriginX { get; set; }
        public int OriginY { get; set; }
        public int SpanX { get; set; }
        public int SpanY { get; set; }
    }

    public class UltraGridGroup
    {
        private GroupHeader _header = new GroupHeader();
        private RowLayoutGroupInfo _rowLayoutGroupInfo = new RowLayoutGroupInfo();

        /// <summary>
        /// The id is ignored in this stub; groups are found only by key.
        /// </summary>
        public UltraGridGroup(string key, int id)
        {
            Key = key;
        }

        public string Key { get; set; }

        public GroupHeader Header
        {
            get { return _header; }
        }

        public RowLayoutGroupInfo RowLayoutGroupInfo
        {
            get { return _rowLayoutGroupInfo; }
        }
    }

    public class GroupsCollection : IEnumerable<UltraGridGroup>
    {
        private List<UltraGridGroup> _groups = new List<UltraGridGroup>();

        public int Count
        {
            get { return _groups.Count; }
        }

        public UltraGridGroup this[int index]
        {
            get { return _groups[index]; }
        }

        public UltraGridGroup this[string key]
        {
            get { return _groups.Find(g => string.Equals(g.Key, key, StringComparison.OrdinalIgnoreCase)); }
        }

        public void AddRange(UltraGridGroup[] groups)
        {
            _groups.AddRange(groups);
        }

        public IEnumerator<UltraGridGroup> GetEnumerator()
        {
            return _groups.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _groups.GetEnumerator();
        }
    }

    public class BandHeader
    {
        public Appearance Appearance { get; set; }
    }

    public class UltraGridBand
    {
        private ColumnsCollection _columns = new ColumnsCollection();
        private GroupsCollection _groups = new GroupsCollection();
        private UltraGridOverride _override = new UltraGridOverride();
        private BandHeader _header = new BandHeader();

        /// <summary>
        /// The parent index is ignored, and the grid only ever uses Bands[0], so there are no child
        /// bands. The real UltraGrid shows related tables as nested bands.
        /// </summary>
        public UltraGridBand(string key, int parentIndex)
        {
            Key = key;
        }

        public string Key { get; set; }

        public ColumnsCollection Columns
        {
            get { return _columns; }
        }

        public GroupsCollection Groups
        {
            get { return _groups; }
        }

        public UltraGridOverride Override
        {
            get { return _override; }
        }

        public BandHeader Header
        {
            get { return _header; }
        }

        public RowLayoutStyle RowLayoutStyle { get; set; }
    }

    public class BandsCollection : IEnumerable<UltraGridBand>
    {
        private List<UltraGridBand> _bands = new List<UltraGridBand>();

        public int Count
        {
            get { return _bands.Count; }
        }

        public UltraGridBand this[int index]
        {
            get { return _bands[index]; }
        }

        internal void Add(UltraGridBand band)
        {
            _bands.Add(band);
        }

        public IEnumerator<UltraGridBand> GetEnumerator()
        {
            return _bands.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _bands.GetEnumerator();
        }
    }

    /// <summary>
    /// The designer's way of adding the bands it has set up.
    /// </summary>
    public class BandsSerializer
    {
        private BandsCollection _bands;

        internal BandsSerializer(BandsCollection bands)
        {
            _bands = bands;
        }

        public void Add(UltraGridBand band)
        {
            _bands.Add(band);
        }
    }

    public class UltraGridCell
    {
        private UltraGridRow _row;
        private UltraGridColumn _column;
        private Activation _activation;
        private Appearance _appearance;

        internal UltraGridCell(UltraGridRow row, UltraGridColumn column)
        {
            _row = row;
            _column = column;
        }

        internal UltraGridColumn Column
        {
            get { return _column; }
        }

        internal DataGridViewCell View
        {
            get { return _row.View.Cells[_column.View.Index]; }
        }

        /// <summary>
        /// The value in the bound table; DBNull while the table holds none.
        /// </summary>
        public object Value
        {
            get { return _row.DataRow[_column.Key]; }
            set { _row.DataRow[_column.Key] = value ?? DBNull.Value; }
        }

        public Activation Activation
        {
            get { return _activation; }
            set
            {
                _activation = value;
                // Every value other than AllowEdit only makes the cell read-only here. The real
                // UltraGrid also keeps ActivateOnly cells activatable and greys out Disabled ones.
                View.ReadOnly = value != Activation.AllowEdit;
            }
        }

        public Appearance Appearance
        {
            get
            {
                if (_appearance == null)
                {
                    _appearance = new Appearance();
                    _appearance.Changed += Appearance_Changed;
                }
                return _appearance;
            }
        }

        internal Color ForeColor
        {
            get { return _appearance == null ? Color.Empty : _appearance.ForeColor; }
        }

        private void Appearance_Changed(object sender, EventArgs e)
        {
            View.Style.BackColor = _appearance.BackColor;
            View.Style.SelectionBackColor = _appearance.BackColor;
            _row.Grid.RefreshRow(_row);
        }
    }

    public class CellsCollection
    {
        private UltraGridRow _row;
        private Dictionary<UltraGridColumn, UltraGridCell> _cells = new Dictionary<UltraGridColumn, UltraGridCell>();

        internal CellsCollection(UltraGridRow row)
        {
            _row = row;
        }

        public UltraGridCell this[string key]
        {
            get { return Get(_row.Grid.DisplayLayout.Bands[0].Columns[key]); }
        }

        public UltraGridCell this[int index]
        {
            get { return Get(_row.Grid.DisplayLayout.Bands[0].Columns[index]); }
        }

        private UltraGridCell Get(UltraGridColumn column)
        {
            UltraGridCell cell;
            if (!_cells.TryGetValue(column, out cell))
            {
                cell = new UltraGridCell(_row, column);
                _cells.Add(column, cell);
            }
            return cell;
        }
    }

    public class UltraGridRow
    {
        private CellsCollection _cells;
        private bool _hidden;

        internal UltraGrid Grid;
        internal DataRow DataRow;
        internal DataGridViewRow View;

        internal UltraGridRow(UltraGrid grid, DataRow dataRow)
        {
            Grid = grid;
            DataRow = dataRow;
            _cells = new CellsCollection(this);
        }

        public CellsCollection Cells
        {
            get { return _cells; }
        }

        public bool Hidden
        {
            get { return _hidden; }
            set
            {
                _hidden = value;
                View.Visible = !value;
            }
        }
    }

    public class RowsCollection : IEnumerable<UltraGridRow>
    {
        private List<UltraGridRow> _rows = new List<UltraGridRow>();

        public int Count
        {
            get { return _rows.Count; }
        }

        /// <summary>
        /// Rows are kept in the order of the bound table.
        /// </summary>
        public UltraGridRow this[int index]
        {
            get { return _rows[index]; }
        }

        internal void Add(UltraGridRow row)
        {
            _rows.Add(row);
        }

        internal void Remove(UltraGridRow row)
        {
            _rows.Remove(row);
        }

        internal void Clear()
        {
            _rows.Clear();
        }

        public IEnumerator<UltraGridRow> GetEnumerator()
        {
            return _rows.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _rows.GetEnumerator();
        }
    }

    public class UltraGridLayout
    {
        private BandsCollection _bands = new BandsCollection();
        private BandsSerializer _bandsSerializer;
        private UltraGridOverride _override = new UltraGridOverride();
        private RowsCollection _rows = new RowsCollection();

        public UltraGridLayout()
        {
            _bandsSerializer = new BandsSerializer(_bands);
            Appearance = new Appearance();
        }

        public Appearance Appearance { get; set; }
        public AutoFitStyle AutoFitStyle { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public DefaultableBoolean CaptionVisible { get; set; }
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public ScrollBounds ScrollBounds { get; set; }
        public ScrollStyle ScrollStyle { get; set; }

        public BandsCollection Bands
        {
            get { return _bands; }
        }

        public BandsSerializer BandsSerializer
        {
            get { return _bandsSerializer; }
        }

        public UltraGridOverride Override
        {
            get { return _override; }
        }

        public RowsCollection Rows
        {
            get { return _rows; }
        }
    }

    /// <summary>
    /// Derives from DataGridView, unlike the real UltraGrid, so DataGridView members are also
    /// reachable on it. Rows and DataSource hide the base members of those names with the grid's
    /// own versions.
    /// </summary>
    public class UltraGrid : DataGridView
    {
        private UltraGridLayout _layout = new UltraGridLayout();
        private DataTable _table;
        private Dictionary<DataRow, UltraGridRow> _rowsByDataRow = new Dictionary<DataRow, UltraGridRow>();
        private UltraGridColumn _fillColumn;
        private bool _updating;

        public event InitializeLayoutEventHandler InitializeLayout;

        public UltraGrid()
        {
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            AllowUserToResizeRows = false;
            AllowUserToOrderColumns = false;
            MultiSelect = false;
            BackgroundColor = SystemColors.Window;
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            // Cells are not selected: a selected cell looks like any other.
            DefaultCellStyle.SelectionBackColor = SystemColors.Window;
            DefaultCellStyle.SelectionForeColor = SystemColors.WindowText;
        }

        public UltraGridLayout DisplayLayout
        {
            get { return _layout; }
        }

        public new RowsCollection Rows
        {
            get { return _layout.Rows; }
        }

        public IUIElementDrawFilter DrawFilter { get; set; }

        /// <summary>
        /// A DataTable; the rows and columns are built from it and follow its changes.
        /// </summary>
        public new object DataSource
        {
            get { return _table; }
            set { Bind(value as DataTable); }
        }

        private UltraGridBand Band
        {
            get { return _layout.Bands[0]; }
        }

        private bool CaptionShown
        {
            get { return _layout.CaptionVisible != DefaultableBoolean.False && !string.IsNullOrEmpty(Text); }
        }

        private int HeaderTextHeight
        {
            get { return Font.Height + 8; }
        }

        private void Bind(DataTable table)
        {
            if (_table != null)
            {
                _table.RowChanged -= Table_RowChanged;
                _table.RowDeleted -= Table_RowDeleted;
                _table.TableCleared -= Table_TableCleared;
            }
            base.Columns.Clear();
            _layout.Rows.Clear();
            _rowsByDataRow.Clear();
            _table = table;
            if (table == null) return;

            if (_layout.Bands.Count == 0) _layout.BandsSerializer.Add(new UltraGridBand("Band 0", -1));
            Band.Columns.Bind(table);
            foreach (UltraGridColumn column in Band.Columns)
            {
                DataGridViewTextBoxColumn view = new DataGridViewTextBoxColumn();
                view.Name = column.Key;
                view.SortMode = DataGridViewColumnSortMode.Programmatic;
                view.Tag = column;
                base.Columns.Add(view);
                column.View = view;
                column.Grid = this;
            }
            foreach (DataRow dataRow in table.Rows)
            {
                if (dataRow.RowState != DataRowState.Deleted) AddRow(dataRow);
            }
            table.RowChanged += Table_RowChanged;
            table.RowDeleted += Table_RowDeleted;
            table.TableCleared += Table_TableCleared;

            if (InitializeLayout != null) InitializeLayout(this, new InitializeLayoutEventArgs(_layout));
            ApplyLayout();
        }

        private void AddRow(DataRow dataRow)
        {
            UltraGridRow row = new UltraGridRow(this, dataRow);
            row.View = base.Rows[base.Rows.Add()];
            row.View.Tag = row;
            _layout.Rows.Add(row);
            _rowsByDataRow.Add(dataRow, row);
            RefreshRow(row);
        }

        private void Table_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            UltraGridRow row;
            if (_rowsByDataRow.TryGetValue(e.Row, out row))
            {
                RefreshRow(row);
            }
            else if (e.Action == DataRowAction.Add)
            {
                AddRow(e.Row);
                ApplySort();
            }
        }

        private void Table_RowDeleted(object sender, DataRowChangeEventArgs e)
        {
            UltraGridRow row;
            if (_rowsByDataRow.TryGetValue(e.Row, out row))
            {
                base.Rows.Remove(row.View);
                _layout.Rows.Remove(row);
                _rowsByDataRow.Remove(e.Row);
            }
        }

        private void Table_TableCleared(object sender, DataTableClearEventArgs e)
        {
            base.Rows.Clear();
            _layout.Rows.Clear();
            _rowsByDataRow.Clear();
        }

        /// <summary>
        /// Copies the table's values and column errors into the row's cells.
        /// </summary>
        internal void RefreshRow(UltraGridRow row)
        {
            if (row.DataRow.RowState == DataRowState.Deleted || row.DataRow.RowState == DataRowState.Detached) return;
            bool showErrors = _layout.Override.SupportDataErrorInfo != SupportDataErrorInfo.None;
            _updating = true;
            foreach (UltraGridColumn column in Band.Columns)
            {
                DataGridViewCell cell = row.View.Cells[column.View.Index];
                object value = row.DataRow[column.Key];
                cell.Value = value == DBNull.Value ? null : value;
                string error = showErrors ? row.DataRow.GetColumnError(column.Key) : "";
                cell.ErrorText = error;
                // Only the ForeColor of DataErrorCellAppearance is applied, and no error icon
                // beyond DataGridView's own ErrorText marker is drawn. The real UltraGrid applies
                // the whole appearance to cells with data errors.
                Color foreColor = error.Length > 0 ? _layout.Override.DataErrorCellAppearance.ForeColor : row.Cells[column.Key].ForeColor;
                cell.Style.ForeColor = foreColor;
                cell.Style.SelectionForeColor = foreColor;
            }
            _updating = false;
        }

        /// <summary>
        /// Applies the layout's settings to the whole grid.
        /// </summary>
        internal void ApplyLayout()
        {
            UltraGridOverride bandOverride = Band.Override;
            RowHeadersVisible = _layout.Override.RowSelectors != DefaultableBoolean.False
                && bandOverride.RowSelectors != DefaultableBoolean.False;
            AllowUserToResizeColumns = _layout.Override.AllowColSizing != AllowColSizing.None;
            if (!_layout.Appearance.BackColor.IsEmpty) BackgroundColor = _layout.Appearance.BackColor;

            ApplyColumnOrder();
            foreach (UltraGridColumn column in Band.Columns)
            {
                ApplyColumn(column);
            }
            ApplySort();
            ColumnHeadersHeight = HeaderTextHeight + (CaptionShown ? HeaderTextHeight : 0);
            Invalidate();
        }

        /// <summary>
        /// Orders the columns by VisiblePosition and notes the last visible one, which fills the
        /// rest of the width under ExtendLastColumn.
        /// </summary>
        internal void ApplyColumnOrder()
        {
            if (_table == null) return;
            List<UltraGridColumn> ordered = new List<UltraGridColumn>(Band.Columns);
            ordered.Sort((a, b) => a.Header.VisiblePosition != b.Header.VisiblePosition
                ? a.Header.VisiblePosition.CompareTo(b.Header.VisiblePosition)
                : a.View.Index.CompareTo(b.View.Index));
            for (int i = 0; i < ordered.Count; i++)
            {
                ordered[i].View.DisplayIndex = i;
            }
            UltraGridColumn last = ordered.FindLast(c => !c.Hidden);
            if (last != _fillColumn)
            {
                UltraGridColumn previous = _fillColumn;
                _fillColumn = last;
                if (previous != null) ApplyColumn(previous);
                if (last != null) ApplyColumn(last);
            }
        }

        internal void ApplyColumn(UltraGridColumn column)
        {
            DataGridViewColumn view = column.View;
            view.HeaderText = column.Header.Caption;
            view.Visible = !column.Hidden;
            view.ReadOnly = column.CellActivation != Activation.AllowEdit;

            Appearance appearance = column.CellAppearance;
            view.DefaultCellStyle.BackColor = appearance.BackColor;
            view.DefaultCellStyle.SelectionBackColor = appearance.BackColor;
            if (appearance.TextHAlign == HAlign.Center)
                view.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            else if (appearance.TextHAlign == HAlign.Right)
                view.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            else
                view.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;

            view.MinimumWidth = Math.Max(2, column.MinWidth);
            view.Width = Math.Max(PreferredWidth(column), view.MinimumWidth);
            FitColumns();
            Invalidate();
        }

        private static int PreferredWidth(UltraGridColumn column)
        {
            int width = column.Width > 0 ? column.Width : column.RowLayoutColumnInfo.PreferredCellSize.Width;
            return width > 0 ? width : 100;
        }

        /// <summary>
        /// Fits the visible columns to the grid's width: ResizeAllColumns shares the width out in
        /// proportion to the columns' widths, ExtendLastColumn gives the last column what is left.
        /// </summary>
        private void FitColumns()
        {
            if (_table == null || _layout.AutoFitStyle == AutoFitStyle.None) return;
            int available = ClientSize.Width - 2 - (RowHeadersVisible ? RowHeadersWidth : 0)
                - (VerticalScrollBar.Visible ? SystemInformation.VerticalScrollBarWidth : 0);
            List<UltraGridColumn> visible = new List<UltraGridColumn>();
            int total = 0;
            foreach (UltraGridColumn column in Band.Columns)
            {
                if (column.Hidden) continue;
                visible.Add(column);
                total += PreferredWidth(column);
            }
            if (total == 0) return;
            foreach (UltraGridColumn column in visible)
            {
                if (_layout.AutoFitStyle == AutoFitStyle.ResizeAllColumns)
                {
                    column.View.Width = Math.Max(available * PreferredWidth(column) / total, column.View.MinimumWidth);
                }
                else if (column == _fillColumn)
                {
                    column.View.Width = Math.Max(available - (total - PreferredWidth(column)), column.View.MinimumWidth);
                }
            }
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            FitColumns();
        }

        /// <summary>
        /// Sorts the rows by the first column that has a sort indicator.
        /// </summary>
        internal void ApplySort()
        {
            if (_table == null) return;
            // Only the first column with a sort indicator sorts the rows; indicators on later
            // columns are ignored. The real UltraGrid can sort by several columns in turn.
            foreach (UltraGridColumn column in Band.Columns)
            {
                if (column.SortIndicator != SortIndicator.None)
                {
                    Sort(column.View, column.SortIndicator == SortIndicator.Ascending
                        ? System.ComponentModel.ListSortDirection.Ascending
                        : System.ComponentModel.ListSortDirection.Descending);
                    return;
                }
            }
        }

        protected override void OnCellValueChanged(DataGridViewCellEventArgs e)
        {
            base.OnCellValueChanged(e);
            if (_updating || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            // An edit made in the grid goes to the table, whose handlers validate it.
            UltraGridRow row = (UltraGridRow)base.Rows[e.RowIndex].Tag;
            UltraGridColumn column = (UltraGridColumn)base.Columns[e.ColumnIndex].Tag;
            row.Cells[column.Key].Value = base.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // Column errors set on the table raise no event, so they are picked up when shown.
            if (Visible)
            {
                foreach (UltraGridRow row in _layout.Rows)
                {
                    RefreshRow(row);
                }
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (_table != null) ColumnHeadersHeight = HeaderTextHeight + (CaptionShown ? HeaderTextHeight : 0);
            Invalidate();
        }

        /// <summary>
        /// A draw filter that takes the focus phase keeps the focus rectangle from being drawn.
        /// </summary>
        protected override bool ShowFocusCues
        {
            // The draw filter is consulted only for the focus phase here, with empty draw
            // parameters. The real UltraGrid calls it for each UI element and phase it asks for
            // while painting.
            get
            {
                if (DrawFilter != null)
                {
                    UIElementDrawParams drawParams = new UIElementDrawParams();
                    if ((DrawFilter.GetPhasesToFilter(ref drawParams) & DrawPhase.BeforeDrawFocus) != 0
                        && DrawFilter.DrawElement(DrawPhase.BeforeDrawFocus, ref drawParams))
                    {
                        return false;
                    }
                }
                return base.ShowFocusCues;
            }
        }

        /// <summary>
        /// Draws the caption above the header row, and the group captions (in a group layout) or
        /// the column captions in the header row.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (_table == null || !ColumnHeadersVisible) return;
            Graphics g = e.Graphics;
            int border = BorderStyle == BorderStyle.None ? 0 : (BorderStyle == BorderStyle.Fixed3D ? 2 : 1);
            int top = border;
            if (CaptionShown)
            {
                Rectangle caption = new Rectangle(border, top, ClientSize.Width - 2 * border, HeaderTextHeight);
                using (Brush brush = new SolidBrush(Color.FromArgb(221, 231, 238)))
                {
                    g.FillRectangle(brush, caption);
                }
                g.DrawLine(SystemPens.ControlDark, caption.Left, caption.Bottom - 1, caption.Right, caption.Bottom - 1);
                TextRenderer.DrawText(g, Text, Font, caption, SystemColors.ControlText,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
                top += HeaderTextHeight;
            }
            int height = ColumnHeadersHeight - (top - border);

            // Group captions replace the column captions in the header strip, spanning the visible
            // columns whose ParentGroupKey matches the group's key exactly. The group's
            // RowLayoutGroupInfo is not read.
            if (Band.RowLayoutStyle == RowLayoutStyle.GroupLayout && Band.Groups.Count > 0)
            {
                foreach (UltraGridGroup group in Band.Groups)
                {
                    Rectangle span = Rectangle.Empty;
                    foreach (UltraGridColumn column in Band.Columns)
                    {
                        if (column.Hidden || !string.Equals(column.RowLayoutColumnInfo.ParentGroupKey, group.Key)) continue;
                        Rectangle rect = GetColumnDisplayRectangle(column.View.Index, false);
                        if (rect.Width == 0) continue;
                        span = span.IsEmpty ? rect : Rectangle.Union(span, rect);
                    }
                    if (!span.IsEmpty) DrawHeader(g, group.Header.Caption, new Rectangle(span.X, top, span.Width, height));
                }
            }
            else
            {
                foreach (UltraGridColumn column in Band.Columns)
                {
                    if (column.Hidden) continue;
                    Rectangle rect = GetColumnDisplayRectangle(column.View.Index, false);
                    if (rect.Width > 0) DrawHeader(g, column.Header.Caption, new Rectangle(rect.X, top, rect.Width, height));
                }
            }
        }

        private void DrawHeader(Graphics g, string text, Rectangle rect)
        {
            g.FillRectangle(SystemBrushes.Control, rect);
            g.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
            TextRenderer.DrawText(g, text, Font, rect, SystemColors.ControlText,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }
    }
}
