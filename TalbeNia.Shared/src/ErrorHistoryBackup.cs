/*
 * Records an error-history backup for one outdoor-unit model as two files in one folder. The first
 * is a spreadsheet-style file with a fixed title block, model-specific column-label rows and one
 * row per EEPROM snapshot; the second is a text log of received byte frames. Initialize is the
 * normal entry point: it maps the model key to an OutdoorModelType, opens both writers in append
 * mode, and writes each file's header, after which SaveEEPROMToExcel and SaveRawdataToTxt append
 * rows and CloseExcelFile releases both files. The shared _modelType field picks both the label
 * layout and the row writer through switches with the same grouping, so rows only line up with
 * their header while that type stays unchanged. DVM S output is comma-separated with WriteLine row
 * ends, while the other layouts separate cells with tabs and end rows with a bare carriage return.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;
using TalbeNia.Shared.IO;

namespace TalbeNia.Shared
{
    /// <summary>
    /// Holds at most one spreadsheet writer and one raw-data writer at a time. A null field is what
    /// lets the matching Create method open a new file, so callers must close a file before opening
    /// another.
    /// </summary>
    public class ErrorHistoryBackup
    {
        /// <summary>
        /// Spreadsheet-style writer; null means no file is open. CreateExcelFile opens it only
        /// while it is null, and CloseExcelFile sets it back to null after closing.
        /// </summary>
        private StreamWriter _excelWriter;
        /// <summary>
        /// Raw frame-log writer, with the same null-means-closed rule as _excelWriter. Both
        /// CloseExcelFile and CloseRawDataFile close it.
        /// </summary>
        private StreamWriter _rawdataWriter;

        /// <summary>
        /// Set by SetModelType from a model string and read by every layout switch. It selects the
        /// label rows in SetBaseInfoToExcel and CreateExcelFile and the row writer in
        /// SaveEEPROMToExcel, so both must see the same value for the rows to match their labels.
        /// </summary>
        private OutdoorModelType _modelType;
        /// <summary>
        /// Model key from BackupInfo. It is both the string mapped to _modelType and the model text
        /// written into both file headers.
        /// </summary>
        private string _modelKey;
        /// <summary>
        /// Written unchanged after "Version=" in the raw file and after "Version: " in the
        /// spreadsheet title block.
        /// </summary>
        private string _version;


        /// <summary>
        /// Folder built by IOPath from the backup directory and model name during Initialize. Each
        /// file path is this folder, a backslash and a generated name.
        /// </summary>
        private string _savePath;

        /// <summary>
        /// Leaves both writers null, so the first CreateExcelFile and CreateRawDataFile calls are
        /// allowed to open files; nothing else is set until Initialize runs.
        /// </summary>
        public ErrorHistoryBackup()
        {
            _excelWriter = null;
            _rawdataWriter = null;
        }

        /// <summary>
        /// The order is required: model type first, then both writers, then the headers that write
        /// through them. If writers from an earlier Initialize are still open, both Create calls
        /// return false and the new headers are appended to the old files, so call CloseExcelFile
        /// before initialising again.
        /// </summary>
        public void Initialize(BackupInfo info)
        {
            // ModelKey, not ModelName, drives the model type and the header text; ModelName only
            // shapes the folder and file names.
            _modelKey = info.ModelKey;
            _version = info.Version;

            // How the directory is named and whether it is created is left to
            // IOPath.GenerateErrorHistoryDirectory; the result is kept for SavePath and for the
            // two file paths below.
            _savePath = IOPath.GenerateErrorHistoryDirectory(info.BackupDirectory, info.ModelName);

            // Must run before SetBaseInfoToExcel below, which reads _modelType to choose its label
            // rows.
            SetModelType(_modelKey);
            // Uses the one-argument overload, which neither deletes an existing file nor writes
            // labels; the labels come later from SetBaseInfoToExcel, after the title block. The
            // raw-data name below is built from the same arguments except the extension.
            CreateExcelFile(_savePath + "\\" + IOPath.GenerateFileName(info.ModelName, "csv", "EEPROM", true));
            CreateRawDataFile(_savePath + "\\" + IOPath.GenerateFileName(info.ModelName, "txt", "EEPROM", true));
            // The raw header goes first. Its errors are swallowed inside the method, whereas the
            // spreadsheet header below has no try/catch and lets exceptions reach the caller.
            SetBaseInfoToRawData();
            // Writes the title block and then the model's label rows. For a type without a layout
            // only the title block is written, and SaveEEPROMToExcel later adds no rows.
            SetBaseInfoToExcel();
        }

        /// <summary>
        /// The folder Initialize made for the two files.
        /// </summary>
        public string SavePath
        {
            // Null until Initialize has run, because only Initialize assigns _savePath.
            get { return _savePath; }
        }

        /// <summary>
        /// Starts a fresh spreadsheet at filePath for the given model key. It deletes any existing
        /// file, opens a writer, sets the model type from modelKey and writes the matching
        /// column-label rows. Unlike Initialize it writes no title block, so the file starts
        /// directly with the labels. It returns the opener's result, and the label switch runs
        /// whether or not that result is true.
        /// </summary>
        public bool CreateExcelFile(string filePath, string modelKey)
        {
            //덮어쓰기 되지않아, 조건문을 추가
            if (File.Exists(filePath))
            {
                // The writer is opened in append mode, so without this delete a file already at
                // that path would keep its old content ahead of the new labels.
                File.Delete(filePath);
            }

            // False means a writer was already held; no new file is opened, and only a debug line
            // reports it.
            bool result = CreateExcelFile(filePath);
            // Overwrites the instance-wide _modelType, so later SaveEEPROMToExcel rows follow this
            // model even if Initialize was given another key. An unrecognised modelKey leaves the
            // previous type in place.
            SetModelType(modelKey);

            // Same grouping as SetBaseInfoToExcel: the DVM+3 and DVM+4 variants share the DVM+4
            // layout, and EHS and both Super FJM sizes share the FJM layout. Any type without a
            // case, like the three empty cases below, writes no labels.
            switch (_modelType)
            {
                case OutdoorModelType.Dvmp3_High:
                case OutdoorModelType.Dvmp3:
                case OutdoorModelType.Dvmp4_Up:
                case OutdoorModelType.Dvmp4:
                    SetDVMp4InfoExcel();
                    break;
                case OutdoorModelType.Dvm_Inverter:
                    SetDVMInverterInfoExcel();
                    break;
                case OutdoorModelType.Dvm_Water_6810HP:
                    SetWDVMInfoExcel();
                    break;
                case OutdoorModelType.Ehs:
                case OutdoorModelType.SuperFjm_3HP:
                case OutdoorModelType.SuperFjm_456HP:
                    SetFJMInfoExcel();
                    break;
                case OutdoorModelType.DVM_S:
                    SetDVMsInfoExcel();
                    break;
                case OutdoorModelType.Dvmp:
                    break;
                case OutdoorModelType.Dvmp2:
                    break;
                case OutdoorModelType.Dvm:
                    break;
            }
            return result;
        }

        /// <summary>
        /// Opens the spreadsheet writer at filePath only when none is held. The file is opened for
        /// appending, so an existing file keeps its content and new text goes after it. Returns
        /// true when a writer was opened, and false with a debug message when one was already open.
        /// </summary>
        public bool CreateExcelFile(string filePath)
        {
            // A held writer blocks reopening, even for a different path.
            if (_excelWriter == null)
            {
                Encoding coder;
                try
                {
                    // Code page 51949 is requested by number. If GetEncoding throws because that
                    // code page isn't available, the catch substitutes Encoding.Default so the
                    // file can still be opened.
                    coder = Encoding.GetEncoding(51949);
                }
                catch
                {
                    coder = Encoding.Default;
                }
                // Append mode is on, and StreamWriter creates the file if it is missing. Path and
                // I/O errors surface here as exceptions, because only the encoding lookup is
                // guarded.
                _excelWriter = new StreamWriter(filePath, true, coder);

                return true;
            }
            else
            {
                // Debug.WriteLine is compiled only into DEBUG builds, so in release builds the
                // caller sees nothing but the false return.
                System.Diagnostics.Debug.WriteLine("EEPROM 엑셀파일을 생성할 수 없습니다.");
                return false;
            }
        }


        /// <summary>
        /// Opens the raw-data writer under the same rule as CreateExcelFile: only while none is
        /// held, appending to an existing file, and returning false with a debug message otherwise.
        /// No encoding is given, so StreamWriter's default UTF-8 is used, unlike the spreadsheet
        /// file.
        /// </summary>
        public bool CreateRawDataFile(string filePath)
        {
            if (_rawdataWriter == null)
            {
                // Because of append mode, frames from an earlier session at the same path stay
                // above the new header.
                _rawdataWriter = new StreamWriter(filePath, true);
                return true;
            }
            else
            {
                System.Diagnostics.Debug.WriteLine("EEPROM RawData파일을 생성할 수 없습니다.");
                return false;
            }
        }


        /// <summary>
        /// Despite its name this closes both writers, spreadsheet first and then raw, and nulls
        /// each so the Create methods may open new files. Any exception while closing is swallowed.
        /// If the spreadsheet Close throws, the raw writer is left open and both fields keep their
        /// current values.
        /// </summary>
        public void CloseExcelFile()
        {
            try
            {
                if (_excelWriter != null)
                {
                    _excelWriter.Close();
                    _excelWriter = null;
                }
                // Reached only when the spreadsheet Close above did not throw.
                if (_rawdataWriter != null)
                {
                    _rawdataWriter.Close();
                    _rawdataWriter = null;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Closes only the raw-data writer and leaves the spreadsheet open for further rows;
        /// exceptions from Close are swallowed.
        /// </summary>
        public void CloseRawDataFile()
        {
            try
            {
                if (_rawdataWriter != null)
                {
                    _rawdataWriter.Close();
                    _rawdataWriter = null;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Writes the raw file's four-line header: version, the model key under the ModelName
        /// label, the start date, and an empty separator line. The whole body is inside a
        /// catch-all, so calling it with no raw writer open silently writes nothing instead of
        /// throwing.
        /// </summary>
        public void SetBaseInfoToRawData()
        {
            try
            {
                string strDateAndTime;
                // Each field is zero-padded to its width, four digits for the year and two for
                // month and day, so month 3 and day 7 give "-03-07". Only the date is stamped
                // here; the spreadsheet title block records the time as well.
                strDateAndTime = string.Format("{0,4:D4}-{1,2:D2}-{2,2:D2}",
                    DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day);

                _rawdataWriter.WriteLine("Version=" + _version);
                // Labelled ModelName but holds the model key, the same string that SetModelType
                // matched.
                _rawdataWriter.WriteLine("ModelName=" + _modelKey);
                _rawdataWriter.WriteLine("StartDateStamp=" + strDateAndTime);
                // The blank line separates the header from the frame lines that SaveRawdataToTxt
                // appends.
                _rawdataWriter.WriteLine("");
                // Flushed at once so the header reaches the file even if no frames follow.
                _rawdataWriter.Flush();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Writes the spreadsheet's fixed title block, then the column-label rows for the current
        /// _modelType. It has no guard: with no writer open it throws NullReferenceException. It
        /// must run after SetModelType for the labels to match the model.
        /// </summary>
        private void SetBaseInfoToExcel()
        {
            // The title lines use WriteLine, so they end with Environment.NewLine, unlike the bare
            // carriage returns that end the tab-separated rows.
            _excelWriter.WriteLine("[Quavilor Electronics System Airconditioner Cycle Information]");
            _excelWriter.WriteLine("Model: " + _modelKey);
            _excelWriter.WriteLine("Version: " + _version);
            // Dots separate the time parts, so a local time of 14:05:09 is written as 14.05.09.
            _excelWriter.WriteLine("Save Time: " + DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss"));
            _excelWriter.WriteLine("[Addional Information]");
            _excelWriter.WriteLine("");//EEPROM Comment를 위한 1줄
            _excelWriter.WriteLine("");//Label과 이전 데이터를 구분하기 위한 1줄
            // Flushes the title block before the label methods run; each of those flushes its own
            // output.
            _excelWriter.Flush();

            // This grouping must stay identical to the switch in SaveEEPROMToExcel, so that each
            // header gets the row writer that fills its columns.
            switch (_modelType)
            {
                case OutdoorModelType.Dvmp3_High:
                case OutdoorModelType.Dvmp3:
                case OutdoorModelType.Dvmp4_Up:
                case OutdoorModelType.Dvmp4:
                    SetDVMp4InfoExcel();
                    break;
                case OutdoorModelType.Dvm_Inverter:
                    SetDVMInverterInfoExcel();
                    break;
                case OutdoorModelType.Dvm_Water_6810HP:
                    SetWDVMInfoExcel();
                    break;
                case OutdoorModelType.Ehs:
                case OutdoorModelType.SuperFjm_3HP:
                case OutdoorModelType.SuperFjm_456HP:
                    SetFJMInfoExcel();
                    break;
                case OutdoorModelType.DVM_S:
                    SetDVMsInfoExcel();
                    break;
                // DVM+, DVM+2 and DVM get no label rows here and no data rows in
                // SaveEEPROMToExcel. Types that SetModelType sets but that have no case here, such
                // as Dvm_Geo, fall through the switch the same way.
                case OutdoorModelType.Dvmp:
                    break;
                case OutdoorModelType.Dvmp2:
                    break;
                case OutdoorModelType.Dvm:
                    break;
            }
        }



        /// <summary>
        /// Builds the DVM S header as two comma-separated rows: the group band from
        /// WriteDVMsLabels, then one name per column. The column count is 5 system columns + 4
        /// units × 41 + 64 indoor units × 4 + 16 MCUs × 3 = 473. Each name is followed by a comma,
        /// so the row ends with a trailing separator. WriteDVMsEEPROMToExcel writes its values in
        /// exactly this order.
        /// </summary>
        private void SetDVMsInfoExcel()
        {
            if (_excelWriter != null)
            {
                // The band row has no newline of its own; the WriteLine below ends it.
                WriteDVMsLabels(_excelWriter);
                _excelWriter.WriteLine();

                // These five columns sit under the five empty cells that start the band row.
                _excelWriter.Write("Time" + ",");
                _excelWriter.Write("Sum of Indoor Capa" + ",");
                _excelWriter.Write("Error Code" + ",");
                _excelWriter.Write("Error Unit" + ",");
                _excelWriter.Write("Cool/Heat" + ",");
                

                // 41 names per unit, the same width the band row gives each [UnitN] block. Adding
                // or removing a name here means changing the band's padding and the row writer to
                // match.
                for (int i = 0; i < 4; i++)
                {
                    _excelWriter.Write("운전모드" + ",");
                    _excelWriter.Write("운전용량" + ",");
                    _excelWriter.Write("마력" + ",");
                    _excelWriter.Write("Comp수" + ",");
                    _excelWriter.Write("실외팬" + ",");
                    _excelWriter.Write("목표주파수1" + ",");
                    _excelWriter.Write("지시주파수1" + ",");
                    _excelWriter.Write("현재주파수1" + ",");
                    _excelWriter.Write("목표주파수2" + ",");
                    _excelWriter.Write("지시주파수2" + ",");
                    _excelWriter.Write("현재주파수2" + ",");
                    _excelWriter.Write("고압" + ",");
                    _excelWriter.Write("저압" + ",");
                    
                    _excelWriter.Write("토출1 온도" + ",");
                    _excelWriter.Write("토출2 온도" + ",");
                    _excelWriter.Write("Top1 온도" + ",");
                    _excelWriter.Write("Top2 온도" + ",");
                    _excelWriter.Write("압축기1 전류" + ",");
                    _excelWriter.Write("압축기2 전류" + ",");
                    _excelWriter.Write("IPM1 온도" + ",");
                    _excelWriter.Write("IPM2 온도" + ",");
                    _excelWriter.Write("실외 온도" + ",");
                    _excelWriter.Write("CondOut" + ",");
                    _excelWriter.Write("액관온도" + ",");
                    _excelWriter.Write("Suction온도" + ",");
                    _excelWriter.Write("EVI 입구 온도" + ",");
                    _excelWriter.Write("EVI 출구 온도" + ",");
                    _excelWriter.Write("Main EEV" + ",");
                    _excelWriter.Write("EVI EEV" + ",");
                    _excelWriter.Write("냉매량" + ",");
                    _excelWriter.Write("Comp1" + ",");
                    _excelWriter.Write("Comp2" + ",");
                    _excelWriter.Write("Comp1 CCH" + ",");
                    _excelWriter.Write("Comp2 CCH" + ",");
                    _excelWriter.Write("HotGas Valve" + ",");
                    _excelWriter.Write("4Way Valve" + ",");
                    _excelWriter.Write("EVI Valve" + ",");
                    _excelWriter.Write("ARV Valve" + ",");
                    _excelWriter.Write("EVI Sol1 Valve" + ",");
                    _excelWriter.Write("EVI Sol2 Valve" + ",");
                    _excelWriter.Write("시운전 완료" + ",");
                }

                // Four names for each of 64 indoor units, lining up with the [IDU0] to [IDU63]
                // labels and their three pad cells.
                for (int i = 0; i < 64; i++)
                {
                    _excelWriter.Write("RoomT" + ",");
                    _excelWriter.Write("EVA In" + ",");
                    _excelWriter.Write("EVA Out" + ",");
                    _excelWriter.Write("EEV" + ",");
                }

                // Three names for each of 16 MCUs, matching each [MCUn] label plus its two pad
                // cells.
                for (int i = 0; i < 16; i++)
                {
                    _excelWriter.Write("InTemp" + ",");
                    _excelWriter.Write("OutTemp" + ",");
                    _excelWriter.Write("EEV" + ",");
                }

                // Ends the names row. Data rows from WriteDVMsEEPROMToExcel also end with
                // WriteLine, so this layout uses the platform newline throughout.
                _excelWriter.WriteLine();
                _excelWriter.Flush();
            }
        }

        /// <summary>
        /// Writes the group-band row above the DVM S column names. Each group label sits in the
        /// first cell of its block, and empty quoted cells pad out the rest of the block.
        /// Everything goes to the writer that is passed in.
        /// </summary>
        private void WriteDVMsLabels(StreamWriter writer)
        {
            //Outdoor Info 칸 건너뜀
            writer.Write("\"\",\"\",\"\",\"\",\"\",");

            // The five quoted empty cells written above, each closed by a comma, leave [Unit1] in
            // column 6, above the first per-unit name.
            writer.Write("[Unit1]");
            // Each unit label is followed by 40 empty cells, so a unit block in this row is 41
            // cells wide, one unit's column count.
            for (int i = 1; i < 41; i++)
            {
                writer.Write(",\"\"");
            }
            // Each later block label starts with a comma that closes the previous block's last pad
            // cell.
            writer.Write(",[Unit2]");
            for (int i = 1; i < 41; i++)
            {
                writer.Write(",\"\"");
            }
            writer.Write(",[Unit3]");
            for (int i = 1; i < 41; i++)
            {
                writer.Write(",\"\"");
            }
            writer.Write(",[Unit4]");
            for (int i = 1; i < 41; i++)
            {
                writer.Write(",\"\"");
            }
            

            //DVM S / Indoor Temperature
            for (int i = 0; i < 64; i++)
            {
                // Indoor labels are zero-based, [IDU0] to [IDU63], matching the EPIn0 to EPIn63
                // keys read by WriteDVMsEEPROMToExcel. The leading comma closes the previous cell,
                // and three pad cells follow to cover the unit's four columns.
                string label = ",[IDU" + i.ToString() + "]";
                writer.Write(label);
                writer.Write(",\"\",\"\",\"\"");
            }
            //DVM S / MCU Temperature
            for (int i = 0; i < 16; i++)
            {
                // [MCU0] to [MCU15] with two pad cells each, three columns per MCU; the band row
                // ends here without a separator.
                string label = ",[MCU" + i.ToString() + "]";
                writer.Write(label);
                writer.Write(",\"\",\"\"");
            }
        }

        /// <summary>
        /// Writes the DVM+3 and DVM+4 header as two tab-separated rows: a band row placing [Unit1]
        /// to [Unit4] over their column blocks, then one name per column. With 5 system columns and
        /// 46 names per unit, the band labels fall at columns 6, 52, 98 and 144. The band row ends
        /// with a bare line feed, and the names row with a bare carriage return, the same
        /// terminator WriteDVMp4EEPROMToExcel uses for data rows.
        /// </summary>
        private void SetDVMp4InfoExcel()
        {
            if (_excelWriter != null)
            {
                // Five tabs skip the five system columns, so the first label sits in column 6.
                _excelWriter.Write("\t" + "\t" + "\t" + "\t" + "\t");
                _excelWriter.Write("[Unit1]");
                // The 46 tabs after a label move to the next block's first column, one tab per
                // unit column; this count must equal the number of names per unit in the loop
                // below.
                for (int i = 1; i < 47; i++)
                {
                    _excelWriter.Write("\t");
                }

                _excelWriter.Write("[Unit2]");
                for (int i = 1; i < 47; i++)
                {
                    _excelWriter.Write("\t");
                }

                _excelWriter.Write("[Unit3]");
                for (int i = 1; i < 47; i++)
                {
                    _excelWriter.Write("\t");
                }

                _excelWriter.Write("[Unit4]");
                for (int i = 1; i < 47; i++)
                {
                    _excelWriter.Write("\t");
                }
                // A bare line feed ends the band row, whereas the names row below ends with a bare
                // carriage return.
                _excelWriter.Write("\n");

                _excelWriter.Write("Time" + "\t");
                _excelWriter.Write("Sum of Indoor Capa" + "\t");
                _excelWriter.Write("Error Code" + "\t");
                _excelWriter.Write("Error Unit" + "\t");
                _excelWriter.Write("Cool/Heat" + "\t");

                // 46 names per unit, repeated for four units; WriteDVMp4EEPROMToExcel writes its
                // Unit1- to Unit4- values in the same order.
                for (int i = 0; i < 4; i++)
                {
                    _excelWriter.Write("Outdoor Operating Mode" + "\t");
                    _excelWriter.Write("Outdoor Operate Capa" + "\t");
                    _excelWriter.Write("Loading Time" + "\t");
                    _excelWriter.Write("Discharge1" + "\t");
                    _excelWriter.Write("Discharge2" + "\t");
                    _excelWriter.Write("Discharge3" + "\t");
                    _excelWriter.Write("CT1" + "\t");
                    _excelWriter.Write("CT2" + "\t");
                    _excelWriter.Write("CT3" + "\t");
                    _excelWriter.Write("Sump1" + "\t");
                    _excelWriter.Write("Sump2" + "\t");
                    _excelWriter.Write("Sump3" + "\t");
                    _excelWriter.Write("Outdoor Temp" + "\t");
                    _excelWriter.Write("Cond Out" + "\t");
                    _excelWriter.Write("High Pressure" + "\t");
                    _excelWriter.Write("Low Pressure" + "\t");
                    _excelWriter.Write("Suction" + "\t");
                    _excelWriter.Write("Double Tube" + "\t");
                    _excelWriter.Write("Oil Balance" + "\t");
                    _excelWriter.Write("Evi In" + "\t");
                    _excelWriter.Write("Evi Out" + "\t");
                    _excelWriter.Write("HR EEV" + "\t");
                    _excelWriter.Write("EVI EEV" + "\t");
                    _excelWriter.Write("EEV Step" + "\t");
                    _excelWriter.Write("Fan Step" + "\t");
                    _excelWriter.Write("PWM v/v" + "\t");
                    _excelWriter.Write("Comp1" + "\t");
                    _excelWriter.Write("Comp2" + "\t");
                    _excelWriter.Write("Comp3" + "\t");
                    _excelWriter.Write("Accumulator CCH" + "\t");
                    _excelWriter.Write("Comp1 CCH" + "\t");
                    _excelWriter.Write("Comp2 CCH" + "\t");
                    _excelWriter.Write("Comp3 CCH" + "\t");
                    _excelWriter.Write("HotGas v/v" + "\t");
                    _excelWriter.Write("Liquid1 v/v" + "\t");
                    _excelWriter.Write("OutEEV v/v" + "\t");
                    _excelWriter.Write("Main Cool v/v" + "\t");
                    _excelWriter.Write("4Way v/v" + "\t");
                    _excelWriter.Write("Balance1 v/v" + "\t");
                    _excelWriter.Write("Balance2 v/v" + "\t");
                    _excelWriter.Write("Balance3 v/v" + "\t");
                    _excelWriter.Write("EVI v/v" + "\t");
                    _excelWriter.Write("EVI Sol1 v/v" + "\t");
                    _excelWriter.Write("EVI Sol2 v/v" + "\t");
                    _excelWriter.Write("EVI Sol3 v/v" + "\t");
                    _excelWriter.Write("Oil Gas v/v" + "\t");
                }

                _excelWriter.Write("\r");
                _excelWriter.Flush();
            }
        }

        /// <summary>
        /// DVM Inverter header, with the same two-row layout as the DVM+4 one but 40 columns per
        /// unit. The band labels fall at columns 6, 46, 86 and 126, and the row has 5 + 4 × 40 =
        /// 165 columns in all.
        /// </summary>
        private void SetDVMInverterInfoExcel()
        {
            if (_excelWriter != null)
            {
                _excelWriter.Write("\t" + "\t" + "\t" + "\t" + "\t");
                _excelWriter.Write("[Unit1]");
                // 40 tabs per block, equal to the 40 names written per unit below.
                for (int i = 1; i < 41; i++)
                {
                    _excelWriter.Write("\t");
                }

                _excelWriter.Write("[Unit2]");
                for (int i = 1; i < 41; i++)
                {
                    _excelWriter.Write("\t");
                }

                _excelWriter.Write("[Unit3]");
                for (int i = 1; i < 41; i++)
                {
                    _excelWriter.Write("\t");
                }

                _excelWriter.Write("[Unit4]");
                for (int i = 1; i < 41; i++)
                {
                    _excelWriter.Write("\t");
                }
                _excelWriter.Write("\n");

                _excelWriter.Write("Time" + "\t");
                _excelWriter.Write("Sum of Indoor Capa" + "\t");
                _excelWriter.Write("Error Code" + "\t");
                _excelWriter.Write("Error Unit" + "\t");
                _excelWriter.Write("Cool/Heat" + "\t");

                // Names must stay in the key order of WriteDVMInverterEEPROMToExcel. The header
                // says Outdoor Temp where the row writer reads the UnitN-Outdoor key, so labels
                // and values are paired by position only.
                for (int i = 0; i < 4; i++)
                {
                    _excelWriter.Write("Outdoor Operation Mode" + "\t");
                    _excelWriter.Write("Outdoor Capa" + "\t");
                    _excelWriter.Write("Outdoor Temp" + "\t");
                    _excelWriter.Write("Order Frequency1" + "\t");
                    _excelWriter.Write("Order Frequency2" + "\t");
                    _excelWriter.Write("Current Frequency1" + "\t");
                    _excelWriter.Write("Current Frequency2" + "\t");
                    _excelWriter.Write("Discharge1" + "\t");
                    _excelWriter.Write("Discharge2" + "\t");
                    _excelWriter.Write("CT1" + "\t");
                    _excelWriter.Write("CT2" + "\t");
                    _excelWriter.Write("Cond Out" + "\t");
                    _excelWriter.Write("High Pressure" + "\t");
                    _excelWriter.Write("Low Pressure" + "\t");
                    _excelWriter.Write("Suction" + "\t");
                    _excelWriter.Write("Top1" + "\t");
                    _excelWriter.Write("Top2" + "\t");
                    _excelWriter.Write("IPM1" + "\t");
                    _excelWriter.Write("IPM2" + "\t");
                    _excelWriter.Write("Evi(SC) In" + "\t");
                    _excelWriter.Write("Evi(SC) Out" + "\t");
                    _excelWriter.Write("HR EEV" + "\t");
                    _excelWriter.Write("EVI(SC) EEV" + "\t");
                    _excelWriter.Write("EEV Step" + "\t");
                    _excelWriter.Write("Fan RPM1" + "\t");
                    _excelWriter.Write("Fan RPM2" + "\t");
                    _excelWriter.Write("Comp1 v/v" + "\t");
                    _excelWriter.Write("Comp2 v/v" + "\t");
                    _excelWriter.Write("Comp1 CCH v/v" + "\t");
                    _excelWriter.Write("Comp2 CCH v/v" + "\t");
                    _excelWriter.Write("HotGas1 v/v" + "\t");
                    _excelWriter.Write("HotGas2 v/v" + "\t");
                    _excelWriter.Write("Liquid v/v" + "\t");
                    _excelWriter.Write("OutEEV v/v" + "\t");
                    _excelWriter.Write("Main Cool v/v" + "\t");
                    _excelWriter.Write("4Way v/v" + "\t");
                    _excelWriter.Write("EVI v/v" + "\t");
                    _excelWriter.Write("EVI Sol1 v/v" + "\t");
                    _excelWriter.Write("EVI Sol2 v/v" + "\t");
                    _excelWriter.Write("ARV" + "\t");
                }

                // A bare carriage return ends the names row; WriteLine is not used here.
                _excelWriter.Write("\r");
                _excelWriter.Flush();
            }
        }



        /// <summary>
        /// Header for DVM Water (6,8,10HP): a single tab-separated names row of 51 columns with no
        /// band row, matching a row writer that reads one set of keys without a UnitN- prefix.
        /// </summary>
        private void SetWDVMInfoExcel()
        {
            if (_excelWriter != null)
            {
                _excelWriter.Write("Time" + "\t");
                _excelWriter.Write("Sum of Indoor Capa" + "\t");
                _excelWriter.Write("Error Code" + "\t");
                _excelWriter.Write("Error Unit" + "\t");
                _excelWriter.Write("Cool/Heat" + "\t");
                _excelWriter.Write("Outdoor Operating Mode" + "\t");
                _excelWriter.Write("Outdoor Operate Capa" + "\t");
                _excelWriter.Write("Loading Time" + "\t");
                _excelWriter.Write("Discharge1" + "\t");
                _excelWriter.Write("Discharge2" + "\t");
                _excelWriter.Write("Discharge3" + "\t");
                _excelWriter.Write("CT1" + "\t");
                _excelWriter.Write("CT2" + "\t");
                _excelWriter.Write("CT3" + "\t");
                _excelWriter.Write("Sump1" + "\t");
                _excelWriter.Write("Sump2" + "\t");
                _excelWriter.Write("Sump3" + "\t");
                _excelWriter.Write("Outdoor" + "\t");
                _excelWriter.Write("Cond Out" + "\t");
                _excelWriter.Write("High Pressure" + "\t");
                _excelWriter.Write("Low Pressure" + "\t");
                _excelWriter.Write("Suction" + "\t");
                _excelWriter.Write("Double Tube" + "\t");
                _excelWriter.Write("Oil Balance" + "\t");
                _excelWriter.Write("Evi In" + "\t");
                _excelWriter.Write("Evi Out" + "\t");
                _excelWriter.Write("HR EEV" + "\t");
                _excelWriter.Write("EVI EEV" + "\t");
                _excelWriter.Write("EEV Step" + "\t");
                _excelWriter.Write("Fan Step" + "\t");
                _excelWriter.Write("PWM v/v" + "\t");
                _excelWriter.Write("Comp1" + "\t");
                _excelWriter.Write("Comp2" + "\t");
                _excelWriter.Write("Comp3" + "\t");
                _excelWriter.Write("Accumulator CCH" + "\t");
                _excelWriter.Write("Comp1 CCH" + "\t");
                _excelWriter.Write("Comp2 CCH" + "\t");
                _excelWriter.Write("Comp3 CCH" + "\t");
                _excelWriter.Write("HotGas v/v" + "\t");
                _excelWriter.Write("Liquid1 v/v" + "\t");
                _excelWriter.Write("OutEEV v/v" + "\t");
                _excelWriter.Write("Main Cool v/v" + "\t");
                _excelWriter.Write("4Way v/v" + "\t");
                _excelWriter.Write("Balance1 v/v" + "\t");
                _excelWriter.Write("Balance2 v/v" + "\t");
                _excelWriter.Write("Balance3 v/v" + "\t");
                _excelWriter.Write("EVI v/v" + "\t");
                _excelWriter.Write("Inrush Relay" + "\t");
                _excelWriter.Write("GasCharge v/v" + "\t");
                _excelWriter.Write("Water v/v" + "\t");
                _excelWriter.Write("Pumpout v/v" + "\t");

                _excelWriter.Write("\r");
                _excelWriter.Flush();
            }
        }

        /// <summary>
        /// Header for EHS and both Super FJM sizes: one tab-separated row of 81 names and no band
        /// row. The indexed names pair by position with the keys of WriteFJMEEPROMToExcel: Eva In 0
        /// to 8, the comm-fail counts for indoor0 to indoor8, and the trip groups suffixed -1 to
        /// -3.
        /// </summary>
        private void SetFJMInfoExcel()
        {
            if (_excelWriter != null)
            {
                _excelWriter.Write("Time" + "\t");
                _excelWriter.Write("Sum of Indoor Capa" + "\t");
                _excelWriter.Write("Error Code" + "\t");
                _excelWriter.Write("Error Unit" + "\t");
                _excelWriter.Write("Cool/Heat" + "\t");
                _excelWriter.Write("Outdoor Operating Mode" + "\t");
                _excelWriter.Write("Frequency" + "\t");
                _excelWriter.Write("Fan Step" + "\t");
                _excelWriter.Write("Discharge" + "\t");
                _excelWriter.Write("OLP Temperature" + "\t");
                _excelWriter.Write("Accumulated Oil" + "\t");
                _excelWriter.Write("Accumulated Defrost" + "\t");
                _excelWriter.Write("Outdoor" + "\t");
                _excelWriter.Write("CondOut" + "\t");
                _excelWriter.Write("High Pressure" + "\t");
                _excelWriter.Write("Tsc" + "\t");
                _excelWriter.Write("EEV Step" + "\t");
                _excelWriter.Write("EVI EEV" + "\t");
                _excelWriter.Write("Current" + "\t");
                _excelWriter.Write("Max Current" + "\t");
                _excelWriter.Write("HotGas Valve" + "\t");
                _excelWriter.Write("Liquid Valve" + "\t");
                _excelWriter.Write("4Way Valve" + "\t");
                _excelWriter.Write("Eva In 0" + "\t");
                _excelWriter.Write("Eva In 1" + "\t");
                _excelWriter.Write("Eva In 2" + "\t");
                _excelWriter.Write("Eva In 3" + "\t");
                _excelWriter.Write("Eva In 4" + "\t");
                _excelWriter.Write("Eva In 5" + "\t");
                _excelWriter.Write("Eva In 6" + "\t");
                _excelWriter.Write("Eva In 7" + "\t");
                _excelWriter.Write("Eva In 8" + "\t");
                _excelWriter.Write("Eva Out 0" + "\t");
                _excelWriter.Write("Eva Out 1" + "\t");
                _excelWriter.Write("Eva Out 2" + "\t");
                _excelWriter.Write("Eva Out 3" + "\t");
                _excelWriter.Write("Eva Out 4" + "\t");
                _excelWriter.Write("Eva Out 5" + "\t");
                _excelWriter.Write("Eva Out 6" + "\t");
                _excelWriter.Write("Eva Out 7" + "\t");
                _excelWriter.Write("Eva Out 8" + "\t");
                _excelWriter.Write("Count of indoor0 comm fail" + "\t");
                _excelWriter.Write("Count of indoor1 comm fail" + "\t");
                _excelWriter.Write("Count of indoor2 comm fail" + "\t");
                _excelWriter.Write("Count of indoor3 comm fail" + "\t");
                _excelWriter.Write("Count of indoor4 comm fail" + "\t");
                _excelWriter.Write("Count of indoor5 comm fail" + "\t");
                _excelWriter.Write("Count of indoor6 comm fail" + "\t");
                _excelWriter.Write("Count of indoor7 comm fail" + "\t");
                _excelWriter.Write("Count of indoor8 comm fail" + "\t");
                _excelWriter.Write("DC link" + "\t");
                _excelWriter.Write("First Current" + "\t");
                _excelWriter.Write("Second Current" + "\t");
                _excelWriter.Write("Real Frequency" + "\t");
                // Three trip records of nine fields each, suffixed -1 to -3, in the same field
                // order the row writer uses.
                _excelWriter.Write("Trip Cause-1" + "\t");
                _excelWriter.Write("Frequency-1" + "\t");
                _excelWriter.Write("First Current-1" + "\t");
                _excelWriter.Write("Ambient temperature-1" + "\t");
                _excelWriter.Write("Cond temperature-1" + "\t");
                _excelWriter.Write("Discharge temperature-1" + "\t");
                _excelWriter.Write("Second Current-1" + "\t");
                _excelWriter.Write("Trip Status-1" + "\t");
                _excelWriter.Write("Comp cumulative time-1" + "\t");
                _excelWriter.Write("Trip Cause-2" + "\t");
                _excelWriter.Write("Frequency-2" + "\t");
                _excelWriter.Write("First Current-2" + "\t");
                _excelWriter.Write("Ambient temperature-2" + "\t");
                _excelWriter.Write("Cond temperature-2" + "\t");
                _excelWriter.Write("Discharge temperature-2" + "\t");
                _excelWriter.Write("Second Current-2" + "\t");
                _excelWriter.Write("Trip Status-2" + "\t");
                _excelWriter.Write("Comp cumulative time-2" + "\t");
                _excelWriter.Write("Trip Cause-3" + "\t");
                _excelWriter.Write("Frequency-3" + "\t");
                _excelWriter.Write("First Current-3" + "\t");
                _excelWriter.Write("Ambient temperature-3" + "\t");
                _excelWriter.Write("Cond temperature-3" + "\t");
                _excelWriter.Write("Discharge temperature-3" + "\t");
                _excelWriter.Write("Second Current-3" + "\t");
                _excelWriter.Write("Trip Status-3" + "\t");
                _excelWriter.Write("Comp cumulative time-3" + "\t");

                _excelWriter.Write("\r");
                _excelWriter.Flush();
            }
        }

        /// <summary>
        /// Appends one spreadsheet row from a snapshot dictionary, using the writer chosen by
        /// _modelType; a type with no case writes nothing and reports nothing. An open spreadsheet
        /// writer is needed. Apart from the first five DVM S columns every lookup uses the indexer,
        /// so a missing key throws KeyNotFoundException partway through the row, and the cells
        /// before it stay in the writer's buffer.
        /// </summary>
        public void SaveEEPROMToExcel(Dictionary<string, string> EEPROMData)
        {
            switch (_modelType)
            {
                case OutdoorModelType.Dvmp3_High:
                case OutdoorModelType.Dvmp3:
                case OutdoorModelType.Dvmp4_Up:
                case OutdoorModelType.Dvmp4:
                    WriteDVMp4EEPROMToExcel(EEPROMData);
                    break;
                case OutdoorModelType.DVM_S:
                    WriteDVMsEEPROMToExcel(EEPROMData);
                    break;
                case OutdoorModelType.Dvm_Inverter:
                    WriteDVMInverterEEPROMToExcel(EEPROMData);
                    break;
                case OutdoorModelType.Dvm_Water_6810HP:
                    WriteWDVMEEPROMToExcel(EEPROMData);
                    break;
                case OutdoorModelType.Ehs:
                case OutdoorModelType.SuperFjm_3HP:
                case OutdoorModelType.SuperFjm_456HP:
                    WriteFJMEEPROMToExcel(EEPROMData);
                    break;
                case OutdoorModelType.Dvmp:
                    break;
                case OutdoorModelType.Dvmp2:
                    break;
                case OutdoorModelType.Dvm:
                    break;
            }
        }

        /// <summary>
        /// Appends one received frame to the raw log as a single line: an RCV/ tag, the frame's
        /// time stamp, a tab, then the bytes as text joined by spaces through ByteUtility. Nothing
        /// is written when the raw writer is closed, but the text is built first, so e.Data must be
        /// non-null even then.
        /// </summary>
        public void SaveRawdataToTxt(BytesReceiveEventArgs e)
        {
            // HH:mm:ss.ff gives 24-hour time with hundredths truncated from the fraction, so a
            // frame stamped 14:05:09.374 is tagged "RCV/14:05:09.37/", followed by a tab.
            string prefix = string.Format("RCV/" + e.TimeStamp.ToString("HH:mm:ss.ff") + "/\t");
            string bytesText = ByteUtility.ToString(e.Data, e.Data.Length, " ");

            if (_rawdataWriter != null)
            {
                _rawdataWriter.WriteLine(prefix + bytesText);
                // Flushed for each frame, so the log is current up to the last frame received.
                _rawdataWriter.Flush();
            }
        }

        /// <summary>
        /// Writes one DVM S row in the 473-column order of SetDVMsInfoExcel, comma-separated with a
        /// trailing comma and ended by WriteLine. Only the five system columns tolerate a missing
        /// key, writing an empty cell instead; every unit, indoor and MCU key is required.
        /// </summary>
        private void WriteDVMsEEPROMToExcel(Dictionary<string, string> EEPROMData)
        {
            // These five values pair by position with the header's Time, Sum of Indoor Capa, Error
            // Code, Error Unit and Cool/Heat columns.
            if (EEPROMData.ContainsKey("시간"))
                _excelWriter.Write(EEPROMData["시간"] + ",");
            else
                _excelWriter.Write("" + ",");
            if (EEPROMData.ContainsKey("실내기 용량합"))
                _excelWriter.Write(EEPROMData["실내기 용량합"] + ",");
            else
                _excelWriter.Write("" + ",");
            if (EEPROMData.ContainsKey("Error Code"))
                _excelWriter.Write(EEPROMData["Error Code"] + ",");
            else
                _excelWriter.Write("" + ",");
            if (EEPROMData.ContainsKey("Error Unit"))
                _excelWriter.Write(EEPROMData["Error Unit"] + ",");
            else
                _excelWriter.Write("" + ",");
            if (EEPROMData.ContainsKey("냉난방"))
                _excelWriter.Write(EEPROMData["냉난방"] + ",");
            else
                _excelWriter.Write("" + ",");

            // Units run from 1 to 4 here, while indoor units and MCUs below run from 0; the keys
            // range from Unit1-운전모드 to Unit4-시운전 완료.
            for (int i = 1; i < 5; i++)
            {
                // string.Format with no placeholders returns its argument unchanged, so this is
                // plain concatenation giving "Unit1-" to "Unit4-".
                string Unit = string.Format("Unit" + i.ToString() + "-");
                //운전모드
                _excelWriter.Write(EEPROMData[Unit + "운전모드"] + ",");

                //운전용량
                _excelWriter.Write(EEPROMData[Unit + "운전용량"] + ",");

                //마력
                _excelWriter.Write(EEPROMData[Unit + "마력"] + ",");

                //COMP수
                _excelWriter.Write(EEPROMData[Unit + "Comp수"] + ",");

                //실외팬
                _excelWriter.Write(EEPROMData[Unit + "실외팬"] + ",");

                //목표주파수1
                _excelWriter.Write(EEPROMData[Unit + "목표주파수1"] + ",");

                //지시주파수1
                _excelWriter.Write(EEPROMData[Unit + "지시주파수1"] + ",");

                //현재주파수1
                _excelWriter.Write(EEPROMData[Unit + "현재주파수1"] + ",");

                //목표주파수2
                _excelWriter.Write(EEPROMData[Unit + "목표주파수2"] + ",");

                //지시주파수2
                _excelWriter.Write(EEPROMData[Unit + "지시주파수2"] + ",");

                //현재주파수2
                _excelWriter.Write(EEPROMData[Unit + "현재주파수2"] + ",");

                //고압
                _excelWriter.Write(EEPROMData[Unit + "고압"] + ",");

                //저압
                _excelWriter.Write(EEPROMData[Unit + "저압"] + ",");

                //토출 1 오도
                _excelWriter.Write(EEPROMData[Unit + "토출1 온도"] + ",");

                //토출 2 온도
                _excelWriter.Write(EEPROMData[Unit + "토출2 온도"] + ",");

                //Top1 온도
                _excelWriter.Write(EEPROMData[Unit + "Top1 온도"] + ",");

                //Top2 온도
                _excelWriter.Write(EEPROMData[Unit + "Top2 온도"] + ",");

                //압축기1 전류
                _excelWriter.Write(EEPROMData[Unit + "압축기1 전류"] + ",");

                //압축기2 전류
                _excelWriter.Write(EEPROMData[Unit + "압축기2 전류"] + ",");

                //IPM1 온도
                _excelWriter.Write(EEPROMData[Unit + "IPM1 온도"] + ",");

                //IPM2 온도
                _excelWriter.Write(EEPROMData[Unit + "IPM2 온도"] + ",");

                //실외온도
                _excelWriter.Write(EEPROMData[Unit + "실외 온도"] + ",");

                //CondOut
                _excelWriter.Write(EEPROMData[Unit + "CondOut"] + ",");

                //액관온도
                _excelWriter.Write(EEPROMData[Unit + "액관온도"] + ",");

                //Suction 온도
                _excelWriter.Write(EEPROMData[Unit + "Suction 온도"] + ",");

                //EVI 입구 온도
                _excelWriter.Write(EEPROMData[Unit + "EVI 입구 온도"] + ",");

                //EVI 출구 온도
                _excelWriter.Write(EEPROMData[Unit + "EVI 출구 온도"] + ",");

                //Main EEV
                _excelWriter.Write(EEPROMData[Unit + "Main EEV"] + ",");

                //EVI EEV
                _excelWriter.Write(EEPROMData[Unit + "EVI EEV"] + ",");

                //냉매량
                _excelWriter.Write(EEPROMData[Unit + "냉매량"] + ",");

                //Comp1
                _excelWriter.Write(EEPROMData[Unit + "Comp1"] + ",");

                //Comp2
                _excelWriter.Write(EEPROMData[Unit + "Comp2"] + ",");

                //Comp1 CCH
                _excelWriter.Write(EEPROMData[Unit + "Comp1 CCH"] + ",");

                //Comp2 CCH
                _excelWriter.Write(EEPROMData[Unit + "Comp2 CCH"] + ",");

                //HotGas Valve
                _excelWriter.Write(EEPROMData[Unit + "HotGas Valve"] + ",");

                //4Way VAlve
                _excelWriter.Write(EEPROMData[Unit + "4Way Valve"] + ",");

                //EVI Valve
                _excelWriter.Write(EEPROMData[Unit + "EVI Valve"] + ",");

                //ARV Valve
                _excelWriter.Write(EEPROMData[Unit + "ARV Valve"] + ",");

                //EVI Sol1 Valve
                _excelWriter.Write(EEPROMData[Unit + "EVI Sol1 Valve"] + ",");

                //EVI Sol2 Valve
                _excelWriter.Write(EEPROMData[Unit + "EVI Sol2 Valve"] + ",");

                //시운전 완료
                _excelWriter.Write(EEPROMData[Unit + "시운전 완료"] + ",");
            }

            // 64 indoor units numbered 0 to 63, four values each, read from keys such as
            // EPIn0RoomTemp, EPIn0EvaInTemp, EPIn0EvaOutTemp and EPIn0EEV.
            for (int i = 0; i < 64; i++)
            {
                string IDU = string.Format("EPIn" + i.ToString());

                //IDU 희망
                _excelWriter.Write(EEPROMData[IDU + "RoomTemp"] + ",");

                //IDU Eva In Temp
                _excelWriter.Write(EEPROMData[IDU + "EvaInTemp"] + ",");

                //IDU EVA Out Tem[
                _excelWriter.Write(EEPROMData[IDU + "EvaOutTemp"] + ",");

                //IDU EEV
                _excelWriter.Write(EEPROMData[IDU + "EEV"] + ",");
            }

            // 16 MCUs numbered 0 to 15, three values each, from keys such as EPMCU15InTemp,
            // EPMCU15OutTemp and EPMCU15EEV.
            for (int i = 0; i < 16; i++)
            {

                string MCU = string.Format("EPMCU" + i.ToString());

                //MCU In Temp
                _excelWriter.Write(EEPROMData[MCU + "InTemp"] + ",");

                //MCU Out TEmp
                _excelWriter.Write(EEPROMData[MCU + "OutTemp"] + ",");

                //MCU EEV
                _excelWriter.Write(EEPROMData[MCU + "EEV"] + ",");
            }

            // Ends the row with WriteLine, matching the names row, and flushes so each snapshot
            // reaches the file as it is saved.
            _excelWriter.WriteLine();
            _excelWriter.Flush();
        }

        /// <summary>
        /// Writes one DVM Inverter row: 5 system values, then 40 per unit for units 1 to 4. That
        /// makes 165 tab-terminated cells in the header's order, ended by a bare carriage return.
        /// Every key is read with the indexer, so all 165 must be present; unit 2's high pressure,
        /// for example, is read from "Unit2-HighPressure".
        /// </summary>
        private void WriteDVMInverterEEPROMToExcel(Dictionary<string, string> EEPROMData)
        {
            _excelWriter.Write(EEPROMData["시간"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 용량합"] + "\t");
            _excelWriter.Write(EEPROMData["Error Code"] + "\t");
            _excelWriter.Write(EEPROMData["Error Unit"] + "\t");
            _excelWriter.Write(EEPROMData["냉난방"] + "\t");

            // The bounds 1 to 4 produce the prefixes Unit1- to Unit4-, built the same way as in
            // the DVM S writer.
            for (int i = 1; i < 5; i++)
            {
                string Unit = string.Format("Unit" + i.ToString() + "-");
                _excelWriter.Write(EEPROMData[Unit + "운전모드"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "운전용량"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Outdoor"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Order Frequency1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Order Frequency2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Current Frequency1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Current Frequency2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Discharge1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Discharge2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "CT1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "CT2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "CondOut"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "HighPressure"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "LowPressure"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Suction"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Top1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Top2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "IPM1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "IPM2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EviIn"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EviOut"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "HR EEV"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVI EEV"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EEV Step"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Fan RPM1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Fan RPM2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp1 CCH"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp2 CCH"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "HotGas1 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "HotGas2 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Liquid Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "OutEEV Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "MainCool Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "4Way Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVI Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVISol1 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVISol2 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "ARV"] + "\t");
            }

            _excelWriter.Write("\r");
            _excelWriter.Flush();
        }

        /// <summary>
        /// Writes one DVM+3 or DVM+4 row: 5 system values, then 46 per unit for four units, 189
        /// cells in the header's order, each followed by a tab, with a bare carriage return at the
        /// end. All keys are required. Key names differ from the labels, for example LoadingTime
        /// under Loading Time and PWM Valve under PWM v/v, so the two are matched only by position.
        /// </summary>
        private void WriteDVMp4EEPROMToExcel(Dictionary<string, string> EEPROMData)
        {
            _excelWriter.Write(EEPROMData["시간"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 용량합"] + "\t");
            _excelWriter.Write(EEPROMData["Error Code"] + "\t");
            _excelWriter.Write(EEPROMData["Error Unit"] + "\t");
            _excelWriter.Write(EEPROMData["냉난방"] + "\t");

            for (int i = 1; i < 5; i++)
            {
                string Unit = string.Format("Unit" + i.ToString() + "-");
                _excelWriter.Write(EEPROMData[Unit + "운전모드"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "운전용량"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "LoadingTime"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Discharge1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Discharge2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Discharge3"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "CT1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "CT2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "CT3"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Sump1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Sump2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Sump3"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Outdoor"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "CondOut"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "HighPressure"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "LowPressure"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Suction"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "DoubleTube"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "OilBalance"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EviIn"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EviOut"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "HR EEV"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVI EEV"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EEV Step"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Fan Step"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "PWM Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp1"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp2"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp3"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Accumulator CCH"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp1 CCH"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp2 CCH"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Comp3 CCH"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "HotGas Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Liquid1 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "OutEEV Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "MainCool Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "4Way Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Balance1 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Balance2 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Balance3 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVI Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVISol1 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVISol2 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "EVISol3 Valve"] + "\t");
                _excelWriter.Write(EEPROMData[Unit + "Oil Gas Valve"] + "\t");
            }

            // The row ends with a bare carriage return rather than WriteLine, like the names row
            // from SetDVMp4InfoExcel.
            _excelWriter.Write("\r");
            _excelWriter.Flush();
        }

        /// <summary>
        /// Writes one DVM Water (6,8,10HP) row: 51 tab-terminated values in the order of the single
        /// names row from SetWDVMInfoExcel, then a bare carriage return. All 51 keys are required.
        /// </summary>
        private void WriteWDVMEEPROMToExcel(Dictionary<string, string> EEPROMData)
        {
            _excelWriter.Write(EEPROMData["시간"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 용량합"] + "\t");
            _excelWriter.Write(EEPROMData["Error Code"] + "\t");
            _excelWriter.Write(EEPROMData["Error Unit"] + "\t");
            _excelWriter.Write(EEPROMData["냉난방"] + "\t");
            // Unlike the DVM+4 writer, these keys carry no UnitN- prefix, so a dictionary holding
            // only prefixed keys does not satisfy them.
            _excelWriter.Write(EEPROMData["운전모드"] + "\t");
            _excelWriter.Write(EEPROMData["운전용량"] + "\t");
            _excelWriter.Write(EEPROMData["LoadingTime"] + "\t");
            _excelWriter.Write(EEPROMData["Discharge1"] + "\t");
            _excelWriter.Write(EEPROMData["Discharge2"] + "\t");
            _excelWriter.Write(EEPROMData["Discharge3"] + "\t");
            _excelWriter.Write(EEPROMData["CT1"] + "\t");
            _excelWriter.Write(EEPROMData["CT2"] + "\t");
            _excelWriter.Write(EEPROMData["CT3"] + "\t");
            _excelWriter.Write(EEPROMData["Sump1"] + "\t");
            _excelWriter.Write(EEPROMData["Sump2"] + "\t");
            _excelWriter.Write(EEPROMData["Sump3"] + "\t");
            _excelWriter.Write(EEPROMData["Outdoor"] + "\t");
            _excelWriter.Write(EEPROMData["CondOut"] + "\t");
            _excelWriter.Write(EEPROMData["HighPressure"] + "\t");
            _excelWriter.Write(EEPROMData["LowPressure"] + "\t");
            _excelWriter.Write(EEPROMData["Suction"] + "\t");
            _excelWriter.Write(EEPROMData["DoubleTube"] + "\t");
            _excelWriter.Write(EEPROMData["OilBalance"] + "\t");
            _excelWriter.Write(EEPROMData["EviIn"] + "\t");
            _excelWriter.Write(EEPROMData["EviOut"] + "\t");
            _excelWriter.Write(EEPROMData["HR EEV"] + "\t");
            _excelWriter.Write(EEPROMData["EVI EEV"] + "\t");
            _excelWriter.Write(EEPROMData["EEV Step"] + "\t");
            _excelWriter.Write(EEPROMData["Fan Step"] + "\t");
            _excelWriter.Write(EEPROMData["PWM Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Comp1"] + "\t");
            _excelWriter.Write(EEPROMData["Comp2"] + "\t");
            _excelWriter.Write(EEPROMData["Comp3"] + "\t");
            _excelWriter.Write(EEPROMData["Accumulator CCH"] + "\t");
            _excelWriter.Write(EEPROMData["Comp1 CCH"] + "\t");
            _excelWriter.Write(EEPROMData["Comp2 CCH"] + "\t");
            _excelWriter.Write(EEPROMData["Comp3 CCH"] + "\t");
            _excelWriter.Write(EEPROMData["HotGas Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Liquid1 Valve"] + "\t");
            _excelWriter.Write(EEPROMData["OutEEV Valve"] + "\t");
            _excelWriter.Write(EEPROMData["MainCool Valve"] + "\t");
            _excelWriter.Write(EEPROMData["4Way Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Balance1 Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Balance2 Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Balance3 Valve"] + "\t");
            _excelWriter.Write(EEPROMData["EVI Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Inrush Relay"] + "\t");
            _excelWriter.Write(EEPROMData["GasCharge Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Water Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Pumpout Valve"] + "\t");
            _excelWriter.Write("\r");
            _excelWriter.Flush();
        }

        /// <summary>
        /// Writes one EHS or Super FJM row: 81 tab-terminated values in the order of
        /// SetFJMInfoExcel, ended by a bare carriage return. Keys mix Korean and English names and
        /// must match exactly; for example this writer reads "Hotgas Valve" with a lower-case g,
        /// where the DVM+4 writer reads "HotGas Valve". Every key must be present.
        /// </summary>
        private void WriteFJMEEPROMToExcel(Dictionary<string, string> EEPROMData)
        {
            _excelWriter.Write(EEPROMData["시간"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 용량합"] + "\t");
            _excelWriter.Write(EEPROMData["Error Code"] + "\t");
            _excelWriter.Write(EEPROMData["Error Unit"] + "\t");
            _excelWriter.Write(EEPROMData["냉난방"] + "\t");
            _excelWriter.Write(EEPROMData["운전모드"] + "\t");
            _excelWriter.Write(EEPROMData["Frequency"] + "\t");
            _excelWriter.Write(EEPROMData["Fan Step"] + "\t");
            _excelWriter.Write(EEPROMData["Discharge"] + "\t");
            _excelWriter.Write(EEPROMData["OLP 온도"] + "\t");
            _excelWriter.Write(EEPROMData["오일 누적분"] + "\t");
            _excelWriter.Write(EEPROMData["제상 2 누적분"] + "\t");
            _excelWriter.Write(EEPROMData["Outdoor"] + "\t");
            _excelWriter.Write(EEPROMData["CondOut"] + "\t");
            _excelWriter.Write(EEPROMData["HighPressure"] + "\t");
            _excelWriter.Write(EEPROMData["Tsc"] + "\t");
            _excelWriter.Write(EEPROMData["EEV Step"] + "\t");
            _excelWriter.Write(EEPROMData["EVI EEV"] + "\t");
            _excelWriter.Write(EEPROMData["Current"] + "\t");
            _excelWriter.Write(EEPROMData["Max Current"] + "\t");
            _excelWriter.Write(EEPROMData["Hotgas Valve"] + "\t");
            _excelWriter.Write(EEPROMData["Liquid Valve"] + "\t");
            _excelWriter.Write(EEPROMData["4Way Valve"] + "\t");
            //엑셀 그리드화를 위해서 "\t" 추가
            _excelWriter.Write(EEPROMData["Eva in0"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in1"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in2"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in3"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in4"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in5"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in6"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in7"] + "\t");
            _excelWriter.Write(EEPROMData["Eva in8"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out0"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out1"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out2"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out3"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out4"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out5"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out6"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out7"] + "\t");
            _excelWriter.Write(EEPROMData["Eva out8"] + "\t");
            // Nine comm-fail counters keyed by indoor index 0 to 8, matching the header's indoor0
            // to indoor8 columns.
            _excelWriter.Write(EEPROMData["실내기 #0 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #1 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #2 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #3 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #4 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #5 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #6 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #7 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["실내기 #8 통신실패횟수"] + "\t");
            _excelWriter.Write(EEPROMData["DC link"] + "\t");
            _excelWriter.Write(EEPROMData["1차 전류"] + "\t");
            _excelWriter.Write(EEPROMData["2차 전류"] + "\t");
            _excelWriter.Write(EEPROMData["Real 운전 주파수"] + "\t");
            // Three trip records, suffixed -1 to -3, each with nine values: cause, frequency,
            // first current, ambient, cond, discharge, second current, status and comp time, in
            // the same order as the header groups.
            _excelWriter.Write(EEPROMData["Trip Cause-1"] + "\t");
            _excelWriter.Write(EEPROMData["주파수-1"] + "\t");
            _excelWriter.Write(EEPROMData["1차 전류-1"] + "\t");
            _excelWriter.Write(EEPROMData["외기온도-1"] + "\t");
            _excelWriter.Write(EEPROMData["Cond 온도-1"] + "\t");
            _excelWriter.Write(EEPROMData["Discharge 온도-1"] + "\t");
            _excelWriter.Write(EEPROMData["2차 전류-1"] + "\t");
            _excelWriter.Write(EEPROMData["Trip Status-1"] + "\t");
            _excelWriter.Write(EEPROMData["Comp누적 운전시간-1"] + "\t");
            _excelWriter.Write(EEPROMData["Trip Cause-2"] + "\t");
            _excelWriter.Write(EEPROMData["주파수-2"] + "\t");
            _excelWriter.Write(EEPROMData["1차 전류-2"] + "\t");
            _excelWriter.Write(EEPROMData["외기온도-2"] + "\t");
            _excelWriter.Write(EEPROMData["Cond 온도-2"] + "\t");
            _excelWriter.Write(EEPROMData["Discharge 온도-2"] + "\t");
            _excelWriter.Write(EEPROMData["2차 전류-2"] + "\t");
            _excelWriter.Write(EEPROMData["Trip Status-2"] + "\t");
            _excelWriter.Write(EEPROMData["Comp누적 운전시간-2"] + "\t");
            _excelWriter.Write(EEPROMData["Trip Cause-3"] + "\t");
            _excelWriter.Write(EEPROMData["주파수-3"] + "\t");
            _excelWriter.Write(EEPROMData["1차 전류-3"] + "\t");
            _excelWriter.Write(EEPROMData["외기온도-3"] + "\t");
            _excelWriter.Write(EEPROMData["Cond 온도-3"] + "\t");
            _excelWriter.Write(EEPROMData["Discharge 온도-3"] + "\t");
            _excelWriter.Write(EEPROMData["2차 전류-3"] + "\t");
            _excelWriter.Write(EEPROMData["Trip Status-3"] + "\t");
            _excelWriter.Write(EEPROMData["Comp누적 운전시간-3"] + "\t");

            _excelWriter.Write("\r");
            _excelWriter.Flush();
        }

        /// <summary>
        /// Builds a name of the form modelKey_EEPROM_yyyyMMdd_HHmmss followed by the extension,
        /// using the local clock. The extension is appended as given, so it must include its dot:
        /// model "DVM S" with ".csv" at 09:05:03 ends in "_090503.csv". Initialize names its files
        /// through IOPath.GenerateFileName instead.
        /// </summary>
        private string GenerateFileName(string extension)
        {
            //file name setting
            string strYear = DateTime.Now.Year.ToString();
            // Month and day are zero-padded to two digits, so the date stamp is eight characters
            // for a four-digit year.
            string strMonth = string.Format("{0,2:D2}", DateTime.Now.Month);
            string strDay = string.Format("{0,2:D2}", DateTime.Now.Day);
            string strDateStamp = strYear + strMonth + strDay;
            // Hour, minute and second are each padded to two digits on a 24-hour clock, giving six
            // digits with no separators.
            string strDateTime = string.Format("{0,2:D2}{1,2:D2}{2,2:D2}", DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second);

            string fileName = _modelKey + "_EEPROM_" + strDateStamp + "_" + strDateTime + extension;

            return string.Format(fileName);
        }



        /// <summary>
        /// Maps a model display string to _modelType by exact, case-sensitive match. A string with
        /// no case, including null, leaves _modelType unchanged, so an unknown key keeps the type
        /// last set, or the enum's default value on a new instance. Many of the types set here have
        /// no case in the layout switches and so produce neither labels nor rows.
        /// </summary>
        public void SetModelType(string modelName)
        {
            switch (modelName)
            {
                case "DVM Geo":
                    _modelType = OutdoorModelType.Dvm_Geo;
                    break;
                case "Mini DVM(Inverter 3HP)":
                    _modelType = OutdoorModelType.Mini_Dvm_Inverter_3HP;
                    break;
                case "Mini DVM(Inverter 4,5,6HP)":
                    _modelType = OutdoorModelType.Mini_Dvm_Inverter_456HP;
                    break;
                case "Mini DVM(Digital)":
                    _modelType = OutdoorModelType.Mini_Dvm_Digital;
                    break;
                case "DVM Slim(10HP)":
                    _modelType = OutdoorModelType.Dvm_Slim_10HP;
                    break;
                case "DVM Slim(5,6,8HP)":
                    _modelType = OutdoorModelType.Dvm_Slim_568HP;
                    break;
                case "DVM Water(20HP)":
                    _modelType = OutdoorModelType.Dvm_Water_20HP;
                    break;
                case "DVM Water(6,8,10HP)":
                    _modelType = OutdoorModelType.Dvm_Water_6810HP;
                    break;
                case "DVM+":
                    _modelType = OutdoorModelType.Dvmp;
                    break;
                case "DVM+2":
                    _modelType = OutdoorModelType.Dvmp2;
                    break;
                case "DVM+3 High Ambient":
                    _modelType = OutdoorModelType.Dvmp3_High;
                    break;
                case "DVM+3":
                    _modelType = OutdoorModelType.Dvmp3;
                    break;
                case "DVM+4 Up":
                    _modelType = OutdoorModelType.Dvmp4_Up;
                    break;
                case "DVM+4":
                    _modelType = OutdoorModelType.Dvmp4;
                    break;
                case "DVM":
                    _modelType = OutdoorModelType.Dvm;
                    break;
                case "EHS":
                    _modelType = OutdoorModelType.Ehs;
                    break;
                case "FJM+":
                    _modelType = OutdoorModelType.Fjmp;
                    break;
                case "FJM":
                    _modelType = OutdoorModelType.Fjm;
                    break;
                case "GHP-R410A-E":
                    _modelType = OutdoorModelType.Ghp_E;
                    break;
                case "GHP D Series":
                    _modelType = OutdoorModelType.Ghp_D;
                    break;
                case "Home DVM(2.5,3.5HP)":
                    _modelType = OutdoorModelType.Home_Dvm_23HP;
                    break;
                case "Home DVM(5HP)":
                    _modelType = OutdoorModelType.Home_Dvm_5HP;
                    break;
                case "DVM HR":
                    _modelType = OutdoorModelType.Dvm_HR;
                    break;
                case "DVM+2 HR":
                    _modelType = OutdoorModelType.Dvm_HR2;
                    break;
                case "RAC Inverter 485":
                    _modelType = OutdoorModelType.RacInverter_485;
                    break;
                case "RAC Inverter AC":
                    _modelType = OutdoorModelType.RacInverter_AC;
                    break;
                case "CAC Inverter(2011)":
                    _modelType = OutdoorModelType.CacInverter_2011;
                    break;
                case "CAC Inverter":
                    _modelType = OutdoorModelType.CacInverter;
                    break;
                case "CAC(Non-Inverter)":
                    _modelType = OutdoorModelType.CacNonInverter;
                    break;
                case "Super FJM(3HP)":
                    _modelType = OutdoorModelType.SuperFjm_3HP;
                    break;
                case "Super FJM(4,5,6HP)":
                    _modelType = OutdoorModelType.SuperFjm_456HP;
                    break;
                case "DVM S":
                    _modelType = OutdoorModelType.DVM_S;
                    break;
                // "None" is mapped explicitly; like other types missing from the layout switches,
                // it gets no labels or rows.
                case "None":
                    _modelType = OutdoorModelType.None;
                    break;
            }
        }
    }
}
