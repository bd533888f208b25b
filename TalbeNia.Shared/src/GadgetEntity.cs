/*
 * Holds the value of one displayed protocol item and turns raw device data into the object and
 * text a table cell shows. Assigning HoldingDataEntity stores the entity and calls Update. Update
 * converts the data according to the display style, writes the result into the referenced DataRow
 * cell, and raises ValueChanged. Temperatures are converted to the user's metric by ToUserMetric,
 * which reads the stored entity. ReferenceRow and ReferenceColumnIndex must be set before data
 * arrives, or no cell is updated. ToString gives the display text, or "-" while there is no value.
 */
using System;
using System.Data;
using System.Drawing;
using System.Diagnostics;
using GadgetImages = TalbeNia.Shared.Properties.Resources;

namespace TalbeNia.Shared
{
    /// <summary>
    /// GadgetEntity 클래스입니다.
    /// </summary>
    public class GadgetEntity
    {
        /// <summary>
        /// 프로토콜 ID
        /// </summary>
        private DisplayKEY _protocolID;

        /// <summary>
        /// 프로토콜 ID입니다.
        /// </summary>
        public DisplayKEY ProtocolID
        {
            get { return _protocolID; }
        }

        /// <summary>
        /// Value
        /// </summary>
        private object _value = null;

        /// <summary>
        /// Value
        /// </summary>
        public object Value
        {
            get { return _value; }
        }

        /// <summary>
        /// 인덱스 이름 입니다.
        /// </summary>
        private string _name;

        /// <summary>
        /// 인덱스 이름 입니다.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// 전체 이름 입니다.
        /// </summary>
        public string FullName
        {
            // The device address is shown as two upper-case hex digits, for example address 10
            // gives "(0A) " followed by the name.
            get { return "(" + string.Format("{0:X2}", _protocolID.DeviceAddr) + ") " + _name; }
        }

        /// <summary>
        /// 홀딩 되고 있는 DataEntity
        /// </summary>
        private DataEntity _dataEntity;

        /// <summary>
        /// 홀딩 되고 있는 DataEntity
        /// </summary>
        public DataEntity HoldingDataEntity
        {
            get { return _dataEntity; }
            set
            {
                // The field is assigned before Update runs because Update and ToUserMetric read
                // units from _dataEntity, not from the argument.
                _dataEntity = value;
                // Runs on every assignment, even of the same entity; Update reads dataEntity.Data,
                // so assigning null throws.
                Update(_dataEntity);
            }
        }

        /// <summary>
        /// 가젯의 사용처입니다.
        /// </summary>
        private int _address;

        /// <summary>
        /// 가젯의 사용처입니다.
        /// </summary>
        public int Address
        {
            get { return _address; }
            set { _address = value; }
        }

        /// <summary>
        /// 가젯의 Data Entity의 Security Class를 반환합니다.
        /// </summary>
        public int SecurityClass
        {
            get
            {
                // With no data entity yet, the security class is 0.
                if (_dataEntity == null)
                {
                    return 0;
                }
                else
                {
                    return _dataEntity.SecurityClass;
                }
            }
        }

        /// <summary>
        /// 단위 표시 여부
        /// </summary>
        private bool _isMetricShowed = true;

        /// <summary>
        /// 단위
        /// </summary>
        private Metric _thisMetric;

        /// <summary>
        /// Index 선택
        /// </summary>
        private bool _selected;

        /// <summary>
        /// Index 선택
        /// </summary>
        public bool Selected
        {
            get { return _selected; }
            set
            {
                _selected = value;

                // Raised on every assignment, even when the value does not change.
                if (SelectChanged != null)
                {
                    SelectChanged(this, new GagetEntityEventArgs(this));
                }
            }
        }

        /// <summary>
        /// 가젯의 Row
        /// </summary>
        private DataRow _referenceRow = null;

        /// <summary>
        /// 가젯의 Row
        /// </summary>
        public DataRow ReferenceRow
        {
            set { _referenceRow = value; }
            get { return _referenceRow; }
        }

        /// <summary>
        /// 가젯이 참조하는 Column 번호
        /// </summary>
        private int _referenceColumnIndex;

        /// <summary>
        /// 가젯이 참조하는 Column 번호
        /// </summary>
        public int ReferenceColumnIndex
        {
            set { _referenceColumnIndex = value; }
            get { return _referenceColumnIndex; }
        }

        /// <summary>
        /// 업데이트 타임스템
        /// </summary>
        public DateTime UpdateTimeStamp
        {
            get
            {
                if (_dataEntity == null)
                {
                    // DateTime.MinValue stands for "no data received yet".
                    return DateTime.MinValue;
                }
                else
                {
                    return _dataEntity.TimeStamp;
                }
            }
        }

        /// <summary>
        /// Format  표시
        /// </summary>
        private int _flagValueShowMax;

        /// <summary>
        /// Format  표시
        /// </summary>
        public int FlagValueShowMax
        {
            // Trimming of MASK text happens only when this is above 0; the constructor sets 0.
            get { return _flagValueShowMax; }
            set { _flagValueShowMax = value; }
        }

        /// <summary>
        /// 표시할 Value.
        /// </summary>
        private string _valueForDisplay;

        /// <summary>
        /// 가젯의 표시 형식
        /// </summary>
        private GagetEntityStyle _style = GagetEntityStyle.Text;

        /// <summary>
        /// 가젯의 타입
        /// </summary>
        public GagetEntityStyle Type
        {
            get { return _style; }
            set { _style = value; }
        }

        /// <summary>
        /// 생성자
        /// </summary>
        /// <param name="protocolID">ProtocolID</param>
        /// <param name="thisMetric">단위</param>
        /// <param name="isMetricShowed">단위 표시 여부</param>
        public GadgetEntity(DisplayKEY protocolID, Metric thisMetric, bool isMetricShowed)
        {
            // The style starts as Text; callers set Type before assigning data so that Update
            // picks the intended branch.
            _isMetricShowed = isMetricShowed;
            _thisMetric = thisMetric;
            _protocolID = protocolID;
            _value = null;
            _valueForDisplay = "";
            _name = "";
            _flagValueShowMax = 0;
            _style = GagetEntityStyle.Text;
        }

        /// <summary>
        /// Data Entityp터 받은 Data로 값을 업데이트합니다.
        /// </summary>
        /// <param name="dataEntity">Data Entity</param>
        private void Update(DataEntity dataEntity)
        {
            // Missing data shows "-"; the row and listeners are told as for any value.
            if (dataEntity.Data == null)
            {
                // A null _value also makes ToString return "-".
                _value = null;
                _valueForDisplay = "-";
            }
            else
            {
                // Only ApplicationException is caught; a failing Convert call (for example
                // FormatException or InvalidCastException) leaves Update. When the exception is
                // caught, _value and _valueForDisplay keep their previous contents, yet the cell
                // and ValueChanged are still updated below.
                try
                {
                    switch (_style)
                    {
                        case GagetEntityStyle.Ox:
                            // Ox and Lamp accept only BOOL data and throw, which lands in the
                            // catch below.
                            if (dataEntity.Type != DataEntityType.BOOL)
                            {
                                throw new ApplicationException();
                            }
                            _value = Convert.ToBoolean(dataEntity.Data);
                            _valueForDisplay = Convert.ToBoolean(dataEntity.Data) ? "O" : "X";
                            break;
                        case GagetEntityStyle.Hex:
                            _value = Convert.ToInt32(dataEntity.Data);
                            // Base-16 text is lower case without padding, so 255 gives "ff" and 10
                            // gives "a".
                            _valueForDisplay = Convert.ToString(Convert.ToInt32(_value), 16);
                            break;
                        case GagetEntityStyle.Lamp:
                            if (dataEntity.Type != DataEntityType.BOOL)
                            {
                                throw new ApplicationException();
                            }
                            // The cell gets the bitmap itself; its Tag points back to this entity,
                            // and the text becomes "On" or "Off".
                            if (Convert.ToBoolean(dataEntity.Data)) _value = GadgetImages.ledon;
                            else _value = GadgetImages.ledoff;
                            (_value as Bitmap).Tag = this;
                            _valueForDisplay = Convert.ToBoolean(dataEntity.Data) ? "On" : "Off";
                            break;
                        case GagetEntityStyle.Switch:
                            // Unlike Lamp, Switch has no BOOL type check; Convert.ToBoolean treats
                            // any non-zero number as on.
                            if (Convert.ToBoolean(dataEntity.Data)) _value = GadgetImages.switchon;
                            else _value = GadgetImages.switchoff;
                            (_value as Bitmap).Tag = this;
                            _valueForDisplay = Convert.ToBoolean(dataEntity.Data) ? "On" : "Off";
                            break;
                        default:
                            if (dataEntity.Data is int)
                            {
                                // The type test is made on Data, but the value comes from
                                // PresentData; the result is a boxed double.
                                _value = ToUserMetric(Convert.ToDouble(dataEntity.PresentData));
                                // Default double formatting: Celsius 25 with the user set to
                                // Fahrenheit becomes 77 and, with the symbol added below without a
                                // space, shows "77℉".
                                _valueForDisplay = _value.ToString();

                                if (_isMetricShowed)
                                {
                                    // The symbol follows the user's chosen metric, which the
                                    // value was converted to above.
                                    if (this._dataEntity.Unit == MeasureType.Celsius || this._dataEntity.Unit == MeasureType.Fahrenheit)
                                    {
                                        _valueForDisplay += Metric.ToString(this._thisMetric.Temperature);
                                    }
                                    else if (this._dataEntity.Unit == MeasureType.kW)
                                    {
                                        _valueForDisplay += Metric.ToString(this._thisMetric.Power);
                                    }
                                    else if (this._dataEntity.Unit == MeasureType.kgfcm2)
                                    {
                                        _valueForDisplay += Metric.ToString(this._thisMetric.Pressure);
                                    }
                                }
                            }
                            else if (dataEntity.Data is double)
                            {
                                _value = ToUserMetric(Convert.ToDouble(dataEntity.PresentData));
                                // The value is rounded to one decimal away from zero and "0.#"
                                // drops a trailing zero: 21.25 shows "21.3" and 20.0 shows "20". A
                                // space comes before the symbol here.
                                _value = Math.Round((double)_value, 1, MidpointRounding.AwayFromZero);
                                _valueForDisplay = ((double)_value).ToString("0.#");

                                if (_isMetricShowed)
                                {
                                    if (this._dataEntity.Unit == MeasureType.Celsius || this._dataEntity.Unit == MeasureType.Fahrenheit)
                                    {
                                        _valueForDisplay += " " + Metric.ToString(this._thisMetric.Temperature);
                                    }
                                    else if (this._dataEntity.Unit == MeasureType.kW)
                                    {
                                        _valueForDisplay += " " + Metric.ToString(this._thisMetric.Power);
                                    }
                                    else if (this._dataEntity.Unit == MeasureType.kgfcm2)
                                    {
                                        _valueForDisplay += " " + Metric.ToString(this._thisMetric.Pressure);
                                    }
                                }
                            }
                            else
                            {
                                // Trimming needs MASK type, a positive show limit and non-empty
                                // string data; any other data is shown as it is.
                                if (dataEntity.Type == DataEntityType.MASK &&
                                    _flagValueShowMax > 0 &&
                                    string.IsNullOrEmpty(dataEntity.Data as string) == false)
                                {
                                    string str = Convert.ToString(dataEntity.Data);

                                    int maxPos = 0;
                                    for (int i = 0; i < _flagValueShowMax; i++)
                                    {
                                        // Cuts after the first _flagValueShowMax '/' separators;
                                        // example "a/b/c/d" with max 2 gives "a/b".
                                        // With fewer separators the whole text is kept.
                                        int indexPos = str.IndexOf('/', maxPos + 1);
                                        // The search starts at maxPos + 1, so a '/' at index 0 is
                                        // never counted as a separator.
                                        if (indexPos < 0) { maxPos = str.Length; break; }
                                        maxPos = (indexPos > maxPos) ? indexPos : maxPos;
                                    }

                                    str = str.Substring(0, maxPos);
                                    _value = str;
                                }
                                else
                                {
                                    _value = dataEntity.Data;
                                }

                                _valueForDisplay = _value.ToString();
                            }
                            break;
                    }
                }
                catch (ApplicationException)
                {
                    // Logged only; the previous value stays visible.
                    SystemLogger.WriteLine("DisplayType is not matching with protocol type", false);
                }
            }

            // A bitmap goes into the cell as is; any other value is stored as this entity, whose
            // ToString supplies the cell text.
            if (_referenceRow != null)
            {
                _referenceRow[_referenceColumnIndex] = null;
                if (_value is Bitmap)
                {
                    _referenceRow[_referenceColumnIndex] = _value;
                }
                else
                {
                    _referenceRow[_referenceColumnIndex] = this;
                }
            }

            // Raised after the cell is written, also for null data and for a caught mismatch.
            if (ValueChanged != null)
            {
                ValueChanged(this, new GagetEntityEventArgs(this));
            }
        }
        /// <summary>
        /// Converts a temperature from the entity's unit to the user's (Metric.Convert knows only
        /// Celsius and Fahrenheit), to one decimal; any other value is returned as it is.
        /// </summary>
        private double ToUserMetric(double value)
        {
            // Converts only between Celsius and Fahrenheit and only when they differ, so
            // Metric.Convert's NotImplementedException is never reached from here.
            MeasureType from = _dataEntity.Unit;
            MeasureType to = _thisMetric.Temperature;
            if (from != to && (from == MeasureType.Celsius || from == MeasureType.Fahrenheit) && (to == MeasureType.Celsius || to == MeasureType.Fahrenheit))
            {
                // For example 77℉ shown to a Celsius user gives 25, and 100℃ shown to a Fahrenheit
                // user gives 212.
                return Math.Round(Metric.Convert(from, to, value), 1, MidpointRounding.AwayFromZero);
            }
            return value;
        }

        /// <summary>
        /// Gives "-" before any data and after null data, and otherwise the text built in Update,
        /// such as "On"/"Off" for Lamp and Switch.
        /// </summary>
        public override string ToString()
        {
            if (_value == null)
            {
                return "-";
            }

            return _valueForDisplay;
        }

        /// <summary>
        /// Selected value changed
        /// </summary>
        public event EventHandler<GagetEntityEventArgs> SelectChanged;

        /// <summary>
        /// Value changed
        /// </summary>
        public event EventHandler<GagetEntityEventArgs> ValueChanged;
    }

}
