// Stand-in for Infragistics' UltraToolbarsManager (Infragistics.Win.UltraWinToolbars), which can't
// be had here. The ribbon is drawn with Windows Forms controls: a menu strip whose first entry is
// the application menu, and below it a tab control with one tool strip per ribbon tab, its groups
// parted by separators. Keys are looked up ignoring case, as in the real library.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    public class UltraToolbarsManager : Component
    {
        private RootToolsCollection _tools;
        private OptionSetsCollection _optionSets = new OptionSetsCollection();
        private Ribbon _ribbon;
        private MenuStrip _menuStrip = new MenuStrip();
        internal TabControl TabControl = new TabControl();
        private Control _dockWithinContainer;

        public UltraToolbarsManager()
        {
            _tools = new RootToolsCollection(this);
            _ribbon = new Ribbon(this);

            ToolStripMenuItem applicationMenu = new ToolStripMenuItem("File");
            // Filled again at each opening, after BeforeApplicationMenuDropDown.
            applicationMenu.DropDownItems.Add(string.Empty);
            applicationMenu.DropDownOpening += (sender, e) =>
            {
                // This stub never reads the Cancel flag a handler sets, so the menu opens anyway,
                // unlike Infragistics, where setting Cancel keeps the application menu from
                // dropping down.
                if (BeforeApplicationMenuDropDown != null) BeforeApplicationMenuDropDown(this, new CancelEventArgs());
                for (int i = applicationMenu.DropDownItems.Count - 1; i >= 0; i--)
                {
                    applicationMenu.DropDownItems[i].Dispose();
                }
                foreach (ToolBase tool in _ribbon.ApplicationMenu.ToolAreaLeft.Tools)
                {
                    tool.AddItems(applicationMenu.DropDownItems, true);
                }
            };
            _menuStrip.Items.Add(applicationMenu);

            TabControl.Dock = DockStyle.Top;
            TabControl.Height = 96;
            TabControl.Selecting += (sender, e) =>
            {
                if (BeforeRibbonTabSelected != null && e.TabPage != null) BeforeRibbonTabSelected(this, new BeforeRibbonTabSelectedEventArgs((RibbonTab)e.TabPage.Tag));
            };
        }

        public UltraToolbarsManager(IContainer container)
            : this()
        {
            container.Add(this);
        }

        /// <summary>
        /// The form the ribbon is drawn on, at its top.
        /// </summary>
        public Control DockWithinContainer
        {
            get { return _dockWithinContainer; }
            set
            {
                _dockWithinContainer = value;
                value.Controls.Add(TabControl);
                value.Controls.Add(_menuStrip);
                // Docking runs from the last control to the first, so these two are moved last to
                // take the top edge before any other docked control.
                TabControl.SendToBack();
                _menuStrip.SendToBack();
            }
        }

        public RootToolsCollection Tools
        {
            get { return _tools; }
        }

        public OptionSetsCollection OptionSets
        {
            get { return _optionSets; }
        }

        public Ribbon Ribbon
        {
            get { return _ribbon; }
        }

        public event CancelEventHandler BeforeApplicationMenuDropDown;
        public event BeforeRibbonTabSelectedEventHandler BeforeRibbonTabSelected;
    }

    public class BeforeRibbonTabSelectedEventArgs : EventArgs
    {
        private RibbonTab _tab;

        public BeforeRibbonTabSelectedEventArgs(RibbonTab tab)
        {
            _tab = tab;
        }

        public RibbonTab Tab
        {
            get { return _tab; }
        }
    }

    public delegate void BeforeRibbonTabSelectedEventHandler(object sender, BeforeRibbonTabSelectedEventArgs e);

    /// <summary>
    /// A keyed list whose keys ignore case.
    /// </summary>
    public class KeyedList<T> : IEnumerable<T>
    {
        private List<T> _items = new List<T>();
        private Dictionary<string, T> _byKey = new Dictionary<string, T>(StringComparer.OrdinalIgnoreCase);

        public int Count
        {
            get { return _items.Count; }
        }

        public T this[string key]
        {
            get { return _byKey[key]; }
        }

        public T this[int index]
        {
            get { return _items[index]; }
        }

        public bool Exists(string key)
        {
            return _byKey.ContainsKey(key);
        }

        protected void Add(string key, T item)
        {
            _byKey.Add(key, item);
            _items.Add(item);
        }

        public IEnumerator<T> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    /// <summary>
    /// Every tool of a manager, one per key.
    /// </summary>
    public class RootToolsCollection : KeyedList<ToolBase>
    {
        private UltraToolbarsManager _manager;

        internal RootToolsCollection(UltraToolbarsManager manager)
        {
            _manager = manager;
        }

        public void Add(ToolBase tool)
        {
            Add(tool.Key, tool);
            tool.Manager = _manager;
        }

        public void AddRange(ToolBase[] tools)
        {
            foreach (ToolBase tool in tools)
            {
                Add(tool);
            }
        }
    }

    /// <summary>
    /// The tools placed in a menu, group or application menu area.
    /// </summary>
    public class ToolsCollection : IEnumerable<ToolBase>
    {
        private List<ToolBase> _tools = new List<ToolBase>();
        private Func<UltraToolbarsManager> _manager;
        private PopupMenuTool _ownerMenu;
        private Action _changed;

        internal ToolsCollection(Func<UltraToolbarsManager> manager, PopupMenuTool ownerMenu, Action changed)
        {
            _manager = manager;
            _ownerMenu = ownerMenu;
            _changed = changed;
        }

        public int Count
        {
            get { return _tools.Count; }
        }

        public ToolBase this[int index]
        {
            get { return _tools[index]; }
        }

        /// <summary>
        /// Places the manager's tool of that key here.
        /// </summary>
        public ToolBase AddTool(string key)
        {
            // This stub places the root tool object itself, so one tool shown in several places is
            // a single shared object, unlike Infragistics, where each placement gets its own
            // instance tool made from the root tool.
            return Add(_manager().Tools[key]);
        }

        public ToolBase Add(ToolBase tool)
        {
            _tools.Add(tool);
            if (_ownerMenu != null) tool.Owner = _ownerMenu;
            if (_changed != null) _changed();
            return tool;
        }

        public IEnumerator<ToolBase> GetEnumerator()
        {
            return _tools.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _tools.GetEnumerator();
        }
    }

    public class OptionSetsCollection : KeyedList<OptionSet>
    {
        public OptionSet Add(string key, bool allowAllUp)
        {
            OptionSet optionSet = new OptionSet(key);
            optionSet.AllowAllUp = allowAllUp;
            Add(key, optionSet);
            return optionSet;
        }
    }

    public class Ribbon
    {
        private UltraToolbarsManager _manager;
        private RibbonTabsCollection _tabs;
        private ApplicationMenu _applicationMenu;

        internal Ribbon(UltraToolbarsManager manager)
        {
            _manager = manager;
            _tabs = new RibbonTabsCollection(manager);
            _applicationMenu = new ApplicationMenu(manager);
        }

        public RibbonTabsCollection Tabs
        {
            get { return _tabs; }
        }

        public ApplicationMenu ApplicationMenu
        {
            get { return _applicationMenu; }
        }

        public RibbonTab SelectedTab
        {
            get { return _manager.TabControl.SelectedTab == null ? null : (RibbonTab)_manager.TabControl.SelectedTab.Tag; }
            set
            {
                if (value.Visible) _manager.TabControl.SelectedTab = value.TabPage;
            }
        }

        /// <summary>
        /// Shows the visible tabs in their order. Hidden tabs are taken off the tab control, which
        /// has no way to hide a page.
        /// </summary>
        internal void ShowVisibleTabs()
        {
            TabControl tabControl = _manager.TabControl;
            int page = 0;
            foreach (RibbonTab tab in _tabs)
            {
                if (tabControl.TabPages.Contains(tab.TabPage) && (!tab.Visible || tabControl.TabPages.IndexOf(tab.TabPage) != page))
                {
                    tabControl.TabPages.Remove(tab.TabPage);
                }
                if (!tab.Visible) continue;
                if (!tabControl.TabPages.Contains(tab.TabPage)) tabControl.TabPages.Insert(page, tab.TabPage);
                page++;
            }
            // Mono's tab control leaves a page taken off or put in at the selected index hidden,
            // as the index does not change: the page there is selected afresh.
            int selected = tabControl.SelectedIndex;
            tabControl.SelectedIndex = -1;
            tabControl.SelectedIndex = selected;
        }
    }

    public class ApplicationMenu
    {
        private ApplicationMenuArea _toolAreaLeft;

        internal ApplicationMenu(UltraToolbarsManager manager)
        {
            _toolAreaLeft = new ApplicationMenuArea(manager);
        }

        /// <summary>
        /// The tools of the application menu, the first entry of the menu strip.
        /// </summary>
        public ApplicationMenuArea ToolAreaLeft
        {
            get { return _toolAreaLeft; }
        }
    }

    public class ApplicationMenuArea
    {
        private ToolsCollection _tools;

        internal ApplicationMenuArea(UltraToolbarsManager manager)
        {
            _tools = new ToolsCollection(() => manager, null, null);
        }

        public ToolsCollection Tools
        {
            get { return _tools; }
        }
    }

    public class RibbonTabsCollection : KeyedList<RibbonTab>
    {
        private UltraToolbarsManager _manager;

        internal RibbonTabsCollection(UltraToolbarsManager manager)
        {
            _manager = manager;
        }

        public RibbonTab Add(string key)
        {
            RibbonTab tab = new RibbonTab(_manager, key);
            Add(key, tab);
            _manager.Ribbon.ShowVisibleTabs();
            return tab;
        }
    }

    /// <summary>
    /// A tab page holding one tool strip; its groups follow each other, parted by separators.
    /// </summary>
    public class RibbonTab
    {
        private UltraToolbarsManager _manager;
        private string _key;
        private bool _visible = true;
        private RibbonGroupsCollection _groups;
        private ToolStrip _toolStrip = new ToolStrip();
        internal TabPage TabPage = new TabPage();

        internal RibbonTab(UltraToolbarsManager manager, string key)
        {
            _manager = manager;
            _key = key;
            _groups = new RibbonGroupsCollection(manager, this);
            _toolStrip.Dock = DockStyle.Fill;
            _toolStrip.GripStyle = ToolStripGripStyle.Hidden;
            _toolStrip.ImageScalingSize = new Size(32, 32);
            TabPage.Tag = this;
            TabPage.Text = key;
            TabPage.Controls.Add(_toolStrip);
        }

        public string Key
        {
            get { return _key; }
        }

        public string Caption
        {
            get { return TabPage.Text; }
            set { TabPage.Text = value; }
        }

        public bool Visible
        {
            get { return _visible; }
            set
            {
                _visible = value;
                _manager.Ribbon.ShowVisibleTabs();
            }
        }

        public RibbonGroupsCollection Groups
        {
            get { return _groups; }
        }

        internal void FillToolStrip()
        {
            for (int i = _toolStrip.Items.Count - 1; i >= 0; i--)
            {
                _toolStrip.Items[i].Dispose();
            }
            foreach (RibbonGroup group in _groups)
            {
                if (_toolStrip.Items.Count > 0) _toolStrip.Items.Add(new ToolStripSeparator());
                foreach (ToolBase tool in group.Tools)
                {
                    tool.AddItems(_toolStrip.Items, false);
                }
            }
        }
    }

    public class RibbonGroupsCollection : KeyedList<RibbonGroup>
    {
        private UltraToolbarsManager _manager;
        private RibbonTab _tab;

        internal RibbonGroupsCollection(UltraToolbarsManager manager, RibbonTab tab)
        {
            _manager = manager;
            _tab = tab;
        }

        public RibbonGroup Add(string key)
        {
            RibbonGroup group = new RibbonGroup(_manager, _tab, key);
            Add(key, group);
            return group;
        }
    }

    public class RibbonGroup
    {
        private string _key;
        private ToolsCollection _tools;

        internal RibbonGroup(UltraToolbarsManager manager, RibbonTab tab, string key)
        {
            _key = key;
            _tools = new ToolsCollection(() => manager, null, tab.FillToolStrip);
        }

        public string Key
        {
            get { return _key; }
        }

        /// <summary>
        /// This stub keeps the caption but never draws it, since groups are parted only by
        /// separators, unlike the Infragistics ribbon, which shows each group's caption beneath its
        /// tools.
        /// </summary>
        public string Caption { get; set; }

        public ToolsCollection Tools
        {
            get { return _tools; }
        }
    }
}
