/*
 * Loads localized application and domain-term string tables from .lang files in the working
 * directory and answers lookups by key. GetInstance creates the single instance on its first call.
 * The private constructor scans the files once: it loads the "default" pair as fallback tables,
 * and the pair whose culture key equals the current UI culture name as local tables. GetAppText
 * and GetDomainText query the local table first and fall back to the default one when the local
 * lookup returns an empty string.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.IO;
using System.Threading;

namespace TalbeNia.Shared
{
    public class LocalText
    {
        private Dictionary<string,string> _textDictionary = new Dictionary<string,string>();

        private static LocalText _instance;

        private DataTable _defaultApplicationTable;
        private DataTable _localApplicationTable;
        private DataTable _defaultDomainTable;
        private DataTable _localDomainTable;
        /// <summary>
        /// Holds "en" for the default file plus every other culture key found, whether or not that
        /// key matches the current culture.
        /// </summary>
        private List<string> _supportCultureSymbols = new List<string>();

        public List<string> SupportCultureSymbols
        {
            get { return _supportCultureSymbols; }
        }

        public string GetAppText(string key)
        {
            // A miss in the local table, or a missing local table, returns an empty string and so
            // triggers the default lookup.
            string temp = GetTextFromTable(_localApplicationTable, key);
            if (temp == string.Empty)
            {
                temp = GetTextFromTable(_defaultApplicationTable, key);
            }

            return temp;
        }

        public string GetDomainText(string key)
        {
            string temp = GetTextFromTable(_localDomainTable, key);
            if (temp == string.Empty)
            {
                temp = GetTextFromTable(_defaultDomainTable, key);
            }

            return temp;
        }

        private LocalText()
        {
            // This name is compared exactly with each file's culture key, so a UI culture named
            // "ko-KR" does not match a file keyed "ko".
            string cultureSymbol = Thread.CurrentThread.CurrentUICulture.Name;
            string[] allFile = Directory.GetFiles(".", "*.lang");
            string domainPath;
            string cultureKey;
            foreach (string thisPath in allFile)
            {
                // Only files with "Application" in the path are processed here; DomainTerm files
                // are reached by renaming the matching Application path.
                if (GetFileType(thisPath) != "Application")
                {
                    continue;
                }

                cultureKey = GetCultureKey(thisPath);

                //en 이 Default로 사용. 
                if (cultureKey == "default")
                {
                    _supportCultureSymbols.Add("en");
                    _defaultApplicationTable = new DataTable("Application-" + cultureKey);
                    _defaultApplicationTable.Columns.Add("Key", typeof(string));
                    _defaultApplicationTable.Columns.Add("Value", typeof(string));
                    _defaultApplicationTable.ReadXml(thisPath);

                    // For example, ".\Application-default.lang" becomes
                    // ".\DomainTerm-default.lang". When that file is absent, the domain table
                    // stays null and its lookups return empty.
                    domainPath = thisPath.Replace("Application", "DomainTerm");
                    if (File.Exists(domainPath))
                    {
                        _defaultDomainTable = new DataTable("DomainTerm-" + cultureKey);
                        _defaultDomainTable.Columns.Add("Key", typeof(string));
                        _defaultDomainTable.Columns.Add("Value", typeof(string));
                        _defaultDomainTable.ReadXml(domainPath);
                    }
                }
                //default가 아닌 것이 존재 할 경우 현재 cultureSymbol 참으로 비교해서 
                else
                {
                    _supportCultureSymbols.Add(cultureKey);
                    if (cultureSymbol == cultureKey)
                    {
                        _localApplicationTable = new DataTable("Application-" + cultureKey);
                        _localApplicationTable.Columns.Add("Key", typeof(string));
                        _localApplicationTable.Columns.Add("Value", typeof(string));
                        _localApplicationTable.ReadXml(thisPath);

                        domainPath = thisPath.Replace("Application", "DomainTerm");
                        if (File.Exists(domainPath))
                        {
                            _localDomainTable = new DataTable("DomainTerm-" + cultureKey);
                            _localDomainTable.Columns.Add("Key", typeof(string));
                            _localDomainTable.Columns.Add("Value", typeof(string));
                            _localDomainTable.ReadXml(domainPath);
                        }
                    }
                }
            } 
        }

        private string GetFileName(string thisPath)
        {
            thisPath = thisPath.Replace(".lang", "");
            thisPath = thisPath.Replace(".\\", "");

            return thisPath;
        }

        private string GetFileType(string thisPath)
        {
            if (thisPath.Contains("Application"))
            {
                return "Application";
            }
            else if (thisPath.Contains("DomainTerm"))
            {
                return "DomainTerm";
            }
            else
            {
                return string.Empty;
            }
        }

        private string GetCultureKey(string thisPath)
        {
            int startIndex = thisPath.IndexOf('-') + 1;
            // Takes the text after the first hyphen and drops the five characters of ".lang", so
            // ".\Application-ko.lang" gives "ko".
            return thisPath.Substring( startIndex, thisPath.Length - startIndex - 5);
        }

        /// <summary>
        /// Creates the instance on the first call, so the first caller pays for reading all the
        /// files; later calls return the same object.
        /// </summary>
        public static LocalText GetInstance()
        {
            if (_instance == null)
            {
                _instance = new LocalText();
            }

            return _instance;
        }

        private string GetTextFromTable(DataTable targetTable, string key)
        {
            if (targetTable == null)
            {
                return string.Empty;
            }

            // Apostrophes are doubled for the filter, so the key "it's" becomes Key = 'it''s'. A
            // null key searches for an empty key.
            DataRow[] searchedRow = targetTable.Select("Key = '" + (key ?? string.Empty).Replace("'", "''") + "'");
            if (searchedRow.Length > 0)
            {
                // Returns the second column, Value, of the first matching row. A value that is not
                // a string comes back as null, which is not treated as a miss.
                return searchedRow[0].ItemArray[1] as string;                
            }
            else
            {
                return string.Empty;
            }
        }
    }
}
