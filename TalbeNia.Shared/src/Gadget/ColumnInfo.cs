/*
 * Holds the settings for one table column as a mutable record. The name is fixed when the object
 * is built. The protocol ID, type, widths, multi-value count, original coordinates and
 * metric-display flag can all be set later.
 */
using System;

namespace TalbeNia.Shared.Gadget
{
    public class ColumnInfo
    {
        string _name;
        string _protocolID;
        string _type;
        string _unit;
        int _width;
        int _multiValue;
        int _nameWidth;
        int _originalX;
        int _originalY;
        bool _isMetricShowed;

        /// <summary>
        /// Only the name is supplied. Every other field starts at a neutral value: the type
        /// defaults to "string", and all sizes and coordinates start at zero.
        /// </summary>
        public ColumnInfo(string name)
        {
            _name = name;
            _protocolID = "";
            _width = 0;
            _nameWidth = 0;
            _type = "string";
            _multiValue = 0;
            _originalX = 0;
            _originalY = 0;
            _isMetricShowed = false;
        }

        /// <summary>
        /// Name has no setter, so it keeps the value given to the constructor for the object's
        /// whole life.
        /// </summary>
        public string Name
        {
            get { return _name; }
        }

        public string ProtocolID
        {
            get { return _protocolID; }
            set { _protocolID = value; }
        }

        public bool IsMetricShowed
        {
            get { return _isMetricShowed; }
            set { _isMetricShowed = value; }
        }

        public int Width
        {
            get { return _width; }
            set { _width = value; }
        }

        public int NameWidth
        {
            get { return _nameWidth; }
            set { _nameWidth = value; }
        }

        public string Type
        {
            get { return _type; }
            set { _type = value; }
        }

        public int MultiValue
        {
            get { return _multiValue; }
            set { _multiValue = value; }
        }

        public int OriginalX
        {
            get { return _originalX; }
            set { _originalX = value; }
        }

        public int OriginalY
        {
            get { return _originalY; }
            set { _originalY = value; }
        }
    }
}
