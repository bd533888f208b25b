// Stand-in for the outdoor and indoor air-conditioning units of the sample project (DVM S) on the
// RS-485 line: one outdoor unit and several indoor units on a pseudo-terminal. Each unit sends
// its data frames every period, with values that drift; the outdoor unit answers the tool's
// requests (0x60, 0x64 to 0x67 of the protocol rule) from its stored history, each unit an
// EEPROM write (0x68) to the DB values it has, the indoor units the option code frames
// (IndoorOption.cs). The frames are encoded by the protocol rule the program decodes with.
// Each time the tool opens the line the outdoor unit runs its refrigerant detection: steps 0 to 8,
// a few seconds each, then the result Completed; --micom sets its main software version (older
// than 13-02-06 and the program's Refrigerant Detect refuses it).
//
// Mono's SerialPort can't open a pseudo-terminal on this Linux as it is: the modem-line ioctl
// it makes on opening fails (ENOTTY), and glibc refuses the even parity a pseudo-terminal can't
// keep (EINVAL). So the stand-in writes mono-pty.config beside itself: Mono's own configuration
// with set_attributes and set_signal of MonoPosixHelper mapped to isatty. The program is started
// with MONO_CONFIG set to it; the line is already raw, as the stand-in set it.
//
//   mono Units.exe [--link /dev/ttyUSB9] [--rule path] [--outdoor C8] [--indoor 00,01,02]
//                  [--hydro 02] [--period 1000] [--micom 13-02-06]
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;

namespace TalbeNia.Units
{
    internal sealed class Unit
    {
        public byte Address;
        public CategoryRule Category;
        public Dictionary<string, object> Values = new Dictionary<string, object>();
        /// <summary>EEPROM DB code to value.</summary>
        public Dictionary<int, int> Db = new Dictionary<int, int>();
    }

    internal static class Program
    {
        private const byte ToolAddress = 0xD0;
        private const byte Broadcast = 0xFF;

        private static List<Unit> _units = new List<Unit>();
        private static Unit _outdoor;
        private static Random _random = new Random();

        // The outdoor unit's stored history: unit address, error code, key operation code,
        // cool/heat (1 cool, 2 heat); when each error came; the readings stored with the errors
        // and with the refrigerant detection in the EEPROM records of the model (pressures in
        // 0.1 kgf/cm2; the other values of a record are 0).
        private static int[][] _errorHistory =
        {
            new int[] { 0xC8, 554, 0x0D, 1 },
            new int[] { 0x00, 201, 0x10, 1 },
            new int[] { 0x01, 121, 0x15, 2 },
            new int[] { 0xC8, 416, 0x01, 2 },
        };
        private static DateTime[] _errorTimes =
        {
            new DateTime(2024, 7, 2, 14, 5, 31),
            new DateTime(2024, 7, 9, 10, 42, 7),
            new DateTime(2024, 12, 3, 8, 15, 0),
            new DateTime(2025, 1, 20, 19, 30, 45),
        };
        private const string Model = "DVM S";
        private static List<string> _recordKeys;
        private static Dictionary<string, int> _recordReadings = new Dictionary<string, int>
        {
            { "Unit1-운전모드", 1 }, { "Unit1-운전용량", 10 }, { "Unit1-마력", 10 }, { "Unit1-Comp수", 2 },
            { "Unit1-실외팬", 8 }, { "Unit1-현재주파수1", 62 }, { "Unit1-현재주파수2", 58 }, { "Unit1-고압", 271 },
            { "Unit1-저압", 90 }, { "Unit1-토출1 온도", 78 }, { "Unit1-토출2 온도", 76 }, { "Unit1-IPM1 온도", 55 },
            { "Unit1-IPM2 온도", 53 }, { "Unit1-실외 온도", 31 }, { "Unit1-CondOut", 40 }, { "Unit1-액관온도", 38 },
            { "Unit1-Suction 온도", 12 }, { "Unit1-Main EEV", 1200 },
            { "EPIn0RoomTemp", 25 }, { "EPIn0EvaInTemp", 9 }, { "EPIn0EvaOutTemp", 12 }, { "EPIn0EEV", 350 },
            { "EPIn1RoomTemp", 27 }, { "EPIn1EvaInTemp", 10 }, { "EPIn1EvaOutTemp", 13 }, { "EPIn1EEV", 420 },
            { "EPIn2RoomTemp", 24 }, { "EPIn2EvaInTemp", 8 }, { "EPIn2EvaOutTemp", 11 }, { "EPIn2EEV", 280 },
        };
        private static int _keyResetCount = 300;
        private const int RefrigerantStepSeconds = 4;
        private static DateTime _refrigerantStart;

        // Values that drift each period: ID, lowest, highest, largest step.
        private static object[][] _drifts =
        {
            new object[] { "AutoCheck_Dsh", 15.0, 35.0, 1.0 },
            new object[] { "AutoCheck_CurrentComp1", 8.0, 16.0, 0.3 },
            new object[] { "AutoCheck_CurrentComp2", 8.0, 16.0, 0.3 },
            new object[] { "AutoCheck_HighPressure", 25.0, 32.0, 0.2 },
            new object[] { "AutoCheck_LowPressure", 7.0, 10.0, 0.1 },
            new object[] { "AutoCheck_MonoUnitPressure", 7.0, 10.0, 0.1 },
        };

        private static int Main(string[] args)
        {
            string link = "/dev/ttyUSB9";
            string rulePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projects/RuleScript/ProtocolRule.xml");
            if (!File.Exists(rulePath))
            {
                rulePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../TalbeNia.Shared/Data/Projects/RuleScript/ProtocolRule.xml");
            }
            byte outdoor = 0xC8;
            byte[] indoor = { 0x00, 0x01, 0x02 };
            byte[] hydro = { 0x02 };
            int period = 1000;
            string micom = "13-02-06";
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--link": link = args[i + 1]; break;
                    case "--rule": rulePath = args[i + 1]; break;
                    case "--outdoor": outdoor = Hex(args[i + 1])[0]; break;
                    case "--indoor": indoor = Hex(args[i + 1]); break;
                    case "--hydro": hydro = Hex(args[i + 1]); break;
                    case "--period": period = int.Parse(args[i + 1], CultureInfo.InvariantCulture); break;
                    case "--micom": micom = args[i + 1]; break;
                    default: Console.Error.WriteLine("unknown option " + args[i]); return 2;
                }
            }

            List<CategoryRule> rule = ProtocolRule.Load(rulePath);
            _recordKeys = ProtocolRule.LoadEepromRecordKeys(rulePath, Model);
            _outdoor = AddOutdoor(rule, outdoor, micom);
            for (int i = 0; i < indoor.Length; i++)
            {
                AddIndoor(rule, indoor[i], i, Array.IndexOf(hydro, indoor[i]) >= 0);
            }

            bool running = true;
            Console.CancelKeyPress += delegate(object sender, ConsoleCancelEventArgs e) { e.Cancel = true; running = false; };
            using (PseudoTerminal line = new PseudoTerminal())
            {
                bool linked = line.Link(link);
                Console.WriteLine("Units on {0}{1}; rule {2}", line.SlaveName,
                    linked ? ", linked as " + link : " (no link " + link + ")", Path.GetFullPath(rulePath));
                Console.WriteLine("Start the program with MONO_CONFIG=" + WriteMonoConfig());
                Console.WriteLine("Units: " + string.Join(", ", _units.Select(u => u.Category.Name + " " + u.Address.ToString("X2"))));

                List<byte> received = new List<byte>();
                byte[] buffer = new byte[256];
                bool wasConnected = false;
                DateTime next = DateTime.Now;
                while (running)
                {
                    bool connected;
                    bool readable = line.Poll(50, out connected);
                    if (connected != wasConnected)
                    {
                        Console.WriteLine(connected ? "Port opened" : "Port closed");
                        wasConnected = connected;
                        received.Clear();
                        _refrigerantStart = DateTime.Now;
                    }
                    if (!connected)
                    {
                        Thread.Sleep(200);
                        continue;
                    }
                    if (readable)
                    {
                        int count = line.Read(buffer);
                        for (int i = 0; i < count; i++)
                        {
                            received.Add(buffer[i]);
                        }
                        byte[] frame;
                        while ((frame = CutFrame(received)) != null)
                        {
                            foreach (byte[] answer in Answer(frame))
                            {
                                // A long answer (the EEPROM history) fills the line buffer: wait
                                // for the program to read, up to a second a frame.
                                for (int tries = 0; !line.Write(answer) && tries < 100; tries++)
                                {
                                    Thread.Sleep(10);
                                }
                            }
                        }
                    }
                    if (DateTime.Now >= next)
                    {
                        next = DateTime.Now.AddMilliseconds(period);
                        Drift();
                        DetectRefrigerant();
                        foreach (Unit unit in _units)
                        {
                            foreach (byte[] frame in DataFrames(unit))
                            {
                                line.Write(frame);
                            }
                        }
                    }
                }
            }
            return 0;
        }

        private static string WriteMonoConfig()
        {
            string system = File.Exists("/etc/mono/config") ? File.ReadAllText("/etc/mono/config") : "<configuration>\n</configuration>\n";
            int start = system.IndexOf("<configuration>") + "<configuration>".Length;
            string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mono-pty.config");
            File.WriteAllText(path, system.Insert(start, "\n\t<dllmap dll=\"MonoPosixHelper\" os=\"!windows\">"
                + "\n\t\t<dllentry dll=\"libc.so.6\" name=\"set_attributes\" target=\"isatty\"/>"
                + "\n\t\t<dllentry dll=\"libc.so.6\" name=\"set_signal\" target=\"isatty\"/>"
                + "\n\t</dllmap>"));
            return path;
        }

        private static Unit AddOutdoor(List<CategoryRule> rule, byte address, string micom)
        {
            Unit unit = AddUnit(rule, address);
            Set(unit, "807", 10, "802", "Cool", "RefrigerantResult", "Not executed", "RefrigerantProcess", 0,
                "Outdoor_MicomVersion", micom, "Outdoor_SubMicomVersion", "12-11-20",
                "Outdoor_SerialNumber", "0TE3PA" + address.ToString("X2"),
                "AutoCheck_RunComp1", "OK", "AutoCheck_OperMode", "Cool", "AutoCheck_CheckLevel", 1,
                "AutoCheck_Dsh", 25, "AutoCheck_CurrentComp1", 12.3, "AutoCheck_CurrentComp2", 11.8,
                "AutoCheck_CurrentComp3", 0, "AutoCheck_HighPressure", 28.5, "AutoCheck_LowPressure", 8.5,
                "AutoCheck_MonoUnitPressure", 8.7, "AutoCheck_DipSwitch_K5", 1, "AutoCheck_DipSwitch_K13", 1);
            string serial = "0TE3PAEB2000" + address.ToString("X2") + "N";
            for (int i = 0; i < serial.Length; i++)
            {
                Set(unit, "AutoCheck_Serial" + (i + 1), serial.Substring(i, 1));
            }
            return unit;
        }

        private static void AddIndoor(List<CategoryRule> rule, byte address, int index, bool hydro)
        {
            // Model, capacity (x100 W), rated cooling and heating capacity (x0.1 kW), and 215-16:
            // the place of the capacity in SSim's table of the smaller units (5500, 7200, 2800 W;
            // an FCU's capacity is its CAPACITY_SUBMODE).
            object[][] models =
            {
                new object[] { "4Way Cassette", 56, 5.6, 6.3, 10 },
                new object[] { "Duct", 71, 7.1, 8.0, 12 },
                new object[] { "1Way Cassette", 28, 2.8, 3.2, 3 },
                new object[] { "FCU", 36, 3.6, 4.0, 5 },
            };
            object[] model = models[index % models.Length];
            Unit unit = AddUnit(rule, address);
            Set(unit, "CK0001", 1, "2050", 0, "2051", 1, "2052", 0, "2053", 0, "2054", 0, "2055", 0,
                "CK0003", 22 + index, "CK0004", index % 2 == 0 ? "Auto" : "Mid",
                "Model", model[0], "CAPACITY_SUBMODE", model[1], "406", model[2],
                "215-11", model[2], "215-12", model[3], "215-13", 3, "215-14", 12, "215-15", 15,
                "215-16", model[4], "215-17", 9, "215-18", model[2],
                "Indoor_SerialNumber", "0AC4IN" + address.ToString("X2"));
            if (hydro)
            {
                Set(unit, "HotWaterOnOff", 1, "HotWaterMode", "Standard", "HotWaterSetTemp", 45);
            }
        }

        private static Unit AddUnit(List<CategoryRule> rule, byte address)
        {
            Unit unit = new Unit();
            unit.Address = address;
            unit.Category = rule.First(c => address >= c.Min && address <= c.Max);
            // DB codes 0x0000 to 0x003F, all 0.
            for (int code = 0; code < 0x40; code++)
            {
                unit.Db[code] = 0;
            }
            _units.Add(unit);
            return unit;
        }

        private static void Set(Unit unit, params object[] idsAndValues)
        {
            for (int i = 0; i < idsAndValues.Length; i += 2)
            {
                unit.Values[(string)idsAndValues[i]] = idsAndValues[i + 1];
            }
        }

        private static void Drift()
        {
            foreach (Unit unit in _units)
            {
                foreach (object[] drift in _drifts)
                {
                    object value;
                    if (unit.Values.TryGetValue((string)drift[0], out value))
                    {
                        double step = (double)drift[3] * (2 * _random.NextDouble() - 1);
                        double drifted = Math.Max((double)drift[1], Math.Min((double)drift[2], Convert.ToDouble(value) + step));
                        unit.Values[(string)drift[0]] = Math.Round(drifted, 1);
                    }
                }
            }
        }

        /// <summary>
        /// The outdoor unit's refrigerant detection since the line opened: steps 0 (not started)
        /// to 8, each RefrigerantStepSeconds long, then Completed with the step left at 8.
        /// </summary>
        private static void DetectRefrigerant()
        {
            int step = Math.Min(8, (int)(DateTime.Now - _refrigerantStart).TotalSeconds / RefrigerantStepSeconds);
            bool done = DateTime.Now - _refrigerantStart >= TimeSpan.FromSeconds(9 * RefrigerantStepSeconds);
            Set(_outdoor, "RefrigerantProcess", step, "RefrigerantResult", done ? "Completed" : "Not executed");
        }

        /// <summary>
        /// One frame per command of the unit's category that holds any of its values (so only
        /// hydro units send the hot-water frame). Indoor units send to the outdoor unit, the
        /// outdoor unit to all.
        /// </summary>
        private static IEnumerable<byte[]> DataFrames(Unit unit)
        {
            byte receiver = unit == _outdoor ? Broadcast : _outdoor.Address;
            foreach (CommandRule command in unit.Category.Commands)
            {
                if (!command.Fields.Any(f => unit.Values.ContainsKey(f.ID)))
                {
                    continue;
                }
                byte[] data = new byte[8];
                foreach (FieldRule field in command.Fields)
                {
                    object value;
                    if (unit.Values.TryGetValue(field.ID, out value))
                    {
                        field.Encode(value, data);
                    }
                }
                yield return Frame(unit.Address, receiver, command.Code, data);
            }
        }

        /// <summary>
        /// The outdoor unit's answers to a request from the tool, as the protocol rule gives
        /// them, a unit's answer to an EEPROM write and an indoor unit's answer to an option code
        /// frame. Other frames get none.
        /// </summary>
        private static List<byte[]> Answer(byte[] request)
        {
            List<byte[]> answers = new List<byte[]>();
            if (request[1] == ToolAddress && IndoorOption.IsRequest(request[3]) && _units.Any(u => u.Address == request[2] && u != _outdoor))
            {
                answers.Add(IndoorOption.Answer(request));
                Console.WriteLine("Indoor option {0:X2} to {1:X2} answered", request[3], request[2]);
                return answers;
            }
            if (request[1] == ToolAddress && request[3] == Control.Command && _units.Any(u => u.Address == request[2] && u != _outdoor))
            {
                Control.Apply(_units.First(u => u.Address == request[2]), request);
                return answers;
            }
            Unit written = _units.FirstOrDefault(u => u.Address == request[2]);
            if (request[1] == ToolAddress && request[3] == 0x68 && written != null)
            {
                // EEPROM write: D0-D1 DB code, D2-D3 value; refused for a code the unit has not.
                int code = request[4] | request[5] << 8;
                bool known = written.Db.ContainsKey(code);
                if (known)
                {
                    written.Db[code] = request[6] | request[7] << 8;
                }
                int value = known ? written.Db[code] : 0;
                answers.Add(Frame(written.Address, ToolAddress, 0x68,
                    new byte[] { request[4], request[5], (byte)value, (byte)(value >> 8), (byte)(known ? 1 : 0), 0, 0, 0 }));
                Console.WriteLine("EEPROM write to {0:X2}: DB {1:X4} = {2} {3}", written.Address, code, value, known ? "written" : "refused");
                return answers;
            }
            if (request[1] != ToolAddress || request[2] != _outdoor.Address)
            {
                return answers;
            }
            byte command = request[3];
            switch (command)
            {
                case 0x60:
                    // Block 0x11 holds the outdoor units' errors, 0x31 the indoor units', 0xF6 none.
                    answers.Add(Answer(0x60, 1));
                    foreach (byte block in new byte[] { 0x11, 0x31, 0xF6 })
                    {
                        answers.Add(Answer(block));
                        for (int i = 0; i < _errorHistory.Length; i++)
                        {
                            int[] error = _errorHistory[i];
                            if ((block == 0x11 && error[0] >= 0xC8 && error[0] <= 0xCF) || (block == 0x31 && (error[0] < 0xC8 || error[0] > 0xCF)))
                            {
                                answers.AddRange(RecordFrames(_errorTimes[i], error[1], error[0], error[3], _recordKeys));
                            }
                        }
                    }
                    answers.Add(Answer(0x60, 0));
                    break;
                case 0x64:
                    // One record: the result of the last refrigerant detection as its code, and
                    // the readings.
                    long result;
                    _outdoor.Category.Commands.SelectMany(c => c.Fields).First(f => f.ID == "RefrigerantResult")
                        .Items.TryGetValue((string)_outdoor.Values["RefrigerantResult"], out result);
                    answers.Add(Answer(0x64, 1));
                    answers.AddRange(RecordFrames(DateTime.Now, (int)result, _outdoor.Address, 1, _recordKeys));
                    answers.Add(Answer(0x64, 0));
                    break;
                case 0x65:
                    for (int i = 0; i == 0 || i < _errorHistory.Length; i += 2)
                    {
                        int count = Math.Min(2, _errorHistory.Length - i);
                        byte[] data = new byte[8];
                        data[0] = (byte)(count | (i + 2 >= _errorHistory.Length ? 0x80 : 0));
                        for (int j = 0; j < count; j++)
                        {
                            int[] error = _errorHistory[i + j];
                            data[1 + 3 * j] = (byte)error[0];
                            data[2 + 3 * j] = (byte)error[1];
                            data[3 + 3 * j] = (byte)(error[1] >> 8);
                        }
                        answers.Add(Frame(_outdoor.Address, ToolAddress, command, data));
                    }
                    break;
                case 0x66:
                    for (int i = 0; i == 0 || i < _errorHistory.Length; i += 7)
                    {
                        int count = Math.Min(7, _errorHistory.Length - i);
                        byte[] data = new byte[8];
                        data[0] = (byte)(count | (i + 7 >= _errorHistory.Length ? 0x80 : 0));
                        for (int j = 0; j < count; j++)
                        {
                            data[1 + j] = (byte)_errorHistory[i + j][2];
                        }
                        answers.Add(Frame(_outdoor.Address, ToolAddress, command, data));
                    }
                    break;
                case 0x67:
                    answers.Add(Answer(0x67, 0, _keyResetCount & 0xFF, _keyResetCount >> 8));
                    break;
            }
            Console.WriteLine("Request {0:X2} from {1:X2}: {2} frame(s) answered", command, request[1], answers.Count);
            return answers;
        }

        /// <summary>
        /// The 0x62 frames of one EEPROM history record: the common part, then 2 bytes for each
        /// key given, low byte first.
        /// </summary>
        private static List<byte[]> RecordFrames(DateTime time, int errorCode, int errorUnit, int coolHeat, List<string> keys)
        {
            int capacity = (int)Math.Round(10 * _units.Where(u => u.Values.ContainsKey("406")).Sum(u => Convert.ToDouble(u.Values["406"])));
            List<byte> record = new List<byte>
            {
                (byte)(time.Year - 2000), (byte)time.Month, (byte)time.Day, (byte)time.Hour, (byte)time.Minute, (byte)time.Second,
                (byte)errorCode, (byte)(errorCode >> 8), (byte)errorUnit, (byte)coolHeat, (byte)capacity, (byte)(capacity >> 8),
            };
            foreach (string key in keys)
            {
                int value;
                _recordReadings.TryGetValue(key, out value);
                record.Add((byte)value);
                record.Add((byte)(value >> 8));
            }

            List<byte[]> frames = new List<byte[]>();
            for (int i = 0; 7 * i < record.Count; i++)
            {
                byte[] data = new byte[8];
                data[0] = (byte)i;
                for (int j = 0; j < 7 && 7 * i + j < record.Count; j++)
                {
                    data[1 + j] = record[7 * i + j];
                }
                frames.Add(Frame(_outdoor.Address, ToolAddress, 0x62, data));
            }
            return frames;
        }

        private static byte[] Answer(byte command, params int[] data)
        {
            byte[] bytes = new byte[8];
            for (int i = 0; i < data.Length; i++)
            {
                bytes[i] = (byte)data[i];
            }
            return Frame(_outdoor.Address, ToolAddress, command, bytes);
        }

        /// <summary>0x32, sender, receiver, command, 8 data bytes, XOR of bytes 1 to 11, 0x34.</summary>
        internal static byte[] Frame(byte sender, byte receiver, byte command, byte[] data)
        {
            byte[] frame = new byte[14];
            frame[0] = 0x32;
            frame[1] = sender;
            frame[2] = receiver;
            frame[3] = command;
            Array.Copy(data, 0, frame, 4, 8);
            for (int i = 1; i <= 11; i++)
            {
                frame[12] ^= frame[i];
            }
            frame[13] = 0x34;
            return frame;
        }

        /// <summary>
        /// Takes the first whole frame out of the bytes received; bytes before it, and a start
        /// mark whose frame has a wrong end mark or check byte, are dropped.
        /// </summary>
        private static byte[] CutFrame(List<byte> received)
        {
            while (received.Count > 0)
            {
                if (received[0] != 0x32)
                {
                    received.RemoveAt(0);
                    continue;
                }
                if (received.Count < 14)
                {
                    return null;
                }
                byte[] frame = received.GetRange(0, 14).ToArray();
                byte check = 0;
                for (int i = 1; i <= 11; i++)
                {
                    check ^= frame[i];
                }
                if (frame[13] == 0x34 && frame[12] == check)
                {
                    received.RemoveRange(0, 14);
                    return frame;
                }
                received.RemoveAt(0);
            }
            return null;
        }

        private static byte[] Hex(string list)
        {
            return list.Split(',').Select(s => Convert.ToByte(s.Trim(), 16)).ToArray();
        }
    }
}
