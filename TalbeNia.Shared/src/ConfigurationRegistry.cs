/*
 * Reads and writes per-user settings in the current user's registry hive. GetData and SetData
 * address a named subkey under regRootName, and the locale read and the region pair go through
 * them. SetLocaleRegistry and GetRecentlyUsedRegistry open the key name they are given directly.
 * The recent-file reader also cleans up the registry while it reads, deleting entries whose file
 * is missing or already listed.
 */
using TalbeNia.Shared.Properties;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Globalization;

namespace TalbeNia.Shared
{
    public class ConfigurationRegistry
    {
        public const string regRootName = @"Software\S-NET pro";
        public const string regFilePathName = "FilePath";
        public const string regRecentlyName = "Recently";
        public const string regSetInfo = "SetInfo";
        public const string regLocale = "Locale";

        /// <summary>
        /// Returns the recent-file list with Recently01 first. It reads the values Recently01 up to
        /// RecentlyNN, where NN is the integer value max, or defaultMaxItem when max is absent. The
        /// key is opened writable because stale and duplicate entries are deleted during the scan.
        /// If opening throws or the key is missing, an empty list comes back and nothing is
        /// touched.
        /// </summary>
        public static List<RecentlyUsedFileInfo> GetRecentlyUsedRegistry(string keyName, int defaultMaxItem)
        {
            if (keyName == null)
            {
                throw new ArgumentNullException();
            }
            RegistryKey regKey = null;
            List<RecentlyUsedFileInfo> recentlyUsedList = new List<RecentlyUsedFileInfo>();

            try
            {
                regKey = Registry.CurrentUser.OpenSubKey(keyName, true);
            }
            catch
            {
                return recentlyUsedList;
            }
            if (regKey == null)
            {
                return recentlyUsedList;
            }

            int maxItem = (int)regKey.GetValue("max", defaultMaxItem);
            // Walking from the highest index down and inserting each entry at position 0 leaves
            // the lowest-numbered entry first. Example with max 3: Recently03 = a, Recently02 = b
            // and Recently01 = a give [a], then [b, a]. Recently01 is then deleted as a duplicate,
            // so the result is [b, a].
            for (int index = maxItem; index > 0; index--)
            {
                // D2 pads to two digits, so index 3 reads Recently03; indices of 100 or more read
                // three digits.
                string key = regRecentlyName + string.Format("{0:D2}", index);
                string value = (string)regKey.GetValue(key);
                if (value == null)
                {
                    continue;
                }

                if (File.Exists(value))
                {
                    bool exist = false; 

                    foreach(RecentlyUsedFileInfo recent in recentlyUsedList)
                    {
                        if(recent.FileName == value)
                        {
                            exist = true;
                            break;
                        }
                    }

                    if (exist == false)
                    {
                        RecentlyUsedFileInfo usedFileInfo = new RecentlyUsedFileInfo(value);
                        recentlyUsedList.Insert(0, usedFileInfo);
                    }
                    else
                    {
                        regKey.DeleteValue(key);
                    }
                }
                else
                {
                    regKey.DeleteValue(key);
                }
            }
            regKey.Close();
            return recentlyUsedList;
        }

        public static CultureInfo GetLocaleRegistry(string keyName)
        {
            // Reads the Locale value under regRootName\Locale through GetData, so a missing key or
            // a registry error yields null rather than an exception; an unknown culture name also
            // yields null.
            string localeStr = (string)GetData(regLocale, regLocale);
            if (localeStr == null)
            {
                return null;
            }
            try
            {
                return new CultureInfo(localeStr);
            }
            catch
            {
                return null;
            }
        }

        public static void SetLocaleRegistry(string keyName, CultureInfo thisLocale)
        {
            if (keyName != null)
            {
                // Writes the culture's Name and creates the key under the current user if it does
                // not exist yet; a null keyName writes nothing.
                RegistryKey regKey = Registry.CurrentUser.OpenSubKey(keyName, true);
                if (regKey == null)
                {
                    regKey = Registry.CurrentUser.CreateSubKey(keyName);
                }

                regKey.SetValue(regLocale, thisLocale.Name);
                regKey.Close();
            }
        }

        public static string GetRegionValue()
        {
            return (string)GetData(regLocale, "Region");
        }

        public static void SetRegionValue(string value)
        {
            SetData(regLocale, "Region", value);
        }

        /// <summary>
        /// Opens the key read-only and returns the raw stored object, or null when the key or field
        /// is absent. Exceptions are logged and also turned into null, and the finally block closes
        /// the key on each path.
        /// </summary>
        public static object GetData(string subKey, string field)
        {
            string keyName = regRootName + @"\" + subKey;
            RegistryKey regKey = null;
            try
            {
                regKey = Registry.CurrentUser.OpenSubKey(keyName);
                if (regKey != null)
                {
                    return regKey.GetValue(field);
                }
                return null;
            }
            catch (Exception ex)
            {
                SystemLogger.WriteLine(ex, false);
                return null;
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
        }

        /// <summary>
        /// Unlike GetData, failures here are logged and then thrown again to the caller.
        /// </summary>
        public static void SetData(string subKey, string field, object data)
        {
            string keyName = regRootName + @"\" + subKey;

            RegistryKey regKey = null;
            try
            {
                regKey = Registry.CurrentUser.OpenSubKey(keyName, true);
                if (regKey == null)
                {
                    regKey = Registry.CurrentUser.CreateSubKey(keyName);
                }

                regKey.SetValue(field, data);
            }
            catch (Exception ex)
            {
                SystemLogger.WriteLine(ex, false);
                throw ex;
            }
            finally
            {
                if (regKey != null)
                {
                    regKey.Close();
                }
            }
        }
    }
}
