// Stand-in for Infragistics' UltraStatusBar (Infragistics.Win.UltraWinStatusBar), which can't be
// had here: a Windows Forms StatusBar showing its panels, which are found by key.
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinStatusBar
{
    public enum PanelSizingMode
    {
        Fixed,
        Spring
    }

    public class UltraStatusPanel : StatusBarPanel
    {
        private string _key;

        public string Key
        {
            get { return _key; }
            set
            {
                _key = value;
                Name = value;
            }
        }

        public PanelSizingMode SizingMode
        {
            get { return AutoSize == StatusBarPanelAutoSize.Spring ? PanelSizingMode.Spring : PanelSizingMode.Fixed; }
            set { AutoSize = value == PanelSizingMode.Spring ? StatusBarPanelAutoSize.Spring : StatusBarPanelAutoSize.None; }
        }
    }

    public class StatusPanelsCollection
    {
        private StatusBar _statusBar;
        private Dictionary<string, UltraStatusPanel> _byKey = new Dictionary<string, UltraStatusPanel>(System.StringComparer.OrdinalIgnoreCase);

        internal StatusPanelsCollection(StatusBar statusBar)
        {
            _statusBar = statusBar;
        }

        public UltraStatusPanel this[string key]
        {
            get { return _byKey[key]; }
        }

        public void AddRange(UltraStatusPanel[] panels)
        {
            foreach (UltraStatusPanel panel in panels)
            {
                _byKey.Add(panel.Key, panel);
            }
            _statusBar.Panels.AddRange(panels);
        }
    }

    public class UltraStatusBar : StatusBar, ISupportInitialize
    {
        private StatusPanelsCollection _panels;

        public UltraStatusBar()
        {
            ShowPanels = true;
            SizingGrip = false;
            _panels = new StatusPanelsCollection(this);
        }

        public new StatusPanelsCollection Panels
        {
            get { return _panels; }
        }

        public void BeginInit()
        {
        }

        /// <summary>
        /// Both calls do nothing in this stub, so panels added between BeginInit and EndInit are
        /// shown at once, whereas Infragistics controls hold back such work until EndInit.
        /// </summary>
        public void EndInit()
        {
        }
    }
}
