/*
 * Builds a table gadget from a display-rule XML element: each Column element becomes a ColumnInfo
 * and a DataTable column, after a leading "Addr" column that holds the device number. Devices are
 * then added one row each, and every non-address cell is bound to a value entity by
 * CreateGadgetValueEntity. A gadget whose columns include HotWaterOnOff accepts rows only through
 * AddHydroDeviceRow; any other gadget accepts them only through AddDeviceRow. ResetDataField
 * empties rows but keeps the columns, and Clone re-parses the stored XML.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace TalbeNia.Shared.Gadget
{
    public class ColumnTableGadget : TableGadgetBase
    {
        private CardViewAppearance _cardViewAppearance;

        public CardViewAppearance MyCardViewAppearance
        {
            get { return _cardViewAppearance; }
        }

        public ColumnTableGadget(DisplayRuleParser parser, Metric thisMetric) : base(parser, thisMetric)
        {
			System.Xml.XPath.XPathNavigator cardViewAppearanceElement = _parser.SelectSingleNode("ns:CardViewAppearance");
			// Without a CardViewAppearance element, card view is off and both widths are -1.
			if (cardViewAppearanceElement != null)
			{
				_cardViewAppearance = DisplayRuleParser.GetCardViewAppearance(cardViewAppearanceElement);
			}
			else
			{
				_cardViewAppearance.ApplyCardView = false;
				_cardViewAppearance.CellWidth = -1;
				_cardViewAppearance.LabelWidth = -1;
			}

			// Runs after the base constructor has set _parser. It moves the parser's navigator
			// onto each Column in turn.
			ParseTableStructure();	// 테이블의 열 / 열 정보 속성을 분석 및 저장한다.
        }

        /// <summary>
        /// 테이블의 열 / 열 정보 속성을 분석 및 저장한다.
        /// </summary>
        protected override void ParseTableStructure()
        {
			int columnIndex = 0;

			System.Xml.XPath.XPathNodeIterator columnNodes = _parser.Select("./ns:Column");

			// The "Addr" column is always index 0, so the XML columns occupy table indexes 1 and
			// up.
			_columnInfos.Add(new ColumnInfo("Addr"));

			foreach (System.Xml.XPath.XPathNavigator column in columnNodes)
			{
				// Relative selects such as "./ns:Name" below resolve against this column.
				_parser.CurrentNavigator = column;

				System.Xml.XPath.XPathNodeIterator nodes = _parser.Select("./ns:Name");
				nodes.MoveNext();

				string columnName = DisplayRuleParser.GetLocalizedValueFromNameElement(nodes.Current, _parser.CurrentMetric);
				ColumnInfo columnInfo = new ColumnInfo(columnName);

				string useMetricString = column.GetAttribute("DisplayValueMetric", "");
				// A missing DisplayValueMetric attribute means the metric is shown. Any text other
				// than a boolean literal makes Convert.ToBoolean throw.
				if (useMetricString != string.Empty)
				{
					columnInfo.IsMetricShowed = System.Convert.ToBoolean(useMetricString);
				}
				else
				{
					columnInfo.IsMetricShowed = true;
				}
				columnInfo.ProtocolID = column.GetAttribute("ProtocolID", "");

				nodes = _parser.Select("./ns:Value/ns:MultiValue");
				if (nodes.Count > 0)
				{
					nodes.MoveNext();
					columnInfo.MultiValue = System.Convert.ToInt16(nodes.Current.Value);
				}

				nodes = _parser.Select("./ns:Value/ns:Type");
				if (nodes.Count > 0)
				{
					nodes.MoveNext();
					columnInfo.Type = nodes.Current.Value;	// Hex, Lamp, OX
				}

				// OriginalX counts XML columns only, so the first XML column gets 0 even though
				// its table index is 1.
				columnInfo.OriginalX = columnIndex;
				// Width is left at its default unless the attribute is present.
				if (column.GetAttribute("Width", "") != string.Empty) columnInfo.Width = System.Convert.ToInt16(column.GetAttribute("Width", ""));
				_columnInfos.Add(columnInfo);
				columnIndex++;
			}

			foreach (ColumnInfo column in _columnInfos)
			{
				// Columns are typed object so a cell can hold any kind of value. A repeated
				// localized name makes Columns.Add throw a DuplicateNameException.
				DataColumn dataColumn = new DataColumn(column.Name, typeof(object));
				_dataSourceTable.Columns.Add(dataColumn);
			}
        }

        public override void UpdateDataEntity(DataEntity data)
        {
            base.UpdateDataEntity(data);
        }

        /// <summary>
        /// 온수 온오프(HotWaterOnOff) 항목을 포함하는 가젯인지 확인한다.
        /// </summary>
        public bool CheckHydroGadget()
        {
            foreach (ColumnInfo item in _columnInfos)
            {
                if (item.ProtocolID == "HotWaterOnOff")
                {
                    return true;
                }
            }
            return false;
        }

        public void AddDeviceRow(DeviceUnit device)
        {
            // Hydro gadgets take rows only through AddHydroDeviceRow.
            if (this.CheckHydroGadget())
                return;

            // Devices outside the valid address range are ignored and get no row.
            if (_validDeviceAddressRange.Contains(device.Address) == false)
            {
                return;
            }

            // One placeholder per column gives the new row the table's full width before the cells
            // are filled.
            List<object> initialValues = new List<object>(_columnInfos.Count);
            for (int i = 0; i < _columnInfos.Count; i++)
            {
                initialValues.Add(new object());
            }

            _dataSourceTable.Rows.Add(initialValues.ToArray());
            int rowIndex = _dataSourceTable.Rows.Count - 1;


            int columnIndex = 0;
            foreach (ColumnInfo columnInfo in _columnInfos)
            {
                if (columnIndex == 0)  // Device Number 칼럼.
                {
                    // Shows UserAddress with at least two digits. For example, an OutdoorUnit with
                    // Address 5 and offset 3 gets 5 - 3 + 1 = 3, shown as "03".
                    _dataSourceTable.Rows[rowIndex][columnIndex] = String.Format("{0:D2}", device.UserAddress);
                }
                else
                {
                    // Binds the cell with the raw Address rather than UserAddress.
                    CreateGadgetValueEntity(device.Address, rowIndex, columnIndex, columnInfo);
                }
                columnIndex++;
            }

            OnGadgetChangedEvent();
        }
          

        public override void ResetDataField()
        {
            base.ResetDataField();
            // Rows are cleared after the value entities are dropped. AcceptChanges then commits
            // the removal, and the columns stay in place.
            _valueDictionary.Clear();
            _dataSourceTable.Rows.Clear();
            _dataSourceTable.AcceptChanges();
        }

        internal void AddHydroDeviceRow(DeviceUnit device)
        {
            // Mirror of AddDeviceRow: only gadgets that contain a HotWaterOnOff column take rows
            // here.
            if (this.CheckHydroGadget() == false)
                return;

            if (_validDeviceAddressRange.Contains(device.Address) == false)
            {
                return;
            }

            List<object> initialValues = new List<object>(_columnInfos.Count);
            for (int i = 0; i < _columnInfos.Count; i++)
            {
                initialValues.Add(new object());  
            }

            _dataSourceTable.Rows.Add( initialValues.ToArray() );
            int rowIndex = _dataSourceTable.Rows.Count - 1;

            
            int columnIndex = 0;
            foreach (ColumnInfo columnInfo in _columnInfos)
            {
                if (columnIndex == 0)  // Device Number 칼럼.
                {
                    _dataSourceTable.Rows[rowIndex][columnIndex] = String.Format("{0:D2}", device.UserAddress);
                }
                else
                {
                    CreateGadgetValueEntity(device.Address, rowIndex, columnIndex, columnInfo);
                }
                columnIndex++;
            }

            OnGadgetChangedEvent();
        }

        /// <summary>
        /// Re-parses the gadget's element, so the copy gets fresh entities and its own table.
        /// </summary>
        public override GadgetBase Clone()
        {
            // The navigator must point at a copy of the root element before construction, because
            // the constructor parses from wherever the navigator currently points.
            _parser.CurrentNavigator = _rootXml.Clone();

            ColumnTableGadget temp = new ColumnTableGadget(_parser, _thisMetric);
            temp.ParentFrame = this.ParentFrame;

            return temp;
        }
    }
}
