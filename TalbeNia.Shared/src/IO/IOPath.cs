using System;
using System.IO;

namespace TalbeNia.Shared.IO
{
    /// <summary>
    /// IO Path Utilities
    /// </summary>
    public static class IOPath
    {
        /// <summary>
        /// 파일 이름을 생성해 줍니다.
        /// </summary>
        /// <param name="model">모델명</param>
        /// <param name="fileExtension">파일 확장자</param>
        /// <param name="tag">파일명에 붙일 태그</param>
        /// <param name="includeDate">파일명에 날짜를 포함 여부</param>
        /// <returns>FileName</returns>
        public static string GenerateFileName(string model, string fileExtension, string tag, bool includeDate)
        {
            // 모델명에서 사용하지 못하는 문자를 언더바로 대체합니다.
            model = model.Replace('/', '_');
            // Each reserved Windows file-name character becomes '_', e.g. "A/B:C" gives "A_B_C".
            model = model.Replace('\\', '_');
            model = model.Replace(':', '_');
            model = model.Replace('*', '_');
            model = model.Replace('?', '_');
            model = model.Replace('\"', '_');
            model = model.Replace('<', '_');
            model = model.Replace('>', '_');
            model = model.Replace('|', '_');

            string date = DateTime.Now.ToString("yyyy-MM-dd") + "_";
            // Example: 2024-05-03 09:07:05 with model "M1", tag "log", ext "csv" gives
            // "2024-05-03_09H-07M-05S-M1-log.csv".
            string time = DateTime.Now.Hour.ToString("D2") + "H-" + DateTime.Now.Minute.ToString("D2") + "M-" + DateTime.Now.Second.ToString("D2") + "S-" + model;
            if (!includeDate)
            {
                date = "";
            }

            // DateTime.Now is read separately for date and each time part, so a call spanning a
            // second or midnight can mix values.
            return date + time + "-" + tag + "." + fileExtension;
        }

        /// <summary>
        /// 디렉토리 이름을 만들어 줍니다(시간).
        /// </summary>
        /// <param name="basePath">기준 경로</param>
        /// <param name="model">홀더명</param>
        /// <returns>Path</returns>
        public static string GenerateRecordDirectory(string basePath, string model)
        {
            // 모델명에서 사용하지 못하는 문자를 언더바로 대체합니다.
            model = model.Replace('/', '_');
            model = model.Replace('\\', '_');
            model = model.Replace(':', '_');
            model = model.Replace('*', '_');
            model = model.Replace('?', '_');
            model = model.Replace('\"', '_');
            model = model.Replace('<', '_');
            model = model.Replace('>', '_');
            model = model.Replace('|', '_');

            // Empty tag gives a plain record folder under basePath\yyyy-MM-dd.
            return GenerateRecordDirectoryInternal(basePath, "", model);
        }

        /// <summary>
        /// Outdoor History 디렉토리 이름을 만들어 줍니다(시간).
        /// </summary>
        /// <param name="basePath">기준 경로</param>
        /// <param name="model">홀더명</param>
        /// <returns>Path</returns>
        public static string GenerateErrorHistoryDirectory(string basePath, string model)
        {
            // As in the record variant, each reserved file-name character becomes '_'.
            model = string.Join("_", model.Split('/', '\\', ':', '*', '?', '\"', '<', '>', '|'));
            return GenerateRecordDirectoryInternal(basePath, "-OutdoorHistory", model);
        }

        /// <summary>
        /// 디렉토리 이름을 만들어 줍니다(시간).
        /// </summary>
        /// <param name="basePath">기준 경로</param>
        /// <param name="tag">디렉토리명에 붙일 태그</param>
        /// <param name="model">홀더명</param>
        /// <returns>Path</returns>
        private static string GenerateRecordDirectoryInternal(string basePath, string tag, string model)
        {
            string date = DateTime.Now.ToString("yyyy-MM-dd") + "\\";
            // Example: base "C:\R", model "M1" at 09:07:05 gives
            // "C:\R\2024-05-03\09H-07M-05S-M1-OutdoorHistory".
            string time = DateTime.Now.Hour.ToString("D2") + "H-" + DateTime.Now.Minute.ToString("D2") + "M-" + DateTime.Now.Second.ToString("D2") + "S-" + model + tag;
            string directoryPath = basePath + "\\" + date + time;
            if (!Directory.Exists(directoryPath))
            {
                // CreateDirectory also creates the date folder; two calls in the same second
                // return the same folder.
                Directory.CreateDirectory(directoryPath);
            }

            return directoryPath;
        }
    }
}
