// Stand-in for Data Dynamics' ActiveReports report classes (DataDynamics.ActiveReports), which
// can't be had here: a report of page header, detail and page footer sections holding labels,
// report infos, pictures and page breaks placed in inches; Run lays the detail out on pages.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;

namespace DataDynamics.ActiveReports
{
    public enum SizeModes
    {
        Stretch,
        Zoom
    }

    /// <summary>
    /// A control placed in a section; positions and sizes are in inches.
    /// </summary>
    public abstract class ARControl : ISupportInitialize
    {
        public string Name { get; set; }
        public float Left { get; set; }
        public float Top { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        public PointF Location
        {
            get { return new PointF(Left, Top); }
            set
            {
                Left = value.X;
                Top = value.Y;
            }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }

    public class Label : ARControl
    {
        public string Text { get; set; }

        /// <summary>
        /// CSS text: font-family, font-size, font-weight, font-style, text-decoration,
        /// text-align and color are drawn.
        /// </summary>
        public string Style { get; set; }

        /// <summary>
        /// Kept only; the PDF has no links.
        /// </summary>
        public string HyperLink { get; set; }
    }

    /// <summary>
    /// A label whose text comes from FormatString, where {PageNumber}, {PageCount} and
    /// {RunDateTime:format} are replaced on each page.
    /// </summary>
    public class ReportInfo : Label
    {
        public string FormatString { get; set; }
    }

    public class Picture : ARControl
    {
        public Image Image { get; set; }
        public SizeModes SizeMode { get; set; }

        public Stream ImageData
        {
            get { return null; }
            set
            {
                if (value != null) Image = Image.FromStream(value);
            }
        }
    }

    /// <summary>
    /// The detail continues on a new page from this position.
    /// </summary>
    public class PageBreak : ARControl
    {
    }

    public class ControlCollection : IEnumerable<ARControl>
    {
        private List<ARControl> _controls = new List<ARControl>();

        public void Add(ARControl control)
        {
            _controls.Add(control);
        }

        public void AddRange(ARControl[] controls)
        {
            _controls.AddRange(controls);
        }

        public IEnumerator<ARControl> GetEnumerator()
        {
            return _controls.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _controls.GetEnumerator();
        }
    }

    public abstract class Section
    {
        private ControlCollection _controls = new ControlCollection();

        public string Name { get; set; }
        public float Height { get; set; }

        public ControlCollection Controls
        {
            get { return _controls; }
        }
    }

    public class PageHeader : Section
    {
    }

    public class PageFooter : Section
    {
    }

    public class Detail : Section
    {
        public event EventHandler Format;

        /// <summary>
        /// Kept only: the detail always ends at its lowest control.
        /// </summary>
        public bool CanShrink { get; set; }
        public float ColumnSpacing { get; set; }

        internal void OnFormat()
        {
            if (Format != null) Format(this, EventArgs.Empty);
        }
    }

    public class SectionCollection : IEnumerable<Section>
    {
        private List<Section> _sections = new List<Section>();

        public void Add(Section section)
        {
            _sections.Add(section);
        }

        public IEnumerator<Section> GetEnumerator()
        {
            return _sections.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _sections.GetEnumerator();
        }
    }

    public class Margins
    {
        public float Top { get; set; }
        public float Bottom { get; set; }
        public float Left { get; set; }
        public float Right { get; set; }
    }

    public class PageSettings
    {
        private Margins _margins = new Margins { Top = 1, Bottom = 1, Left = 1, Right = 1 };

        public PageSettings()
        {
            PaperWidth = 8.5F;
            PaperHeight = 11F;
        }

        public Margins Margins
        {
            get { return _margins; }
        }

        public float PaperWidth { get; set; }
        public float PaperHeight { get; set; }
    }

    public class StyleSheet
    {
        private Dictionary<string, DDCssLib.StyleSheetRule> _rules = new Dictionary<string, DDCssLib.StyleSheetRule>();

        public void Add(DDCssLib.StyleSheetRule rule)
        {
            _rules[rule.Name] = rule;
        }

        /// <summary>
        /// The CSS of the named rule with its parent's first, so the rule's own settings win.
        /// </summary>
        internal string GetCss(string name)
        {
            DDCssLib.StyleSheetRule rule;
            if (name == null || !_rules.TryGetValue(name, out rule)) return "";
            return GetCss(rule.ParentName) + ";" + rule.Css;
        }
    }

    public class ActiveReport : Component, ISupportInitialize
    {
        private PageSettings _pageSettings = new PageSettings();
        private SectionCollection _sections = new SectionCollection();
        private StyleSheet _styleSheet = new StyleSheet();
        private global::DataDynamics.ActiveReports.Document.Document _document;

        public event EventHandler ReportEnd;

        public PageSettings PageSettings
        {
            get { return _pageSettings; }
        }

        public SectionCollection Sections
        {
            get { return _sections; }
        }

        public StyleSheet StyleSheet
        {
            get { return _styleSheet; }
        }

        /// <summary>
        /// The pages made by the last Run.
        /// </summary>
        public global::DataDynamics.ActiveReports.Document.Document Document
        {
            get { return _document; }
        }

        public bool MasterReport { get; set; }
        public float PrintWidth { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        /// <summary>
        /// Lays the report out on pages and raises ReportEnd. Each page gets the page header at
        /// the top margin and the page footer above the bottom margin; the detail's controls
        /// fill the space between in the order of their Top, and a control that does not fit,
        /// or a page break, starts a new page.
        /// </summary>
        public void Run()
        {
            global::DataDynamics.ActiveReports.Document.Document document =
                new global::DataDynamics.ActiveReports.Document.Document(_pageSettings.PaperWidth, _pageSettings.PaperHeight, _styleSheet);
            PageHeader header = null;
            PageFooter footer = null;
            Detail detail = null;
            foreach (Section section in _sections)
            {
                if (section is PageHeader) header = (PageHeader)section;
                else if (section is PageFooter) footer = (PageFooter)section;
                else if (section is Detail) detail = (Detail)section;
            }

            float left = _pageSettings.Margins.Left;
            float bodyTop = _pageSettings.Margins.Top + (header != null ? header.Height : 0);
            float bodyBottom = _pageSettings.PaperHeight - _pageSettings.Margins.Bottom - (footer != null ? footer.Height : 0);
            float bodyHeight = bodyBottom - bodyTop;

            global::DataDynamics.ActiveReports.Document.Page page = document.AddPage();
            if (detail != null)
            {
                detail.OnFormat();
                List<ARControl> controls = new List<ARControl>(detail.Controls);
                // A stable sort: controls at the same Top keep the order they were added in.
                for (int i = 1; i < controls.Count; i++)
                {
                    ARControl control = controls[i];
                    int j = i - 1;
                    while (j >= 0 && controls[j].Top > control.Top)
                    {
                        controls[j + 1] = controls[j];
                        j--;
                    }
                    controls[j + 1] = control;
                }

                float pageStart = 0;
                foreach (ARControl control in controls)
                {
                    if (control is PageBreak)
                    {
                        if (page.Items.Count > 0) page = document.AddPage();
                        pageStart = control.Top;
                        continue;
                    }
                    if (control.Top + control.Height - pageStart > bodyHeight && page.Items.Count > 0)
                    {
                        page = document.AddPage();
                        pageStart = control.Top;
                    }
                    float width = control.Width;
                    float height = control.Height;
                    // A control taller than a page is scaled down to fit it.
                    if (height > bodyHeight)
                    {
                        width = width * bodyHeight / height;
                        height = bodyHeight;
                    }
                    page.Add(control, new RectangleF(left + control.Left, bodyTop + control.Top - pageStart, width, height));
                }
            }

            foreach (global::DataDynamics.ActiveReports.Document.Page each in document.Pages)
            {
                if (header != null) each.AddSection(header, left, _pageSettings.Margins.Top);
                if (footer != null) each.AddSection(footer, left, bodyBottom);
            }
            document.SetPageNumbers(DateTime.Now);
            _document = document;

            if (ReportEnd != null) ReportEnd(this, EventArgs.Empty);
        }
    }
}

namespace DDCssLib
{
    /// <summary>
    /// A named CSS rule of a report's style sheet; a label without its own font takes the
    /// "Normal" rule.
    /// </summary>
    public class StyleSheetRule
    {
        public StyleSheetRule(string css, string name)
            : this(css, name, null)
        {
        }

        public StyleSheetRule(string css, string name, string parentName)
        {
            Css = css;
            Name = name;
            ParentName = parentName;
        }

        public string Css { get; private set; }
        public string Name { get; private set; }
        public string ParentName { get; private set; }
    }
}
