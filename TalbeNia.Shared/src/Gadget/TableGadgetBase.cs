/*
 * Abstract base for table-shaped gadgets that back their grid with a DataTable of GadgetEntity
 * cells. The constructor keeps the gadget's XML element and reads its table appearance. Derived
 * classes define the columns through ParseTableStructure and fill cells with
 * CreateGadgetValueEntity. That method also registers each new display key in the shared value
 * dictionary and raises the added event.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Text;
using System.Data;
using System.Xml.XPath;

using Infragistics.Win.UltraWinGrid;

using TalbeNia.Shared;
using TalbeNia.Shared.IO;
using TalbeNia.Shared.Gadget;

namespace TalbeNia.Shared.Gadget
{
    public abstract class TableGadgetBase : GadgetBase
    {
        protected System.Data.DataTable _dataSourceTable;
        protected List<ColumnInfo> _columnInfos;
        protected TableAppearance    _tableAppearance;

        protected object _gadgetUI;

        public TableAppearance MyTableAppearance
        {
            get
            {
                return _tableAppearance;
            }
        }

        public object GadgetUI
        {
            get
            {
                return _gadgetUI;
            }
            set
            {
                _gadgetUI = value;
            }
        }
        
        public ColumnInfo GetColumnInfo( int idx )
        {
            return _columnInfos[idx];
        }
        public System.Data.DataTable DataSource
        {
            get
            {
                return _dataSourceTable;
            }

        }

        /// <summary>
        /// The gadget's own element, kept so that Clone can parse it again.
        /// </summary>
        protected XPathNavigator _rootXml;

        public TableGadgetBase(DisplayRuleParser parser, Metric thisMetric)
            : base(parser, thisMetric)
        {
            _rootXml = parser.CurrentNavigator.Clone();
            _dataSourceTable = new DataTable();
            _columnInfos = new List<ColumnInfo>();

            XPathNavigator tableAppearanceNavi = _parser.SelectSingleNode("ns:TableAppearance");
            if (tableAppearanceNavi != null)
            {
                _tableAppearance = DisplayRuleParser.GetTableAppearance(tableAppearanceNavi);
            }
            else
            {
                // Without a TableAppearance element the table uses defaults: no column auto-fit, a
                // row height of -1 and a horizontal header.
                _tableAppearance.ColumnAutoFit = false;
                _tableAppearance.RowHeight = -1;
                _tableAppearance.VerticalHeader = false;
            }
        }        
        
        protected abstract void ParseTableStructure();

        /// <summary>
        /// Stores a new entity in the given cell and links it back to that row and column index;
        /// the row must already exist and the column index must be inside the table. Only the first
        /// entity for a display key is added to _valueDictionary and announced. A later cell with
        /// the same key still shows its own entity but is not registered.
        /// </summary>
        protected void CreateGadgetValueEntity(int deviceAddress, int rowIndex, int columnIndex, ColumnInfo thisColumn)
        {
            DisplayKEY displayID = GetDisplayID(deviceAddress, thisColumn);

            GadgetEntity entity = new GadgetEntity(displayID, _thisMetric, thisColumn.IsMetricShowed);
            entity.Address = deviceAddress;
            _dataSourceTable.Rows[rowIndex][columnIndex] = entity;

            entity.Name = thisColumn.Name;
            entity.ReferenceRow = _dataSourceTable.Rows[rowIndex];
            entity.ReferenceColumnIndex = columnIndex;
            entity.FlagValueShowMax = thisColumn.MultiValue;
            entity.Type = MeasureConverter.ConvertToValueType(thisColumn.Type);

            if (!_valueDictionary.ContainsKey(displayID))
            {
                _valueDictionary.Add(displayID, entity);
                OnGadgetValueEntityAddedEvent(entity);
            }
        }

        /// <summary>
        /// With an empty ValidDeviceAddressRange the address is replaced by -1, so every device
        /// shares one key per protocol ID. Example: addresses 3 and 4 with the same ProtocolID both
        /// map to (-1, ProtocolID), and only the first is registered.
        /// </summary>
        private DisplayKEY GetDisplayID(int deviceAddress, ColumnInfo thisColumn)
        {
            DisplayKEY displayID;

            if (ValidDeviceAddressRange.Count == 0)
            {
                displayID = new DisplayKEY(-1, thisColumn.ProtocolID);
            }
            else
            {
                displayID = new DisplayKEY(deviceAddress, thisColumn.ProtocolID);
            }

            return displayID;
        }

        /// <summary>
        /// Produces a debug dump with one line per table row, listing each cell's runtime type and
        /// value.
        /// </summary>
        public string EnumerateData()
        {
            StringBuilder builder = new StringBuilder();
            foreach (DataRow row in _dataSourceTable.Rows)
            {
                foreach (object item in row.ItemArray)
                {
                    builder.Append("Type : " + item.GetType().ToString() + "Value :  " + item);
                }
                builder.AppendLine("");
            }
            return builder.ToString();
        }
    }
}
