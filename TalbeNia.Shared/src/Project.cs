using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Xml;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 프로젝트 정보 클래스입니다.
    /// </summary>
    [XmlRoot]
    public class Project
    {
        /// <summary>
        /// Project 파일 경로
        /// </summary>
        public string FilePath = string.Empty;

        /// <summary>
        /// 지역 이름
        /// </summary>
        public string RegionalName = string.Empty;

        /// <summary>
        /// 모델 종류 이름
        /// </summary>
        public string Category = string.Empty;

        /// <summary>
        /// Project Key 정보
        /// </summary>
        public string Key;

        /// <summary>
        /// 테스트 운전 지원 여부
        /// </summary>
        public bool IsTestRunSupport = false;

        /// <summary>
        /// 통신 속도
        /// </summary>
        public int Baud = 9600;

        /// <summary>
        /// 디스플레이 룰 경로
        /// </summary>
        public string DisplayRulePath = string.Empty;

        /// <summary>
        /// 프로토컬 룰 경로
        /// </summary>
        public string ProtocolRulePath = string.Empty;

        /// <summary>
        /// 마스터 레이아웃 경로
        /// </summary>
        public string MasterLayOutPath = string.Empty;

        /// <summary>
        /// 권역 규약 리스트
        /// </summary>
        public List<string> RegionKeys = new List<string>();

        /// <summary>
        /// Built once per type because XmlSerializer construction is costly; the root name is fixed
        /// to "Project".
        /// </summary>
        [XmlIgnore]
        private static XmlSerializer _serializer =
            new XmlSerializer(typeof(Project), new XmlRootAttribute("Project"));

        /// <summary>
        /// Project 정보 Parser
        /// </summary>
        /// <param name="currentDirectory">현재 지역 디렉토리</param>
        /// <param name="filePath">파일 경로</param>
        /// <returns>프로젝트 정보</returns>
        public static Project Parse(string currentDirectory, string filePath)
        {
            XPathDocument document;
            // The whole file is read into the document, and the reader is closed at once.
            using (XmlReader reader = XmlReader.Create(filePath))
                document = new XPathDocument(reader);
            XPathNavigator navigator = document.CreateNavigator();

            string testString = navigator.SelectSingleNode("Project").GetAttribute("test", "");
            // A project marked test="true" is skipped by returning null; callers must handle null.
            if (testString != string.Empty && testString == "true")
            {
                return null;
            }

            Project project = new Project();

            // Region Keys parsing
            XPathNodeIterator regionNavi = navigator.Select("Project/MarketInfo/Region");
            foreach (XPathNavigator regionNav in regionNavi)
            {
                project.RegionKeys.Add(regionNav.Value);
            }

            // Model 정보 read
            XPathNavigator modelNav = navigator.SelectSingleNode("Project/Model");
            // A missing key attribute yields an empty string, not null.
            project.Key = modelNav.GetAttribute("key", "");

            XPathNavigator nameNav = modelNav.SelectSingleNode("./Name");
            project.RegionalName = MarketDivisionPref.GetLocalizedValueFromNameElement(nameNav);

            // Category 정보 read
            XPathNavigator categoryNav = navigator.SelectSingleNode("Project/Category/Name");
            project.Category = MarketDivisionPref.GetLocalizedValueFromNameElement(categoryNav);

            // ValueAsInt throws if Baud is missing or not an integer, overriding the 9600 default
            // only when present.
            project.Baud = navigator.SelectSingleNode("Project/Baud").ValueAsInt;

            // 경로 parsing
            project.FilePath = filePath;
            // Paths are joined by plain concatenation, so the directory must end with a separator
            // or the rule path must start with one.
            project.DisplayRulePath =
                currentDirectory + navigator.SelectSingleNode("Project/DisplayRulePath").Value;
            project.ProtocolRulePath =
                currentDirectory + navigator.SelectSingleNode("Project/ProtocolRulePath").Value;
            project.MasterLayOutPath =
                currentDirectory + navigator.SelectSingleNode("Project/MasterLayOutPath").Value;

            // TestRun 지원 여부
            XPathNodeIterator testRunNi = navigator.Select("Project/TestRunSupport");
            // Assumes TestRunSupport exists; the comparison is case-insensitive, and anything but
            // "true" leaves false.
            testRunNi.MoveNext();

            string testRunString = testRunNi.Current.Value;
            if (testRunString.ToUpper() == "TRUE")
            {
                project.IsTestRunSupport = true;
            }

            return project;
        }
    }
}
