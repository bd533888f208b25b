using System;
using System.Collections.Generic;
using System.Threading;
using System.Xml;
using System.Xml.XPath;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 권역(Market Division) 정보 클래스입니다. Projects\MarketDivisionInfo.xml 의 Region 목록을
    /// 가지며, 현재 권역은 레지스트리 Locale\Region 값으로 정합니다.
    /// </summary>
    public class MarketDivisionPref
    {
        /// <summary>
        /// 권역 하나입니다. Key "All Region" 은 권역 구분 없음을 뜻합니다.
        /// </summary>
        public class Region
        {
            public string Key = string.Empty;

            public string Name = string.Empty;
        }

        private const string AllRegionKey = "All Region";

        private List<Region> _regions = new List<Region>();

        /// <summary>
        /// 파일의 권역 목록입니다 (옵션 화면).
        /// </summary>
        public List<Region> Regions
        {
            get { return _regions; }
        }

        /// <summary>
        /// MarketDivisionInfo.xml 을 읽습니다.
        /// &lt;MarketDivisionInfo&gt;&lt;Region Key="…"&gt;&lt;Name&gt;…&lt;/Name&gt;&lt;/Region&gt;…&lt;/MarketDivisionInfo&gt;
        /// </summary>
        /// <param name="path">파일 경로</param>
        /// <returns>권역 정보</returns>
        public static MarketDivisionPref Read(string path)
        {
            MarketDivisionPref pref = new MarketDivisionPref();

            using (XmlReader reader = XmlReader.Create(path))
            {
                XPathNavigator navigator = new XPathDocument(reader).CreateNavigator();
                foreach (XPathNavigator regionNav in navigator.Select("MarketDivisionInfo/Region"))
                {
                    Region region = new Region();
                    region.Key = regionNav.GetAttribute("Key", "");
                    region.Name = GetLocalizedValueFromNameElement(regionNav.SelectSingleNode("Name"));
                    pref._regions.Add(region);
                }
            }

            return pref;
        }

        /// <summary>
        /// 레지스트리에 저장된 권역을 돌려줍니다. 저장된 값이 없거나 목록에 없는 값이면
        /// "All Region" 권역이며, 파일에 그것도 없으면 null 입니다.
        /// </summary>
        public Region GetCurrentRegion()
        {
            string regionKey = ConfigurationRegistry.GetRegionValue();
            foreach (Region region in _regions)
            {
                if (region.Key == regionKey)
                {
                    return region;
                }
            }

            foreach (Region region in _regions)
            {
                if (region.Key == AllRegionKey)
                {
                    return region;
                }
            }

            return null;
        }

        /// <summary>
        /// Name 엘리먼트의 text를 고릅니다. DisplayRuleParser 의 같은 이름 함수와 같은 순서이나
        /// namespace 가 없는 파일(.dvp, MarketDivisionInfo.xml)용입니다: ResourceID attribute,
        /// ID 를 가진 String, 현재 UI 언어의 String, Language 가 없는 String.
        /// </summary>
        public static string GetLocalizedValueFromNameElement(XPathNavigator thisNavigator)
        {
            string resourceID = thisNavigator.GetAttribute("ResourceID", "");
            if (resourceID != string.Empty)
            {
                return LocalText.GetInstance().GetDomainText(resourceID);
            }

            XPathNavigator valueNode = thisNavigator.SelectSingleNode("child::String[@ID]");
            if (valueNode != null)
            {
                return LocalText.GetInstance().GetDomainText(valueNode.GetAttribute("ID", ""));
            }

            string currentCultureCode = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName;
            valueNode = thisNavigator.SelectSingleNode("child::String[@Language='" + currentCultureCode + "']");
            if (valueNode == null)
            {
                valueNode = thisNavigator.SelectSingleNode("child::String[not(@Language)]");
            }

            return valueNode == null ? string.Empty : valueNode.Value;
        }
    }
}
