// Stand-in for Infragistics.Win (Appearance, ValueList), which can't be had here: plain holders
// that the stand-in tools and controls read when they draw.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace Infragistics.Win
{
    public class Appearance
    {
        private Image _image;
        private Image _imageBackground;
        private Color _backColor;
        private FontData _fontData = new FontData();
        private Color _foreColor;
        private HAlign _textHAlign;

        /// <summary>
        /// Raised when a property changes, so that the tool showing this appearance redraws.
        /// </summary>
        internal event EventHandler Changed;

        public Image Image
        {
            get { return _image; }
            set
            {
                _image = value;
                if (Changed != null) Changed(this, EventArgs.Empty);
            }
        }

        public Color BackColor
        {
            get { return _backColor; }
            set
            {
                _backColor = value;
                if (Changed != null) Changed(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// The gradient's second colour; kept only, the stand-ins draw BackColor alone.
        /// </summary>
        public Color BackColor2 { get; set; }

        public Image ImageBackground
        {
            get { return _imageBackground; }
            set
            {
                _imageBackground = value;
                if (Changed != null) Changed(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// A target for the designer's ComponentResourceManager.ApplyResources.
        /// </summary>
        public FontData FontData
        {
            get { return _fontData; }
        }

        public string ForceApplyResources { get; set; }

        public Color ForeColor
        {
            get { return _foreColor; }
            set
            {
                _foreColor = value;
                if (Changed != null) Changed(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Kept only; the grid stand-in draws its own borders.
        /// </summary>
        public Color BorderColor { get; set; }
        public Alpha BorderAlpha { get; set; }

        public HAlign TextHAlign
        {
            get { return _textHAlign; }
            set
            {
                _textHAlign = value;
                if (Changed != null) Changed(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// The designer's string form of TextHAlign, e.g. "Center".
        /// </summary>
        public string TextHAlignAsString
        {
            get { return _textHAlign.ToString(); }
            set { TextHAlign = (HAlign)Enum.Parse(typeof(HAlign), value); }
        }

        /// <summary>
        /// Kept only; the grid stand-in centres cell text vertically.
        /// </summary>
        public string TextVAlignAsString { get; set; }

        /// <summary>
        /// Back to the defaults: no colours, no images.
        /// </summary>
        public void Reset()
        {
            _image = null;
            _imageBackground = null;
            _backColor = Color.Empty;
            BackColor2 = Color.Empty;
            _foreColor = Color.Empty;
            _textHAlign = HAlign.Default;
            if (Changed != null) Changed(this, EventArgs.Empty);
        }
    }

    public class ValueListItem
    {
        private object _dataValue;
        private string _displayText;

        public ValueListItem(object dataValue, string displayText)
        {
            _dataValue = dataValue;
            _displayText = displayText;
        }

        public object DataValue
        {
            get { return _dataValue; }
        }

        public string DisplayText
        {
            get { return _displayText; }
        }

        /// <summary>
        /// A combo box shows an item by its ToString.
        /// </summary>
        public override string ToString()
        {
            return _displayText;
        }
    }

    public class ValueListItemsCollection : IEnumerable<ValueListItem>
    {
        private List<ValueListItem> _items = new List<ValueListItem>();

        public ValueListItem Add(object dataValue, string displayText)
        {
            ValueListItem item = new ValueListItem(dataValue, displayText);
            _items.Add(item);
            return item;
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public IEnumerator<ValueListItem> GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    public class ValueList
    {
        private ValueListItemsCollection _valueListItems = new ValueListItemsCollection();

        public ValueListItemsCollection ValueListItems
        {
            get { return _valueListItems; }
        }
    }
}
