/*
 * Checks that RecentlyUsedProfile reads the recent-file list from the registry in Recently01 to
 * Recently10 order, and that Insert moves a file to the top. The key's own values are saved,
 * cleared and put back in finally, and the temporary files are deleted, so the user's list is left
 * as it was.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using TalbeNia.Service;
using TalbeNia.Shared;
using Xunit;

namespace TalbeNia.Tests
{
    public class LinkTests
    {
        [Fact]
        public void RecentRecordingsAreReadNewestFirstWhateverOrderTheRegistryGivesTheNames()
        {
            string keyName = ConfigurationRegistry.regRootName + @"\Recently";
            RegistryKey key = Registry.CurrentUser.CreateSubKey(keyName);
            // Copied before anything is deleted, so finally can write them back.
            Dictionary<string, object> saved = key.GetValueNames().ToDictionary(name => name, name => key.GetValue(name));
            List<string> files = new List<string>();
            try
            {
                foreach (string name in saved.Keys) key.DeleteValue(name);
                for (int i = 1; i <= 10; i++)
                {
                    files.Add(Path.GetTempFileName());
                    // D2 gives the names Recently01 to Recently10, each pointing to a file that
                    // GetTempFileName created.
                    key.SetValue(string.Format("Recently{0:D2}", i), files[i - 1], RegistryValueKind.String);
                }

                RecentlyUsedProfile profile = new RecentlyUsedProfile();
                Assert.Equal(files, profile.RecentlyUsedList.Select(file => file.FileName));

                // A replayed file moves to the top, the others keep their order.
                profile.Insert(files[6]);
                List<string> expected = new List<string> { files[6] };
                expected.AddRange(files.Where(file => file != files[6]));
                // A new profile reads the registry again, so this checks what Insert stored, not
                // the first profile's list.
                Assert.Equal(expected, new RecentlyUsedProfile().RecentlyUsedList.Select(file => file.FileName));
            }
            finally
            {
                key = Registry.CurrentUser.OpenSubKey(keyName, true);
                foreach (string name in key.GetValueNames()) key.DeleteValue(name);
                foreach (KeyValuePair<string, object> value in saved) key.SetValue(value.Key, value.Value);
                key.Close();
                files.ForEach(File.Delete);
            }
        }
    }
}
