// Stand-in for the tools of Infragistics.Win.UltraWinToolbars, which can't be had here. A tool is
// one object wherever it is placed; each placement is drawn as a Windows Forms ToolStripItem (a
// button on a ribbon tab, an entry in a menu), and changes to the tool's SharedProps redraw them
// all. Drop-downs are filled again each time they open, so tools added at run time show up.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinToolbars
{
    public enum StateButtonMenuDisplayStyle
    {
        DisplayToolImage,
        DisplayCheckmark
    }

    public enum DropDownArrowStyle
    {
        Standard,
        Segmented,
        SegmentedStateButton
    }

    public class ToolEventArgs : EventArgs
    {
        private ToolBase _tool;

        public ToolEventArgs(ToolBase tool)
        {
            _tool = tool;
        }

        public ToolBase Tool
        {
            get { return _tool; }
        }
    }

    public class ToolClickEventArgs : ToolEventArgs
    {
        private ListToolItem _listToolItem;

        public ToolClickEventArgs(ToolBase tool, ListToolItem listToolItem)
            : base(tool)
        {
            _listToolItem = listToolItem;
        }

        /// <summary>
        /// The clicked entry when the tool is a ListTool, otherwise null.
        /// </summary>
        public ListToolItem ListToolItem
        {
            get { return _listToolItem; }
        }
    }

    public class BeforeToolDropdownEventArgs : ToolEventArgs
    {
        public BeforeToolDropdownEventArgs(ToolBase tool)
            : base(tool)
        {
        }
    }

    public class AfterToolExitEditModeEventArgs : ToolEventArgs
    {
        public AfterToolExitEditModeEventArgs(ToolBase tool)
            : base(tool)
        {
        }
    }

    public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);
    public delegate void BeforeToolDropdownEventHandler(object sender, BeforeToolDropdownEventArgs e);
    public delegate void ToolEventHandler(object sender, ToolEventArgs e);
    public delegate void AfterToolExitEditModeEventHandler(object sender, AfterToolExitEditModeEventArgs e);

    public class AppearancesLarge
    {
        private Appearance _appearance;
        private ToolBase _tool;

        internal AppearancesLarge(ToolBase tool)
        {
            _tool = tool;
            Appearance = new Appearance();
        }

        public Appearance Appearance
        {
            get { return _appearance; }
            set
            {
                if (_appearance != null) _appearance.Changed -= AppearanceChanged;
                _appearance = value;
                if (_appearance != null) _appearance.Changed += AppearanceChanged;
                _tool.Refresh();
            }
        }

        private void AppearanceChanged(object sender, EventArgs e)
        {
            _tool.Refresh();
        }
    }

    /// <summary>
    /// Properties shared by every placement of a tool.
    /// </summary>
    public class SharedProps
    {
        private ToolBase _tool;
        private string _caption = string.Empty;
        private bool _enabled = true;
        private bool _visible = true;
        private AppearancesLarge _appearancesLarge;

        internal SharedProps(ToolBase tool)
        {
            _tool = tool;
            _appearancesLarge = new AppearancesLarge(tool);
        }

        /// <summary>
        /// Free for the application's own use.
        /// </summary>
        public object Tag { get; set; }

        public string Caption
        {
            get { return _caption; }
            set
            {
                _caption = value;
                _tool.Refresh();
            }
        }

        public bool Enabled
        {
            get { return _enabled; }
            set
            {
                _enabled = value;
                _tool.Refresh();
            }
        }

        public bool Visible
        {
            get { return _visible; }
            set
            {
                _visible = value;
                _tool.Refresh();
            }
        }

        public AppearancesLarge AppearancesLarge
        {
            get { return _appearancesLarge; }
        }
    }

    public abstract class ToolBase
    {
        private string _key;
        private SharedProps _sharedProps;
        private List<ToolStripItem> _items = new List<ToolStripItem>();

        protected ToolBase(string key)
        {
            _key = key;
            _sharedProps = new SharedProps(this);
        }

        public string Key
        {
            get { return _key; }
        }

        /// <summary>
        /// Free for the application's own use; separate from SharedProps.Tag.
        /// </summary>
        public object Tag { get; set; }

        /// <summary>
        /// The popup menu the tool was last placed in, or null.
        /// </summary>
        public object Owner { get; internal set; }

        /// <summary>
        /// The manager whose root Tools hold this tool.
        /// </summary>
        internal UltraToolbarsManager Manager { get; set; }

        public SharedProps SharedProps
        {
            get { return _sharedProps; }
        }

        public event ToolClickEventHandler ToolClick;
        public event BeforeToolDropdownEventHandler BeforeToolDropdown;

        /// <summary>
        /// Adds the items that draw this tool to a tool strip (inMenu false) or a menu.
        /// </summary>
        internal virtual void AddItems(ToolStripItemCollection target, bool inMenu)
        {
            target.Add(Track(CreateItem(inMenu)));
        }

        protected abstract ToolStripItem CreateItem(bool inMenu);

        /// <summary>
        /// Keeps the item up to date with SharedProps until it is disposed.
        /// </summary>
        protected ToolStripItem Track(ToolStripItem item)
        {
            _items.Add(item);
            item.Disposed += (sender, e) => _items.Remove(item);
            Apply(item);
            return item;
        }

        internal void Refresh()
        {
            foreach (ToolStripItem item in _items)
            {
                Apply(item);
            }
        }

        protected virtual void Apply(ToolStripItem item)
        {
            item.Enabled = _sharedProps.Enabled;
            item.Available = _sharedProps.Visible;
            // Text boxes and combo boxes show the caption on their label instead.
            if (item is ToolStripControlHost) return;
            if (!(item.Tag is ListToolItem))
            {
                item.Text = _sharedProps.Caption;
                item.Image = _sharedProps.AppearancesLarge.Appearance == null ? null : _sharedProps.AppearancesLarge.Appearance.Image;
                // On a tab, a tool without an image keeps its caption on the same line as the others.
                if (item.Image == null && item.TextImageRelation == TextImageRelation.ImageAboveText) item.Image = NoImage;
            }
        }

        protected void OnToolClick(ListToolItem listToolItem)
        {
            if (ToolClick != null) ToolClick(this, new ToolClickEventArgs(this, listToolItem));
        }

        /// <summary>
        /// Makes item a drop-down that raises BeforeToolDropdown and is filled by fill each time it
        /// opens. It holds a disabled entry while empty, because an item without entries does not
        /// open.
        /// </summary>
        protected ToolStripDropDownItem MakeDropDown(ToolStripDropDownItem item, Action<ToolStripItemCollection> fill)
        {
            item.DropDownItems.Add(EmptyEntry());
            item.DropDownOpening += (sender, e) =>
            {
                if (BeforeToolDropdown != null) BeforeToolDropdown(this, new BeforeToolDropdownEventArgs(this));
                ToolStripItemCollection entries = item.DropDownItems;
                for (int i = entries.Count - 1; i >= 0; i--)
                {
                    entries[i].Dispose();
                }
                fill(entries);
                if (entries.Count == 0) entries.Add(EmptyEntry());
            };
            return item;
        }

        private static ToolStripItem EmptyEntry()
        {
            ToolStripMenuItem empty = new ToolStripMenuItem("(empty)");
            empty.Enabled = false;
            return empty;
        }

        private static readonly Image NoImage = new Bitmap(1, 32);

        /// <summary>
        /// A button on a tab shows its image above its caption, as a large ribbon button does.
        /// </summary>
        protected static T OnStrip<T>(T item) where T : ToolStripItem
        {
            item.TextImageRelation = TextImageRelation.ImageAboveText;
            item.ImageScaling = ToolStripItemImageScaling.None;
            return item;
        }
    }

    public class ButtonTool : ToolBase
    {
        public ButtonTool(string key)
            : base(key)
        {
        }

        protected override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripItem item = inMenu ? (ToolStripItem)new ToolStripMenuItem() : OnStrip(new ToolStripButton());
            item.Click += (sender, e) => OnToolClick(null);
            return item;
        }
    }

    /// <summary>
    /// A button that stays down. In an OptionSet with AllowAllUp false, clicking the checked one
    /// leaves it checked. Setting Checked from code raises no event.
    /// </summary>
    public class StateButtonTool : ToolBase
    {
        private bool _checked;
        private OptionSet _optionSet;

        public StateButtonTool(string key)
            : base(key)
        {
        }

        public StateButtonMenuDisplayStyle MenuDisplayStyle { get; set; }

        public OptionSet OptionSet
        {
            get { return _optionSet; }
            set
            {
                if (_optionSet != null) _optionSet.Members.Remove(this);
                _optionSet = value;
                if (_optionSet != null) _optionSet.Members.Add(this);
            }
        }

        public bool Checked
        {
            get { return _checked; }
            set { InitializeChecked(value); }
        }

        public void InitializeChecked(bool value)
        {
            _checked = value;
            if (value && _optionSet != null)
            {
                foreach (StateButtonTool other in _optionSet.Members)
                {
                    if (other != this && other._checked)
                    {
                        other._checked = false;
                        other.Refresh();
                    }
                }
            }
            Refresh();
        }

        public void ResetChecked()
        {
            InitializeChecked(false);
        }

        protected override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripItem item = inMenu ? (ToolStripItem)new ToolStripMenuItem() : OnStrip(new ToolStripButton());
            item.Click += (sender, e) =>
            {
                if (!(_checked && _optionSet != null && !_optionSet.AllowAllUp))
                {
                    InitializeChecked(!_checked);
                }
                OnToolClick(null);
            };
            return item;
        }

        protected override void Apply(ToolStripItem item)
        {
            base.Apply(item);
            if (item is ToolStripMenuItem) ((ToolStripMenuItem)item).Checked = _checked;
            if (item is ToolStripButton) ((ToolStripButton)item).Checked = _checked;
        }
    }

    /// <summary>
    /// A menu of other tools: a drop-down button on a tab, a submenu in a menu.
    /// </summary>
    public class PopupMenuTool : ToolBase
    {
        private ToolsCollection _tools;
        private bool _checked;

        public PopupMenuTool(string key)
            : base(key)
        {
            _tools = new ToolsCollection(() => Manager, this, null);
        }

        public ToolsCollection Tools
        {
            get { return _tools; }
        }

        public DropDownArrowStyle DropDownArrowStyle { get; set; }

        /// <summary>
        /// Shown as a check mark beside the submenu entry.
        /// </summary>
        public bool Checked
        {
            get { return _checked; }
            set { InitializeChecked(value); }
        }

        public void InitializeChecked(bool value)
        {
            _checked = value;
            Refresh();
        }

        protected override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripDropDownItem item = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem() : OnStrip(new ToolStripDropDownButton());
            return MakeDropDown(item, entries =>
            {
                foreach (ToolBase tool in _tools)
                {
                    tool.AddItems(entries, true);
                }
            });
        }

        protected override void Apply(ToolStripItem item)
        {
            base.Apply(item);
            if (item is ToolStripMenuItem) ((ToolStripMenuItem)item).Checked = _checked;
        }
    }

    public class ListToolItem
    {
        public ListToolItem(string key)
        {
            Key = key;
            Text = key;
        }

        public string Key { get; set; }
        public string Text { get; set; }
        public bool Checked { get; set; }

        /// <summary>
        /// A second line in a menu; shown here as the entry's tool tip.
        /// </summary>
        public string DescriptionOnMenu { get; set; }
    }

    public class ListToolItemsCollection : IEnumerable<ListToolItem>
    {
        private List<ListToolItem> _items = new List<ListToolItem>();

        public int Count
        {
            get { return _items.Count; }
        }

        public ListToolItem this[int index]
        {
            get { return _items[index]; }
        }

        public void Clear()
        {
            _items.Clear();
        }

        public ListToolItem Add(ListToolItem item)
        {
            _items.Add(item);
            return item;
        }

        public ListToolItem Add(string key, string text)
        {
            return Add(key, text, false);
        }

        public ListToolItem Add(string key, string text, bool isChecked)
        {
            ListToolItem item = new ListToolItem(key);
            item.Text = text;
            item.Checked = isChecked;
            return Add(item);
        }

        public IEnumerator<ListToolItem> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    /// <summary>
    /// A list of entries: in a menu the entries stand in the menu itself, on a tab they drop down
    /// from a button. A click raises ToolClick with the entry in ListToolItem.
    /// </summary>
    public class ListTool : ToolBase
    {
        private ListToolItemsCollection _listToolItems = new ListToolItemsCollection();

        public ListTool(string key)
            : base(key)
        {
        }

        public ListToolItemsCollection ListToolItems
        {
            get { return _listToolItems; }
        }

        internal override void AddItems(ToolStripItemCollection target, bool inMenu)
        {
            if (!inMenu)
            {
                base.AddItems(target, false);
                return;
            }
            foreach (ListToolItem listItem in _listToolItems)
            {
                ToolStripMenuItem entry = new ToolStripMenuItem(listItem.Text);
                entry.Tag = listItem;
                entry.Checked = listItem.Checked;
                entry.ToolTipText = listItem.DescriptionOnMenu;
                ListToolItem clicked = listItem;
                entry.Click += (sender, e) => OnToolClick(clicked);
                target.Add(Track(entry));
            }
        }

        protected override ToolStripItem CreateItem(bool inMenu)
        {
            return MakeDropDown(OnStrip(new ToolStripDropDownButton()), entries => AddItems(entries, true));
        }
    }

    public class OptionSet
    {
        private string _key;
        internal List<StateButtonTool> Members = new List<StateButtonTool>();

        public OptionSet(string key)
        {
            _key = key;
            AllowAllUp = true;
        }

        public string Key
        {
            get { return _key; }
        }

        /// <summary>
        /// False keeps one member checked once one has been checked.
        /// </summary>
        public bool AllowAllUp { get; set; }
    }

    public class GalleryToolItemSettings
    {
        private Appearance _appearance = new Appearance();

        public Appearance Appearance
        {
            get { return _appearance; }
        }
    }

    public class GalleryToolItem
    {
        private GalleryToolItemSettings _settings = new GalleryToolItemSettings();

        public GalleryToolItem(string key, string title)
        {
            Key = key;
            Title = title;
        }

        public string Key { get; private set; }
        public string Title { get; set; }
        public object Tag { get; set; }

        public GalleryToolItemSettings Settings
        {
            get { return _settings; }
        }
    }

    /// <summary>
    /// The items of a gallery, keys ignoring case. Taking out the selected item clears the
    /// gallery's selection.
    /// </summary>
    public class GalleryToolItemsCollection : IEnumerable<GalleryToolItem>
    {
        private PopupGalleryTool _gallery;
        private List<GalleryToolItem> _items = new List<GalleryToolItem>();

        internal GalleryToolItemsCollection(PopupGalleryTool gallery)
        {
            _gallery = gallery;
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public bool Exists(string key)
        {
            return _items.Exists(item => string.Equals(item.Key, key, StringComparison.OrdinalIgnoreCase));
        }

        public GalleryToolItem Add(GalleryToolItem item)
        {
            _items.Add(item);
            return item;
        }

        public void Remove(GalleryToolItem item)
        {
            _items.Remove(item);
            if (_gallery.SelectedItem == item) _gallery.SelectedItem = null;
        }

        public void Clear()
        {
            _items.Clear();
            _gallery.SelectedItem = null;
        }

        public IEnumerator<GalleryToolItem> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    public class GalleryToolItemEventArgs : EventArgs
    {
        private GalleryToolItem _item;

        public GalleryToolItemEventArgs(GalleryToolItem item)
        {
            _item = item;
        }

        public GalleryToolItem Item
        {
            get { return _item; }
        }
    }

    public delegate void GalleryToolItemEventHandler(object sender, GalleryToolItemEventArgs e);

    /// <summary>
    /// A drop-down gallery, drawn as a drop-down button whose entries are the items in their
    /// colours; clicking one selects it and raises GalleryToolItemClick.
    /// </summary>
    public class PopupGalleryTool : ToolBase
    {
        private GalleryToolItemsCollection _items;

        public PopupGalleryTool(string key)
            : base(key)
        {
            _items = new GalleryToolItemsCollection(this);
        }

        public GalleryToolItemsCollection Items
        {
            get { return _items; }
        }

        public GalleryToolItem SelectedItem { get; set; }

        public event GalleryToolItemEventHandler GalleryToolItemClick;

        protected override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripDropDownItem item = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem() : OnStrip(new ToolStripDropDownButton());
            return MakeDropDown(item, entries =>
            {
                foreach (GalleryToolItem galleryItem in _items)
                {
                    // The item's colour as a swatch, on its lighter second colour.
                    Bitmap swatch = new Bitmap(16, 16);
                    using (Graphics g = Graphics.FromImage(swatch)) g.Clear(galleryItem.Settings.Appearance.BackColor);
                    ToolStripMenuItem entry = new ToolStripMenuItem(galleryItem.Title, swatch);
                    entry.BackColor = galleryItem.Settings.Appearance.BackColor2;
                    entry.Checked = galleryItem == SelectedItem;
                    GalleryToolItem clicked = galleryItem;
                    entry.Click += (sender, e) =>
                    {
                        SelectedItem = clicked;
                        if (GalleryToolItemClick != null) GalleryToolItemClick(this, new GalleryToolItemEventArgs(clicked));
                    };
                    entries.Add(entry);
                }
            });
        }
    }

    /// <summary>
    /// A text box, with its caption on a label before it. Leaving the box or pressing Enter after
    /// an edit raises AfterToolExitEditMode.
    /// </summary>
    public class TextBoxTool : ToolBase
    {
        private string _text = string.Empty;
        private List<ToolStripTextBox> _boxes = new List<ToolStripTextBox>();
        private bool _editing;

        public TextBoxTool(string key)
            : base(key)
        {
        }

        public string Text
        {
            get { return _text; }
            set
            {
                _text = value ?? string.Empty;
                foreach (ToolStripTextBox box in _boxes)
                {
                    box.Text = _text;
                }
            }
        }

        public event AfterToolExitEditModeEventHandler AfterToolExitEditMode;

        internal override void AddItems(ToolStripItemCollection target, bool inMenu)
        {
            target.Add(Track(new ToolStripLabel()));
            base.AddItems(target, inMenu);
        }

        protected override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripTextBox textBox = new ToolStripTextBox();
            textBox.AutoSize = false;
            textBox.Width = 50;
            // Mono's tool strip lays a text box out at its minimum width, otherwise 0.
            textBox.TextBox.MinimumSize = new Size(50, 0);
            textBox.Text = _text;
            _boxes.Add(textBox);
            textBox.Disposed += (sender, e) => _boxes.Remove(textBox);
            textBox.TextChanged += (sender, e) =>
            {
                if (textBox.Text == _text) return;
                _text = textBox.Text;
                _editing = true;
            };
            textBox.KeyDown += (sender, e) =>
            {
                if (e.KeyCode == Keys.Enter) ExitEditMode();
            };
            textBox.Leave += (sender, e) => ExitEditMode();
            return textBox;
        }

        /// <summary>
        /// Once per edit, so that a message shown by a handler, which takes the focus, does not
        /// raise it again.
        /// </summary>
        private void ExitEditMode()
        {
            if (!_editing) return;
            _editing = false;
            if (AfterToolExitEditMode != null) AfterToolExitEditMode(this, new AfterToolExitEditModeEventArgs(this));
        }
    }

    /// <summary>
    /// A drop-down list of its ValueList's items, with its caption on a label before it. Picking
    /// an item raises ToolValueChanged.
    /// </summary>
    public class ComboBoxTool : ToolBase
    {
        private ValueList _valueList = new ValueList();

        /// <summary>
        /// The picked ValueListItem, or null.
        /// </summary>
        public object SelectedItem { get; set; }

        public event ToolEventHandler ToolValueChanged;

        public ComboBoxTool(string key)
            : base(key)
        {
        }

        public ValueList ValueList
        {
            get { return _valueList; }
        }

        internal override void AddItems(ToolStripItemCollection target, bool inMenu)
        {
            target.Add(Track(new ToolStripLabel()));
            base.AddItems(target, inMenu);
        }

        protected override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripComboBox comboBox = new ToolStripComboBox();
            comboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBox.AutoSize = false;
            comboBox.Width = 70;
            foreach (ValueListItem valueListItem in _valueList.ValueListItems)
            {
                comboBox.Items.Add(valueListItem);
            }
            comboBox.SelectedItem = SelectedItem;
            comboBox.ComboBox.SelectionChangeCommitted += (sender, e) =>
            {
                SelectedItem = comboBox.SelectedItem;
                if (ToolValueChanged != null) ToolValueChanged(this, new ToolEventArgs(this));
            };
            return comboBox;
        }
    }
}
