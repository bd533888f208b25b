/*
 * Holds the user's chosen units for temperature, power and pressure, which default to Celsius, kW
 * and kgfcm2. Serialize and Deserialize store them as tab-separated enum names. Static helpers
 * parse unit names, convert temperatures and give display symbols.
 */
using System;
using System.Xml.Serialization;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 수치의 단위를 저장하는 클래스
    /// </summary>
    public class Metric
    {
        /// <summary>
        /// 온도 단위
        /// </summary>
        public MeasureType Temperature = MeasureType.Celsius;

        /// <summary>
        /// 전력 단위
        /// </summary>
        public MeasureType Power = MeasureType.kW;

        /// <summary>
        /// 압력 단위
        /// </summary>
        public MeasureType Pressure = MeasureType.kgfcm2;

        /// <summary>
        /// Enum names joined by tabs; the defaults give "Celsius\tkW\tkgfcm2".
        /// </summary>
        public string Serialize()
        {
            return
                Temperature + "\t" +
                Power + "\t" +
                Pressure;
        }

        public static Metric Deserialize(string data)
        {
            string[] values = data.Split('\t');
            // Anything other than exactly three fields gives null rather than an exception.
            if (values.Length != 3)
            {
                //잘못된 형태
                return null;
            }

            Metric metric = new Metric();
            // Enum.Parse is case-sensitive here and throws ArgumentException on a name that is not
            // a MeasureType member.
            metric.Temperature = (MeasureType)Enum.Parse(typeof(MeasureType), values[0]);
            metric.Power = (MeasureType)Enum.Parse(typeof(MeasureType), values[1]);
            metric.Pressure = (MeasureType)Enum.Parse(typeof(MeasureType), values[2]);
            return metric;
        }

        /// <summary>
        /// 단위 문자열을 파싱합니다.
        /// </summary>
        /// <param name="unit">단위</param>
        /// <returns>파싱한 단위</returns>
        public static MeasureType Parse(string unit)
        {
            if (unit == null) return MeasureType.None;
            // Matching ignores case, so "kw" and "KW" both give kW; null and unknown text give
            // None.
            string upperUnit = unit.ToUpper();
            switch (upperUnit)
            {
                case "CELSIUS":
                    return MeasureType.Celsius;
                case "FAHRENHEIT":
                    return MeasureType.Fahrenheit;
                case "KW":
                    return MeasureType.kW;
                case "KGFCM2":
                    return MeasureType.kgfcm2;
            }

            return MeasureType.None;
        }

        /// <summary>
        /// 측수치를 변환합니다.
        /// </summary>
        /// <param name="measureFrom">Before</param>
        /// <param name="measureTo">After</param>
        /// <param name="value">측정값</param>
        /// <returns>After측정값</returns>
        internal static double Convert(MeasureType measureFrom, MeasureType measureTo, double value)
        {
            if (measureFrom == MeasureType.Celsius && measureTo == MeasureType.Fahrenheit)
            {
                // 100℃ gives 100 × 1.8 + 32 = 212℉.
                return value * 1.8 + 32.0;
            }
            else if (measureFrom == MeasureType.Fahrenheit && measureTo == MeasureType.Celsius)
            {
                // 212℉ gives (212 − 32) / 1.8 = 100℃.
                return (value - 32.0) / 1.8;
            }
            else
            {
                // Every other pair throws, including equal units and non-temperature units.
                throw new NotImplementedException("Measure Converting is not fully implemented");
            }
        }

        /// <summary>
        /// String으로 변환합니다. (Unit 표시용)
        /// </summary>
        /// <param name="thisMetric">단위</param>
        /// <returns>단위 표시 문자열</returns>
        public static string ToString(MeasureType thisMetric)
        {
            switch (thisMetric)
            {
                case MeasureType.Celsius:
                    return "℃";
                case MeasureType.Fahrenheit:
                    return "℉";
                case MeasureType.kW:
                    return "kW";
                case MeasureType.Btu:
                    return "BTU/h";
                case MeasureType.kgfcm2:
                    return "kgf/cm²";
                case MeasureType.kPa:
                    return "kPa";
                case MeasureType.psi:
                    return "psi";
            }

            // Units not listed, None among them, give an empty symbol.
            return "";
        }
    }
}
