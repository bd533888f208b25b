using System;
using System.IO;
using System.Text;
using System.Xml;

namespace TalbeNia.Shared
{
    /// <summary>
    /// 녹화 파일과 룰 파일이 각자의 형식인지 확인하는 클래스입니다. 경로는 Project 의 전체 경로
    /// (StartupPath + \Projects\…) 또는 명령줄의 녹화 파일 경로입니다.
    /// </summary>
    public class FileControl
    {
        /// <summary>
        /// 녹화(.dvr) 파일: UTF-8 text, 첫 줄이 "DVR1&lt;TAB&gt;&lt;project key&gt;" 이고 key 가 비어 있지 않은지.
        /// </summary>
        public static bool ValidDVRFile(string filePath)
        {
            if (!File.Exists(filePath))
            {
                return false;
            }

            string header;
            using (StreamReader reader = new StreamReader(filePath, Encoding.UTF8))
            {
                header = reader.ReadLine();
            }

            return header != null && header.StartsWith("DVR1\t") && header.Length > "DVR1\t".Length;
        }

        /// <summary>
        /// Protocol Rule 파일: root 가 namespace 없는 &lt;ProtocolRule&gt; 인 XML 인지.
        /// </summary>
        public static bool ValidProtocolFile(string filePath)
        {
            return IsXmlWithRoot(filePath, "ProtocolRule", "");
        }

        /// <summary>
        /// Display Rule 파일: root 가 urn:AirKitRuleSchema namespace 의 &lt;DisplayRule&gt; 인 XML 인지.
        /// 스키마 검증은 DisplayRuleParser.Parse 가 합니다.
        /// </summary>
        public static bool ValidDisplayFile(string filePath)
        {
            return IsXmlWithRoot(filePath, "DisplayRule", "urn:AirKitRuleSchema");
        }

        /// <summary>
        /// 파일 전체가 well-formed XML 이어야 합니다.
        /// </summary>
        private static bool IsXmlWithRoot(string filePath, string localName, string namespaceURI)
        {
            if (!File.Exists(filePath))
            {
                return false;
            }

            try
            {
                XmlDocument document = new XmlDocument();
                document.Load(filePath);
                return document.DocumentElement.LocalName == localName &&
                       document.DocumentElement.NamespaceURI == namespaceURI;
            }
            catch (XmlException)
            {
                return false;
            }
        }
    }
}
