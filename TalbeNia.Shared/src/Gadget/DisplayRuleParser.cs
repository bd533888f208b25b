/*
 * Reads a display-rule XML file, validating it against a schema found under the application's
 * startup folder. Each GadgetFrame element becomes a GadgetFrame object, and each recognised child
 * element becomes a gadget. Each frame and gadget is announced through events rather than
 * returned. Parse must run first, because it builds the static namespace manager that Select,
 * SelectSingleNode and the static helpers for localized names and appearances all use. The current
 * navigator is shared state: it points at a gadget's element while that gadget is built and its
 * event is raised. Validation messages are logged and clear the success flag instead of throwing.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;
using System.Windows.Forms;
using System.Diagnostics;
using System.Threading;

namespace TalbeNia.Shared.Gadget
{
    /// <summary>
    /// Event payload carrying the object that was just created. The content is set once in the
    /// constructor and is read-only after that.
    /// </summary>
    public class CreateContentEventArgs<T> : EventArgs
    {
        private T _content;

        public T Content
        {
            get
            {
                return _content;
            }
        }

        public CreateContentEventArgs(T content)
        {
            _content = content;
        }
    }

    public class DisplayRuleParser
    {
        // Members
        private static XmlNamespaceManager _namespaceManager;
        /// <summary>
        /// Moves as parsing proceeds: first to the document root, then to each frame node, then to
        /// each gadget node. The validation handler sets it to null.
        /// </summary>
        private XPathNavigator _currentNavigator;
        private Metric _currentMetric;


        /// <summary>
        /// Set to true at the start of every Parse and cleared by the validation handler. This is
        /// the value Parse returns.
        /// </summary>
        private bool _parsingSuccess;

        public Metric CurrentMetric
        {
            get
            {
                return _currentMetric;
            }
        }


        // event handlers
        public event EventHandler<CreateContentEventArgs<GadgetFrame>> GadgetFrameCreated;
        public event EventHandler<CreateContentEventArgs<GadgetBase>> GadgetCreated;


        public XPathNavigator CurrentNavigator
        {
            get
            {
                return _currentNavigator;
            }
            set
            {
                _currentNavigator = value;
            }
        }

        /// <summary>
        /// Evaluates the XPath relative to wherever the shared navigator currently points, using
        /// the ns prefix. Both the navigator and the prefix map come from Parse, so Parse must have
        /// run first.
        /// </summary>
        public XPathNodeIterator Select(string xpath)
        {
            return _currentNavigator.Select(xpath, _namespaceManager);
        }

        public XPathNavigator SelectSingleNode(string xpath)
        {
            return _currentNavigator.SelectSingleNode(xpath, _namespaceManager);
        }

        /// <summary>
        /// Returns false if any validation message was reported while the document loaded. Loading
        /// does not stop on those messages, so the frames are still walked afterwards.
        /// </summary>
        public bool Parse(string targetFilePath, Metric currentMetric)
        {
            _currentMetric = currentMetric;

            _parsingSuccess = true;

            XmlSchemaSet schemaSet = new XmlSchemaSet();
            schemaSet.Add("urn:AirKitRuleSchema", Application.StartupPath + "\\Projects\\RuleScript\\" + "AirKitRuleSchema.xsd");

            XmlReaderSettings settings = new XmlReaderSettings();
            settings.ValidationType = ValidationType.Schema;
            settings.Schemas = schemaSet;
            settings.ValidationEventHandler += new ValidationEventHandler(ValidationErrorEventHandler);

            XPathDocument xpathDoc;
            // The XPathDocument reads the whole file while the reader is open. Validation
            // therefore finishes here, and the reader can be disposed immediately afterwards.
            using (XmlReader reader = XmlReader.Create(targetFilePath, settings))
                xpathDoc = new XPathDocument(reader);
            _currentNavigator = xpathDoc.CreateNavigator();
            // The manager is static and rebuilt on each Parse, so the static helpers use the
            // prefix map of the most recent document. Every query writes ns: in front of element
            // names because the schema's elements live in that namespace.
            _namespaceManager = new XmlNamespaceManager(_currentNavigator.NameTable);
            _namespaceManager.AddNamespace("ns", "urn:AirKitRuleSchema");

            // 타이틀 작성
            XPathNodeIterator frameNodes = _currentNavigator.Select("/ns:DisplayRule/ns:GadgetFrame", _namespaceManager);
            foreach (XPathNavigator frameNode in frameNodes)
            {
                // Each frame is processed with the navigator on its node. CreateGadgetFrame moves
                // it further down to gadget nodes, and the next iteration moves it back to the
                // next frame.
                _currentNavigator = frameNode;
                CreateGadgetFrame();
            }

            return _parsingSuccess;
        }

        /// <summary>
        /// The frame event fires before any gadget in it is built. Subscribers therefore receive
        /// the frame first, and then each gadget with ParentFrame already set to that frame.
        /// </summary>
        private void CreateGadgetFrame()
        {
            GadgetFrame thisFrame = new GadgetFrame(this);

            XPathNavigator titleNode = _currentNavigator.SelectSingleNode("./ns:Name", _namespaceManager);

            string title = GetLocalizedValueFromNameElement(titleNode, _currentMetric);
            thisFrame.Title = title;

            if (this.GadgetFrameCreated != null)
            {
                GadgetFrameCreated(this, new CreateContentEventArgs<GadgetFrame>(thisFrame));
            }

            // Frame 내 가젯 작성
            XPathNodeIterator gadgetNodes = _currentNavigator.SelectChildren(XPathNodeType.Element);
            foreach (XPathNavigator gadgetNode in gadgetNodes)
            {
                GadgetBase gadget = null;
                // The navigator is moved before construction so that the parser's CurrentNavigator
                // points at this gadget's element while the gadget is built with this parser.
                _currentNavigator = gadgetNode;
                switch (gadgetNode.Name)
                {
                    case "PairTableGadget":
                        gadget = new PairTableGadget(this, _currentMetric);
                        gadget.ParentFrame = thisFrame;
                        if (this.GadgetCreated != null)
                        {
                            GadgetCreated(this, new CreateContentEventArgs<GadgetBase>(gadget));
                        }
                        break;
                    // A TableGadget element is turned into a ColumnTableGadget.
                    case "TableGadget":
                        gadget = new ColumnTableGadget(this, _currentMetric);
                        gadget.ParentFrame = thisFrame;
                        if (this.GadgetCreated != null)
                        {
                            GadgetCreated(this, new CreateContentEventArgs<GadgetBase>(gadget));
                        }
                        break;
                    case "ImageGadget":
                        gadget = new ImageGadget(this, _currentMetric);
                        gadget.ParentFrame = thisFrame;
                        if (this.GadgetCreated != null)
                        {
                            GadgetCreated(this, new CreateContentEventArgs<GadgetBase>(gadget));
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Runs for each validation message. It logs the message with its line and position and
        /// marks the parse as failed. The navigator it sets to null is replaced by Parse once
        /// loading finishes.
        /// </summary>
        private void ValidationErrorEventHandler(object sender, ValidationEventArgs e)
        {
            string errorMessage = e.Exception + "  Line : " + e.Exception.LineNumber.ToString() +
                                  "  Position : " + e.Exception.LinePosition;
            SystemLogger.WriteLine(errorMessage, false);
            _currentNavigator = null;
            _parsingSuccess = false;
        }

        #region Abilities
        /// <summary>
        /// Picks text in this order: the ResourceID attribute, then a String child carrying an ID,
        /// then a String for the current UI language, then a String with no Language attribute. If
        /// none of these exists, the text is empty.
        /// </summary>
        public static string GetLocalizedValueFromNameElement(XPathNavigator thisNavigator, Metric currentMetric)
        {
            // 로컬 text resource를 사용하는 런타임 중역할. 
            // Frame title, Gadget title, 항목 등에서 xml attributed resource id를 명시하면 로컬 text resource를 사용한다. 
            string resourceID = thisNavigator.GetAttribute("ResourceID", "");
            // A missing ResourceID attribute reads as an empty string from GetAttribute, so an
            // absent attribute and an empty one both fall through to the String children.
            if (resourceID != string.Empty)
            {
                return LocalText.GetInstance().GetDomainText(resourceID);
            }

            // 엘리먼트 값 설정
            string currentCultureCode = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName;
            string value;
            XPathNavigator valueNode = thisNavigator.SelectSingleNode("child::ns:String[@ID]", _namespaceManager);
            if (valueNode != null)  // domain local text resource를 사용하는 경우
            {
                string id = valueNode.GetAttribute("ID", "");
                value = LocalText.GetInstance().GetDomainText(id);
            }
            else // String element를 xml에 직접 다국어로 작성하는 경우
            {
                valueNode = thisNavigator.SelectSingleNode("child::ns:String[@Language='" + currentCultureCode + "']", _namespaceManager);
                if (valueNode == null)   // 설정된 언어 코드의 값이 없을 때
                    valueNode = thisNavigator.SelectSingleNode("child::ns:String[not(@Language)]", _namespaceManager);

                value = valueNode == null ? string.Empty : valueNode.Value;
            }

            // The ShowMetric suffix is added to whichever String text was chosen, but never to
            // ResourceID text, because that path returns early. Only the value Temperature adds a
            // suffix: the text Metric.ToString gives for the current temperature setting, in
            // parentheses after the title.
            string showMetric = thisNavigator.GetAttribute("ShowMetric", "");
            if (showMetric != string.Empty)
            {
                if (showMetric == "Temperature")
                {
                    value += " (" + Metric.ToString(currentMetric.Temperature) + ")";
                }
            }

            return value;
        }

        /// <summary>
        /// Each child element is optional. A missing VerticalHeader or ColumnAutoFit gives false,
        /// and a missing RowHeight gives -1. Text that is not a valid boolean or integer makes the
        /// ValueAs accessors throw. The element-name check runs only in debug builds.
        /// </summary>
        public static TableAppearance GetTableAppearance(XPathNavigator thisNavigator)
        {
            Debug.Assert(thisNavigator.LocalName == "TableAppearance");
            TableAppearance tableAppearance = new TableAppearance();
            XPathNavigator node;

            // vertical header using
            node = thisNavigator.SelectSingleNode("child::ns:VerticalHeader", _namespaceManager);
            if (node != null)
                tableAppearance.VerticalHeader = node.ValueAsBoolean;
            else
                tableAppearance.VerticalHeader = false;

            // column width auto fit
            node = thisNavigator.SelectSingleNode("child::ns:ColumnAutoFit", _namespaceManager);
            if (node != null)
                tableAppearance.ColumnAutoFit = node.ValueAsBoolean;
            else
                tableAppearance.ColumnAutoFit = false;

            // row height
            node = thisNavigator.SelectSingleNode("child::ns:RowHeight", _namespaceManager);
            if (node != null)
                tableAppearance.RowHeight = node.ValueAsInt;
            else
                tableAppearance.RowHeight = -1;

            return tableAppearance;
        }

        /// <summary>
        /// Follows the same pattern as GetTableAppearance. A missing ApplyCardView gives false, and
        /// a missing LabelWidth or CellWidth gives -1. It uses the prefix map from the latest
        /// Parse.
        /// </summary>
        public static CardViewAppearance GetCardViewAppearance(XPathNavigator thisNavigator)
        {
            Debug.Assert(thisNavigator.LocalName == "CardViewAppearance");
            XPathNavigator node;
            CardViewAppearance appearance = new CardViewAppearance();

            // apply card view
            node = thisNavigator.SelectSingleNode("child::ns:ApplyCardView", _namespaceManager);
            if (node != null)
                appearance.ApplyCardView = node.ValueAsBoolean;
            else
                appearance.ApplyCardView = false;

            // label width
            node = thisNavigator.SelectSingleNode("child::ns:LabelWidth", _namespaceManager);
            if (node != null)
                appearance.LabelWidth = node.ValueAsInt;
            else
                appearance.LabelWidth = -1;

            // cell width
            node = thisNavigator.SelectSingleNode("child::ns:CellWidth", _namespaceManager);
            if (node != null)
                appearance.CellWidth = node.ValueAsInt;
            else
                appearance.CellWidth = -1;

            return appearance;
        }
        #endregion Abilities
    }
}
