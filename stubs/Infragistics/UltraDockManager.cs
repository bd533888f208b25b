// Stand-in for Infragistics' UltraDockManager (Infragistics.Win.UltraWinDock), which can't be had
// here. Each dock area is a Windows Forms panel docked to an edge of the host's client area, with a
// splitter beside it, or filling what the others leave; each pane in it shows a caption bar with a
// close button above its control.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinDock
{
    public enum DockedLocation
    {
        DockedLeft,
        DockedRight,
        DockedTop,
        DockedBottom,
        /// <summary>
        /// Stand-in only: the area takes the space the docked areas leave, as the real library's
        /// document area does.
        /// </summary>
        DockedFill
    }

    public enum ChildPaneStyle
    {
        /// <summary>
        /// The panes follow each other along the area's edge; the last takes the rest.
        /// </summary>
        Split,
        /// <summary>
        /// One tab per pane.
        /// </summary>
        TabGroup
    }

    public class UltraDockManager : Component
    {
        private Control _hostControl;
        private DockAreasCollection _dockAreas;
        internal Panel Host = new Panel();

        public UltraDockManager()
        {
            Host.Dock = DockStyle.Fill;
            _dockAreas = new DockAreasCollection(this);
        }

        public UltraDockManager(IContainer container)
            : this()
        {
            container.Add(this);
        }

        /// <summary>
        /// The form whose client area, below any control docked before, holds the dock areas.
        /// </summary>
        public Control HostControl
        {
            get { return _hostControl; }
            set
            {
                _hostControl = value;
                value.Controls.Add(Host);
                Host.BringToFront();
            }
        }

        public DockAreasCollection DockAreas
        {
            get { return _dockAreas; }
        }

        /// <summary>
        /// The panes docked in all areas.
        /// </summary>
        public IEnumerable<DockableControlPane> ControlPanes
        {
            get
            {
                List<DockableControlPane> panes = new List<DockableControlPane>();
                foreach (DockAreaPane area in _dockAreas)
                {
                    panes.AddRange(area.Panes);
                }
                return panes;
            }
        }

        /// <summary>
        /// Raised when a pane is activated: by its Activate, or by a click on its caption or its
        /// control.
        /// </summary>
        public event ControlPaneEventHandler PaneActivate;

        /// <summary>
        /// The panes in the order they were last activated, the active one last.
        /// </summary>
        private List<DockableControlPane> _activated = new List<DockableControlPane>();

        /// <summary>
        /// Shows the pane's caption as the active one and raises PaneActivate.
        /// </summary>
        internal void ActivatePane(DockableControlPane pane)
        {
            _activated.Remove(pane);
            _activated.Add(pane);
            foreach (DockableControlPane other in ControlPanes)
            {
                other.CaptionBar.BackColor = other == pane ? SystemColors.ActiveCaption : SystemColors.InactiveCaption;
            }
            if (PaneActivate != null) PaneActivate(this, new ControlPaneEventArgs(pane));
        }

        /// <summary>
        /// Forgets a closed pane; when it was the active one, the pane active before it is
        /// activated, as a docking manager does.
        /// </summary>
        internal void PaneClosed(DockableControlPane pane)
        {
            bool wasActive = _activated.Count > 0 && _activated[_activated.Count - 1] == pane;
            _activated.Remove(pane);
            if (wasActive && _activated.Count > 0) ActivatePane(_activated[_activated.Count - 1]);
        }
    }

    public enum PropertyIds
    {
        Closed
    }

    public class ControlPaneEventArgs : EventArgs
    {
        private DockableControlPane _pane;

        public ControlPaneEventArgs(DockableControlPane pane)
        {
            _pane = pane;
        }

        public DockableControlPane Pane
        {
            get { return _pane; }
        }
    }

    public delegate void ControlPaneEventHandler(object sender, ControlPaneEventArgs e);

    public class PaneSettings
    {
        /// <summary>
        /// Kept only; every pane shows its close button.
        /// </summary>
        public DefaultableBoolean AllowClose { get; set; }
    }

    public class DockAreasCollection : IEnumerable<DockAreaPane>
    {
        private UltraDockManager _manager;
        private List<DockAreaPane> _areas = new List<DockAreaPane>();

        internal DockAreasCollection(UltraDockManager manager)
        {
            _manager = manager;
        }

        public int Count
        {
            get { return _areas.Count; }
        }

        /// <summary>
        /// Docks the area inside the areas added before it; filling areas stay innermost.
        /// </summary>
        public void Add(DockAreaPane area)
        {
            _areas.Add(area);
            area.Manager = _manager;
            _manager.Host.Controls.Add(area.Panel);
            area.Panel.BringToFront();
            if (area.DockedLocation != DockedLocation.DockedFill)
            {
                _manager.Host.Controls.Add(area.Splitter);
                area.Splitter.BringToFront();
            }
            // Docking runs from the last control to the first, so a filling area must come first.
            foreach (DockAreaPane other in _areas)
            {
                if (other.DockedLocation == DockedLocation.DockedFill) other.Panel.BringToFront();
            }
        }

        public void Remove(DockAreaPane area)
        {
            _areas.Remove(area);
            area.Manager = null;
            _manager.Host.Controls.Remove(area.Splitter);
            _manager.Host.Controls.Remove(area.Panel);
        }

        public IEnumerator<DockAreaPane> GetEnumerator()
        {
            return _areas.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _areas.GetEnumerator();
        }
    }

    public class DockAreaPane
    {
        private DockedLocation _dockedLocation;
        private DockablePanesCollection _panes;
        private TabControl _tabs;
        internal Panel Panel = new Panel();
        internal Splitter Splitter = new Splitter();

        public DockAreaPane(DockedLocation dockedLocation)
        {
            _dockedLocation = dockedLocation;
            _panes = new DockablePanesCollection(this);
            DockStyle dock = DockStyle.Left;
            switch (dockedLocation)
            {
                case DockedLocation.DockedRight: dock = DockStyle.Right; break;
                case DockedLocation.DockedTop: dock = DockStyle.Top; break;
                case DockedLocation.DockedBottom: dock = DockStyle.Bottom; break;
                case DockedLocation.DockedFill: dock = DockStyle.Fill; break;
            }
            Panel.Dock = dock;
            if (dock != DockStyle.Fill) Splitter.Dock = dock;
        }

        public DockedLocation DockedLocation
        {
            get { return _dockedLocation; }
        }

        public DockablePanesCollection Panes
        {
            get { return _panes; }
        }

        public ChildPaneStyle ChildPaneStyle { get; set; }

        internal UltraDockManager Manager { get; set; }

        private bool IsSideBySide
        {
            get { return _dockedLocation == DockedLocation.DockedTop || _dockedLocation == DockedLocation.DockedBottom; }
        }

        /// <summary>
        /// Puts the pane on a tab of its own, or among the split panes.
        /// </summary>
        internal void Show(DockableControlPane pane)
        {
            if (ChildPaneStyle != ChildPaneStyle.TabGroup)
            {
                Panel.Controls.Add(pane.Panel);
                Arrange();
                return;
            }
            if (_tabs == null)
            {
                _tabs = new TabControl();
                _tabs.Dock = DockStyle.Fill;
                Panel.Controls.Add(_tabs);
            }
            TabPage page = new TabPage(pane.Text);
            pane.Panel.Dock = DockStyle.Fill;
            page.Controls.Add(pane.Panel);
            _tabs.TabPages.Add(page);
        }

        internal void Hide(DockableControlPane pane)
        {
            if (ChildPaneStyle != ChildPaneStyle.TabGroup)
            {
                Panel.Controls.Remove(pane.Panel);
                Arrange();
                return;
            }
            TabPage page = (TabPage)pane.Panel.Parent;
            page.Controls.Remove(pane.Panel);
            _tabs.TabPages.Remove(page);
            page.Dispose();
            // Mono's tab control keeps the index when the selected page is taken off and leaves
            // the page now there hidden: it is selected afresh.
            int selected = _tabs.SelectedIndex;
            _tabs.SelectedIndex = -1;
            _tabs.SelectedIndex = selected;
        }

        /// <summary>
        /// Sizes the area to its largest pane and lays the split panes out in their order.
        /// </summary>
        private void Arrange()
        {
            int extent = 0;
            for (int i = 0; i < _panes.Count; i++)
            {
                DockableControlPane pane = _panes[i];
                extent = Math.Max(extent, IsSideBySide ? pane.Size.Height + pane.CaptionHeight : pane.Size.Width);
                pane.Panel.Dock = i == _panes.Count - 1 ? DockStyle.Fill : (IsSideBySide ? DockStyle.Left : DockStyle.Top);
                pane.Panel.Size = pane.Size;
                pane.Panel.BringToFront();
            }
            if (IsSideBySide)
                Panel.Height = extent;
            else
                Panel.Width = extent;
        }
    }

    public class DockablePanesCollection : IEnumerable<DockableControlPane>
    {
        private DockAreaPane _area;
        private List<DockableControlPane> _panes = new List<DockableControlPane>();

        internal DockablePanesCollection(DockAreaPane area)
        {
            _area = area;
        }

        public int Count
        {
            get { return _panes.Count; }
        }

        public DockableControlPane this[int index]
        {
            get { return _panes[index]; }
        }

        public void Add(DockableControlPane pane)
        {
            _panes.Add(pane);
            pane.Area = _area;
            _area.Show(pane);
        }

        public void Remove(DockableControlPane pane)
        {
            _panes.Remove(pane);
            pane.Area = null;
            _area.Hide(pane);
        }

        public IEnumerator<DockableControlPane> GetEnumerator()
        {
            return _panes.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _panes.GetEnumerator();
        }
    }

    /// <summary>
    /// A pane holding one control under a caption bar whose button closes the pane; the close
    /// button then raises SubObjectPropChanged with PropertyIds.Closed.
    /// </summary>
    public class DockableControlPane
    {
        private string _key;
        private Control _control;
        private Label _caption = new Label();
        private PaneSettings _settings = new PaneSettings();
        internal Panel Panel = new Panel();
        internal Panel CaptionBar = new Panel();
        internal int CaptionHeight = 20;

        public DockableControlPane(string key)
        {
            _key = key;

            Panel captionBar = CaptionBar;
            captionBar.Dock = DockStyle.Top;
            captionBar.Height = CaptionHeight;
            captionBar.BackColor = SystemColors.ActiveCaption;
            captionBar.ForeColor = SystemColors.ActiveCaptionText;

            _caption.Dock = DockStyle.Fill;
            _caption.TextAlign = ContentAlignment.MiddleLeft;

            Label closeButton = new Label();
            closeButton.Text = "X";
            closeButton.TextAlign = ContentAlignment.MiddleCenter;
            closeButton.BorderStyle = BorderStyle.FixedSingle;
            closeButton.Cursor = Cursors.Hand;
            closeButton.Dock = DockStyle.Right;
            closeButton.Width = CaptionHeight;
            closeButton.Click += (sender, e) =>
            {
                Close();
                if (SubObjectPropChanged != null) SubObjectPropChanged(new Infragistics.Shared.PropChangeInfo(this, PropertyIds.Closed));
            };
            _caption.Click += (sender, e) => Activate();

            captionBar.Controls.Add(_caption);
            captionBar.Controls.Add(closeButton);
            Panel.Controls.Add(captionBar);
        }

        public string Key
        {
            get { return _key; }
        }

        public string Text
        {
            get { return _caption.Text; }
            set { _caption.Text = value; }
        }

        public object Tag { get; set; }

        public PaneSettings Settings
        {
            get { return _settings; }
        }

        public event Infragistics.Shared.SubObjectPropChangeEventHandler SubObjectPropChanged;

        /// <summary>
        /// The pane's extent while docked: its height in a top or bottom area, its width at a side.
        /// </summary>
        public Size Size { get; set; }

        public Control Control
        {
            get { return _control; }
            set
            {
                if (_control != null) Panel.Controls.Remove(_control);
                _control = value;
                // With no size given, the pane takes the control's own size.
                if (Size.IsEmpty) Size = _control.Size;
                _control.Dock = DockStyle.Fill;
                Panel.Controls.Add(_control);
                _control.BringToFront();
                _control.MouseDown += (sender, e) => Activate();
            }
        }

        public void Activate()
        {
            if (Area != null && Area.Manager != null) Area.Manager.ActivatePane(this);
        }

        internal DockAreaPane Area { get; set; }

        /// <summary>
        /// Takes the pane out of its area, and the area out of the manager once it is empty.
        /// </summary>
        public void Close()
        {
            DockAreaPane area = Area;
            if (area == null) return;
            UltraDockManager manager = area.Manager;
            area.Panes.Remove(this);
            if (area.Panes.Count == 0 && manager != null) manager.DockAreas.Remove(area);
            if (manager != null) manager.PaneClosed(this);
        }
    }
}
