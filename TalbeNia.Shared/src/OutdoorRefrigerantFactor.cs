/*
 * Estimates a refrigerant amount for one outdoor unit from four readings and a set of constants.
 * Callers set the Value of the discharge, double-tube, low-pressure and high-pressure holders,
 * then call CalcRefrigerant to append one linear estimate per sample. AverageRefrigerant returns
 * the mean of those samples, and Initialize clears them. The pressure holders convert each
 * assigned pressure into a temperature on the way in, while discharge and double tube store their
 * values unchanged.
 */
using System;
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    public class OutdoorRefrigerantFactor
    {
        public OutdoorRefrigerantFactor(int addr)
        {
            _sendAddr = addr;
            // Starts with a fresh RefrigerantConstant. SetRefriConst or RefriConst can replace it,
            // and each estimate uses whatever object is current at the time of the call.
            _refriConst = new RefrigerantConstant();
            _discharge = new Discharge();
            _highPressure = new HighPressure();
            _lowPressure = new LowPressure();
            _doubleTube = new DoubleTube();
            _refriResultList = new List<double>();
        }

        public void Initialize()
        {
            _refriResultList.Clear();
        }

        /// <summary>
        /// RefriConst Set
        /// </summary>
        /// <param name="refriConst"></param>
        public void SetRefriConst(RefrigerantConstant refriConst)
        {
            this._refriConst = refriConst;
        }

        public RefrigerantConstant RefriConst
        {
            get { return _refriConst; }
            set { _refriConst = value; }
        }

        /// <summary>
        /// Each call computes A·discharge + B·doubleTube + C·low + D·high + E from the current
        /// values and appends the result. With A = 1, E = 2, the other constants 0 and a discharge
        /// of 80, the sample is 82.
        /// </summary>
        public void CalcRefrigerant()
        {
            double refriResult = 0;

            //냉매량 계산
            refriResult = (_refriConst.A_Const * _discharge.Value) + (_refriConst.B_Const * _doubleTube.Value) + (_refriConst.C_Const * _lowPressure.Value) + (_refriConst.D_Const * _highPressure.Value) + (_refriConst.E_Const);
            // Samples accumulate until Initialize is called; the list has no cap.
            _refriResultList.Add(refriResult);
        }

        public double AverageRefrigerant()
        {
            double result = 0;
            foreach (double value in _refriResultList)
            {
                result += value;
            }

            // With no samples this is 0 divided by 0, which for double gives NaN rather than an
            // exception.
            return result / _refriResultList.Count;
        }

        /// <summary>
        /// These are public fields, so callers assign readings straight into these holders.
        /// </summary>
        public int _sendAddr;

        public Discharge _discharge;
        public HighPressure _highPressure;
        public LowPressure _lowPressure;
        public DoubleTube _doubleTube;

        private List<double> _refriResultList;

        private RefrigerantConstant _refriConst;
    }
    /// <summary>
    /// Max starts at -10000 and Min at 10000, the reverse of any real range. Max and Min store
    /// whatever they are given, with no comparison.
    /// </summary>
    public class Discharge
    {
        private double _max;
        private double _min;
        public Discharge()
        {
            this._max = -10000;
            this._min = 10000;
            this._value = 0;
        }
        public double Max
        {
            get { return _max; }
            set { _max = value; }
        }
        public double Min
        {
            get { return _min; }
            set { _min = value; }
        }
        private double _value;

        public double Value
        {
            get { return _value; }
            set { _value = value; }
        }

    }

    /// <summary>
    /// Every setter passes its input through GetPressTemp, so reading Max, Min or Value returns the
    /// converted figure rather than the number that was assigned.
    /// </summary>
    public class HighPressure
    {
        private double _max;
        private double _min;
        public HighPressure()
        {
            this._max = -10000;
            this._min = 10000;
            this._value = 0;
        }

        /// <summary>
        /// Max 값 압력으로부터 온도 계산하여 셋팅
        /// </summary>
        public double Max
        {
            get { return _max; }
            set { _max = GetPressTemp(value); }
        }

        /// <summary>
        /// Min 값 압력으로부터 온도 계산하여 셋팅.
        /// </summary>
        public double Min
        {
            get { return _min; }
            set { _min = GetPressTemp(value); }
        }

        private double _value;

        /// <summary>
        /// 실제 HighPressureSatTemp를 셋팅.
        /// </summary>
        public double Value
        {
            get { return _value; }
            set { _value = GetPressTemp(value); }
        }

        /// <summary>
        /// pressMPa --> P , GeneratePressure() psig
        /// </summary>
        /// <param name="press"></param>
        /// <returns></returns>
        public double GetPressTemp(double press)
        {
            double[] constCoeff = new double[] { -108.9738, +8.2628142, -0.65219107, +0.68270413, -0.11905553, +0.010979625, -0.00033728363 };
            double TsatD;
            double val = 0;
            // Takes the natural log of (press + 1.03) scaled by 98.06613, then evaluates a
            // sixth-degree polynomial in that log using the coefficients above. The input must
            // exceed -1.03: at exactly -1.03 the log is negative infinity, and below it the result
            // is NaN.
            val = Math.Log((press + 1.03) * 98.06613);
            TsatD = constCoeff[0] + constCoeff[1] * val + constCoeff[2] * Math.Pow(val, 2) + constCoeff[3] * Math.Pow(val, 3) + constCoeff[4] * Math.Pow(val, 4) + constCoeff[5] * Math.Pow(val, 5) + constCoeff[6] * Math.Pow(val, 6);
            return TsatD;
        }
    }

    /// <summary>
    /// Uses the same conversion and the same coefficients as HighPressure, so the two copies must
    /// be changed together to keep the readings consistent.
    /// </summary>
    public class LowPressure
    {
        private double _max;
        private double _min;
        public LowPressure()
        {
            this._max = -10000;
            this._min = 10000;
            this._value = 0;
        }
        /// <summary>
        /// Max 값 압력으로부터 온도 계산하여 셋팅
        /// </summary>
        public double Max
        {
            get { return _max; }
            set { _max = GetPressTemp(value); }
        }

        /// <summary>
        /// Min 값 압력으로부터 온도 계산하여 셋팅
        /// </summary>
        public double Min
        {
            get { return _min; }
            set { _min = GetPressTemp(value); }
        }

        private double _value;

        /// <summary>
        /// 실제 LowPressureSatTemp를 셋팅.
        /// </summary>
        public double Value
        {
            get { return _value; }
            set { _value = GetPressTemp(value); }
        }

        /// <summary>
        /// pressMPa --> P , GeneratePressure() psig
        /// </summary>
        /// <param name="press"></param>
        /// <returns></returns>
        public double GetPressTemp(double press)
        {
            double[] constCoeff = new double[] { -108.9738, +8.2628142, -0.65219107, +0.68270413, -0.11905553, +0.010979625, -0.00033728363 };
            double TsatD;
            double val = 0;
            val = Math.Log((press + 1.03) * 98.06613);
            TsatD = constCoeff[0] + constCoeff[1] * val + constCoeff[2] * Math.Pow(val, 2) + constCoeff[3] * Math.Pow(val, 3) + constCoeff[4] * Math.Pow(val, 4) + constCoeff[5] * Math.Pow(val, 5) + constCoeff[6] * Math.Pow(val, 6);
            return TsatD;
        }
    }

    /// <summary>
    /// A plain value holder like Discharge; nothing is converted.
    /// </summary>
    public class DoubleTube
    {
        private double _max;
        private double _min;
        public DoubleTube()
        {
            this._max = -10000;
            this._min = 10000;
            this._value = 0;
        }
        public double Max
        {
            get { return _max; }
            set { _max = value; }
        }
        public double Min
        {
            get { return _min; }
            set { _min = value; }
        }
        private double _value;

        public double Value
        {
            get { return _value; }
            set { _value = value; }
        }
    }
}
