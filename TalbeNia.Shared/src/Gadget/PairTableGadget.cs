/*
 * Builds the columns and the single data row of a table from display-rule XML in which Column
 * elements contain PairRow elements. The constructor runs ParseTableStructure, which puts an
 * address column first and then turns every PairRow of every Column into one flat ColumnInfo. It
 * adds one object-typed DataColumn per ColumnInfo, then calls AddDummyDataRow to add the row and a
 * value entity per cell. Parsing moves the shared parser's CurrentNavigator, so Clone repositions
 * it before running the constructor again.
 */
using System;
using System.Data;
using System.Xml.XPath;
using System.Diagnostics;

namespace TalbeNia.Shared.Gadget
{
    /// <summary>
    /// Pair 로우의 테이블을 구성하는 Gadget입니다.
    /// </summary>
    public class PairTableGadget : TableGadgetBase
    {
        /// <summary>
        /// 생성자
        /// </summary>
        /// <param name="parser">Display Rule 파일 Parser</param>
        /// <param name="thisMetric">단위</param>
        public PairTableGadget(DisplayRuleParser parser, Metric thisMetric)
            : base(parser, thisMetric)
        {
            // Table 구조를 만듭니다.
            ParseTableStructure();
        }

        /// <summary>
        /// Table의 ColumnInfo를 Display Rule에 따라 구성합니다.
        /// </summary>
        protected override void ParseTableStructure()
        {
            // 처음 컬럼은 DeviceAddress로 구성됩니다. 새로 생성하는 로우가 몇번째 Device에
            // 속하는지 알려줍니다.
            _columnInfos.Add(new ColumnInfo("Addr"));

            // Column 단위로 한번
            XPathNodeIterator columnIterator = _parser.Select("./ns:Column");
            int currentColumnIndex = 0;
            foreach (XPathNavigator columnNav in columnIterator)
            {
                // The relative './ns:PairRow' select below starts here, so the parser must point
                // at this Column.
                _parser.CurrentNavigator = columnNav;

                int nameWidth = 0;
                if (columnNav.GetAttribute("NameWidth", "") != string.Empty)
                {
                    // Convert.ToInt16 throws on text that is not a number or lies outside
                    // -32768..32767; a missing attribute leaves 0.
                    nameWidth = Convert.ToInt16(columnNav.GetAttribute("NameWidth", ""));
                }

                int width = 0;
                if (columnNav.GetAttribute("ValueWidth", "") != string.Empty)
                {
                    width = Convert.ToInt16(columnNav.GetAttribute("ValueWidth", ""));
                }

                // ColumnInfo를 파싱합니다.
                XPathNodeIterator rowNodes = _parser.Select("./ns:PairRow");
                // Restarts at 0 for each Column, so OriginalY is the PairRow's position within its
                // own Column.
                int currentRowIndex = 0;

                foreach (XPathNavigator rowNav in rowNodes)
                {
                    _parser.CurrentNavigator = rowNav;

                    // Column 이름을 얻습니다.
                    XPathNodeIterator nodes = _parser.Select("./ns:Name");
                    nodes.MoveNext();
                    // The first Name child, localized for the parser's current metric, becomes the
                    // column name.
                    string columnName = DisplayRuleParser.GetLocalizedValueFromNameElement(nodes.Current, _parser.CurrentMetric);

                    // 한 Column을 만들어 줍니다.
                    ColumnInfo columnInfo = new ColumnInfo(columnName);

                    // metric
                    string metricVisibility = rowNav.GetAttribute("DisplayValueMetric", "");
                    // DisplayValueMetric is optional and defaults to showing the unit;
                    // Convert.ToBoolean accepts only "true" or "false" in any letter case and
                    // throws otherwise.
                    if (metricVisibility != string.Empty)
                    {
                        columnInfo.IsMetricShowed = Convert.ToBoolean(metricVisibility);
                    }
                    else
                    {
                        columnInfo.IsMetricShowed = true;
                    }

                    // ProtocolID
                    columnInfo.ProtocolID = rowNav.GetAttribute("ProtocolID", "");

                    // Type
                    nodes = _parser.Select("./ns:Value/ns:MultiValue");
                    if (nodes.Count > 0)
                    {
                        nodes.MoveNext();
                        columnInfo.MultiValue = Convert.ToInt16(nodes.Current.Value);
                    }

                    nodes = _parser.Select("./ns:Value/ns:Type");
                    if (nodes.Count > 0)
                    {
                        nodes.MoveNext();
                        columnInfo.Type = nodes.Current.Value;
                    }

                    columnInfo.OriginalX = currentColumnIndex;
                    columnInfo.OriginalY = currentRowIndex;

                    // Every PairRow in one Column gets that Column's name and value widths.
                    columnInfo.NameWidth = nameWidth;
                    columnInfo.Width = width;

                    _columnInfos.Add(columnInfo);
                    currentRowIndex++;
                }

                currentColumnIndex++;
            }

            // DataColumn을 추가해 줍니다.
            foreach (ColumnInfo columnInfo in _columnInfos)
            {
                // Column order follows _columnInfos, so index 0 is the address column; Columns.Add
                // throws on a name already present, including a PairRow named "Addr".
                DataColumn dtCol = new DataColumn(columnInfo.Name, typeof(object));
                _dataSourceTable.Columns.Add(dtCol);
            }

            // 처음 로우도 넣어 줍니다.
            if (_validDeviceAddressRange.Count > 1)
            {
                //하나의 Pair Gadget은 여러 기기와 연결될 수 없다
                Debug.Assert(false, "PairTableGadget should not have device address range.");
            }
            else if (_validDeviceAddressRange.Count == 1)
            {
                // With exactly one valid address the row belongs to that device; with none, -1 is
                // used.
                int deviceAddress = _validDeviceAddressRange[0];
                AddDummyDataRow(deviceAddress);
            }
            else
            {
                int deviceAddress = -1;
                AddDummyDataRow(deviceAddress);
            }
        }

        /// <summary>
        /// Adds the table's row and fills it with address text in column 0 and a value entity for
        /// each other column.
        /// </summary>
        private void AddDummyDataRow(int address)
        {
            System.Collections.Generic.List<object> dummyData = new System.Collections.Generic.List<object>(_columnInfos.Count);
            // 테이블의 한 로우를 만듭니다.
            for (int i = 0; i < _columnInfos.Count; i++)
            {
                // Placeholders only give Rows.Add one value per column; the real cell contents are
                // written below.
                dummyData.Add(new object());
            }

            _dataSourceTable.Rows.Add(dummyData.ToArray());

            // 로우의 처음 열은 Address로 채웁니다.
            int columnIndex = 0;
            foreach (ColumnInfo columnInfo in _columnInfos)
            {
                if (columnIndex == 0)
                {
                    // Rows[0] is the row just added; "D2" pads to two digits, so 3 gives "03" and
                    // -1 gives "-01".
                    _dataSourceTable.Rows[0][columnIndex] = string.Format("{0:D2}", address);
                }
                else
                {
                    // Each non-address column is passed with row 0 and its own column index.
                    CreateGadgetValueEntity(address, 0, columnIndex, columnInfo);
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
            // A clone of the stored root element, so the new gadget parses this gadget's XML from
            // its start and not from wherever the last parse left the shared parser.
            _parser.CurrentNavigator = _rootXml.Clone();

            // Only ParentFrame is carried over besides the parser and metric passed in.
            PairTableGadget temp = new PairTableGadget(_parser, _thisMetric);
            temp.ParentFrame = this.ParentFrame;

            return temp;
        }
    }
}
