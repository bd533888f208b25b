// Stand-in for Google.GData.Client (the Atom part of Google's GData client library), which can't
// be had here. Only the members TalbeNia.Shared's LanguageUpdateDialog and SheetParser use; the
// entries are filled by the stand-in SpreadsheetsService (Spreadsheets.cs).
using System.Collections.Generic;

namespace Google.GData.Client
{
    public class AtomTextConstruct
    {
        public string Text { get; set; }
    }

    public class AtomUri
    {
        public AtomUri(string content)
        {
            Content = content;
        }

        public string Content { get; set; }
    }

    public class AtomLink
    {
        public AtomLink(string rel, string type, string href)
        {
            Rel = rel;
            Type = type;
            HRef = new AtomUri(href);
        }

        public string Rel { get; set; }
        public string Type { get; set; }
        public AtomUri HRef { get; set; }
    }

    public class AtomLinkCollection : List<AtomLink>
    {
        /// <summary>
        /// The first link with the given rel and type, or null.
        /// </summary>
        public AtomLink FindService(string service, string type)
        {
            return Find(link => link.Rel == service && link.Type == type);
        }
    }

    public class AtomEntry
    {
        private AtomTextConstruct _title = new AtomTextConstruct();
        private AtomLinkCollection _links = new AtomLinkCollection();

        public AtomTextConstruct Title
        {
            get { return _title; }
        }

        public AtomLinkCollection Links
        {
            get { return _links; }
        }
    }

    public class AtomEntryCollection : List<AtomEntry>
    {
    }

    public class AtomFeed
    {
        private AtomEntryCollection _entries = new AtomEntryCollection();

        public AtomEntryCollection Entries
        {
            get { return _entries; }
        }
    }
}
