/*
 * Drives downloads of stored error history from the connected device through
 * ServiceManager.CommunicationService, and turns the replies into tables, files and state events.
 * A request method checks CanSendCommand, starts a 2000 ms timeout, clears earlier rows and sends.
 * The matching Run event with true stops the timer and switches ReceivePacketType so that later
 * packets are parsed accordingly. With false it switches back and raises a finished state. Parsed
 * EEPROM records go both to ErrorHistoryBackup and to four outdoor DataTables plus a list of
 * 64-entry indoor arrays, while error code, key operation and key reset replies form a chain in
 * which each handler sends the next request.
 */
namespace TalbeNia.Service
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using TalbeNia.Shared;
    using System.Windows.Forms;

    public class DeviceErrorHistoryService
    {
        public DeviceErrorHistoryService()
        {
            ServiceManager.CommunicationService.ErrorHistoryPacketReceived += CommunicationService_ErrorHistoryPacketReceived;
            ServiceManager.CommunicationService.ErrorHistroyPacketParsed += CommunicationService_ErrorHistroyPacketParsed;
            ServiceManager.CommunicationService.ErrorHistoryBackupRun += CommunicationService_ErrorHistoryBackupRun;
            ServiceManager.CommunicationService.RefrigerantResultRun += CommunicationService_RefrigerantResultRun;
            ServiceManager.CommunicationService.EEPROMStartPacketFound += CommunicationService_EEPROMStartPacketFound;
            ServiceManager.CommunicationService.ErrorCodeHistoryPacketReceived += CommunicationService_ErrorCodeHistoryPacketReceived;
            ServiceManager.CommunicationService.KeyOperationHistoryPacketReceived += CommunicationService_KeyOperationHistoryPacketReceived;
            ServiceManager.CommunicationService.KeyResetHistoryPacketReceived += CommunicationService_KeyResetHistoryPacketReceived;
            _errorHistoryFileBackup = new ErrorHistoryBackup();
            // The array is filled with blank tables first because InitSetDataTable_DVMS starts
            // with ClearDataTable, which calls Clear on every element and so needs them non-null.
            for (int i = 0; i < _outdoorEepromDataTable.Length; i++)
            {
                _outdoorEepromDataTable[i] = new ErrorHistoryDataSet.OutdoorErrorDataTable();
            }
            _isReportWizard = false;
            _isBackupRun = false;
            _isErrorData = true;
            InitSetDataTable_DVMS();
        }

        private void CommunicationService_KeyResetHistoryPacketReceived(object sender, PacketReceivedEventArgs e)
        {
            // The count is a 16-bit little-endian value with byte 4 low and byte 5 high. For
            // example, 0x2C, 0x01 gives 44 + 256 * 1 = 300. It is stored on the first entry only,
            // when the error code packet produced one.
            int result = Convert.ToInt32(e.Packet[4]) + 256 * Convert.ToInt32(e.Packet[5]);
            if (_eepromHistories.Count > 0) _eepromHistories[0].ResetCount = result.ToString();
            // The receiver goes back to general packets before the final state is raised. That
            // event carries the same list object that the next error code download clears and
            // refills.
            ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.GeneralPacket;
            if (StateChanged != null)
            {
                StateChanged(this, new DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState.EepromRecordDownloadFinished, _eepromHistories));
            }
        }

        /// <summary>
        /// Byte i of the packet sets KeyMode on entry i of the list built by the error code
        /// handler, so entries pair by position with the error triplets. Processing stops at the
        /// shorter of packet and list. Any byte outside 0x01..0x15, including 0x00, yields "No
        /// Key". For example, bytes 0x10, 0x00 over two entries give the first the 0x10 label and
        /// the second "No Key".
        /// </summary>
        private void CommunicationService_KeyOperationHistoryPacketReceived(object sender, PacketReceivedEventArgs e)
        {
            for (int i = 0; i < e.Packet.Length; i++)
            {
                if (_eepromHistories.Count > i)
                {
                    EepromHistory temp = _eepromHistories[i];
                    switch (Convert.ToInt32(e.Packet[i]))
                    {
                        case 0x01: temp.KeyMode = "난방냉매충진"; break;
                        case 0x02: temp.KeyMode = "난방시운전"; break;
                        case 0x03: temp.KeyMode = "난방 Pump out\u00A0(실외기 주소1)"; break;
                        case 0x04: temp.KeyMode = "난방 Pump out\u00A0(실외기주소2)"; break;
                        case 0x05: temp.KeyMode = "난방 Pump out\u00A0(실외기주소3)"; break;
                        case 0x06: temp.KeyMode = "난방 Pump out\u00A0(실외기 주소4)"; break;
                        case 0x07: temp.KeyMode = "진공(실외기주소1)"; break;
                        case 0x08: temp.KeyMode = "진공(실외기 주소2)"; break;
                        case 0x09: temp.KeyMode = "진공(실외기 주소3)"; break;
                        case 0x0A: temp.KeyMode = "진공(실외기 주소4)"; break;
                        case 0x0B: temp.KeyMode = "진공(전체)"; break;
                        case 0x0C: temp.KeyMode = "냉방 냉매충진"; break;
                        case 0x0D: temp.KeyMode = "냉방 시운전"; break;
                        case 0x0E: temp.KeyMode = "냉방 Pump down 전체"; break;
                        case 0x0F: temp.KeyMode = "배관 점검"; break;
                        case 0x10: temp.KeyMode = "냉매량 검지"; break;
                        case 0x11: temp.KeyMode = "방전 모드"; break;
                        case 0x12: temp.KeyMode = "강제 제상"; break;
                        case 0x13: temp.KeyMode = "강제 오일 회수"; break;
                        case 0x14: temp.KeyMode = "시운전(자동 냉난방 결정)"; break;
                        case 0x15: temp.KeyMode = "자동 점검"; break;
                        default: temp.KeyMode = "No Key"; break;
                    }
                }
                else
                    break;
            }
            // The receive mode is reset, then the key reset count is requested, which is the last
            // step of the chain.
            ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.GeneralPacket;
            ServiceManager.CommunicationService.SendKeyResetHistory();
        }

        /// <summary>
        /// First reply of the chain started by RequestErrorCodeHistory, and it rebuilds
        /// _eepromHistories from scratch with one entry per triplet. The address is written in hex
        /// without padding, and the code as E plus its decimal value, with the high byte times 256.
        /// For example, 0x1A, 0x65, 0x01 gives Address "1A" and ErrorCode "E357" (101 + 256).
        /// </summary>
        private void CommunicationService_ErrorCodeHistoryPacketReceived(object sender, PacketReceivedEventArgs e)
        {
            string programPath = ServiceManager.ConfigService.GetRecordFolderPath();
            _eepromHistories.Clear();
            try
            {
                int addressCount = e.Packet.Length / 3;

                // Records are 3-byte triplets: address, code low byte, code high byte. A trailing
                // partial triplet is left out.
                for (int i = 0; i + 2 < e.Packet.Length; i+= 3)
                {
                    string Address = Convert.ToInt32(e.Packet[i]).ToString();
                    if (Address.Length == 1)
                    {
                        Address = "  " + Address;
                    }
                    if (Address.Length == 2)
                    {
                        Address = " " + Address;
                    }

                    int Code = Convert.ToInt32(e.Packet[i + 1]);
                    Code += ((Convert.ToInt32(e.Packet[i + 2]) * 256));
                    EepromHistory history = new EepromHistory();
                    int addressValue = Convert.ToInt32(e.Packet[i]);

                    history.Address = addressValue.ToString("X");
                    history.ErrorCode = "E" + Code.ToString();

                    _eepromHistories.Add(history);
                }
                // Only after the whole packet is parsed does the receiver return to general
                // packets and request key operation history, whose handler fills KeyMode on these
                // entries.
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.GeneralPacket;
                ServiceManager.CommunicationService.SendKeyOperationHistory();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// When CanSendCommand is false nothing happens, so no timer starts and no state event
        /// follows. _isReportWizard is passed on to the send, and the same flag later decides in
        /// ErrorHistoryBackupRun whether an Excel file is created or the backup is initialized from
        /// BaseInfo.
        /// </summary>
        public void RequestErrorHistory()
        {
            if (ServiceManager.CommunicationService.CanSendCommand )
            {
                // A new one-shot timer is made for each request. The Forms timer ticks on the UI
                // thread, and the tick disposes it and reports RequestTimeout after 2000 ms unless
                // the device's start signal stops it first. A timer still pending from an earlier
                // request is disposed (which stops it), so only one timer is ever running.
                if (_requestTimeoutTimer != null) _requestTimeoutTimer.Dispose();
                _requestTimeoutTimer = new System.Windows.Forms.Timer();
                _requestTimeoutTimer.Interval = 2000;
                // The handler reads the field, not a local, and it runs only if the timer was not
                // disposed first. It leaves the field null, so the Run handlers then ignore a late
                // start signal.
                _requestTimeoutTimer.Tick += (sender, e) =>
                {
                    SystemLogger.WriteLine("RequestErrorHistory() Timeout Occurred", false);
                    _requestTimeoutTimer.Enabled = false;
                    _requestTimeoutTimer.Dispose();
                    _requestTimeoutTimer = null;
                    if (StateChanged != null)
                    {
                        StateChanged(this, new DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState.RequestTimeout, null));
                    }
                };
                _requestTimeoutTimer.Start();
                // Rows and indoor readings are cleared before sending, so the tables hold only
                // rows from this download. Columns are kept.
                ClearDataTableRow();
                ServiceManager.CommunicationService.SendEepromErrorHistoryRequestPacket(_isReportWizard);
            }
        }

        /// <summary>
        /// Same request pattern as RequestErrorHistory, answered through RefrigerantResultRun,
        /// whose start signal stops this timer. The backup's model type is set to "None" before
        /// sending, and RefrigerantResultRun opens no backup file on this path.
        /// </summary>
        public void RequestRefrigerantResult()
        {
            if (ServiceManager.CommunicationService.CanSendCommand)
            {
                if (_requestTimeoutTimer != null) _requestTimeoutTimer.Dispose();
                _requestTimeoutTimer = new System.Windows.Forms.Timer();
                _requestTimeoutTimer.Interval = 2000;
                _errorHistoryFileBackup.SetModelType("None");
                _requestTimeoutTimer.Tick += (sender, e) =>
                {
                    SystemLogger.WriteLine("RequestRefrigerantResult() Timeout Occurred", false);
                    _requestTimeoutTimer.Enabled = false;
                    _requestTimeoutTimer.Dispose();
                    _requestTimeoutTimer = null;
                    if (StateChanged != null)
                    {
                        StateChanged(this, new DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState.RequestTimeout, null));
                    }
                };
                _requestTimeoutTimer.Start();
                ClearDataTableRow();
                ServiceManager.CommunicationService.SendRefrigerantResultRequestPacket();
            }
        }

        /// <summary>
        /// Starts the error code, key operation, key reset chain with no timeout timer. The only
        /// completion signal is EepromRecordDownloadFinished from the last handler.
        /// </summary>
        public void RequestErrorCodeHistory()
        {
            ServiceManager.CommunicationService.SendErrorCodeHistory();
        }

        /// <summary>
        /// Column layout set up by the constructor: five shared columns, then the same per-unit set
        /// with a prefix from the table index, so table 0 gets "Unit1-" names and table 3 gets
        /// "Unit4-". Each table is replaced by a new instance after ClearDataTable emptied the old
        /// one. The array itself is kept, so readers of ErrorDataTable see the new tables on their
        /// next element read.
        /// </summary>
        private void InitSetDataTable_DVMS()
        {
            ClearDataTable();
            for (int i = 0; i < _outdoorEepromDataTable.Length; i++)
            {
                _outdoorEepromDataTable[i] = new ErrorHistoryDataSet.OutdoorErrorDataTable();
                _outdoorEepromDataTable[i].Columns.Add("시간");
                _outdoorEepromDataTable[i].Columns.Add("실내기 용량합");
                _outdoorEepromDataTable[i].Columns.Add("Error Code");
                _outdoorEepromDataTable[i].Columns.Add("Error Unit");
                _outdoorEepromDataTable[i].Columns.Add("냉난방");

                //실외기
                string outDoorFormat = string.Format("Unit" + (i + 1).ToString() + "-");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "운전모드");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "운전용량");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "마력");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp수");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "실외팬");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "목표주파수1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "지시주파수1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "현재주파수1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "목표주파수2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "지시주파수2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "현재주파수2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "고압");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "저압");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "토출1 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "토출2 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Top1 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Top2 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "압축기1 전류");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "압축기2 전류");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "IPM1 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "IPM2 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "실외 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "CondOut");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "액관온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Suction 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI 입구 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI 출구 온도");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Main EEV");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI EEV");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "냉매량");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp1 CCH");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp2 CCH");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "HotGas Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "4Way Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "ARV Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI Sol1 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI Sol2 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "시운전 완료");
            }
        }

        /// <summary>
        /// Public alternative to InitSetDataTable_DVMS with a different per-unit column set, for
        /// example Comp3, Sump and Balance columns. Calling it replaces all four tables, so later
        /// rows are matched against these names, and keys for columns that only the other layout
        /// has are ignored.
        /// </summary>
        public void InitSetDataTable()
        {
            ClearDataTable();
            for (int i = 0; i < _outdoorEepromDataTable.Length; i++)
            {
                _outdoorEepromDataTable[i] = new ErrorHistoryDataSet.OutdoorErrorDataTable();
                _outdoorEepromDataTable[i].Columns.Add("시간");
                _outdoorEepromDataTable[i].Columns.Add("실내기 용량합");
                _outdoorEepromDataTable[i].Columns.Add("Error Code");
                _outdoorEepromDataTable[i].Columns.Add("Error Unit");
                _outdoorEepromDataTable[i].Columns.Add("냉난방");

                //실외기
                string outDoorFormat = string.Format("Unit" + (i + 1).ToString() + "-");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "운전모드");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "운전용량");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "LoadingTime");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Discharge1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Discharge2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Discharge3");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "CT1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "CT2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "CT3");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Sump1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Sump2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Sump3");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Outdoor");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "CondOut");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "HighPressure");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "LowPressure");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Suction");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "DoubleTube");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "OilBalance");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EviIn");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EviOut");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "HR EEV");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI EEV");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EEV Step");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Fan Step");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "PWM Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp1");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp2");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp3");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Accumulator CCH");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp1 CCH");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp2 CCH");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Comp3 CCH");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "HotGas Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Liquid1 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "OutEEV Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "MainCool Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "4Way Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Balance1 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Balance2 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Balance3 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVI Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVISol1 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVISol2 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "EVISol3 Valve");
                _outdoorEepromDataTable[i].Columns.Add(outDoorFormat + "Oil Gas Valve");
            }
        }

        /// <summary>
        /// Removes the data from all four tables and all indoor arrays, and both table builders
        /// call it before replacing the tables. Every element of the table array must be non-null.
        /// </summary>
        public void ClearDataTable()
        {
            for (int i = 0; i < _outdoorEepromDataTable.Length; i++)
            {
                _outdoorEepromDataTable[i].Clear();
            }
            IndoorHistories.Clear();
        }

        /// <summary>
        /// Each parsed record adds exactly one row to each of the four tables and one 64-entry
        /// array to IndoorHistories, so row k of every table and IndoorHistories[k] come from the
        /// same record. Columns are filled by exact key match, so table 1 takes "Unit2-..." keys
        /// plus the five shared ones, and a missing key shows "-".
        /// </summary>
        private void FillErrorDataRow(Dictionary<string, string> dictionary)
        {
            string checkStopping = Localizer.GetInstance()["Idiom_AutoCheck"];
            //실외기는 4개 존재
            for (int unit = 0; unit < _outdoorEepromDataTable.Length; unit++)
            {
                DataRow row;
                row = _outdoorEepromDataTable[unit].NewRow();
                foreach (DataColumn column in _outdoorEepromDataTable[unit].Columns)
                {
                    string columnName = column.ColumnName;
                    if (dictionary.ContainsKey(columnName))
                    {
                        string columnValue = dictionary[columnName];
                        row[columnName] = columnValue;

                        // Any filled value equal to the localized Idiom_AutoCheck text clears
                        // IsErrorData. This method never sets it back; only the next accepted
                        // backup start does.
                        if (checkStopping == columnValue)
                        {
                            _isErrorData = false;
                        }
                    }
                    else
                    {
                        row[columnName] = "-";
                    }
                }
                _outdoorEepromDataTable[unit].Rows.Add(row);
            }

            // Indoor values are keyed by index 0 to 63, for example "EPIn5EEV" for index 5's
            // EEVStep. A missing key gives 0. A present key must hold an integer, since
            // Int32.Parse throws on anything else.
            IndoorHistoryData[] indoorHistories = new IndoorHistoryData[64];
            for (int indoor = 0; indoor < indoorHistories.Length; indoor++)
            {
                IndoorHistoryData indoorHistoryData = new IndoorHistoryData();

                string RoomTemp = "EPIn" + indoor.ToString() + "RoomTemp";
                if (dictionary.ContainsKey(RoomTemp))
                {
                    string columnValue = dictionary[RoomTemp];
                    indoorHistoryData.RoomTemp = Int32.Parse(columnValue);
                }
                else
                {
                    indoorHistoryData.RoomTemp = 0;
                }

                string EvaInTemp = "EPIn" + indoor.ToString() + "EvaInTemp";
                if (dictionary.ContainsKey(EvaInTemp))
                {
                    string columnValue = dictionary[EvaInTemp];
                    indoorHistoryData.EvaInTemp = Int32.Parse(columnValue);
                }
                else
                {
                    indoorHistoryData.EvaInTemp = 0;
                }

                string EvaOutTemp = "EPIn" + indoor.ToString() + "EvaOutTemp";
                if (dictionary.ContainsKey(EvaOutTemp))
                {
                    string columnValue = dictionary[EvaOutTemp];
                    indoorHistoryData.EvaOutTemp = Int32.Parse(columnValue);
                }
                else
                {
                    indoorHistoryData.EvaOutTemp = 0;
                }

                string EEV = "EPIn" + indoor.ToString() + "EEV";
                if (dictionary.ContainsKey(EEV))
                {
                    string columnValue = dictionary[EEV];
                    indoorHistoryData.EEVStep = Int32.Parse(columnValue);
                }
                else
                {
                    indoorHistoryData.EEVStep = 0;
                }

                indoorHistories[indoor] = indoorHistoryData;
            }

            IndoorHistories.Add(indoorHistories);
        }

        /// <summary>
        /// The label comes from the UI culture's two-letter language: "ko" and "en" have text, and
        /// any other language returns an empty string.
        /// </summary>
        private string GetRunModeText()
        {
            string result = string.Empty;
			
			if (System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName == "ko")
			{
				result = "자동점검";
			}
			else if (System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName == "en")
			{
				result = "Auto Inspection";
			}
			
            return result;
        }

        /// <summary>
        /// Start and end signal of an error history backup. A true value counts only while the
        /// request timer is still enabled, so a start after a timeout, or a second true, is
        /// ignored. On start, the report wizard gets an Excel file at BissData.dat under the record
        /// folder, keyed by the current project; otherwise Initialize is called with BaseInfo. A
        /// false value always ends the download, calling both close methods and raising
        /// DownloadFinished.
        /// </summary>
        private void CommunicationService_ErrorHistoryBackupRun(object sender, BoolEventArgs e)
        {
            if (e.Boolean && _requestTimeoutTimer != null && _requestTimeoutTimer.Enabled)
            {
                _requestTimeoutTimer.Enabled = false;
                _requestTimeoutTimer.Dispose();
                _requestTimeoutTimer = null;
                // The receive mode switches before the backup target opens and before
                // DeviceResponded is raised, so packets that follow are parsed as error history.
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.ErrorHistoryPacket;
                if (_isReportWizard)
                {
                    _errorHistoryFileBackup.CreateExcelFile(ServiceManager.ConfigService.GetRecordFolderPath() + @"\BissData.dat", ServiceManager.CurrentProject.Key);
                }
                else
                {
                    _errorHistoryFileBackup.Initialize(_baseInfo);
                }
                _isBackupRun = true;
                _isErrorData = true;
                if (StateChanged != null)
                {
                    StateChanged(this, new DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState.DeviceResponded, null));
                }
            }
            else if (!e.Boolean)
            {
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.GeneralPacket;

                _errorHistoryFileBackup.CloseExcelFile();
                _errorHistoryFileBackup.CloseRawDataFile();
                _isBackupRun = false;
                if (StateChanged != null)
                {
                    StateChanged(this, new DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState.DownloadFinished, null));
                }
            }
        }

        /// <summary>
        /// Refrigerant counterpart of ErrorHistoryBackupRun with the same timer gate. On start it
        /// only switches the receive mode and raises DeviceResponded. On false it returns to
        /// general packets and raises RefrigerantDownloadFinished, touching no file.
        /// </summary>
        private void CommunicationService_RefrigerantResultRun(object sender, BoolEventArgs e)
        {
            if (e.Boolean && _requestTimeoutTimer != null && _requestTimeoutTimer.Enabled)
            {
                _requestTimeoutTimer.Enabled = false;
                _requestTimeoutTimer.Dispose();
                _requestTimeoutTimer = null;
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.RefrigerantResult;
                if (StateChanged != null)
                {
                    StateChanged(this, new DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState.DeviceResponded, null));
                }
            }
            else if (!e.Boolean)
            {
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.GeneralPacket;

                if (StateChanged != null)
                {
                    StateChanged(this, new DeviceErrorHistoryStateEventArgs(DeviceErrorHistoryServiceState.RefrigerantDownloadFinished, null));
                }
            }
        }

        /// <summary>
        /// The parse mode comes from the kind of EEPROM start packet found, and any other kind
        /// leaves ReceivePacketType as it was.
        /// </summary>
        private void CommunicationService_EEPROMStartPacketFound(object sender, SpecialPacketEventArg e)
        {
            if (e.PacketType == SpecialPacket.EEPROMStart0x11)
            {
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.EEPROM0x11;
            }
            else if (e.PacketType == SpecialPacket.EEPROMStart0x31)
            {
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.EEPROM0x31;
            }
            else if (e.PacketType == SpecialPacket.EEPROMStart0xF6)
            {
                ServiceManager.CommunicationService.ReceivePacketType = ReceivePacketType.EEPROM0xF6;
            }
        }

        /// <summary>
        /// Each parsed record, a map from column name to value, goes to the backup's Excel output
        /// first and then into the tables, so file and tables receive records in the same order.
        /// </summary>
        private void CommunicationService_ErrorHistroyPacketParsed(object sender, ParsedEEPROMPacketEventArgs e)
        {
            _errorHistoryFileBackup.SaveEEPROMToExcel(e.ParsedErrorHistoryPacket);
            FillErrorDataRow(e.ParsedErrorHistoryPacket);
        }

        /// <summary>
        /// Raw bytes go straight to the backup's text file, independent of parsing.
        /// </summary>
        private void CommunicationService_ErrorHistoryPacketReceived(object sender, BytesReceiveEventArgs e)
        {
            _errorHistoryFileBackup.SaveRawdataToTxt(e);
        }

        /// <summary>
        /// Called before each request. It removes only rows, through Rows.Clear, and then the
        /// indoor arrays, so row and array indexes restart together at zero.
        /// </summary>
        private void ClearDataTableRow()
        {
            for (int i = 0; i < _outdoorEepromDataTable.Length; i++)
            {
                _outdoorEepromDataTable[i].Rows.Clear();
            }
            IndoorHistories.Clear();
        }

        /// <summary>
        /// ErrorHistoryBackupRun reads this when a non-wizard backup starts, so it must be set
        /// before the device answers a request.
        /// </summary>
        public BackupInfo BaseInfo
        {
            get { return _baseInfo; }
            set { _baseInfo = value; }
        }

        /// <summary>
        /// The folder of the csv and txt files of the last backup made from BaseInfo.
        /// </summary>
        public string BackupFolder
        {
            get { return _errorHistoryFileBackup.SavePath; }
        }

        /// <summary>
        /// The handler sets this true when a backup start is accepted and false at its end, and the
        /// setter lets callers override it.
        /// </summary>
        public bool IsBackupRun
        {
            get { return _isBackupRun; }
            set { _isBackupRun = value; }
        }

        /// <summary>
        /// True from each accepted backup start until a parsed value equals the auto-check text.
        /// </summary>
        public bool IsErrorData
        {
            get { return _isErrorData; }
            set { _isErrorData = value; }
        }

        /// <summary>
        /// This flag is passed with the error history request and checked at backup start to choose
        /// the Excel file over Initialize.
        /// </summary>
        public bool IsReportWizard
        {
            get { return _isReportWizard; }
            set { _isReportWizard = value; }
        }

        /// <summary>
        /// Returns the internal array itself, so callers see rows as they are added and tables as
        /// the InitSetDataTable methods replace them.
        /// </summary>
        public DataTable[] ErrorDataTable
        {
            get { return _outdoorEepromDataTable; }
        }

        /// <summary>
        /// Raised directly from the communication handlers, and from the Forms timer tick for
        /// RequestTimeout.
        /// </summary>
        public event EventHandler<DeviceErrorHistoryStateEventArgs> StateChanged;
        private ErrorHistoryBackup _errorHistoryFileBackup;
        /// <summary>
        /// Fixed at four entries, one table per unit prefix, and every loop over tables takes its
        /// count from this length.
        /// </summary>
        private ErrorHistoryDataSet.OutdoorErrorDataTable[] _outdoorEepromDataTable = new ErrorHistoryDataSet.OutdoorErrorDataTable[4];
        /// <summary>
        /// Holds one 64-entry array per parsed record, parallel to the table rows, and is cleared
        /// together with them.
        /// </summary>
        public List<IndoorHistoryData[]> IndoorHistories = new List<IndoorHistoryData[]>();
        private bool _isBackupRun;
        private bool _isReportWizard;
        private bool _isErrorData;
        /// <summary>
        /// Non-null only while a request is waiting for its start signal, and the Run handlers test
        /// it before accepting a start.
        /// </summary>
        private System.Windows.Forms.Timer _requestTimeoutTimer;
        private BackupInfo _baseInfo;
        /// <summary>
        /// Rebuilt by each error code download and handed out in the final state event, so holders
        /// of that list see it cleared by the next download.
        /// </summary>
        public List<EepromHistory> _eepromHistories = new List<EepromHistory>();
    }

    public enum CommunicationType
    {
        FileReplay,
        RS485
    }

    /// <summary>
    /// Values carried by StateChanged: RequestTimeout from a timer tick, DeviceResponded from
    /// either accepted start, DownloadFinished and RefrigerantDownloadFinished from their end
    /// signals, and EepromRecordDownloadFinished from the key reset reply.
    /// </summary>
    public enum DeviceErrorHistoryServiceState
    {
        RequestTimeout,
        DeviceResponded,
        DownloadFinished,
        EepromRecordDownloadFinished,
        RefrigerantDownloadFinished
    }
}
