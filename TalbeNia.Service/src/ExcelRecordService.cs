/*
 * Records periodic snapshots of every device's gadget values into an Excel workbook, one sheet per
 * device keyed by device type and user address. Start builds the workbook, subscribes to device
 * additions and starts a WinForms timer. Each tick appends one timestamped row per device, and
 * every fifth tick saves the workbook into a folder named by date. Between saves the file stays
 * open with read-only sharing. A saved file over 3 MB ends that recording and starts a new one
 * with the same BackupInfo; Stop saves once more and unsubscribes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using C1.C1Excel;
using System.Threading;
using System.Drawing;

using System.Windows.Forms;
using TalbeNia.Shared;
using System.Diagnostics;
using TalbeNia.Shared.IO;

namespace TalbeNia.Service
{
	public class ExcelRecordService
	{
		private C1XLBook _workBook;
		private BackupInfo _backupInfo;

		private System.Windows.Forms.Timer _timer = new System.Windows.Forms.Timer();
		private int _timerLoopCount = 0;
		/// <summary>
		/// Ticks between saves; with the default 10-second interval the file is written every 50
		/// seconds.
		/// </summary>
		private int _saveCount = 5;
		private int _newFileCount = 5;

		private bool _isStarted = false;
		private string _filePath;

		/// <summary>
		/// Row 0 holds headers, so data starts at row 1; one counter serves all sheets.
		/// </summary>
		private int _rowCount = 1;

		private bool Print = true;

		private SortedList<string, XLSheet> _sortedSheets;

		/// <summary>
		/// Held after each save so other processes can only read the file; released before the next
		/// save and in FinishRecord.
		/// </summary>
		private FileStream _readOnlyFileLock = null;

		private bool isStarted = false;

		public ExcelRecordService()
		{

		}

		private void StartRecord(BackupInfo info)
		{
			// The yyyy-MM-dd folder comes from the start time, so a recording that runs past
			// midnight stays in its first day's folder.
			string backupPath = info.BackupDirectory + @"\" + System.DateTime.Now.ToString("yyyy-MM-dd");
			if (!Directory.Exists(backupPath))
			{
				Directory.CreateDirectory(backupPath);
			}

			string fileName = IOPath.GenerateFileName(info.ModelName, "xls", "Trend", false);
			
			_filePath = backupPath + @"\" + fileName;
			
			// SheetCompare sets the order in which ExportToFile re-adds the sheets.
			_sortedSheets = new SortedList<string, XLSheet>(new SheetCompare());

			_workBook = new C1XLBook();
			_workBook.Author = "Quavilor S-NET pro";

			// Devices present now get sheets here; later ones arrive through DeviceAdded.
			foreach (DeviceUnit device in ServiceManager.DeviceUnitService.Devices.Values)
			{
				ApplyNewDevice(device);
			}

			ServiceManager.ServiceStateChanged +=new EventHandler<ServiceStateEventArgs>(ServiceManager_ServiceStateChanged);
			ServiceManager.DeviceUnitService.DeviceAdded +=new EventHandler<DeviceAddedEventArgs>(DeviceUnitService_DeviceAdded);
			
			_timer = new System.Windows.Forms.Timer();
			// The stored interval is in seconds.
			_timer.Interval = ServiceManager.ConfigService.GetExcelRecordInterval() * 1000;
			_timer.Tick +=new EventHandler(_timer_Tick);

			_timer.Start();
		}

		void _timer_Tick(object sender, EventArgs e)
		{
			if (ServiceManager.DeviceUnitService.Devices.Values.Count == 0) return;
			
			string key;
			XLSheet dSheet;
			int colIndex;

			// Other code taking DevicesLock is kept out while the rows are written.
			lock (ServiceManager.DeviceUnitService.DevicesLock)
			{
				foreach (DeviceUnit device in ServiceManager.DeviceUnitService.Devices.Values)
				{
					key = device.DeviceType + " " + device.UserAddress;
					// The indexer throws for a key with no sheet, so every device must have passed
					// through ApplyNewDevice.
					dSheet = _sortedSheets[key];
					colIndex = 1;

                    foreach (GadgetEntity entity in device.GadgetEntities)
					{
                        // Doubles are stored as numbers rounded to one decimal, e.g. 3.14159
                        // becomes 3.1; any other value is written as text.
                        if (entity.Value != null && entity.Value.GetType() == typeof(double))
                        {
                            double val = (double)entity.Value;
                            val = Math.Round(val, 1);
                            dSheet[_rowCount, colIndex++].Value = val;
                            continue;
                        }
                        
                        dSheet[_rowCount, colIndex++].Value = entity.ToString();						
					}

                    XLStyle style = new XLStyle(_workBook);
                    style.BorderRight = XLLineStyleEnum.Double;
                    style.BorderBottom = XLLineStyleEnum.Thin;
                    style.AlignHorz = XLAlignHorzEnum.Center;
                    style.Format = "HH:mm:ss";
                    style.BackColor = Color.LightGray;
                    
                    dSheet[_rowCount, 0].Style = style;
					dSheet[_rowCount, 0].Value = System.DateTime.Now;
				}
			}

			_rowCount++;
			_timerLoopCount++;

			// Export failures only reach debug output, and the counter resets either way, so the
			// next attempt comes five ticks later.
			if (_timerLoopCount == _saveCount)
			{
				try
				{
					ExportToFile();
				}
				catch (Exception ex)
				{
					Debug.WriteLine(ex.Message);
				}
				finally
				{
					_timerLoopCount = 0;
				}
			}
		}

		private void ApplyNewDevice(DeviceUnit thisDeviceUnit)
		{
			Debug.WriteLineIf(Print, "Excel Device Added : " + thisDeviceUnit.UserAddress);

			string key = thisDeviceUnit.DeviceType + " " + thisDeviceUnit.UserAddress;
			
			// Keys must be unique; SortedList.Add throws if two devices share type and address.
			XLSheet currentSheet = _workBook.Sheets.Add(key);
			_sortedSheets.Add(key, currentSheet);
			
			XLColumn column = new XLColumn();
			column.Width = 70;

            XLStyle style = new XLStyle(_workBook);
            style.BackColor = Color.Orange;
            style.Font = new Font("Arial", 10, FontStyle.Bold);
            style.AlignHorz = XLAlignHorzEnum.Center;
            style.AlignVert = XLAlignVertEnum.Center;
            style.BorderBottom = XLLineStyleEnum.Double;
            style.BorderRight = XLLineStyleEnum.Thin;
            style.Rotation = 180;
            
			currentSheet.Columns.Add(column);

            currentSheet[0, 0].SetValue("Time", style);

			int index = 1;
			XLColumn itemColumn;

            // Columns follow GadgetEntities order, which the tick relies on when it writes values
            // from column 1.
            foreach (GadgetEntity entity in thisDeviceUnit.GadgetEntities)
			{
				itemColumn = new XLColumn();
				itemColumn.Style = GetContentStyle();
				itemColumn.Width = 40;

				currentSheet.Columns.Add(itemColumn);

				currentSheet[0, index].Value = entity.Name;
				currentSheet[0, index].Style = GetHeaderStyle();

				index++;
			}
		}

		private XLStyle GetHeaderStyle()
		{
            XLStyle style = new XLStyle(_workBook);
            style.BackColor = Color.Yellow;
            style.Font = new Font("Arial", 10, FontStyle.Bold);
            style.AlignHorz = XLAlignHorzEnum.Center;
            style.AlignVert = XLAlignVertEnum.Center;
            style.BorderBottom = XLLineStyleEnum.Double;
            style.BorderRight = XLLineStyleEnum.Thin;
            style.Rotation = 180;
            return style;
		}

		private XLStyle GetContentStyle()
		{
			XLStyle contentStyle = new XLStyle(_workBook);
			contentStyle.AlignHorz = XLAlignHorzEnum.Center;
			contentStyle.AlignVert = XLAlignVertEnum.Center;
			return contentStyle;
		}

		private void FinishRecord()
		{
			ServiceManager.ServiceStateChanged -=new EventHandler<ServiceStateEventArgs>(ServiceManager_ServiceStateChanged);
			ServiceManager.DeviceUnitService.DeviceAdded -=new EventHandler<DeviceAddedEventArgs>(DeviceUnitService_DeviceAdded);
			_isStarted = false;

			_rowCount = 1;
			_timerLoopCount = 0;
			_saveCount = 5;
			_newFileCount = 5;

			_timer.Stop();

			_timer.Tick -=new EventHandler(_timer_Tick);

			if (_readOnlyFileLock != null)
			{
				_readOnlyFileLock.Close();
				_readOnlyFileLock = null;
			}
		}

		private void ExportToFile()
		{
			// Nothing is written until some device has a sheet.
			if (_sortedSheets.Count == 0) return;
			
			// Rebuilds the workbook's sheet collection in SortedList order before saving.
			_workBook.Sheets.Clear();

			foreach (XLSheet sheet in _sortedSheets.Values)
			{
				_workBook.Sheets.Add(sheet);
			}

			// The held stream shares only read access, so it is closed before Save writes the
			// file.
			if (_readOnlyFileLock != null)
			{
				_readOnlyFileLock.Close();
				_readOnlyFileLock = null;
			}

			_workBook.Save(_filePath);

			_readOnlyFileLock = File.Open(_filePath, FileMode.Open, FileAccess.Write, FileShare.Read);
			
			FileInfo fileInfo = new FileInfo(_filePath);

			// 3145728 bytes is 3 * 1024 * 1024; a larger file ends this recording, and Start opens
			// a new workbook and file path.
			if (fileInfo.Length > 3145728)
			{
				_isStarted = false;
				FinishRecord();
				Start(_backupInfo);
			}
		}

		private void DeviceUnitService_DeviceAdded(object sender, DeviceAddedEventArgs e)
		{
			DeviceUnit device = ServiceManager.DeviceUnitService.GetDeviceUnit(e.Address);

			ApplyNewDevice(device);
		}

		private void ServiceManager_ServiceStateChanged(object sender, ServiceStateEventArgs e)
		{
			Debug.WriteLine("Status Changed : " + e.State);
		}

		public void Start(BackupInfo info)
		{
			_backupInfo = info;

			StartRecord(info);

			_isStarted = true;
		}

		public void Stop()
		{
			// Only a started recording is exported, so Stop before Start only clears the flag.
			if (_isStarted)
			{
				ExportToFile();
				FinishRecord();
			}

			_isStarted = false;
		}

		public int Interval
		{
			// Value in seconds, applied to the current timer.
			set { _timer.Interval = value * 1000; }
		}
	}
}
