// Stand-in for Data Dynamics' ActiveReports document (DataDynamics.ActiveReports.Document), which
// can't be had here: the pages a report run made, each a list of controls placed in inches.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;

namespace DataDynamics.ActiveReports.Document
{
    public class Document
    {
        private List<Page> _pages = new List<Page>();

        internal Document(float pageWidth, float pageHeight, StyleSheet styleSheet)
        {
            PageWidth = pageWidth;
            PageHeight = pageHeight;
            StyleSheet = styleSheet;
        }

        internal float PageWidth { get; private set; }
        internal float PageHeight { get; private set; }
        internal StyleSheet StyleSheet { get; private set; }

        internal List<Page> Pages
        {
            get { return _pages; }
        }

        internal Page AddPage()
        {
            Page page = new Page();
            _pages.Add(page);
            return page;
        }

        /// <summary>
        /// Gives each report info its text for its page.
        /// </summary>
        internal void SetPageNumbers(DateTime runDateTime)
        {
            // Page numbers and the page count are filled in only by this call, so it has to come
            // after the last AddPage for {PageCount} to be right; ActiveReports fills in
            // ReportInfo text on its own while the report runs.
            for (int i = 0; i < _pages.Count; i++)
            {
                foreach (PageItem item in _pages[i].Items)
                {
                    ReportInfo info = item.Control as ReportInfo;
                    if (info != null && info.FormatString != null)
                    {
                        int pageNumber = i + 1;
                        item.Text = Regex.Replace(info.FormatString, @"\{(\w+)(?::([^}]*))?\}", delegate (Match m)
                        {
                            switch (m.Groups[1].Value)
                            {
                                case "PageNumber": return pageNumber.ToString();
                                case "PageCount": return _pages.Count.ToString();
                                case "RunDateTime": return runDateTime.ToString(m.Groups[2].Success ? m.Groups[2].Value : "g");
                                default: return m.Value;
                            }
                        });
                    }
                }
            }
        }
    }

    internal class PageItem
    {
        public ARControl Control;
        public RectangleF Bounds;
        public string Text;
    }

    internal class Page
    {
        private List<PageItem> _items = new List<PageItem>();

        public List<PageItem> Items
        {
            get { return _items; }
        }

        public void Add(ARControl control, RectangleF bounds)
        {
            Label label = control as Label;
            _items.Add(new PageItem { Control = control, Bounds = bounds, Text = label != null ? label.Text : null });
        }

        /// <summary>
        /// Places a page header or footer with its top-left corner at the given point.
        /// </summary>
        public void AddSection(Section section, float left, float top)
        {
            foreach (ARControl control in section.Controls)
            {
                Add(control, new RectangleF(left + control.Left, top + control.Top, control.Width, control.Height));
            }
        }
    }
}
