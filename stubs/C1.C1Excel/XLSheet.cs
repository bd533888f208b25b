// Stand-in for ComponentOne's C1.C1Excel (XLSheet, XLCell, XLColumn), which can't be had here:
// the sheet keeps its cells and columns in memory until C1XLBook.Save writes them with NPOI.
using System.Collections.Generic;

namespace C1.C1Excel
{
    public class XLSheet
    {
        private readonly SortedDictionary<int, SortedDictionary<int, XLCell>> _rows = new SortedDictionary<int, SortedDictionary<int, XLCell>>();
        private readonly List<XLColumn> _columns = new List<XLColumn>();

        internal XLSheet(string name)
        {
            Name = name;
        }

        public string Name { get; set; }

        public XLColumnCollection Columns
        {
            get { return new XLColumnCollection(_columns); }
        }

        /// <summary>
        /// The cell at row, col (from 0); it is made on first use.
        /// </summary>
        public XLCell this[int row, int col]
        {
            get
            {
                SortedDictionary<int, XLCell> cells;
                if (!_rows.TryGetValue(row, out cells))
                {
                    cells = new SortedDictionary<int, XLCell>();
                    _rows.Add(row, cells);
                }
                XLCell cell;
                if (!cells.TryGetValue(col, out cell))
                {
                    cell = new XLCell();
                    cells.Add(col, cell);
                }
                return cell;
            }
        }

        internal SortedDictionary<int, SortedDictionary<int, XLCell>> Rows
        {
            get { return _rows; }
        }

        internal List<XLColumn> ColumnList
        {
            get { return _columns; }
        }
    }

    public class XLCell
    {
        /// <summary>
        /// A double, a DateTime or a string (anything else is written as its text).
        /// </summary>
        public object Value { get; set; }

        public XLStyle Style { get; set; }

        public void SetValue(object value, XLStyle style)
        {
            Value = value;
            Style = style;
        }
    }

    public class XLColumn
    {
        public XLColumn()
        {
            Width = -1;
        }

        /// <summary>
        /// Width in twips; -1 keeps the sheet's default width.
        /// </summary>
        public int Width { get; set; }

        public XLStyle Style { get; set; }
    }

    /// <summary>
    /// The sheet's columns in order: the n-th column added is column n.
    /// </summary>
    public class XLColumnCollection
    {
        private readonly List<XLColumn> _columns;

        internal XLColumnCollection(List<XLColumn> columns)
        {
            _columns = columns;
        }

        public void Add(XLColumn column)
        {
            _columns.Add(column);
        }
    }
}
