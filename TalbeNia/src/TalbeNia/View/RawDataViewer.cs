using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace TalbeNia.View
{
    /// <summary>
    /// Lists the frames received and sent, one line each: time, direction and the bytes in hex,
    /// the newest at the bottom.
    /// </summary>
    public class RawDataViewer : Form
    {
        /// <summary>
        /// The oldest lines go once the list holds this many.
        /// </summary>
        private const int MaxLines = 2000;

        private ListBox _uiFrameList;

        /// <summary>
        /// The lines of the frames come in batches, a few times a second, so that the list keeps up
        /// with the line.
        /// </summary>
        private List<string> _pendingLines = new List<string>();
        private Timer _addTimer = new Timer();

        public RawDataViewer()
        {
            InitializeComponent();
            _addTimer.Interval = 250;
            _addTimer.Tick += (sender, e) => AddPendingLines();
            _addTimer.Start();
            this.FormClosed += (sender, e) => _addTimer.Dispose();
        }

        public void AddFrame(DateTime time, bool isSent, byte[] frame)
        {
            StringBuilder line = new StringBuilder(time.ToString("HH:mm:ss.fff"));
            line.Append(isSent ? "  TX " : "  RX ");
            foreach (byte value in frame)
            {
                line.Append(' ').Append(value.ToString("X2"));
            }
            _pendingLines.Add(line.ToString());
        }

        private void AddPendingLines()
        {
            if (_pendingLines.Count == 0) return;

            _uiFrameList.BeginUpdate();
            _uiFrameList.Items.AddRange(_pendingLines.ToArray());
            _pendingLines.Clear();
            while (_uiFrameList.Items.Count > MaxLines)
            {
                _uiFrameList.Items.RemoveAt(0);
            }
            _uiFrameList.TopIndex = _uiFrameList.Items.Count - 1;
            _uiFrameList.EndUpdate();
        }

        private void InitializeComponent()
        {
            this._uiFrameList = new ListBox();
            this._uiFrameList.Dock = DockStyle.Fill;
            this._uiFrameList.IntegralHeight = false;
            this._uiFrameList.Font = new Font(FontFamily.GenericMonospace, 9f);
            this.Controls.Add(this._uiFrameList);

            this.Text = "Raw Data Viewer";
            this.Size = new Size(560, 420);
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
        }
    }
}
