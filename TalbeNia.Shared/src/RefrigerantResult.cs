/*
 * Averages logged outdoor and indoor readings into per-unit summaries for a refrigerant check.
 * GetInputData fills _outdata from one DataTable per outdoor unit, and _indoorData from a list of
 * indoor snapshot arrays.
 */
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace TalbeNia.Shared
{
    public class RefrigerantResult
    {
        public void GetInputData(DataTable[] outData, List<IndoorHistoryData[]> indoorResult)
        {
            //냉매량을 살펴본 DEVICE의 Data Table
            for (int i = 0;  i < outData.Length; i++)
            {
                // Table i supplies unit i+1, so the first table's columns carry the prefix
                // "Unit1-", the second's "Unit2-", and so on. At most four tables fit in _outdata.
                DataTable thisTable = outData[i];
                // A new object is made on each call, so outdoor sums do not carry over between
                // calls.
                _outdata[i] = new OutdoorRefrigerantData();
                foreach (DataRow thisRow in thisTable.Rows)
                {
                    // Overwritten on every row, so the last row's compressor count is the one
                    // kept.
                    _outdata[i].CompCount = int.Parse(thisRow["Unit" + (i + 1) + "-Comp수"].ToString()); //comp 수

                    _outdata[i].Tdb += double.Parse(thisRow["Unit" + (i + 1) + "-실외 온도"].ToString()); //실외 온도 평균값
                    _outdata[i].FanStep += double.Parse(thisRow["Unit" + (i + 1) + "-실외팬"].ToString()); //실외팬 평균

                    _outdata[i].Pd += double.Parse(thisRow["Unit" + (i + 1) + "-고압"].ToString());
                    _outdata[i].Ps += double.Parse(thisRow["Unit" + (i + 1) + "-저압"].ToString());

                    _outdata[i].Hz1 += double.Parse(thisRow["Unit" + (i + 1) + "-현재주파수1"].ToString());
                    _outdata[i].Hz2 += double.Parse(thisRow["Unit" + (i + 1) + "-현재주파수2"].ToString());

                    _outdata[i].Td1 += double.Parse(thisRow["Unit" + (i + 1) + "-토출1 온도"].ToString());
                    _outdata[i].Td2 += double.Parse(thisRow["Unit" + (i + 1) + "-토출2 온도"].ToString());
                    _outdata[i].Tipm1 += double.Parse(thisRow["Unit" + (i + 1) + "-IPM1 온도"].ToString());
                    _outdata[i].Tipm2 += double.Parse(thisRow["Unit" + (i + 1) + "-IPM2 온도"].ToString());
                    _outdata[i].Tliquid += double.Parse(thisRow["Unit" + (i + 1) + "-액관온도"].ToString());
                    _outdata[i].Tcondout += double.Parse(thisRow["Unit" + (i + 1) + "-CondOut"].ToString());
                    _outdata[i].Ts += double.Parse(thisRow["Unit" + (i + 1) + "-Suction 온도"].ToString());
                }

                //평균
                _outdata[i].Tdb = _outdata[i].Tdb / thisTable.Rows.Count; //실외 온도 평균값
                _outdata[i].FanStep = _outdata[i].FanStep / thisTable.Rows.Count; //실외팬 평균값

                //압력 psi -> MPa
                _outdata[i].Pd = _outdata[i].Pd / thisTable.Rows.Count / 10; //압력 psi -> MPa
                // Pd and Ps are averaged and then divided by ten, so rows with 20 and 30 give 50 /
                // 2 / 10 = 2.5. An empty table divides by zero, giving NaN or infinity in every
                // average.
                _outdata[i].Ps = _outdata[i].Ps / thisTable.Rows.Count / 10; //압력 psi -> MPa

                _outdata[i].Hz1 = _outdata[i].Hz1 / thisTable.Rows.Count;
                _outdata[i].Hz2 = _outdata[i].Hz2 / thisTable.Rows.Count;
                _outdata[i].Tipm1 = _outdata[i].Tipm1 / thisTable.Rows.Count;
                _outdata[i].Tipm2 = _outdata[i].Tipm2 / thisTable.Rows.Count;
                _outdata[i].Td1 = _outdata[i].Td1 / thisTable.Rows.Count;
                _outdata[i].Td2 = _outdata[i].Td2 / thisTable.Rows.Count;
                _outdata[i].Tliquid = _outdata[i].Tliquid / thisTable.Rows.Count;
                _outdata[i].Tcondout = _outdata[i].Tcondout / thisTable.Rows.Count;
                _outdata[i].Ts = _outdata[i].Ts / thisTable.Rows.Count;
            }

            //냉매량을 살펴본 DEVICE의 Data Table
            for (int i = 0; i < indoorResult.Count; i++)
            {
                // Each list entry is one snapshot of the indoor units, indexed by position in the
                // array.
                IndoorHistoryData[] indoorDataList = indoorResult[i];
                for (int j = 0; j < indoorDataList.Length; j++)
                {
                    // Dividing each term by the snapshot count builds the mean directly: room
                    // temperatures 21, 22 and 23 over three snapshots give 7 + 7.33 + 7.67 = 22.
                    // These entries are not recreated here, so a second call adds onto the earlier
                    // results.
                    _indoorData[j].Tdb += (double)indoorDataList[j].RoomTemp / indoorResult.Count;
                    _indoorData[j].Tevapin += (double)indoorDataList[j].EvaInTemp / indoorResult.Count;
                    _indoorData[j].Tevapout += (double)indoorDataList[j].EvaOutTemp / indoorResult.Count;
                }
            }
        }

        //아웃도어의 Measure 값을 가지는 클래스
        public OutdoorRefrigerantData[] _outdata = new OutdoorRefrigerantData[4];
        /// <summary>
        /// Sized for 64 indoor units, so a snapshot longer than that throws
        /// IndexOutOfRangeException.
        /// </summary>
        public IndoorRefrigerantData[] _indoorData = new IndoorRefrigerantData[64];
    }
}
