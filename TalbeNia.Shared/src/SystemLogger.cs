/*
 * Writes diagnostic messages through Trace to a timestamped log file in a folder under the user's
 * documents. The file is opened lazily on the first WriteLine. All logging state is static; a
 * private singleton exists only to own a one-minute timer that stops and restarts logging after
 * the date changes, so each day gets a new file. Each Start that opens a file also trims the
 * folder once its files exceed 2 GB. A console window can be attached as an extra trace listener.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Text;
using System.Timers;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace TalbeNia.Shared
{
    public class SystemLogger
    {
        public enum LogLevel { Normal, Network };

        private static bool _isConsoleOpen = false;
        private static bool _isLogging = false;
        private static SystemLogger instance;
        private static TextWriterTraceListener _consoleTraceListener;
        private static TextWriterTraceListener _logWriter;
        private static System.Timers.Timer _timer;
        private static DateTime _startTime;

        /// <summary>
        /// Personal is the user's documents folder. The path ends with a separator so that file
        /// names can be appended directly.
        /// </summary>
        private static string _logFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\S-NET pro\\LOG\\";

        /// <summary>
        /// Both limits are in bytes and are compared with the summed size of the files directly in
        /// the log folder.
        /// </summary>
        private static long MaxFolderSize = 2000000000; // 2 GB
        private static long CutdownFolderSize = 1000000000; // 1 GB
        private static double TimerInterval = 60000; // 1 minute

        private delegate void AsyncRemoveExpiredFiles();

        public static LogLevel Level = LogLevel.Normal;

        #region DllImport

        [DllImport("kernel32.dll")]
        private static extern bool AllocConsole();
        [DllImport("kernel32.dll")]
        private static extern bool FreeConsole();

        #endregion DllImport

        #region Constructor

        /// <summary>
        /// The timer starts with the instance and is never stopped here. Its Elapsed callback runs
        /// on a thread-pool thread.
        /// </summary>
        private SystemLogger()
        {
            _timer = new System.Timers.Timer(TimerInterval);
            _timer.Elapsed += new ElapsedEventHandler(_timer_Elapsed);
            _timer.Start();
        }

        /// <summary>
        /// Creates the instance on first use, even when logging is already running, so the
        /// day-change timer always starts before the first log file is opened. Start and Stop run
        /// one at a time, so the timer's restart and a first WriteLine open one file between them.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private static void Start()
        {
            if (instance == null)
                instance = new SystemLogger();

            if (_isLogging) // 중복실행 방지 코드추가
                return;

            if (!Directory.Exists(_logFolderPath))
                Directory.CreateDirectory(_logFolderPath);

            // _startTime records which day this file belongs to, and the timer compares its date
            // with today. A start at 14:05:09 produces a name ending in 14.05.09.log, with dots
            // used in the time part.
            _startTime = DateTime.Now;
            string logFileName = _startTime.ToString("yyyy-MM-dd HH.mm.ss") + ".log";
            string logFilePath = _logFolderPath + logFileName;

            Stream logFileStream = File.Create(logFilePath);

            // The listener owns the file stream, so closing the listener in Stop closes the file.
            _logWriter = new TextWriterTraceListener(logFileStream);

            Trace.Listeners.Add(_logWriter);
            _isLogging = true;

            // DynamicInvoke runs the delegate on the calling thread, so the cleanup finishes
            // before Start returns.
            AsyncRemoveExpiredFiles remover = new AsyncRemoveExpiredFiles(RemoveExpiredFiles);
            remover.DynamicInvoke();
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public static void Stop()
        {
            if (!_isLogging) // 중복실행 방지 코드추가
                return;

            // Flushing before removal makes pending output reach the file before its stream is
            // closed.
            Trace.Flush();
            // Only the file listener goes; its stream is closed so the next Start opens a new file.
            Trace.Listeners.Remove(_logWriter);
            _logWriter.Close();

            _isLogging = false;
            // kernel32 is there only on Windows.
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                FreeConsole();  // 프로그램 종료시 콘솔창 CLOSE
        }
        #endregion Constructor

        #region Public ------------------------

        /// <summary>
        /// The stack trace, not a line number, follows the "Line" label. The text goes to Trace and
        /// to Debug, and it also appears in a message box when showMessage is set.
        /// </summary>
        public static void WriteLine(Exception e, bool showMessage)
        {
            // This check runs outside the Start lock, but Start checks again inside the lock, so
            // two first writes that race still open a single file.
            if (!_isLogging)
                Start();

            StringBuilder message = new StringBuilder(DateTime.Now.ToString("HH:mm:ss"));
            message.Append("  MESSAGE : ");
            message.Append(e.Message);
            message.Append(" Line : ");
            message.Append(e.StackTrace);

            Trace.WriteLine(message.ToString() + "\r\n");
            Debug.WriteLine(message.ToString());
            Trace.Flush();

            if (showMessage)
                MessageBox.Show(message.ToString());
        }

        public static void WriteLine(string userMessage)
        {
            WriteLine(userMessage, false);
        }

        public static void WriteLine(string userMessage, bool showMessage)
        {
            if (!_isLogging) // 중복실행 방지 코드추가
                Start();

            // Frame 1 is the method that called this overload, and frame 2 is that method's
            // caller. Through the one-argument overload, frame 1 is that overload itself and frame
            // 2 is the real caller. A StackTrace built without file information gives a null file
            // name, and appending null adds nothing.
            StackTrace stackTrace = new StackTrace();
            StackFrame frame = stackTrace.GetFrame(1);
            StringBuilder message = new StringBuilder(DateTime.Now.ToString("HH:mm:ss"));
            message.Append(frame.GetFileName());
            message.Append(" : ");
            message.Append(userMessage);
            message.Append(" --- ");
            message.Append(System.Threading.Thread.CurrentThread.Name + " [");
            message.Append(frame.GetMethod().Name + "] ");

            // The frame-2 method name is added only when the stack has more than two frames.
            if (stackTrace.FrameCount > 2)
            {
                message.Append("[" + stackTrace.GetFrame(2).GetMethod().Name + "]");
            }

            Trace.WriteLine(message.ToString() + "\n");
            Trace.Flush();

            if (showMessage)
                MessageBox.Show(message.ToString());
        }

        /// <summary>
        /// The console listener is separate from the file listener, so console output carries on
        /// while the file is closed and reopened at a date change.
        /// </summary>
        public static void OpenConsole()
        {
            AllocConsole();
            _consoleTraceListener = new TextWriterTraceListener(Console.Out);
            Trace.Listeners.Add(_consoleTraceListener);

            _isConsoleOpen = true;
        }

        /// <summary>
        /// Removes only the console listener. The file listener and its file stay open.
        /// </summary>
        public static void CloseConsole()
        {
            FreeConsole();
            Trace.Listeners.Remove(_consoleTraceListener);
            _isConsoleOpen = false;
        }

        #endregion Public

        #region Private

        /// <summary>
        /// Does nothing until the folder's files total more than 2 GB. It then deletes .log files
        /// in the order the file system lists them, measuring the folder again after each one,
        /// until the total falls below 1 GB. Files that fail to delete are skipped silently.
        /// </summary>
        private static void RemoveExpiredFiles()
        {
            if (GetFolderSize(_logFolderPath) <= MaxFolderSize)
                return;

            String[] logFiles = Directory.GetFileSystemEntries(_logFolderPath, "*.log");

            foreach (string logFilePath in logFiles)
            {
                try
                {
                    File.Delete(logFilePath);
                }
                catch
                {
                }

                if (GetFolderSize(_logFolderPath) < CutdownFolderSize)
                    break;
            }
        }

        /// <summary>
        /// Counts only files directly in the folder. Subfolders are not included.
        /// </summary>
        private static long GetFolderSize(String folderPath)
        {
            long folderSize = 0;
            DirectoryInfo di = new DirectoryInfo(folderPath);

            // 디렉토리에 있는 파일들의 총 크기
            FileInfo[] fiArr = di.GetFiles();

            foreach (FileInfo fi in fiArr)
            {
                folderSize += fi.Length;
            }

            return folderSize; // 구해진 디렉토리에 속해있는 파일의 총 용량
        }

        #endregion Private

        /// <summary>
        /// Runs once a minute. When the current file was started on an earlier day, Stop and Start
        /// open a new file for today. For example, a file started at 23:59:30 is replaced at the
        /// first tick after midnight.
        /// </summary>
        private void _timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            if (!_isLogging) // 중복실행 방지 코드추가
                return;

            if (_startTime.Date != DateTime.Today)
            {
                Stop();
                Start();
            }
        }
    }
}
