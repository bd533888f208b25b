/*
 * Checks project loading and selection: Project.Parse on the shipped DVM S and DVM+4 files, the
 * rule-file checks on their paths and the model name per UI culture. It also covers region
 * filtering from the registry, the options dialog with an emptied record folder and the recording
 * header check. Tests that change shared state (the UI culture, the registry region or the record
 * folder) restore it in finally.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using TalbeNia.Service;
using TalbeNia.Shared;
using TalbeNia.View;
using Xunit;

namespace TalbeNia.Tests
{
    public class ProjectTests
    {
        // Application.StartupPath of the program: its output folder, without a trailing separator.
        private static readonly string Folder = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);

        [Fact]
        public void ParseReadsTheShippedProjectsAndTheirRuleFilesAreValid()
        {
            Project dvmS = Project.Parse(Folder, Path.Combine(Folder, "Projects", "DVM_S.dvp"));
            Project plus = Project.Parse(Folder, Path.Combine(Folder, "Projects", "DVM_Plus4.dvp"));

            // Compared as object arrays so one assertion covers several fields; the DVM+4 line
            // leaves Baud out.
            Assert.Equal(new object[] { "DVM S", true, 9600, "DVM" }, new object[] { dvmS.Key, dvmS.IsTestRunSupport, dvmS.Baud, dvmS.Category });
            Assert.Equal(new object[] { "DVM+4", false, "DVM" }, new object[] { plus.Key, plus.IsTestRunSupport, plus.Category });
            // The rule path is built with backslashes whatever the platform.
            Assert.Equal(Folder + @"\Projects\RuleScript\DisplayRule.xml", dvmS.DisplayRulePath);

            // The project's own paths, as ConfigurationService and ServiceManager pass them (MONO_IOMAP maps '\').
            Assert.True(FileControl.ValidDisplayFile(dvmS.DisplayRulePath));
            Assert.True(FileControl.ValidProtocolFile(dvmS.ProtocolRulePath));
            // Each checker rejects the other kind of rule file, an image and a missing file.
            Assert.False(FileControl.ValidDisplayFile(dvmS.ProtocolRulePath));
            Assert.False(FileControl.ValidProtocolFile(dvmS.DisplayRulePath));
            Assert.False(FileControl.ValidDisplayFile(Path.Combine(Folder, "Projects", "RuleScript", "Images", "OutdoorUnit.png")));
            Assert.False(FileControl.ValidProtocolFile(Path.Combine(Folder, "Projects", "NoSuchRule.xml")));

            // The model name follows the UI language when the file has a String for it.
            CultureInfo culture = Thread.CurrentThread.CurrentUICulture;
            // Under ko-KR, DVM+4 gets its Korean name, while DVM S keeps "DVM S".
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("ko-KR");
            try
            {
                Assert.Equal("DVM 플러스 IV", Project.Parse(Folder, plus.FilePath).RegionalName);
                Assert.Equal("DVM S", Project.Parse(Folder, dvmS.FilePath).RegionalName);
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = culture;
            }
        }

        [Fact]
        public void RegionFromTheRegistryFiltersProjectsAndAllRegionShowsEvery()
        {
            ProgramFolder.Enter();
            // Null when no region is stored; finally then deletes the value instead of writing it.
            string saved = ConfigurationRegistry.GetRegionValue();
            try
            {
                ConfigurationRegistry.SetRegionValue("Europe");
                // A new ConfigurationService is made after each registry change, so the region is
                // read again.
                ConfigurationService config = new ConfigurationService();
                Assert.Equal("Europe", config.MarketDivisionPref.GetCurrentRegion().Key);
                Assert.Equal(new[] { "DVM S" }, Shown(config));

                // A region the file does not list is "All Region": no filter.
                ConfigurationRegistry.SetRegionValue("Mars");
                config = new ConfigurationService();
                Assert.Equal("All Region", config.MarketDivisionPref.GetCurrentRegion().Key);
                // Sorted ordinally so the category order does not matter; ' ' (0x20) sorts before
                // '+' (0x2B), so "DVM S" comes first.
                Assert.Equal(new[] { "DVM S", "DVM+4" }, Shown(config).OrderBy(k => k, StringComparer.Ordinal));
            }
            finally
            {
                if (saved != null) ConfigurationRegistry.SetRegionValue(saved);
                else Registry.CurrentUser.OpenSubKey(ConfigurationRegistry.regRootName + @"\" + ConfigurationRegistry.regLocale, true).DeleteValue("Region");
            }
        }

        [Fact]
        public void OptionsKeepTheRecordFolderWhenItsFieldIsEmptied()
        {
            Line.StartServices();
            string folder = ServiceManager.ConfigService.GetRecordFolderPath();
            try
            {
                using (OptionDialog dialog = new OptionDialog())
                {
                    dialog.Show();
                    // The record folder field is the only TextBox in that panel; it is emptied
                    // before OK.
                    dialog.Controls.OfType<TableLayoutPanel>().Single().Controls.OfType<FlowLayoutPanel>().Single().Controls.OfType<TextBox>().Single().Text = "";
                    ((Button)dialog.AcceptButton).PerformClick();
                    Assert.Equal(DialogResult.OK, dialog.DialogResult);
                }
                // The stored folder is unchanged after OK with an empty field.
                Assert.Equal(folder, ServiceManager.ConfigService.GetRecordFolderPath());
            }
            finally
            {
                // Written back in case the dialog changed it.
                ServiceManager.ConfigService.SetRecordFolderPath(folder);
            }
        }

        [Fact]
        public void RecordingIsValidOnlyWithTheHeaderAndAProjectKey()
        {
            string path = Path.GetTempFileName();
            try
            {
                // "DVR1", a tab and a project key make the header, followed by one recorded frame
                // line.
                File.WriteAllText(path, "DVR1\tDVM S\n0\t32 C8 D0 20 09 00 00 00 00 00 00 00 E1 34\n");
                Assert.True(FileControl.ValidDVRFile(path));
                // An empty key fails, as does a "DVR2" header and, after the delete, a file that
                // no longer exists.
                File.WriteAllText(path, "DVR1\t\n");
                Assert.False(FileControl.ValidDVRFile(path));
                File.WriteAllText(path, "DVR2\tDVM S\n");
                Assert.False(FileControl.ValidDVRFile(path));
            }
            finally
            {
                File.Delete(path);
            }
            Assert.False(FileControl.ValidDVRFile(path));
        }

        /// <summary>
        /// The projects the program offers, in their categories.
        /// </summary>
        private static string[] Shown(ConfigurationService config)
        {
            // Flattens each category's projects into their keys, in category order.
            return config.Categories.SelectMany(c => c.Projects).Select(p => p.Key).ToArray();
        }
    }
}
