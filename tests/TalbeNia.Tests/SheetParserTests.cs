/*
 * Serves a small XML spreadsheet through SpreadsheetsService and checks the language files that
 * SheetParser writes from it. The service finds the XML file through the environment variable
 * named by FileVariable. The test then follows the same steps as a real query: spreadsheet entry,
 * worksheet link, list feed. Each cell of each row goes to the parser together with the row index,
 * and Save writes one ".lang" file for each language column into the current directory. The
 * environment variable and the current directory are process-wide, so both are restored in
 * finally.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Google.GData.Client;
using Google.GData.Spreadsheets;
using TalbeNia.Shared;
using Xunit;

namespace TalbeNia.Tests
{
    public class SheetParserTests
    {
        [Fact]
        public void SaveWritesLangFilesFromTheServedSheet()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            string sheetFile = Path.Combine(folder, "sheet.xml");
            File.WriteAllText(sheetFile,
                "<Spreadsheet Title=\"S-NET pro language translation\"><Worksheet Title=\"Application\">" +
                "<Row><Cell Name=\"Key1Name1\">Idiom_OK</Cell><Cell Name=\"Language1default1\">OK</Cell><Cell Name=\"Language1zh-CHS1\">确定</Cell><Cell Name=\"Language1fr\">D'accord</Cell></Row>" +
                "<Row><Cell Name=\"Key1Name1\">Idiom_Cancel</Cell><Cell Name=\"Language1default1\">Cancel</Cell><Cell Name=\"Language1zh-CHS1\"></Cell></Row>" +
                "</Worksheet></Spreadsheet>");
            // Save writes relative to the current directory, so the old one is kept and restored
            // afterwards.
            string oldDirectory = Environment.CurrentDirectory;
            Environment.SetEnvironmentVariable(SpreadsheetsService.FileVariable, sheetFile);
            Environment.CurrentDirectory = folder;
            try
            {
                // The same calls LanguageUpdateDialog makes.
                SpreadsheetsService service = new SpreadsheetsService("test");
                AtomEntry spreadsheet = service.Query(new SpreadsheetQuery()).Entries[0];
                // The worksheet is found through the spreadsheet entry's worksheet link, and the
                // rows through the worksheet's list link.
                AtomEntry worksheet = service.Query(new WorksheetQuery(spreadsheet.Links.FindService(GDataSpreadsheetsNameTable.WorksheetRel, "application/atom+xml").HRef.Content)).Entries[0];
                ListFeed rows = service.Query(new ListQuery(worksheet.Links.FindService(GDataSpreadsheetsNameTable.ListRel, "application/atom+xml").HRef.Content));

                // The worksheet title "Application" becomes the first part of each file and table
                // name.
                SheetParser parser = new SheetParser(worksheet.Title.Text);
                for (int i = 0; i < rows.Entries.Count; i++)
                {
                    foreach (ListEntry.Custom cell in ((ListEntry)rows.Entries[i]).Elements)
                        parser.Parse(cell, i);
                }
                parser.Save();

                // The default language gets both keys, in the order of the rows.
                Assert.Equal(new[] { "Application-default:Idiom_OK=OK", "Application-default:Idiom_Cancel=Cancel" }, ReadLang(Path.Combine(folder, "Application-default.lang")));
                Assert.Equal(new[] { "Application-zh-CHS:Idiom_OK=确定" }, ReadLang(Path.Combine(folder, "Application-zh-CHS.lang")));
                Assert.Equal(new[] { "Application-fr:Idiom_OK=D'accord" }, ReadLang(Path.Combine(folder, "Application-fr.lang")));
            }
            finally
            {
                Environment.CurrentDirectory = oldDirectory;
                Environment.SetEnvironmentVariable(SpreadsheetsService.FileVariable, null);
                Directory.Delete(folder, true);
            }
        }

        // Each row as "<table name>:<Key>=<Value>", the DataTable XML LocalText reads.
        private static string[] ReadLang(string path)
        {
            // Each child of the root is one row element, named after the table, with Key and Value
            // children.
            return XDocument.Load(path).Root.Elements()
                .Select(row => row.Name.LocalName + ":" + (string)row.Element("Key") + "=" + (string)row.Element("Value"))
                .ToArray();
        }
    }
}
