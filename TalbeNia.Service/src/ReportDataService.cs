/*
 * Gathers test-run data that the display service publishes for outdoor and indoor units and
 * mirrors it into two datasets loaded from XML templates for reporting. ParseDataEntity routes
 * each incoming entity by ID: outdoor values go into per-address ReportOutdoorData entries,
 * summary values go into an option dictionary, and indoor or serial values go straight into
 * info-table rows. Whenever outdoor or option data changes, the test-run result, site info and
 * outdoor info tables are refreshed in that order, and completeness is rechecked against a fixed
 * list of required keys. Initialize clears the collected data and rebuilds the tables from the
 * current device groups, so a later session starts empty.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TalbeNia.Shared;
using System.Windows.Forms;

namespace TalbeNia.Service
{
    public class ReportDataService
    {
        /// <summary>
        /// One entry per outdoor address, created by SetOutdoorData on the first value from that
        /// address; lookups scan it linearly by OutdoorAddr.
        /// </summary>
        private List<ReportOutdoorData> _reportOutdoorDataList;
        /// <summary>
        /// Summary values keyed by entity ID, such as "#SUM_807"; a missing key reads as "-"
        /// through GetOptionData.
        /// </summary>
        private Dictionary<string, string> _reportOptionData;
        /// <summary>
        /// Result of the last CheckAllReportDataReceived call; it is false after Initialize.
        /// </summary>
        private bool _receivedAllReportData;
        /// <summary>
        /// Set from entity "802" by comparing its text with the localized "Idiom_AutoCheck" string.
        /// </summary>
        private bool _isCurAutoCheckMode;
        private ReportDataSet _dataSet;
        private TestRunResultDataSet _testRunResultDataSet;

        public event EventHandler TestRunResultDataTableUpdated;
        public event EventHandler<DeviceAddedEventArgs> DeviceAdded;
        public event EventHandler<BoolEventArgs> AllReportDataReceived;

        public TestRunResultDataSet TestRunResultDataSet
        {
            get { return _testRunResultDataSet; }
        }
        public bool ReceivedAllReportData 
        {
            get { return _receivedAllReportData; }
        }
        public bool IsCurAutoCheckMode
        {
            get { return _isCurAutoCheckMode; }
        }
        public int TotalOutdoor
        {
            // Counts outdoor units that have sent data, not units known to the device service.
            get { return _reportOutdoorDataList.Count; }
        }
        public List<ReportOutdoorData> ReportOutdoorData
        {
            get { return _reportOutdoorDataList; }
        }
        public ReportDataSet ReportDataSet
        {
            get { return _dataSet; }
        }

        /// <summary>
        /// Keys that every outdoor entry must hold before the report counts as complete. They are
        /// entity IDs with any "AutoCheck_" prefix removed, in the form SetOutdoorData stores them.
        /// </summary>
        private string[] ReportDataProtocolList
            = { "RunComp1", "RunComp2", "RunComp3", "SvcValve", "IndoorSensor",
                "LowPressure", "HighPressure", "CurrentComp1", "CurrentComp2",
                "CurrentComp3", "OilGasValve", "LiquidValve", "PwmValve", "Dsh",
                "4wayValve", "MainEev", "EviEev", "HotGasValve", "Serial1",
                "Serial2", "Serial3", "Serial4", "Serial5", "Serial6", "Serial7",
                "Serial8", "Serial9", "Serial10", "Serial11", "Serial12",
                "Serial13", "Serial14", "Serial15", "DipSwitch_K5", "DipSwitch_K6",
                "DipSwitch_K7", "DipSwitch_K8", "DipSwitch_K9", "DipSwitch_K10",
                "DipSwitch_K11", "DipSwitch_K12", "DipSwitch_K13", "DipSwitch_K14",
                "DipSwitch_K15", "DipSwitch_K16", "DipSwitch_K17", "DipSwitch_K18",
                "DipSwitch_K19", "DipSwitch_K20", "DipSwitch_K21", "DipSwitch_K22",
                "DipSwitch_K23", "DipSwitch_K24"
              };


        public ReportDataService()
        {
            _reportOutdoorDataList = new List<ReportOutdoorData>();
            _reportOptionData = new Dictionary<string, string>();

            _dataSet = new ReportDataSet();
            // Both templates are read from Projects\RuleScript under the application startup path;
            // they supply the rows, columns and ProtocolID keys that the update methods match
            // against.
            _dataSet.ReadXml(Application.StartupPath + @"\Projects\RuleScript\ReportDataSetTemplate.xml");
            _testRunResultDataSet = new TestRunResultDataSet();
            _testRunResultDataSet.ReadXml(Application.StartupPath + @"\Projects\RuleScript\TestRunResultDataSetTemplate.xml");

            // Localizes the templates' string keys once. It must come before Initialize and must
            // not run a second time, because a second pass would look up already-translated text
            // as keys.
            InitSetDataTable();

            Initialize();

            // Subscribes through ServiceManager's properties, so DisplayService and
            // DeviceUnitService must already exist when this constructor runs.
            ServiceManager.DisplayService.DataEntityUpdated += new EventHandler<DataEntityEventArgs>(DisplayService_DataEntityUpdated);
            ServiceManager.DeviceUnitService.DeviceAdded += new EventHandler<DeviceAddedEventArgs>(DeviceUnitService_DeviceAdded);
        }

        /// <summary>
        /// Clears the collected outdoor and option data and rebuilds every report table; during the
        /// rebuild, completeness becomes false and AllReportDataReceived is raised with false.
        /// </summary>
        public void Initialize()
        {
            _receivedAllReportData = false;
            _isCurAutoCheckMode = false;
            
            _reportOutdoorDataList.Clear();
            _reportOptionData.Clear();
            

            InitializeDataTable();                        
        }

        /// <summary>
        /// Addresses 0 to 64 become indoor rows labelled with two digits, and only these forward
        /// the DeviceAdded event. Addresses 200 to 203 become outdoor rows, and any other address
        /// is ignored.
        /// </summary>
        private void DeviceUnitService_DeviceAdded(object sender, DeviceAddedEventArgs e)
        {
            if ((e.Address > -1) && (e.Address < 65))            
            {
                _dataSet.IndoorInfoTable.AddIndoorInfoTableRow(string.Format("{0:D2}", e.Address), "", "-");
                if (DeviceAdded != null)
                {
                    DeviceAdded(this, e);
                }
            }
            else if ((e.Address >= 200) && (e.Address <= 203))
            {
                // Outdoor addresses start at 200, so 200 becomes "Unit 1" and 203 becomes "Unit
                // 4". The raw address goes in the last column, which UpdateOutdoorInfoTable later
                // parses to match rows.
                string label = "Unit " + (e.Address - 199).ToString();
                _dataSet.OutdoorInfoTable.AddOutdoorInfoTableRow(label, "", 
                                                                    GetOutdoorData(e.Address, "SerialNumber"), 
                                                                    GetOutdoorData(e.Address, "Switch"), 
                                                                    GetOutdoorData(e.Address, "Outdoor_MicomVersion"), 
                                                                    GetOutdoorData(e.Address, "Outdoor_SubMicomVersion"),
                                                                    e.Address.ToString());
            }
        }
   

        private void DisplayService_DataEntityUpdated(object sender, DataEntityEventArgs e)
        {
            ParseDataEntity(e);
        }

        /// <summary>
        /// Only outdoor and option data set needUpdate, which triggers the table refresh and the
        /// completeness check at the end.
        /// </summary>
        private void ParseDataEntity(DataEntityEventArgs e)
        {
            bool needUpdate = false;

            // Any ID containing "AutoCheck" is outdoor report data and is stored under its sender
            // address.
            if (e.DataEntity.ID.Contains("AutoCheck"))
            {
                SetOutdoorData(e);
                needUpdate = true;
            }
            else
            {
                // These IDs without the AutoCheck marker are also stored per outdoor unit under
                // their own names; "807" is the value GetCompCapacity reads.
                if ((e.DataEntity.ID == "801a") 
                    || (e.DataEntity.ID == "807")
                    || (e.DataEntity.ID == "Outdoor_MicomVersion")
                    || (e.DataEntity.ID == "Outdoor_SubMicomVersion"))
                {
                    SetOutdoorData(e);
                    needUpdate = true; 
                }
                else if (e.DataEntity.ID == "802")
                {
                    // The mode follows the displayed text, so the result depends on the current
                    // localization.
                    if (e.DataEntity.Data.ToString() == Localizer.GetInstance()["Idiom_AutoCheck"])
                    {
                        _isCurAutoCheckMode = true;
                    }
                    else
                    {
                        _isCurAutoCheckMode = false;
                    }
                }
                else if ((e.DataEntity.ID == "#SUM_807") 
                          || (e.DataEntity.ID == "#SUM_406")
                          || (e.DataEntity.ID == "#IndoorUnit")
                          || (e.DataEntity.ID == "#OutdoorUnit"))
                {
                    SetOptionData(e.DataEntity.ID, e.DataEntity.Data.ToString());
                    needUpdate = true;
                     
                }
                else if (e.DataEntity.ID == "Outdoor_SerialNumber")
                {
                    // The serial number goes straight into the outdoor row without the full
                    // refresh.
                    UpdateOutdoorInfoTable(e);
                }               

                // Runs for every indoor-unit entity that lacks the AutoCheck marker, whichever
                // branch above matched.
                if(e.DataEntity.DeviceType == "IndoorUnit")
                {
                    UpdateIndoorInfoTable(e);
                }
            }
 
  
            // CheckAllReportDataReceived runs last, so its event fires after the tables already
            // hold the new value.
            if (needUpdate)
            {             
                UpdateTestRunResultDataTable(e);

                UpdateSiteInfoTable(e);

                UpdateOutdoorInfoTable(e);

                CheckAllReportDataReceived();
            }
        } 

        //Data table 초기화
        #region Data Table Initialize

        public void InitializeDataTable()
        {
            SetTestRunResultDataTable();
            SetSiteInfoTable();
            SetIndoorInfoTable();
            SetOutdoorInfoTable();
        }

        //datatable초기화
        private void InitSetDataTable()
        {
            // Replaces each row's keys with their localized text and seeds rows that have a
            // ProtocolID from the option dictionary; at construction that dictionary is empty, so
            // these rows read "-".
            foreach(ReportDataSet.SiteInfoTableRow r in _dataSet.SiteInfoTable)
            {
                r.CategoryStringKey = Localizer.GetInstance()[r.CategoryStringKey];
                r.ItemStringKey = Localizer.GetInstance()[r.ItemStringKey];
                
                if (r.ProtocolID != string.Empty)
                {
                    r.Value = GetOptionData(r.ProtocolID);
                }
            }

            foreach(TestRunResultDataSet.TestRunResultTableRow r in _testRunResultDataSet.TestRunResultTable)
            {
                r.InspectFactor = Localizer.GetInstance()[r.InspectFactor];
            }
        }

        //테스트 자동 결과창 DataTable 초기화
        private void SetTestRunResultDataTable()
        {
            // On Initialize the outdoor list is empty, so every numeric result column is blanked
            // and completeness comes out false.
            FillTestRunResultDataTable();            
            CheckAllReportDataReceived();
        }       

        //Site Info DataTable 초기화
        public void SetSiteInfoTable()
        {
            foreach (ReportDataSet.SiteInfoTableRow row in _dataSet.SiteInfoTable)
            {
                if (row.ProtocolID != string.Empty)
                {
                    row.Value = GetOptionData(row.ProtocolID);
                }
            }
        }
               
        //Indoor Unit Info DataTable 초기화
        public void SetIndoorInfoTable()
        {
            // Rebuilds the rows from the device service's current indoor group, replacing rows
            // added by DeviceUnitService_DeviceAdded; address 7 is written as "07".
            _dataSet.IndoorInfoTable.Rows.Clear();
            List<DeviceUnit> indoorUnits = ServiceManager.DeviceUnitService.GetDeviceGroup("IndoorUnit");
            if (indoorUnits != null)
            {
                foreach (DeviceUnit unit in indoorUnits)
                {                  
                    _dataSet.IndoorInfoTable.AddIndoorInfoTableRow(string.Format("{0:D2}", unit.Address), "", "");                    
                }
            }            
        }

        //Outdoor Unit Info DataTable 초기화
        public void SetOutdoorInfoTable()
        {
            _dataSet.OutdoorInfoTable.Rows.Clear();
            List<DeviceUnit> outdoorUnits = ServiceManager.DeviceUnitService.GetDeviceGroup("OutdoorUnit");
            if (outdoorUnits != null)
            {
                string label;
                foreach (DeviceUnit unit in outdoorUnits)
                {
                    // Uses the same numbering as DeviceUnitService_DeviceAdded, so address 201
                    // gives "Unit 2".
                    label = "Unit " + (unit.Address - 199).ToString();
                    _dataSet.OutdoorInfoTable.AddOutdoorInfoTableRow(label, "", 
                                                                        GetOutdoorData(unit.Address, "SerialNumber"), 
                                                                        GetOutdoorData(unit.Address, "Switch"), 
                                                                        GetOutdoorData(unit.Address, "Outdoor_MicomVersion"), 
                                                                        GetOutdoorData(unit.Address, "Outdoor_SubMicomVersion"),
                                                                        unit.Address.ToString());
                }
            }
        }
        #endregion if.. Data Table Initialize

        #region Update DataTable expr. _dataSet

        //Test Run Result DataTable 갱신
        private void UpdateTestRunResultDataTable(DataEntityEventArgs e)
        {
            // Only outdoor entities refill the whole result table, and
            // TestRunResultDataTableUpdated is raised after each refill.
            if (e.DataEntity.DeviceType == "OutdoorUnit")
            {
                FillTestRunResultDataTable();
                if (TestRunResultDataTableUpdated != null)
                {
                    TestRunResultDataTableUpdated(this, new EventArgs());
                }
            }
        }

        //Indoor Unit Info DataTable 갱신
        private void UpdateIndoorInfoTable(DataEntityEventArgs e)
        {
            foreach (ReportDataSet.IndoorInfoTableRow row in _dataSet.IndoorInfoTable)
            {
                // The Address column holds a two-digit string such as "07", which parses back to 7
                // for comparison with the sender address.
                int value = System.Convert.ToInt32(row["Address"].ToString());
                if (e.DataEntity.SenderAddress == value)
                {                        
                    // The two checks are independent, so an ID containing both substrings sets
                    // both columns.
                    if (e.DataEntity.ID.Contains("Indoor_SerialNumber"))
                    {                      
                        row["SerialNumber"] = e.DataEntity.Data.ToString();
                    }
                    if (e.DataEntity.ID.Contains("Model"))
                    {                                                                    
                        row["Model"] = e.DataEntity.Data.ToString();
                    }
                }
            }
        }
        
        //Outdoor Unit Info DataTable 갱신
        private void UpdateOutdoorInfoTable(DataEntityEventArgs e)
        {
            if (e.DataEntity.DeviceType == "OutdoorUnit")
            {
                foreach (ReportDataSet.OutdoorInfoTableRow row in _dataSet.OutdoorInfoTable)
                {
                    // AddressNumber holds the raw address text written when the row was added, for
                    // example "200".
                    int value = System.Convert.ToInt32(row["AddressNumber"].ToString());
                    if (e.DataEntity.SenderAddress == value)
                    {
                        // Serial numbers are copied from the entity, while the other fields are
                        // read again from the per-address outdoor data through GetOutdoorData.
                        if (e.DataEntity.ID.Contains("Outdoor_SerialNumber"))
                        {
                            row["SerialNumber"] = e.DataEntity.Data.ToString();
                        }
                        else if (e.DataEntity.ID.Contains("AutoCheck_DipSwitch"))
                        {                            
                            row["Switch"] = GetOutdoorData(e.DataEntity.SenderAddress, "Switch");
                        }
                        else if (e.DataEntity.ID.Contains("Outdoor_MicomVersion"))
                        {
                            row["MainMicomVersion"] = GetOutdoorData(e.DataEntity.SenderAddress, "Outdoor_MicomVersion");
                        }
                        else if (e.DataEntity.ID.Contains("Outdoor_SubMicomVersion"))
                        {
                            row["SubMicomVersion"] = GetOutdoorData(e.DataEntity.SenderAddress, "Outdoor_SubMicomVersion");
                        }                     
                    }
                }
            }           
        }

        //Site Info DataTable 갱신
        private void UpdateSiteInfoTable(DataEntityEventArgs e)
        {           
            // Each row whose ProtocolID equals the entity ID gets the formatted value; any other
            // row keyed "#CurrentDate" is stamped with today's date on every call.
            foreach (ReportDataSet.SiteInfoTableRow row in _dataSet.SiteInfoTable)
            {
                if (row.ProtocolID == e.DataEntity.ID)
                {
                    string strValue = "-";
                    switch(e.DataEntity.Type)
                    {                       
                        case DataEntityType.NUMERIC:
                            // Numeric values keep at most one decimal place, so 12.34 becomes
                            // "12.3" and 5.0 becomes "5"; types not listed stay "-".
                            strValue = string.Format("{0:0.#}", e.DataEntity.Data);                        
                            break;
                        case DataEntityType.MASK:
                        case DataEntityType.LIST:
                        case DataEntityType.BOOL:
                            strValue = e.DataEntity.Data.ToString();                            
                            break;
                    }
                    row.Value = strValue; 
                }
                else
                {
                    if (row.ProtocolID == "#CurrentDate")
                    {
                        row.Value = DateTime.Now.ToShortDateString();
                    }
                }
            }
        }
        #endregion //

        #region Utility

        //TestRunResultDataTable 채우기
        public void FillTestRunResultDataTable()
        {
            // Columns whose names are numbers are outdoor addresses such as "200". For each row,
            // the ProtocolID with its "AutoCheck_" prefix removed selects the value for that
            // address. Addresses without data get empty strings, and columns with non-numeric
            // names are left alone.
            int addr;

            foreach (DataColumn column in _testRunResultDataSet.TestRunResultTable.Columns)
            {
                if (StringConvert.IsNumber(column.ColumnName))
                {
                    addr = System.Convert.ToInt32(column.ColumnName);
                    if (ExistOutdoor(addr))
                    {
                        foreach (DataRow row in _testRunResultDataSet.TestRunResultTable.Rows)
                        {
                            string protocolID = ExtractProtocolID(row["ProtocolID"].ToString());
                            row[column.ColumnName] = GetOutdoorData(System.Convert.ToInt32(column.ColumnName), protocolID);
                        }

                    }
                    else
                    {
                        foreach (DataRow row in _testRunResultDataSet.TestRunResultTable.Rows)
                        {
                            row[column.ColumnName] = "";
                        }
                    }
                }
            }
        } 

        //Report에 필요한 모든 Report Data 받았는지 체크
        public void CheckAllReportDataReceived()
        {
            // Complete only when at least one outdoor unit has data and each of them holds every
            // key in ReportDataProtocolList. The event is raised on every call, whether or not the
            // result changed.
            bool ret = true;

            if (_reportOutdoorDataList.Count != 0)
            {
                foreach (ReportOutdoorData data in _reportOutdoorDataList)
                {
                    foreach (string item in ReportDataProtocolList)
                    {
                        if (!data.ReportData.ContainsKey(item))
                        {
                            ret = false;
                        }
                    }
                }
            }
            else
            {
                ret = false;
            }

            _receivedAllReportData = ret;

            if (AllReportDataReceived != null)
            {
                AllReportDataReceived(this, new BoolEventArgs(_receivedAllReportData));
            }            
        }

        //Data Entity ID 추출
        private string ExtractProtocolID(string protocolID)
        {
            // When the ID carries the marker, the first keyStr.Length characters are dropped, so
            // "AutoCheck_RunComp1" becomes "RunComp1"; IDs without the marker come back unchanged.
            string keyStr = "AutoCheck_";

            if (protocolID.Contains(keyStr))
            {
                int index = protocolID.IndexOf(keyStr);
                index = keyStr.Length;
                protocolID = protocolID.Substring(index);
            }

            return protocolID;
        }

        //Report Data 설정
        private void SetOutdoorData(DataEntityEventArgs e)
        {
            // Removes the prefix the same way as ExtractProtocolID, so stored keys match both
            // ReportDataProtocolList and the result table's ProtocolIDs.
            string keyStr = "AutoCheck_";
            string entityID = e.DataEntity.ID;

            if (entityID.Contains(keyStr))
            {
                int index = entityID.IndexOf(keyStr);
                index = keyStr.Length;
                entityID = entityID.Substring(index);
            }            

            int addr = e.DataEntity.SenderAddress;
            string data = e.DataEntity.Data.ToString();

            // The first value from an address creates its entry, and later values reuse it.
            if (!ExistOutdoor(addr))
            {
                ReportOutdoorData reportOutdoorData = new ReportOutdoorData(addr);
                _reportOutdoorDataList.Add(reportOutdoorData);
            }
            GetOutdoor(addr).SetReportData(entityID, data);
        }
        
        //Outdoor Report 데이터 Key로 얻기
        public string GetOutdoorData(int outdoorAddr, string key)
        {
            // Returns "-" for an address with no data yet; otherwise the lookup of the key is left
            // to ReportOutdoorData.
            ReportOutdoorData outdoor = GetOutdoor(outdoorAddr);

            if (outdoor != null)
            {
                return outdoor.GetReportData(key);
            }
            else return "-";
        }

        //Option Summary 데이터 Key로 얻기
        public string GetOptionData(string key)
        {
            if (_reportOptionData.ContainsKey(key))
            {
                return _reportOptionData[key];
            }
            else return "-";
        }

        //Option Summary 데이터 설정
        public void SetOptionData(string key, string value)
        {
            // Inserts or overwrites, so only the latest value for a key is kept.
            if (_reportOptionData.ContainsKey(key))
            {
                _reportOptionData[key] = value;
            }
            else
            {
                _reportOptionData.Add(key, value);
            }
        }

        //Outdoor Data List에 해당 Outdoor Data 포함 여부 확인
        public bool ExistOutdoor(int addr)
        {
            for (int i = 0; i < _reportOutdoorDataList.Count; i++)
            {
                if (_reportOutdoorDataList[i].OutdoorAddr == addr)
                {
                    return true;
                }
            }
            return false;
        }

        //Compressor 최대용량 얻기
        public int GetCompCapacity()
        {
            // Takes the largest "807" value across the result table's numeric address columns. An
            // address without data yields "-", which counts as 0, so the result is 0 when no
            // numeric value has arrived.
            int MaxCapa = 0;
            int targetCapa;
            string capaStr;

            foreach (DataColumn column in _testRunResultDataSet.TestRunResultTable.Columns)
            {
                if (StringConvert.IsNumber(column.ColumnName))
                {
                    targetCapa = 0;

                    capaStr = GetOutdoorData(System.Convert.ToInt32(column.ColumnName), "807");
                    if (StringConvert.IsNumber(capaStr))
                    {
                        targetCapa = System.Convert.ToInt32(capaStr);
                    }

                    if (targetCapa > MaxCapa)
                    {
                        MaxCapa = targetCapa;
                    }
                }
            }

            return MaxCapa;
        }

        //Outdoor Data List에서 해당 Address의 Outdoor 얻기
        private ReportOutdoorData GetOutdoor(int addr)
        {
            // Linear search that returns null when the address has not sent data; GetOutdoorData
            // turns that null into "-".
            for (int i = 0; i < _reportOutdoorDataList.Count; i++)
            {
                if (_reportOutdoorDataList[i].OutdoorAddr == addr)
                {
                    return _reportOutdoorDataList[i];
                }
            }

            return null;
        }

        #endregion       
    }
}
