/*
 * Unit tests for shared helpers: lookups of localized text, averaging of refrigerant data, file
 * encryption with AES, and parsing of indoor option codes. Each test builds its own inputs, except
 * the LocalText and Localizer singletons, which tests read through GetInstance.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using TalbeNia.Shared;
using Xunit;

namespace TalbeNia.Tests
{
    public class SharedTests
    {
        [Fact]
        public void LocalTextReadsBothShippedTablesFromTheWorkingFolder()
        {
            // LocalText reads its tables from the working folder, so the program folder must be
            // entered before GetInstance loads them.
            ProgramFolder.Enter();
            LocalText text = LocalText.GetInstance();

            Assert.Equal("Auto", text.GetDomainText("Idiom_OpAuto"));
            Assert.NotEqual(string.Empty, text.GetAppText("Idiom_Completed"));
            // A missing key gives an empty string from LocalText, while Localizer, below, gives
            // null.
            Assert.Equal(string.Empty, text.GetAppText("No_Such_Key"));
        }

        [Fact]
        public void LocalizerReadsTheEmbeddedStringResource()
        {
            Assert.Equal("Auto Check", Localizer.GetInstance()["Idiom_AutoCheck"]);
            Assert.Null(Localizer.GetInstance()["No_Such_Key"]);
        }

        [Fact]
        public void RefrigerantResultAveragesOutdoorRowsAndIndoorSnapshots()
        {
            string[] columns = { "Comp수", "실외 온도", "실외팬", "고압", "저압", "현재주파수1", "현재주파수2", "토출1 온도", "토출2 온도", "IPM1 온도", "IPM2 온도", "액관온도", "CondOut", "Suction 온도" };
            DataTable table = new DataTable();
            // Each column carries the "Unit1-" prefix, and the values read from these columns land
            // in the first outdoor entry.
            foreach (string column in columns) table.Columns.Add("Unit1-" + column);
            table.Rows.Add("2", "30", "10", "25", "8", "50", "40", "80", "70", "60", "50", "35", "40", "10");
            table.Rows.Add("2", "32", "12", "27", "10", "52", "42", "82", "72", "62", "52", "37", "42", "12");
            IndoorHistoryData[] first = { new IndoorHistoryData { RoomTemp = 24, EvaInTemp = 10, EvaOutTemp = 12 } };
            IndoorHistoryData[] second = { new IndoorHistoryData { RoomTemp = 26, EvaInTemp = 12, EvaOutTemp = 14 } };

            RefrigerantResult result = new RefrigerantResult();
            result.GetInputData(new[] { table }, new List<IndoorHistoryData[]> { first, second });

            Assert.Equal(2, result._outdata[0].CompCount);
            // The outdoor values are averages over the two rows: (30 + 32) / 2 = 31. Pressures are
            // also divided by 10, so (25 + 27) / 2 = 26 becomes 2.6 and (8 + 10) / 2 = 9 becomes
            // 0.9.
            Assert.Equal(31, result._outdata[0].Tdb, 6);
            Assert.Equal(2.6, result._outdata[0].Pd, 6);
            Assert.Equal(0.9, result._outdata[0].Ps, 6);
            // The indoor values average the two snapshots: room temperature (24 + 26) / 2 = 25,
            // and evaporator outlet (12 + 14) / 2 = 13.
            Assert.Equal(25, result._indoorData[0].Tdb, 6);
            Assert.Equal(13, result._indoorData[0].Tevapout, 6);
        }

        [Fact]
        public void OutdoorRefrigerantFactorAveragesEstimatesFromSaturationTemperatures()
        {
            OutdoorRefrigerantFactor factor = new OutdoorRefrigerantFactor(200);
            factor.RefriConst = new RefrigerantConstant { A_Const = 0.1, C_Const = 1, E_Const = 5 };
            factor._discharge.Value = 80;
            factor._lowPressure.Value = 2.6;
            // Setting a pressure of 2.6 reads back as a saturation temperature of -23.4, so the
            // setter converts the value as it stores it.
            Assert.Equal(-23.4, factor._lowPressure.Value, 1);

            // Each call adds one estimate of the form A × discharge + C × saturation + E. With
            // discharge 80 this gives 0.1 × 80 − 23.4 + 5 = −10.4, and with discharge 100 it gives
            // −8.4.
            factor.CalcRefrigerant();
            factor._discharge.Value = 100;
            factor.CalcRefrigerant();

            // (8 - 23.4 + 5 + 10 - 23.4 + 5) / 2
            Assert.Equal(-9.4, factor.AverageRefrigerant(), 1);
            factor.Initialize();
            // After Initialize no estimates remain, and the average comes out as NaN instead of
            // throwing.
            Assert.True(double.IsNaN(factor.AverageRefrigerant()));
        }

        [Fact]
        public void AFileEncryptedAndDecryptedOverLongerFilesComesBackWhole()
        {
            string plain = Path.GetTempFileName(), cipher = Path.GetTempFileName(), back = Path.GetTempFileName();
            try
            {
                File.WriteAllText(plain, "abc");
                // Both output files start as 100 bytes, longer than either result. Getting back
                // exactly "abc" shows that encrypting and decrypting replace the whole file and
                // leave no trailing bytes.
                File.WriteAllBytes(cipher, new byte[100]);
                File.WriteAllBytes(back, new byte[100]);
                CryptoAES.Encrypt(plain, cipher, "key");
                CryptoAES.Decrypt(cipher, back, "key");
                Assert.Equal("abc", File.ReadAllText(back));
            }
            finally
            {
                File.Delete(plain);
                File.Delete(cipher);
                File.Delete(back);
            }
        }

        [Fact]
        public void IndoorOptionCodeSplitsHexIntoSwappedGeneralAndExtendedBytes()
        {
            IndoorOptionCode code = new IndoorOptionCode(IndoorOptionType.Product);
            code.SetSegmentArray("12AB34CD");

            // The first four hex digits give the general bytes and the next four give the extended
            // bytes, with the two nibbles of each byte swapped: 0x12 becomes 0x21 and 0xAB becomes
            // 0xBA.
            Assert.Equal(new byte[] { 0x21, 0xBA }, code.GeneralData);
            Assert.Equal(new byte[] { 0x43, 0xDC }, code.ExtendData);
            // Text that is not hex makes SetSegmentArray throw a FormatException.
            Assert.Throws<FormatException>(() => code.SetSegmentArray("ZZ"));
        }
    }
}
