/*
 * Turns the byte stream of a serial line or a replay into checked fixed-length frames and routes
 * each one. Frames addressed elsewhere are decoded into field values by a rule loaded from the
 * project's XML, and frames addressed to the tool complete the history and EEPROM downloads it
 * requested. Open calls Start to load the rule, captures the caller's synchronization context and
 * starts a background reader. The reader's bytes travel through Deliver and ReceiveQueued into
 * ReceiveBytes on that context. ReceiveByte assembles frames, ProcessFrame writes them to an
 * active backup and dispatches them, and the Send methods build request frames while setting
 * ReceivePacketType so ProcessAnswer knows which answers to collect.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using System.Xml;
using TalbeNia.Shared;
using TalbeNia.Shared.IO;

[assembly: InternalsVisibleTo("TalbeNia.Tests")]

namespace TalbeNia.Service
{
    /// <summary>
    /// The link to the units: reads the RS-485 line (or a replay), cuts it into frames, decodes
    /// the data frames by the project's protocol rule, answers the tool's requests through the
    /// history events, and records the frames while a backup runs. The command codes and the rule
    /// format are described at the top of Projects\RuleScript\ProtocolRule.xml.
    /// </summary>
    public class CommunicationService
    {
        /// <summary>
        /// The tool's own address: the sender of its frames; frames sent to it answer its requests.
        /// </summary>
        public const byte ToolAddress = 0xD0;
        /// <summary>
        /// Receiver of every request frame the Send methods build.
        /// </summary>
        private const byte OutdoorAddress = 0xC8;
        /// <summary>
        /// Index of the first data byte (D0) in a frame; the start mark, sender, receiver and
        /// command come before it.
        /// </summary>
        private const int DataStart = 4;

        /// <summary>
        /// Command codes matched in byte 3 of frames sent to the tool; 0x60, 0x64, 0x65, 0x66 and
        /// 0x67 are also the codes of the requests, while 0x62 marks the frames that carry EEPROM
        /// record bytes.
        /// </summary>
        private const byte CommandEepromHistory = 0x60;
        private const byte CommandEepromRecord = 0x62;
        private const byte CommandRefrigerantResult = 0x64;
        private const byte CommandErrorCodeHistory = 0x65;
        private const byte CommandKeyOperationHistory = 0x66;
        private const byte CommandKeyResetHistory = 0x67;
        /// <summary>
        /// Commands of the frames that open an EEPROM download; ProcessEepromFrame maps each to its
        /// SpecialPacket.
        /// </summary>
        private const byte CommandEepromStart0x11 = 0x11;
        private const byte CommandEepromStart0x31 = 0x31;
        private const byte CommandEepromStart0xF6 = 0xF6;
        /// <summary>
        /// Bytes 0 to 11 of an assembled EEPROM record hold the common entries ParseEepromRecord
        /// reads; the two-byte per-key values start after them.
        /// </summary>
        private const int EepromRecordHeaderLength = 12;

        private SerialPort _serialPort;
        private Thread _readThread;
        private SynchronizationContext _context;
        /// <summary>
        /// Holds the frame being assembled; ReceiveByte writes nothing into an empty buffer but a
        /// start mark, so a non-empty buffer begins with one.
        /// </summary>
        private DataBuffer _buffer = new DataBuffer(PacketDefinition.PACKETLENGTH);
        private CommunicationStatus _status = CommunicationStatus.Disconnected;
        private ReceivePacketType _receivePacketType = ReceivePacketType.GeneralPacket;
        private Project _project;
        private List<CategoryRule> _categories = new List<CategoryRule>();
        /// <summary>
        /// Names of the categories whose RuleReceived has been raised since the last Start.
        /// </summary>
        private List<string> _announcedCategories = new List<string>();
        /// <summary>
        /// Entries of the current error-code or key-operation history answer, cleared when its
        /// request is sent.
        /// </summary>
        private List<byte> _historyData = new List<byte>();
        /// <summary>
        /// Keys of the per-value entries of an EEPROM record, in the order their values sit in the
        /// record.
        /// </summary>
        private List<string> _eepromRecordKeys = new List<string>();
        /// <summary>
        /// Bytes of the EEPROM record being assembled, seven per accepted record frame.
        /// </summary>
        private List<byte> _eepromRecord = new List<byte>();
        /// <summary>
        /// Byte blocks handed over by the reader thread and waiting for the opener's thread; access
        /// is guarded by locking the queue itself.
        /// </summary>
        private Queue<KeyValuePair<byte[], DateTime>> _received = new Queue<KeyValuePair<byte[], DateTime>>();
        private StreamWriter _backupWriter;
        /// <summary>
        /// Reference point of the millisecond offsets written before each recorded frame.
        /// </summary>
        private DateTime _backupStartTime;

        public event EventHandler Closed;
        public event EventHandler<DataEntityEventArgs> EntityReceived;
        public event EventHandler<RuleEntityEventArgs> RuleReceived;
        public event EventHandler<PacketReceivedEventArgs> PacketReceived;
        /// <summary>
        /// Each whole frame written to the serial line.
        /// </summary>
        public event EventHandler<PacketSentEventArgs> PacketSent;

        /// <summary>
        /// These are raised from ProcessAnswer and ProcessEepromFrame on the decoding thread, which
        /// is the opener's thread when Open captured a context.
        /// </summary>
        public event EventHandler<BoolEventArgs> ErrorHistoryBackupRun;
        public event EventHandler<SpecialPacketEventArg> EEPROMStartPacketFound;
        public event EventHandler<BytesReceiveEventArgs> ErrorHistoryPacketReceived;
        public event EventHandler<ParsedEEPROMPacketEventArgs> ErrorHistroyPacketParsed;
        public event EventHandler<BoolEventArgs> RefrigerantResultRun;
        public event EventHandler<PacketReceivedEventArgs> ErrorCodeHistoryPacketReceived;
        public event EventHandler<PacketReceivedEventArgs> KeyOperationHistoryPacketReceived;
        public event EventHandler<PacketReceivedEventArgs> KeyResetHistoryPacketReceived;

        public CommunicationService()
        {
        }

        /// <summary>
        /// Connected while the serial port is open, OnReplay or ReplayPaused while a recording is
        /// played, Disconnected otherwise; the indoor option writer sets IndoorOptionWriting while
        /// it runs on the open port and then sets it back.
        /// </summary>
        public CommunicationStatus Status
        {
            get { return _status; }
            set { _status = value; }
        }

        /// <summary>
        /// False during a replay, while a replay is paused and while the indoor option writer holds
        /// IndoorOptionWriting.
        /// </summary>
        public bool CanSendCommand
        {
            get { return _status == CommunicationStatus.Connected; }
        }

        /// <summary>
        /// Which answer frames sent to the tool are expected; set by the history requests.
        /// </summary>
        public ReceivePacketType ReceivePacketType
        {
            get { return _receivePacketType; }
            set { _receivePacketType = value; }
        }

        /// <summary>
        /// RS485 opens the serial port whose name gives portNum (StringConvert.ExtractValidPortNum)
        /// at the project's baud rate; FileReplay plays the recording loaded in ReplayService.
        /// Events are raised on the thread that calls Open when it has a synchronization context.
        /// </summary>
        public bool Open(Project project, CommunicationType commType, int portNum)
        {
            // Start runs before the replay branch too, so a replay decodes with the project's rule
            // and announces its categories afresh.
            Start(project);
            // Used by Deliver and by the disconnect post; it is null when Open is called from a
            // thread with no context, and decoding then runs on the reader thread.
            _context = SynchronizationContext.Current;

            if (commType == CommunicationType.FileReplay)
            {
                // The replay path opens no port and does not set Status here; it returns what Play
                // reports.
                return ServiceManager.ReplayService.Play();
            }

            string portName = null;
            // Picks the first name whose number, as ExtractValidPortNum reads it, equals portNum;
            // when nothing matches, Open returns false without opening anything.
            foreach (string name in SerialPort.GetPortNames())
            {
                if (StringConvert.ExtractValidPortNum(name) == portNum)
                {
                    portName = name;
                    break;
                }
            }
            if (portName == null)
            {
                return false;
            }

            // Even parity, 8 data bits and one stop bit are fixed; only the baud rate comes from
            // the project.
            _serialPort = new SerialPort(portName, project.Baud, Parity.Even, 8, StopBits.One);
            // With this timeout a read on a silent line ends in a TimeoutException after 500 ms,
            // which lets the reader loop recheck IsOpen.
            _serialPort.ReadTimeout = 500;
            try
            {
                _serialPort.Open();
            }
            catch (Exception ex)
            {
                SystemLogger.WriteLine(ex, false);
                // Leaves no half-opened port behind, so Close and Send see the line as not open;
                // Status stays as it was.
                _serialPort = null;
                return false;
            }
            // Set before the reader starts, so answer frames that arrive at once already pass the
            // Connected check in ProcessFrame.
            _status = CommunicationStatus.Connected;

            // The reader gets the port as its argument rather than reading _serialPort, which
            // Close sets to null after the join.
            _readThread = new Thread(ReadSerialPort);
            _readThread.IsBackground = true;
            _readThread.Start(_serialPort);
            return true;
        }

        /// <summary>
        /// Stops the serial line or the replay and the backup; raises Closed only if something was
        /// open.
        /// </summary>
        public void Close()
        {
            if (_status == CommunicationStatus.Disconnected)
            {
                return;
            }

            // A replay has no port, so stopping ReplayService is what ends its delivery.
            if (_status == CommunicationStatus.OnReplay || _status == CommunicationStatus.ReplayPaused)
            {
                ServiceManager.ReplayService.Stop();
            }
            // With the writer closed and null, no frame decoded after this point is written to the
            // file.
            StopBackupData();
            if (_serialPort != null)
            {
                // Closing the port makes the pending Read throw and IsOpen turn false, which ends
                // the reader loop; the join waits up to one second for that before the references
                // are dropped.
                _serialPort.Close();
                _readThread.Join(1000);
                _serialPort = null;
                _readThread = null;
            }
            _status = CommunicationStatus.Disconnected;
            // Reset so a later Open starts with no expected answers and no partial frame.
            _receivePacketType = ReceivePacketType.GeneralPacket;
            _buffer.Clear();

            if (Closed != null)
            {
                Closed(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Sends one whole frame (start mark to end mark) on the serial line.
        /// </summary>
        public void Send(byte[] frame)
        {
            // Writes only on an open serial port, so during a replay nothing is sent and
            // PacketSent is not raised.
            if (_serialPort != null && _serialPort.IsOpen)
            {
                try
                {
                    _serialPort.Write(frame, 0, frame.Length);
                }
                catch (Exception ex)
                {
                    // A line with nothing at its other end refuses the write; the frame is lost as
                    // on a silent line, so the request ends in its own timeout.
                    SystemLogger.WriteLine(ex, false);
                    return;
                }
                // Raised only after a write that did not throw.
                if (PacketSent != null)
                {
                    PacketSent(this, new PacketSentEventArgs(frame));
                }
            }
        }

        public void SendEepromErrorHistoryRequestPacket(bool isReportWizard)
        {
            // D0 carries 1 for the report wizard and 0 otherwise; ReceivePacketType is left as it
            // is, because ProcessAnswer reports answers with this command whatever the receive
            // type.
            Send(BuildFrame(ToolAddress, OutdoorAddress, CommandEepromHistory, (byte)(isReportWizard ? 1 : 0)));
        }

        public void SendRefrigerantResultRequestPacket()
        {
            // As with the EEPROM request, the answer raises RefrigerantResultRun whatever
            // ReceivePacketType holds.
            Send(BuildFrame(ToolAddress, OutdoorAddress, CommandRefrigerantResult));
        }

        public void SendErrorCodeHistory()
        {
            // Clearing before the request keeps entries of an earlier answer out of this one, and
            // the receive type makes ProcessAnswer collect only answers with this command.
            _historyData.Clear();
            _receivePacketType = ReceivePacketType.ErrorcodeHistoryPacket;
            Send(BuildFrame(ToolAddress, OutdoorAddress, CommandErrorCodeHistory));
        }

        public void SendKeyOperationHistory()
        {
            // Works like the error-code request, but ProcessAnswer collects one-byte entries.
            _historyData.Clear();
            _receivePacketType = ReceivePacketType.KeyOperationHistoryPacket;
            Send(BuildFrame(ToolAddress, OutdoorAddress, CommandKeyOperationHistory));
        }

        public void SendKeyResetHistory()
        {
            // No collection buffer is cleared, because a key reset answer is passed on as a single
            // frame.
            _receivePacketType = ReceivePacketType.KeyResetHistoryPacket;
            Send(BuildFrame(ToolAddress, OutdoorAddress, CommandKeyResetHistory));
        }

        /// <summary>
        /// Starts recording every frame received to a new .dvr file in the record folder and
        /// returns its path; null when the serial line is not open.
        /// </summary>
        public string StartBackupData()
        {
            // Recording needs an open serial line; a replay cannot be backed up.
            if (_status != CommunicationStatus.Connected)
            {
                return null;
            }
            // Closes any earlier recording, so at most one file is written at a time.
            StopBackupData();

            string path = Path.Combine(ServiceManager.ConfigService.GetRecordFolderPath(),
                IOPath.GenerateFileName(_project.Key, "dvr", "Record", true));
            // The file is UTF-8 without a byte order mark; AutoFlush puts each frame line on disk
            // as it is written, so a file cut short keeps every line written before the cut.
            _backupWriter = new StreamWriter(path, false, new UTF8Encoding(false));
            _backupWriter.AutoFlush = true;
            // The header line holds the format tag and the project key, separated by a tab; frame
            // lines follow it.
            _backupWriter.WriteLine("DVR1\t" + _project.Key);
            // Offsets in the file are measured from this moment.
            _backupStartTime = DateTime.Now;
            return path;
        }

        public void StopBackupData()
        {
            // Does nothing when no recording runs; Close and StartBackupData rely on that.
            if (_backupWriter != null)
            {
                _backupWriter.Close();
                _backupWriter = null;
            }
        }

        /// <summary>
        /// Loads the project's protocol rule and forgets the categories announced so far, so each
        /// gets its RuleReceived again before its first data.
        /// </summary>
        internal void Start(Project project)
        {
            _project = project;
            // The category rule and the EEPROM keys are read from the same file, which is loaded
            // twice; a missing or malformed file throws out of Start and so out of Open.
            _categories = LoadProtocolRule(project.ProtocolRulePath);
            _eepromRecordKeys = LoadEepromRecordKeys(project.ProtocolRulePath, project.Key);
            _announcedCategories.Clear();
            _receivePacketType = ReceivePacketType.GeneralPacket;
            // Drops any partial frame left from an earlier session.
            _buffer.Clear();
        }

        /// <summary>
        /// Bytes from the line (or a replay) in the order received. Frames are cut out of them; a
        /// frame whose end mark or check byte is wrong is dropped and the search for a start mark
        /// resumes after its first byte.
        /// </summary>
        internal void ReceiveBytes(byte[] data, DateTime timeStamp)
        {
            foreach (byte value in data)
            {
                ReceiveByte(value, timeStamp);
            }
        }

        private void ReceiveByte(byte value, DateTime timeStamp)
        {
            // Bytes before a start mark are skipped; this is how the stream resynchronises after
            // noise or a dropped frame.
            if (_buffer.UsedLength == 0 && value != PacketDefinition.STARTMARK)
            {
                return;
            }
            _buffer.Write(value);
            if (_buffer.UsedLength < PacketDefinition.PACKETLENGTH)
            {
                return;
            }

            // The buffer is emptied before the frame is checked, so the next byte, re-fed or new,
            // starts a new frame.
            byte[] frame = _buffer.Read(PacketDefinition.PACKETLENGTH);
            _buffer.Clear();
            // A frame counts only if its last byte is the end mark and the byte before it equals
            // CheckByte of bytes 1 to 11.
            if (frame[PacketDefinition.PACKETLENGTH - 1] == PacketDefinition.ENDMARK
                && frame[PacketDefinition.PACKETLENGTH - 2] == CheckByte(frame))
            {
                ProcessFrame(frame, timeStamp);
            }
            else
            {
                // At most 13 bytes go back in, so this cannot complete another frame.
                for (int i = 1; i < frame.Length; i++)
                {
                    // Each re-fed byte goes through the start-mark skip again, so a start mark
                    // inside the rejected frame restarts assembly from there; byte 0 is not
                    // re-fed, so the same false start is not tried twice.
                    ReceiveByte(frame[i], timeStamp);
                }
            }
        }

        private void ProcessFrame(byte[] frame, DateTime timeStamp)
        {
            if (_backupWriter != null)
            {
                StringBuilder line = new StringBuilder();
                // Each line holds the whole milliseconds since StartBackupData, a tab, then every
                // frame byte including the start mark as two hex digits separated by spaces; a
                // frame 1.5 s after the start gives a line beginning "1500".
                line.Append((long)(timeStamp - _backupStartTime).TotalMilliseconds);
                line.Append('\t');
                for (int i = 0; i < frame.Length; i++)
                {
                    if (i > 0) line.Append(' ');
                    line.Append(frame[i].ToString("X2"));
                }
                _backupWriter.WriteLine(line.ToString());
            }

            // Byte 2 is the receiver: frames sent to the tool are answers, and all others are unit
            // traffic decoded by the rule.
            if (frame[2] == ToolAddress)
            {
                // Answers belong to requests made on this line; a replay does not repeat them.
                if (_status == CommunicationStatus.Connected)
                {
                    ProcessAnswer(frame, timeStamp);
                }
            }
            else
            {
                DecodeDataFrame(frame, timeStamp);
            }

            // Raised for every valid frame, after any decoding, with the start mark removed;
            // during a replay, answers reach only this event.
            if (PacketReceived != null)
            {
                PacketReceived(this, new PacketReceivedEventArgs(StripStartMark(frame), timeStamp));
            }
        }

        private void DecodeDataFrame(byte[] frame, DateTime timeStamp)
        {
            // The sender address in byte 1 chooses the category; categories are tried in rule-file
            // order and the first range containing the sender wins, so with ranges 16–31 and 20–40
            // a sender of 25 falls in the first.
            CategoryRule category = null;
            foreach (CategoryRule rule in _categories)
            {
                if (frame[1] >= rule.Min && frame[1] <= rule.Max)
                {
                    category = rule;
                    break;
                }
            }
            // A sender outside every range reaches only the backup and PacketReceived.
            if (category == null)
            {
                return;
            }

            // RuleReceived is raised once per category name before its first entities, even for a
            // frame whose command the category does not define.
            if (!_announcedCategories.Contains(category.Name))
            {
                _announcedCategories.Add(category.Name);
                if (RuleReceived != null)
                {
                    RuleReceived(this, new RuleEntityEventArgs(category.Rule));
                }
            }

            List<FieldRule> fields;
            // Byte 3 selects the command's field list; an unknown command yields no entities.
            if (!category.Commands.TryGetValue(frame[3], out fields))
            {
                return;
            }
            // One entity is raised per field, in the rule's field order.
            foreach (FieldRule field in fields)
            {
                DataEntity entity = Decode(field, frame);
                entity.SenderAddress = frame[1];
                entity.DestAddress = frame[2];
                entity.DeviceType = category.Name;
                entity.TimeStamp = timeStamp;
                if (EntityReceived != null)
                {
                    EntityReceived(this, new DataEntityEventArgs(entity));
                }
            }
        }

        private DataEntity Decode(FieldRule field, byte[] frame)
        {
            DataEntity entity = new DataEntity();
            entity.ID = field.ID;
            entity.Name = field.Name;
            entity.Type = field.Type;
            entity.Unit = field.Unit;

            // Field.Byte counts from D0, so Byte 2 reads frame index 6.
            int start = DataStart + field.Byte;
            long raw = 0;
            // Bytes are joined big-endian: 0x01 then 0xF4 give raw 500.
            for (int i = 0; i < field.Length; i++)
            {
                raw = (raw << 8) | frame[start + i];
            }

            // Ascii and Version use whole bytes; Bit, Bits, Signed, Scale and Offset do not apply
            // to them.
            if (field.Format == "Ascii")
            {
                // Trailing NUL and space bytes are trimmed, so "AB" followed by two zero bytes
                // gives "AB".
                entity.Data = Encoding.ASCII.GetString(frame, start, field.Length).TrimEnd('\0', ' ');
                entity.NumericValue = raw;
            }
            else if (field.Format == "Version")
            {
                string[] parts = new string[field.Length];
                for (int i = 0; i < field.Length; i++)
                {
                    // Each byte is written as two decimal digits, joined by dashes: bytes 1, 2 and
                    // 10 give "01-02-10".
                    parts[i] = frame[start + i].ToString("00");
                }
                entity.Data = string.Join("-", parts);
                entity.NumericValue = raw;
            }
            else
            {
                // Moves the field's lowest bit to bit 0 and keeps Bits bits: raw 0xB4 with Bit 4
                // and Bits 3 gives (0xB4 >> 4) & 7 = 0xB & 7 = 3.
                raw = (raw >> field.Bit) & ((1L << field.Bits) - 1);
                // Two's complement: with Bits 8, raw 246 has bit 7 set and becomes 246 − 256 =
                // −10.
                if (field.Signed && (raw & (1L << (field.Bits - 1))) != 0)
                {
                    raw -= 1L << field.Bits;
                }

                switch (field.Type)
                {
                    case DataEntityType.NUMERIC:
                        // Raw 500 with Scale 0.1 and Offset 0 gives 50.0.
                        decimal value = raw * field.Scale + field.Offset;
                        // A whole Scale and a whole Offset store an int, otherwise a double: the
                        // example above is kept as the double 50.0, while Scale 1 and Offset −40
                        // turn raw 65 into the int 25.
                        if (decimal.Truncate(field.Scale) == field.Scale && decimal.Truncate(field.Offset) == field.Offset)
                        {
                            entity.Data = (int)value;
                        }
                        else
                        {
                            entity.Data = (double)value;
                        }
                        entity.NumericValue = (double)value;
                        break;
                    case DataEntityType.BOOL:
                        // Any non-zero bit pattern counts as 1.
                        entity.Data = raw != 0 ? 1 : 0;
                        entity.NumericValue = raw != 0 ? 1 : 0;
                        break;
                    case DataEntityType.LIST:
                        string text;
                        // A value with no matching Item falls back to its number as text.
                        entity.Data = field.Items.TryGetValue(raw, out text) ? text : raw.ToString();
                        entity.NumericValue = raw;
                        break;
                    case DataEntityType.MASK:
                        StringBuilder flags = new StringBuilder();
                        // Each Item key is a bit position; every set bit appends its text and a
                        // slash, so with items A at bit 0 and C at bit 2 and both bits set the
                        // result holds "A/" and "C/", and with no set bit it is empty.
                        foreach (KeyValuePair<long, string> item in field.Items)
                        {
                            if (((raw >> (int)item.Key) & 1) != 0)
                            {
                                flags.Append(item.Value).Append('/');
                            }
                        }
                        entity.Data = flags.ToString();
                        entity.NumericValue = raw;
                        break;
                }
            }
            entity.PresentData = entity.Data;
            return entity;
        }

        /// <summary>
        /// Frames sent to the tool. The start and end of the EEPROM and refrigerant downloads are
        /// always reported; the other answers only while ReceivePacketType expects them.
        /// </summary>
        private void ProcessAnswer(byte[] frame, DateTime timeStamp)
        {
            byte command = frame[3];
            if (command == CommandEepromHistory)
            {
                if (ErrorHistoryBackupRun != null)
                {
                    // D0 equal to 1 reports true, and any other value reports false.
                    ErrorHistoryBackupRun(this, new BoolEventArgs(frame[DataStart] == 1));
                }
                return;
            }
            if (command == CommandRefrigerantResult)
            {
                if (RefrigerantResultRun != null)
                {
                    RefrigerantResultRun(this, new BoolEventArgs(frame[DataStart] == 1));
                }
                return;
            }

            switch (_receivePacketType)
            {
                case ReceivePacketType.ErrorHistoryPacket:
                case ReceivePacketType.EEPROM0x11:
                case ReceivePacketType.EEPROM0x31:
                case ReceivePacketType.EEPROM0xF6:
                case ReceivePacketType.RefrigerantResult:
                    // All EEPROM-related receive types share one handler, which filters by command
                    // itself.
                    ProcessEepromFrame(frame, timeStamp);
                    break;
                case ReceivePacketType.ErrorcodeHistoryPacket:
                    // Error-code entries are three bytes; the event fires only on the frame marked
                    // last and carries every entry collected since the request.
                    if (command == CommandErrorCodeHistory && CollectHistoryData(frame, 3))
                    {
                        if (ErrorCodeHistoryPacketReceived != null)
                        {
                            ErrorCodeHistoryPacketReceived(this, new PacketReceivedEventArgs(_historyData.ToArray(), timeStamp));
                        }
                    }
                    break;
                case ReceivePacketType.KeyOperationHistoryPacket:
                    if (command == CommandKeyOperationHistory && CollectHistoryData(frame, 1))
                    {
                        if (KeyOperationHistoryPacketReceived != null)
                        {
                            KeyOperationHistoryPacketReceived(this, new PacketReceivedEventArgs(_historyData.ToArray(), timeStamp));
                        }
                    }
                    break;
                case ReceivePacketType.KeyResetHistoryPacket:
                    // A key reset answer is one frame, passed on without its start mark.
                    if (command == CommandKeyResetHistory)
                    {
                        if (KeyResetHistoryPacketReceived != null)
                        {
                            KeyResetHistoryPacketReceived(this, new PacketReceivedEventArgs(StripStartMark(frame), timeStamp));
                        }
                    }
                    break;
            }
        }

        private void ProcessEepromFrame(byte[] frame, DateTime timeStamp)
        {
            byte command = frame[3];
            // Only the three start commands and record frames pass; any other answer is dropped
            // while a download is expected.
            if (command != CommandEepromStart0x11 && command != CommandEepromStart0x31
                && command != CommandEepromStart0xF6 && command != CommandEepromRecord)
            {
                return;
            }

            // Every passing frame is also reported raw, start mark included, before it is
            // interpreted.
            if (ErrorHistoryPacketReceived != null)
            {
                ErrorHistoryPacketReceived(this, new BytesReceiveEventArgs(frame, timeStamp));
            }

            if (command == CommandEepromRecord)
            {
                // A record runs over several frames, numbered from 0 in D0; one lost frame drops
                // the record.
                if (frame[DataStart] == 0)
                {
                    // D0 = 0 starts a new record even if the previous one is unfinished.
                    _eepromRecord.Clear();
                }
                // A frame is accepted only when its index matches the bytes already held: frame 2
                // needs 14 bytes collected. After a lost frame, later frames are skipped until a
                // frame 0 arrives.
                if (frame[DataStart] * 7 != _eepromRecord.Count)
                {
                    return;
                }
                // D1 to D7 of each frame are appended, seven bytes per frame.
                for (int i = DataStart + 1; i < DataStart + 8; i++)
                {
                    _eepromRecord.Add(frame[i]);
                }

                // A refrigerant result record has the layout of the history records.
                if (_eepromRecord.Count >= EepromRecordHeaderLength + 2 * _eepromRecordKeys.Count)
                {
                    // The record is complete once it covers the header and two bytes per key: with
                    // 10 keys it needs 32 bytes, reached by the fifth frame at 35 bytes, and bytes
                    // past the last key are ignored.
                    Dictionary<string, string> record = ParseEepromRecord(_eepromRecord.ToArray(), _eepromRecordKeys);
                    // Cleared so the next frame 0 starts fresh; a frame numbered past the end is
                    // then rejected by the index check.
                    _eepromRecord.Clear();
                    if (ErrorHistroyPacketParsed != null)
                    {
                        ErrorHistroyPacketParsed(this, new ParsedEEPROMPacketEventArgs(record));
                    }
                }
            }
            else if (EEPROMStartPacketFound != null)
            {
                // After the filter above, 0xF6 is the only case left, so it is the default.
                SpecialPacket packetType = SpecialPacket.EEPROMStart0xF6;
                if (command == CommandEepromStart0x11)
                {
                    packetType = SpecialPacket.EEPROMStart0x11;
                }
                else if (command == CommandEepromStart0x31)
                {
                    packetType = SpecialPacket.EEPROMStart0x31;
                }
                EEPROMStartPacketFound(this, new SpecialPacketEventArg(packetType));
            }
        }

        /// <summary>
        /// The record's values by the keys the history tables and ErrorHistoryBackup use: the
        /// common part, then one signed 16-bit value (low byte first) per key.
        /// </summary>
        private static Dictionary<string, string> ParseEepromRecord(byte[] data, List<string> keys)
        {
            Dictionary<string, string> record = new Dictionary<string, string>();
            // The year is 2000 plus byte 0; bytes 1 to 5 follow as month, day, hour, minute and
            // second.
            record.Add("시간", string.Format("{0:0000}-{1:00}-{2:00} {3:00}:{4:00}:{5:00}",
                2000 + data[0], data[1], data[2], data[3], data[4], data[5]));
            // Two-byte common values are low byte first: 0x2C then 0x01 give 300.
            record.Add("Error Code", (data[6] + 256 * data[7]).ToString());
            // The unit byte is kept as two hex digits.
            record.Add("Error Unit", data[8].ToString("X2"));
            record.Add("냉난방", data[9].ToString());
            record.Add("실내기 용량합", (data[10] + 256 * data[11]).ToString());
            // A key repeated in the rule, or equal to a common key, makes Add throw.
            for (int i = 0; i < keys.Count; i++)
            {
                // The value of key i sits at 12 + 2i.
                int at = EepromRecordHeaderLength + 2 * i;
                // Signed 16-bit: 0x38 then 0xFF give 0xFF38 = −200.
                record.Add(keys[i], ((short)(data[at] | data[at + 1] << 8)).ToString());
            }
            return record;
        }

        /// <summary>
        /// Appends the entries of one history answer (D0 = entry count, bit 7 on the last frame,
        /// then the entries) and tells whether it was the last frame.
        /// </summary>
        private bool CollectHistoryData(byte[] frame, int entrySize)
        {
            // The low seven bits of D0 count entries and bit 7 marks the last frame: D0 = 0x82
            // with three-byte entries appends six bytes from D1 and returns true.
            int count = frame[DataStart] & 0x7F;
            for (int i = 0; i < count * entrySize; i++)
            {
                _historyData.Add(frame[DataStart + 1 + i]);
            }
            return (frame[DataStart] & 0x80) != 0;
        }

        private void ReadSerialPort(object port)
        {
            SerialPort serialPort = (SerialPort)port;
            byte[] buffer = new byte[256];
            // IsOpen turns false once Close closes the port, which ends the loop.
            while (serialPort.IsOpen)
            {
                int count;
                try
                {
                    count = serialPort.Read(buffer, 0, buffer.Length);
                }
                catch (TimeoutException)
                {
                    // A timeout only means that no bytes came within 500 ms.
                    continue;
                }
                catch (Exception)
                {
                    // Close() closed the port under the read.
                    break;
                }
                if (count == 0)
                {
                    // The line is gone (its adapter pulled): the link ends as on a disconnect.
                    if (_context != null) _context.Post(delegate { if (_serialPort == serialPort) ServiceManager.EndProject(); }, null);
                    break;
                }

                // Copies exactly the bytes read, because the 256-byte buffer is reused on the next
                // read.
                byte[] data = new byte[count];
                Array.Copy(buffer, data, count);
                // Stamped on arrival, before any wait for the opener's thread, so backup offsets
                // and entity times reflect when the bytes came off the line.
                Deliver(data, DateTime.Now);
            }
        }

        /// <summary>
        /// Hands received bytes to the decoding on the opener's thread (directly when it has no
        /// synchronization context). Mono's Windows Forms context may run posts out of order, so
        /// the bytes are queued and each post decodes all queued so far, oldest first.
        /// </summary>
        internal void Deliver(byte[] data, DateTime timeStamp)
        {
            if (_context == null)
            {
                // Without a context, the calling thread decodes directly and events are raised on
                // it.
                ReceiveBytes(data, timeStamp);
            }
            else
            {
                // The reader thread enqueues and the opener's thread dequeues, so both sides lock;
                // the lock here covers only the enqueue.
                lock (_received)
                {
                    _received.Enqueue(new KeyValuePair<byte[], DateTime>(data, timeStamp));
                }
                // One post is made per block; a post that finds the queue already drained by an
                // earlier one returns at once.
                _context.Post(delegate { ReceiveQueued(); }, null);
            }
        }

        private void ReceiveQueued()
        {
            while (true)
            {
                KeyValuePair<byte[], DateTime> received;
                lock (_received)
                {
                    if (_received.Count == 0)
                    {
                        return;
                    }
                    received = _received.Dequeue();
                }
                // Decoding runs outside the lock, so the reader thread can keep enqueuing
                // meanwhile.
                ReceiveBytes(received.Key, received.Value);
            }
        }

        /// <summary>
        /// The frame of the line: start mark, sender, receiver, command, the data bytes (eight at
        /// most, the rest 0), the check byte and the end mark.
        /// </summary>
        public static byte[] BuildFrame(byte sender, byte receiver, byte command, params byte[] data)
        {
            // A new array is zeroed, so unused data bytes stay 0.
            byte[] frame = new byte[PacketDefinition.PACKETLENGTH];
            frame[0] = PacketDefinition.STARTMARK;
            frame[1] = sender;
            frame[2] = receiver;
            frame[3] = command;
            Array.Copy(data, 0, frame, DataStart, data.Length);
            // The check byte is computed after the data are in place; it does not cover the start
            // mark or the end mark.
            frame[PacketDefinition.PACKETLENGTH - 2] = CheckByte(frame);
            frame[PacketDefinition.PACKETLENGTH - 1] = PacketDefinition.ENDMARK;
            return frame;
        }

        /// <summary>
        /// XOR of bytes 1 to 11.
        /// </summary>
        private static byte CheckByte(byte[] frame)
        {
            // Starting from byte 1 and XORing bytes 2 to 11 covers the sender, receiver, command
            // and the eight data bytes.
            byte check = frame[1];
            for (int i = 2; i <= 11; i++)
            {
                check ^= frame[i];
            }
            return check;
        }

        /// <summary>
        /// The received layout: sender at 0, receiver at 1, command at 2, data from 3.
        /// </summary>
        private static byte[] StripStartMark(byte[] frame)
        {
            byte[] packet = new byte[frame.Length - 1];
            Array.Copy(frame, 1, packet, 0, packet.Length);
            return packet;
        }

        #region Protocol rule

        /// <summary>
        /// One DeviceCategory of the rule: the sender address range Min to Max, the RuleEntity
        /// announced by RuleReceived, and the fields for each command code.
        /// </summary>
        private class CategoryRule
        {
            public string Name;
            public int Min;
            public int Max;
            public RuleEntity Rule;
            public Dictionary<byte, List<FieldRule>> Commands = new Dictionary<byte, List<FieldRule>>();
        }

        /// <summary>
        /// One Field of a command: where its bytes and bits sit counting from D0, how to turn them
        /// into a value, and the Item texts used by LIST and MASK.
        /// </summary>
        private class FieldRule
        {
            public string ID;
            public string Name;
            public int Byte;
            public int Length;
            public int Bit;
            public int Bits;
            public bool Signed;
            public DataEntityType Type;
            public string Format;
            public decimal Scale;
            public decimal Offset;
            public MeasureType Unit;
            public Dictionary<long, string> Items = new Dictionary<long, string>();
        }

        private static List<CategoryRule> LoadProtocolRule(string path)
        {
            List<CategoryRule> categories = new List<CategoryRule>();
            XmlDocument document = new XmlDocument();
            document.Load(path);

            // Categories keep file order, which decides the winner when ranges overlap.
            foreach (XmlElement categoryElement in document.DocumentElement.SelectNodes("DeviceCategory"))
            {
                CategoryRule category = new CategoryRule();
                category.Name = categoryElement.GetAttribute("Name");
                category.Min = int.Parse(categoryElement.GetAttribute("Min"), CultureInfo.InvariantCulture);
                category.Max = int.Parse(categoryElement.GetAttribute("Max"), CultureInfo.InvariantCulture);

                // The announced RuleEntity carries the category name as its DeviceCategory
                // attribute and its range as the Min and Max child rules.
                category.Rule = new RuleEntity(category.Name);
                category.Rule.Attributes["DeviceCategory"] = category.Name;
                RuleEntity min = new RuleEntity("Min");
                min.Value = category.Min;
                category.Rule.ChildRules.Add("Min", min);
                RuleEntity max = new RuleEntity("Max");
                max.Value = category.Max;
                category.Rule.ChildRules.Add("Max", max);

                foreach (XmlElement commandElement in categoryElement.SelectNodes("Command"))
                {
                    List<FieldRule> fields = new List<FieldRule>();
                    foreach (XmlElement fieldElement in commandElement.SelectNodes("Field"))
                    {
                        fields.Add(LoadField(fieldElement));
                    }
                    // Code is hexadecimal text; a Code repeated within a category makes Add throw.
                    category.Commands.Add(Convert.ToByte(commandElement.GetAttribute("Code"), 16), fields);
                }
                categories.Add(category);
            }
            return categories;
        }

        /// <summary>
        /// The keys of the values in an EEPROM history record of the model (none for a model the
        /// rule has no EepromRecord for).
        /// </summary>
        private static List<string> LoadEepromRecordKeys(string path, string model)
        {
            List<string> keys = new List<string>();
            XmlDocument document = new XmlDocument();
            document.Load(path);

            foreach (XmlElement recordElement in document.DocumentElement.SelectNodes("EepromRecord"))
            {
                // Only records whose Model equals the project key count; several matching records
                // append their keys in file order.
                if (recordElement.GetAttribute("Model") != model)
                {
                    continue;
                }
                foreach (XmlElement valuesElement in recordElement.SelectNodes("Values"))
                {
                    int first = int.Parse(valuesElement.GetAttribute("First"), CultureInfo.InvariantCulture);
                    int last = int.Parse(valuesElement.GetAttribute("Last"), CultureInfo.InvariantCulture);
                    string[] names = valuesElement.InnerText.Split(',');
                    // Each n from First to Last repeats the whole name list with "{0}" in Prefix
                    // replaced by n: First 1, Last 2, Prefix "U{0}_" and text "A, B" give U1_A,
                    // U1_B, U2_A, U2_B.
                    for (int n = first; n <= last; n++)
                    {
                        string prefix = valuesElement.GetAttribute("Prefix").Replace("{0}", n.ToString(CultureInfo.InvariantCulture));
                        foreach (string name in names)
                        {
                            keys.Add(prefix + name.Trim());
                        }
                    }
                }
            }
            return keys;
        }

        private static FieldRule LoadField(XmlElement element)
        {
            FieldRule field = new FieldRule();
            field.ID = element.GetAttribute("ID");
            // Name defaults to ID, Length to 1, Bit to 0, Bits to all bits of the bytes read,
            // Scale to 1 and Offset to 0.
            field.Name = element.HasAttribute("Name") ? element.GetAttribute("Name") : field.ID;
            field.Byte = int.Parse(element.GetAttribute("Byte"), CultureInfo.InvariantCulture);
            field.Length = element.HasAttribute("Length") ? int.Parse(element.GetAttribute("Length"), CultureInfo.InvariantCulture) : 1;
            field.Bit = element.HasAttribute("Bit") ? int.Parse(element.GetAttribute("Bit"), CultureInfo.InvariantCulture) : 0;
            field.Bits = element.HasAttribute("Bits") ? int.Parse(element.GetAttribute("Bits"), CultureInfo.InvariantCulture) : 8 * field.Length;
            // Only the exact text "true" makes a field signed.
            field.Signed = element.GetAttribute("Signed") == "true";
            // Type is required and must name a DataEntityType member in its exact case, or
            // Enum.Parse throws and the whole rule fails to load.
            field.Type = (DataEntityType)Enum.Parse(typeof(DataEntityType), element.GetAttribute("Type"));
            field.Format = element.GetAttribute("Format");
            field.Scale = element.HasAttribute("Scale") ? decimal.Parse(element.GetAttribute("Scale"), CultureInfo.InvariantCulture) : 1;
            field.Offset = element.HasAttribute("Offset") ? decimal.Parse(element.GetAttribute("Offset"), CultureInfo.InvariantCulture) : 0;
            // Without a Unit attribute, the field gets MeasureType.None.
            field.Unit = element.HasAttribute("Unit") ? (MeasureType)Enum.Parse(typeof(MeasureType), element.GetAttribute("Unit")) : MeasureType.None;
            foreach (XmlElement itemElement in element.SelectNodes("Item"))
            {
                // Item values are decimal text; two Items with the same value make Add throw.
                field.Items.Add(long.Parse(itemElement.GetAttribute("Value"), CultureInfo.InvariantCulture), itemElement.InnerText);
            }
            return field;
        }

        #endregion
    }
}
