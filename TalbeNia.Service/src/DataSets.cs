/*
 * Hand-written typed ADO.NET data sets for an installation report, test-run results and error
 * history. ReportDataSet and TestRunResultDataSet create their tables in their constructors and
 * add them to Tables. Each of those tables overrides NewRowFromBuilder and GetRowType, so NewRow
 * and ReadXml both produce the matching row subclass. The tables implement IEnumerable over Rows
 * so callers can foreach them directly. Typed row getters cast the cell value, so reading a DBNull
 * cell throws. The outdoor table also raises its own typed event after the standard RowChanged
 * event.
 */
using System;
using System.Collections;
using System.Data;

namespace TalbeNia.Shared
{
    /// <summary>
    /// Installation report data: site information, indoor and outdoor unit tables. The rows come
    /// from ReadXml of a template (root element ReportDataSet, one element per row named after its
    /// table) and from the Add...Row methods.
    /// </summary>
    public class ReportDataSet : DataSet
    {
        /// <summary>
        /// Each table is kept in a field so the typed properties return the same instance that was
        /// added to Tables.
        /// </summary>
        private SiteInfoTableDataTable _siteInfoTable;
        private IndoorInfoTableDataTable _indoorInfoTable;
        private OutdoorInfoTableDataTable _outdoorInfoTable;

        /// <summary>
        /// The delegate is declared on the data set but used only by the outdoor table's
        /// OutdoorInfoTableRowChanged event.
        /// </summary>
        public delegate void OutdoorInfoTableRowChangeEventHandler(object sender, OutdoorInfoTableRowChangeEvent e);

        public ReportDataSet()
        {
            DataSetName = "ReportDataSet";
            _siteInfoTable = new SiteInfoTableDataTable();
            _indoorInfoTable = new IndoorInfoTableDataTable();
            _outdoorInfoTable = new OutdoorInfoTableDataTable();
            // Tables are added in this order, so Tables[0], Tables[1] and Tables[2] are the site,
            // indoor and outdoor tables.
            Tables.Add(_siteInfoTable);
            Tables.Add(_indoorInfoTable);
            Tables.Add(_outdoorInfoTable);
        }

        public SiteInfoTableDataTable SiteInfoTable
        {
            get { return _siteInfoTable; }
        }

        public IndoorInfoTableDataTable IndoorInfoTable
        {
            get { return _indoorInfoTable; }
        }

        public OutdoorInfoTableDataTable OutdoorInfoTable
        {
            get { return _outdoorInfoTable; }
        }

        /// <summary>
        /// Columns by position: 0 CategoryStringKey, 1 ItemStringKey, 2 Value, 3 ProtocolID,
        /// 4 CanEdit, 5 Required; the report dialog indexes rows by these positions.
        /// </summary>
        public class SiteInfoTableDataTable : DataTable, IEnumerable
        {
            public SiteInfoTableDataTable()
            {
                TableName = "SiteInfoTable";
                Columns.Add("CategoryStringKey", typeof(string));
                Columns.Add("ItemStringKey", typeof(string));
                Columns.Add("Value", typeof(string));
                Columns.Add("ProtocolID", typeof(string));
                Columns.Add("CanEdit", typeof(bool));
                Columns.Add("Required", typeof(bool));
            }

            /// <summary>
            /// The column is looked up by name on every call, so renaming the "Value" column makes
            /// this return null.
            /// </summary>
            public DataColumn ValueColumn
            {
                get { return Columns["Value"]; }
            }

            /// <summary>
            /// DataTable calls this for each new row, including rows made by NewRow and by ReadXml,
            /// so every row in this table is a SiteInfoTableRow. GetRowType must name the same
            /// class.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new SiteInfoTableRow(builder);
            }

            /// <summary>
            /// The enumerator yields rows typed as object, so a foreach variable must be declared
            /// as or cast to SiteInfoTableRow.
            /// </summary>
            public IEnumerator GetEnumerator()
            {
                return Rows.GetEnumerator();
            }

            protected override Type GetRowType()
            {
                return typeof(SiteInfoTableRow);
            }
        }

        public class SiteInfoTableRow : DataRow
        {
            /// <summary>
            /// The constructor is internal, so outside code gets rows only through the table.
            /// </summary>
            internal SiteInfoTableRow(DataRowBuilder builder)
                : base(builder)
            {
            }

            public string CategoryStringKey
            {
                get { return (string)this["CategoryStringKey"]; }
                set { this["CategoryStringKey"] = value; }
            }

            public string ItemStringKey
            {
                get { return (string)this["ItemStringKey"]; }
                set { this["ItemStringKey"] = value; }
            }

            /// <summary>
            /// Throws InvalidCastException while the cell is DBNull; check IsValueNull first.
            /// </summary>
            public string Value
            {
                get { return (string)this["Value"]; }
                set { this["Value"] = value; }
            }

            /// <summary>
            /// ProtocolID, CanEdit and Required have getters only. They are set through the indexer
            /// or by ReadXml, and each getter throws InvalidCastException if its cell is DBNull.
            /// </summary>
            public string ProtocolID
            {
                get { return (string)this["ProtocolID"]; }
            }

            public bool CanEdit
            {
                get { return (bool)this["CanEdit"]; }
            }

            public bool Required
            {
                get { return (bool)this["Required"]; }
            }

            /// <summary>
            /// A freshly made row has DBNull in every column, so this returns true until Value is
            /// assigned.
            /// </summary>
            public bool IsValueNull()
            {
                return IsNull("Value");
            }
        }

        public class IndoorInfoTableDataTable : DataTable, IEnumerable
        {
            public IndoorInfoTableDataTable()
            {
                TableName = "IndoorInfoTable";
                Columns.Add("Address", typeof(string));
                Columns.Add("Model", typeof(string));
                Columns.Add("SerialNumber", typeof(string));
            }

            /// <summary>
            /// ItemArray fills cells by position, so the argument order must match the column
            /// order. Rows.Add then attaches the row and raises RowChanged with the Add action.
            /// </summary>
            public IndoorInfoTableRow AddIndoorInfoTableRow(string Address, string Model, string SerialNumber)
            {
                IndoorInfoTableRow row = (IndoorInfoTableRow)NewRow();
                row.ItemArray = new object[] { Address, Model, SerialNumber };
                Rows.Add(row);
                return row;
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new IndoorInfoTableRow(builder);
            }

            public IEnumerator GetEnumerator()
            {
                return Rows.GetEnumerator();
            }

            protected override Type GetRowType()
            {
                return typeof(IndoorInfoTableRow);
            }
        }

        /// <summary>
        /// This row class has no typed accessors, so its cells are read by name or index, for
        /// example row["Model"].
        /// </summary>
        public class IndoorInfoTableRow : DataRow
        {
            internal IndoorInfoTableRow(DataRowBuilder builder)
                : base(builder)
            {
            }
        }

        /// <summary>
        /// Columns in the order AddOutdoorInfoTableRow takes them; AddressNumber holds the unit's
        /// bus address as text.
        /// </summary>
        public class OutdoorInfoTableDataTable : DataTable, IEnumerable
        {
            /// <summary>
            /// The event is raised from OnRowChanged for each action (add, change, delete, commit
            /// and so on), after the base RowChanged event.
            /// </summary>
            public event OutdoorInfoTableRowChangeEventHandler OutdoorInfoTableRowChanged;

            public OutdoorInfoTableDataTable()
            {
                TableName = "OutdoorInfoTable";
                Columns.Add("Address", typeof(string));
                Columns.Add("Model", typeof(string));
                Columns.Add("SerialNumber", typeof(string));
                Columns.Add("Switch", typeof(string));
                Columns.Add("MainMicomVersion", typeof(string));
                Columns.Add("SubMicomVersion", typeof(string));
                Columns.Add("AddressNumber", typeof(string));
            }

            /// <summary>
            /// Here too, ItemArray maps arguments by position: Address goes to index 0 and
            /// AddressNumber to index 6.
            /// </summary>
            public OutdoorInfoTableRow AddOutdoorInfoTableRow(string Address, string Model, string SerialNumber, string Switch, string MainMicomVersion, string SubMicomVersion, string AddressNumber)
            {
                OutdoorInfoTableRow row = (OutdoorInfoTableRow)NewRow();
                row.ItemArray = new object[] { Address, Model, SerialNumber, Switch, MainMicomVersion, SubMicomVersion, AddressNumber };
                Rows.Add(row);
                return row;
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new OutdoorInfoTableRow(builder);
            }

            public IEnumerator GetEnumerator()
            {
                return Rows.GetEnumerator();
            }

            protected override Type GetRowType()
            {
                return typeof(OutdoorInfoTableRow);
            }

            /// <summary>
            /// The base call runs first, so ordinary RowChanged handlers finish before the typed
            /// event fires. The cast holds because NewRowFromBuilder creates only
            /// OutdoorInfoTableRow instances.
            /// </summary>
            protected override void OnRowChanged(DataRowChangeEventArgs e)
            {
                base.OnRowChanged(e);
                // With no subscribers, nothing beyond the base event is raised.
                if (OutdoorInfoTableRowChanged != null)
                {
                    OutdoorInfoTableRowChanged(this, new OutdoorInfoTableRowChangeEvent((OutdoorInfoTableRow)e.Row, e.Action));
                }
            }
        }

        public class OutdoorInfoTableRow : DataRow
        {
            internal OutdoorInfoTableRow(DataRowBuilder builder)
                : base(builder)
            {
            }
        }

        /// <summary>
        /// The row and action are captured when the event is raised and cannot be changed
        /// afterwards.
        /// </summary>
        public class OutdoorInfoTableRowChangeEvent : EventArgs
        {
            private OutdoorInfoTableRow _row;
            private DataRowAction _action;

            public OutdoorInfoTableRowChangeEvent(OutdoorInfoTableRow row, DataRowAction action)
            {
                _row = row;
                _action = action;
            }

            public OutdoorInfoTableRow Row
            {
                get { return _row; }
            }

            public DataRowAction Action
            {
                get { return _action; }
            }
        }
    }

    /// <summary>
    /// Automatic test-run results: one row per inspected factor, one column per outdoor address
    /// (200 to 203). The rows come from ReadXml of a template (root element TestRunResultDataSet).
    /// </summary>
    public class TestRunResultDataSet : DataSet
    {
        private TestRunResultTableDataTable _testRunResultTable;

        public TestRunResultDataSet()
        {
            // This name matches the root element named in the summary above, which ReadXml
            // expects.
            DataSetName = "TestRunResultDataSet";
            _testRunResultTable = new TestRunResultTableDataTable();
            Tables.Add(_testRunResultTable);
        }

        public TestRunResultTableDataTable TestRunResultTable
        {
            get { return _testRunResultTable; }
        }

        public class TestRunResultTableDataTable : DataTable, IEnumerable
        {
            public TestRunResultTableDataTable()
            {
                TableName = "TestRunResultTable";
                Columns.Add("InspectFactor", typeof(string));
                // These column names are digits, so they must be indexed as strings. row["200"] is
                // the second column, while row[200] means position 200 and is out of range.
                Columns.Add("200", typeof(string));
                Columns.Add("201", typeof(string));
                Columns.Add("202", typeof(string));
                Columns.Add("203", typeof(string));
                // Visible and CanEdit are at positions 5 and 6, and ProtocolID is last, at
                // position 7.
                Columns.Add("Visible", typeof(bool));
                Columns.Add("CanEdit", typeof(bool));
                Columns.Add("ProtocolID", typeof(string));
            }

            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                // Rows created here, including those loaded by ReadXml, are TestRunResultTableRow,
                // matching GetRowType.
                return new TestRunResultTableRow(builder);
            }

            public IEnumerator GetEnumerator()
            {
                return Rows.GetEnumerator();
            }

            protected override Type GetRowType()
            {
                return typeof(TestRunResultTableRow);
            }
        }

        public class TestRunResultTableRow : DataRow
        {
            internal TestRunResultTableRow(DataRowBuilder builder)
                : base(builder)
            {
            }

            /// <summary>
            /// InspectFactor is the only typed accessor. Its getter throws InvalidCastException
            /// when the cell is DBNull, and the other columns are read by name.
            /// </summary>
            public string InspectFactor
            {
                get { return (string)this["InspectFactor"]; }
                set { this["InspectFactor"] = value; }
            }
        }
    }

    /// <summary>
    /// EEPROM error history. The tables start without columns: DeviceErrorHistoryService adds the
    /// layout it uses at run time.
    /// </summary>
    public class ErrorHistoryDataSet : DataSet
    {
        /// <summary>
        /// This class adds nothing to DataTable: it has no columns, no row type override and no
        /// table name. Its rows are plain DataRow, and ErrorHistoryDataSet itself puts no table in
        /// its Tables collection.
        /// </summary>
        public class OutdoorErrorDataTable : DataTable
        {
        }
    }
}
