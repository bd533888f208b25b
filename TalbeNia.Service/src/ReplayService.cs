using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using TalbeNia.Shared;

namespace TalbeNia.Service
{
    /// <summary>
    /// Plays a recording (.dvr) through the same decoding as the serial line, at the recorded
    /// pace. Load the file, select the project its key names, then StartProject(FileReplay) starts
    /// the playing; Pause keeps the position, Stop goes back to the start.
    /// </summary>
    public class ReplayService
    {
        private List<long> _times = new List<long>();
        private List<byte[]> _frames = new List<byte[]>();
        private string _filePath;
        private string _projectKey;
        private int _position;
        private Thread _playThread;
        private ManualResetEvent _stopSignal = new ManualResetEvent(false);
        private SynchronizationContext _context;

        /// <summary>
        /// Started when playing starts or resumes, PauseButtonClick when paused, StopButtonClick
        /// when stopped or at the end of the recording.
        /// </summary>
        public event EventHandler<ReplayEventArgs> ReplayStateChanged;

        public ReplayService()
        {
        }

        public string FilePath
        {
            get { return _filePath; }
        }

        /// <summary>
        /// The key of the project the recording was made with (its first line).
        /// </summary>
        public string ProjectKey
        {
            get { return _projectKey; }
        }

        /// <summary>
        /// Reads a recording: line 1 "DVR1&lt;TAB&gt;key", then "milliseconds&lt;TAB&gt;frame bytes in hex".
        /// </summary>
        public bool Load(string filePath)
        {
            if (!FileControl.ValidDVRFile(filePath))
            {
                return false;
            }
            Stop();

            string[] lines = File.ReadAllLines(filePath, Encoding.UTF8);
            _times.Clear();
            _frames.Clear();
            for (int i = 1; i < lines.Length; i++)
            {
                string[] parts = lines[i].Split('\t');
                if (parts.Length != 2)
                {
                    continue;
                }
                string[] hex = parts[1].Split(' ');
                byte[] frame = new byte[hex.Length];
                for (int j = 0; j < hex.Length; j++)
                {
                    frame[j] = byte.Parse(hex[j], NumberStyles.HexNumber);
                }
                _times.Add(long.Parse(parts[0], CultureInfo.InvariantCulture));
                _frames.Add(frame);
            }
            _filePath = filePath;
            _projectKey = lines[0].Substring("DVR1\t".Length);
            _position = 0;
            return true;
        }

        /// <summary>
        /// Starts or resumes playing; false when no recording is loaded.
        /// </summary>
        public bool Play()
        {
            if (_filePath == null)
            {
                return false;
            }
            if (_playThread != null)
            {
                return true;
            }

            _context = SynchronizationContext.Current;
            _stopSignal.Reset();
            _playThread = new Thread(PlayFrames);
            _playThread.IsBackground = true;
            ServiceManager.CommunicationService.Status = CommunicationStatus.OnReplay;
            _playThread.Start(_playThread);
            RaiseStateChanged(ReplayActionType.Started);
            return true;
        }

        public void Pause()
        {
            if (StopThread())
            {
                ServiceManager.CommunicationService.Status = CommunicationStatus.ReplayPaused;
                RaiseStateChanged(ReplayActionType.PauseButtonClick);
            }
        }

        public void Stop()
        {
            bool wasPlaying = StopThread();
            _position = 0;
            if (wasPlaying || ServiceManager.CommunicationService.Status == CommunicationStatus.ReplayPaused)
            {
                ServiceManager.CommunicationService.Status = CommunicationStatus.ReplayPaused;
                RaiseStateChanged(ReplayActionType.StopButtonClick);
            }
        }

        private bool StopThread()
        {
            if (_playThread == null)
            {
                return false;
            }
            _stopSignal.Set();
            _playThread.Join();
            _playThread = null;
            return true;
        }

        /// <summary>
        /// Waits for each frame's recorded time, counted from the frame the playing started at.
        /// </summary>
        private void PlayFrames(object thread)
        {
            int position = _position;
            long startTime = position < _times.Count ? _times[position] : 0;
            Stopwatch watch = Stopwatch.StartNew();
            while (position < _frames.Count)
            {
                long wait = _times[position] - startTime - watch.ElapsedMilliseconds;
                if (_stopSignal.WaitOne(wait > 0 ? (int)wait : 0))
                {
                    return;
                }
                ServiceManager.CommunicationService.Deliver(_frames[position], DateTime.Now);
                position++;
                _position = position;
            }

            if (_context == null)
            {
                Finished(thread);
            }
            else
            {
                _context.Post(Finished, thread);
            }
        }

        private void Finished(object thread)
        {
            if (_playThread == thread)
            {
                _playThread = null;
                _position = 0;
                ServiceManager.CommunicationService.Status = CommunicationStatus.ReplayPaused;
                RaiseStateChanged(ReplayActionType.StopButtonClick);
            }
        }

        private void RaiseStateChanged(ReplayActionType actionType)
        {
            if (ReplayStateChanged != null)
            {
                ReplayStateChanged(this, new ReplayEventArgs(actionType));
            }
        }
    }
}
