/*
 * Turns spreadsheet list cells into one Key/Value DataTable per language and writes each table to
 * an XML file. Parse is called once per cell with its row index: a key-name column sets the
 * current key, and each language column adds that key's text to its language's table. Tables are
 * created only on row 0, so row 0 must be parsed first, and within a row the key column must come
 * before the language columns. Save then writes every table.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Google.GData.Spreadsheets;
using Google.GData.Client;

namespace TalbeNia.Shared
{
#pragma warning disable 1591
    internal class SheetParser
    {
        /// <summary>
        /// Holds the key across calls until the next key-name column replaces it.
        /// </summary>
        private string _currentNameValue;
        private string _sheetName;
        private Dictionary<string, DataTable> _tableDictionary = new Dictionary<string, DataTable>();
        private AtomTextConstruct atomTextConstruct;
        public SheetParser(string sheetName)
        {
            _sheetName = sheetName;
        }

        internal void Parse(ListEntry.Custom custom, int rowIndex)
        {
            // Column names look like "<keyword>1<language>". The text before the first '1' is the
            // keyword, and the text after it, up to any further '1' or to the end, is the
            // language. A name without '1' gives an empty keyword.
            string keywordName = GetTokenizedString(custom.LocalName);
            // Example: "key1name" gives keyword "key", and removing "key" plus the '1' leaves
            // "name".
            string languageName = custom.LocalName.Remove(0, keywordName.Length + 1);
            if (languageName.Contains("1")) languageName = GetTokenizedString(languageName);

            if (languageName == "zh-chs")
                languageName = "zh-CHS";

            if (keywordName == "key" && languageName == "name")
            {
                _currentNameValue = custom.Value;
            }
            else if (keywordName == "language")
            {
               

                if (rowIndex == 0)
                {
                    DataTable newTable = CreateLocaleTable(languageName);
                    // Add throws if one language appears twice on row 0.
                    _tableDictionary.Add(languageName, newTable);
                }

                // Single quotes are doubled for the Select filter; when a key repeats, the first
                // value is kept and later ones are skipped.
                if (!string.IsNullOrEmpty(_currentNameValue) && !string.IsNullOrEmpty(custom.Value))
                {
                    //Key not exist only all 
                    if (_tableDictionary[languageName].Select("Key = '" + _currentNameValue.Replace("'", "''") + "'").GetLength(0) == 0)
                    {
                        _tableDictionary[languageName].Rows.Add(new string[] { _currentNameValue, custom.Value });
                    }
                
                }


               

            }
        }

        internal void Save()
        {
            foreach (DataTable dTable in _tableDictionary.Values)
            {
               

                dTable.AcceptChanges();
                // Writes "<sheet>-<language>.lang" relative to the current directory.
                dTable.WriteXml(dTable.TableName + ".lang");
            }
        }

        private DataTable CreateLocaleTable(string languageName)
        {
            var table = new DataTable(_sheetName + "-" + languageName);
            table.Columns.Add("Key", typeof(string));
            table.Columns.Add("Value", typeof(string));

            return table;
        }

        private string GetTokenizedString(string text)
        {
            int index = text.IndexOf("1");
            if (index < 0)
                return string.Empty;

            return text.Substring(0, index);
        }
    }
#pragma warning restore 1591
}
