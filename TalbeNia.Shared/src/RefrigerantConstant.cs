/*
 * Stores a model string and five numeric constants, A through E, as a plain settable record.
 * Nothing here uses the constants in a calculation.
 */
namespace TalbeNia.Shared
{
    public class RefrigerantConstant
    {
        string _outdoorModel;
        double _aConst;
        double _bConst;
        double _cConst;
        double _dConst;
        double _eConst;

        public string Model
        {
            get { return _outdoorModel; }
            set { _outdoorModel = value; }
        }

        public double A_Const
        {
            get { return _aConst; }
            set { _aConst = value; }
        }

        public double B_Const
        {
            get { return _bConst; }
            set { _bConst = value; }
        }

        public double C_Const
        {
            get { return _cConst; }
            set { _cConst = value; }
        }

        public double D_Const
        {
            get { return _dConst; }
            set { _dConst = value; }
        }

        public double E_Const
        {
            get { return _eConst; }
            set { _eConst = value; }
        }

        /// <summary>
        /// The parameterless form starts with an empty model and every constant at zero, so an
        /// unfilled instance has a non-null model.
        /// </summary>
        public RefrigerantConstant()
        {
            _outdoorModel = "";
            _aConst = 0.0;
            _bConst = 0.0;
            _cConst = 0.0;
            _dConst = 0.0;
            _eConst = 0.0;
        }

        /// <summary>
        /// Takes the constants in the same order as the A to E properties. Every value is stored as
        /// given, with no range checks.
        /// </summary>
        public RefrigerantConstant(string model, double aConst, double bConst, double cConst, double dConst, double eConst)
        {
            _outdoorModel = model;
            _aConst = aConst;
            _bConst = bConst;
            _cConst = cConst;
            _dConst = dConst;
            _eConst = eConst;
        }
    }
}
