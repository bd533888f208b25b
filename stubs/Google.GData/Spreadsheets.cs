// Stand-in for Google.GData.Spreadsheets (Google's spreadsheet client), whose server can't be had
// here. SpreadsheetsService serves one spreadsheet from the local XML file whose path the
// environment variable TALBENIA_SPREADSHEET_FILE gives:
//
//   <Spreadsheet Title="S-NET pro language translation">
//     <Worksheet Title="Application">
//       <Row><Cell Name="key1name1">Idiom_OK</Cell><Cell Name="language1default1">OK</Cell></Row>
//     </Worksheet>
//   </Spreadsheet>
//
// Each Worksheet becomes a worksheet entry and each Row a list entry whose Elements are its Cells.
// As the real list feed does, column names are lower-cased and empty cells are left out.
// SheetParser reads a column name as "<keyword>1<name>1": the key column is "key1name1", a
// language column "language1<culture>1".
// setUserCredentials stores nothing and no login is made.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Google.GData.Client;

namespace Google.GData.Spreadsheets
{
    public static class GDataSpreadsheetsNameTable
    {
        public const string WorksheetRel = "http://schemas.google.com/spreadsheets/2006#worksheetsfeed";
        public const string ListRel = "http://schemas.google.com/spreadsheets/2006#listfeed";
    }

    public class SpreadsheetQuery
    {
    }

    public class WorksheetQuery
    {
        public WorksheetQuery(string feedUri)
        {
            FeedUri = feedUri;
        }

        internal string FeedUri { get; private set; }
    }

    public class ListQuery
    {
        public ListQuery(string feedUri)
        {
            FeedUri = feedUri;
        }

        internal string FeedUri { get; private set; }
    }

    public class SpreadsheetFeed : AtomFeed
    {
    }

    public class WorksheetFeed : AtomFeed
    {
    }

    public class ListFeed : AtomFeed
    {
    }

    public class ListEntry : AtomEntry
    {
        private List<Custom> _elements = new List<Custom>();

        public List<Custom> Elements
        {
            get { return _elements; }
        }

        public class Custom
        {
            public string LocalName { get; set; }
            public string Value { get; set; }
        }
    }

    public class SpreadsheetsService
    {
        public const string FileVariable = "TALBENIA_SPREADSHEET_FILE";
        private const string AtomType = "application/atom+xml";

        public SpreadsheetsService(string applicationName)
        {
        }

        public void setUserCredentials(string username, string password)
        {
        }

        /// <summary>
        /// The one spreadsheet of the file; its worksheet link is the file path.
        /// </summary>
        public SpreadsheetFeed Query(SpreadsheetQuery feedQuery)
        {
            string path = Environment.GetEnvironmentVariable(FileVariable);
            if (string.IsNullOrEmpty(path))
                throw new InvalidOperationException(FileVariable + " is not set.");

            SpreadsheetFeed feed = new SpreadsheetFeed();
            feed.Entries.Add(NewEntry((string)XElement.Load(path).Attribute("Title"), GDataSpreadsheetsNameTable.WorksheetRel, path));
            return feed;
        }

        /// <summary>
        /// The worksheets of the file; each list link is "<file path>#<worksheet index>".
        /// </summary>
        public WorksheetFeed Query(WorksheetQuery feedQuery)
        {
            WorksheetFeed feed = new WorksheetFeed();
            int index = 0;
            foreach (XElement worksheet in XElement.Load(feedQuery.FeedUri).Elements("Worksheet"))
            {
                feed.Entries.Add(NewEntry((string)worksheet.Attribute("Title"), GDataSpreadsheetsNameTable.ListRel, feedQuery.FeedUri + "#" + index));
                index++;
            }
            return feed;
        }

        /// <summary>
        /// The rows of one worksheet.
        /// </summary>
        public ListFeed Query(ListQuery feedQuery)
        {
            int mark = feedQuery.FeedUri.LastIndexOf('#');
            XElement worksheet = XElement.Load(feedQuery.FeedUri.Substring(0, mark)).Elements("Worksheet").ElementAt(int.Parse(feedQuery.FeedUri.Substring(mark + 1)));

            ListFeed feed = new ListFeed();
            foreach (XElement row in worksheet.Elements("Row"))
            {
                ListEntry entry = new ListEntry();
                foreach (XElement cell in row.Elements("Cell"))
                {
                    if (cell.Value != "")
                        entry.Elements.Add(new ListEntry.Custom { LocalName = ((string)cell.Attribute("Name")).ToLowerInvariant(), Value = cell.Value });
                }
                feed.Entries.Add(entry);
            }
            return feed;
        }

        private static AtomEntry NewEntry(string title, string rel, string href)
        {
            AtomEntry entry = new AtomEntry();
            entry.Title.Text = title;
            entry.Links.Add(new AtomLink(rel, AtomType, href));
            return entry;
        }
    }
}
