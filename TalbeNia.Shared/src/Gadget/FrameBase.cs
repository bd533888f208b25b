/*
 * Abstract base for display frames built from a rule parser. The constructor reads the ID, Width
 * and Height attributes of the parser's current element, and derived frames add their own content.
 */
using System.Xml.XPath;

using TalbeNia.Shared;

namespace TalbeNia.Shared.Gadget
{
    public abstract class FrameBase
    {
        protected XPathNavigator _xmlRule;
        protected string _id;
        protected string _title = "";
        protected int _width = 0;
        protected int _height = 0;
        private object _referenceFrameUI;

        /// <summary>
        /// Holds whatever UI object the caller attaches; the frame itself never reads it.
        /// </summary>
        public object ReferenceFrameUI
        {
            get
            {
                return _referenceFrameUI;
            }
            set
            {
                _referenceFrameUI = value;
            }
        }

        public string ID
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }

        public string Title
        {
            get
            {
                return _title;
            }
            set
            {
                _title = value;
            }
        }
        
        public int Width
        {
            get
            {
                return _width;
            }
        }

        public int Height
        {
            get
            {
                return _height;
            }
        }

        /// <summary>
        /// GetAttribute returns an empty string for an absent attribute, so a missing Width or
        /// Height leaves the size at 0; a present but non-numeric value makes int.Parse throw.
        /// </summary>
        public FrameBase(DisplayRuleParser parser)
        {
            _id = parser.CurrentNavigator.GetAttribute("ID", "");

            string width = parser.CurrentNavigator.GetAttribute("Width", "");
            if (width != string.Empty)
                _width = int.Parse(width);

            string height = parser.CurrentNavigator.GetAttribute("Height", "");
            if (height != string.Empty)
                _height = int.Parse(height);
        }
    }
}
