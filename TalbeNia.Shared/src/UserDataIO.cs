/*
 * Builds the data export folder path under the user's Personal folder, and creates that folder on
 * request if it is missing.
 */
using System;
using System.IO;

namespace TalbeNia.Shared
{
    public static class UserDataIO
    {
        private static string _baseFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        private const string _dataExport = @"\S-NET pro\DataExport";

        public static void ValidateAllDataLocations()
        {
            if (!(Directory.Exists(_baseFolder + _dataExport))) Directory.CreateDirectory(_baseFolder + _dataExport);
        }

        /// <summary>
        /// Returns only a path; call ValidateAllDataLocations first to be sure the folder exists.
        /// </summary>
        public static string DataExportPath { get { return _baseFolder + _dataExport; } }
    }
}
