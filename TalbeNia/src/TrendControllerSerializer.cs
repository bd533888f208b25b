using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

using TalbeNia.Shared;

namespace TalbeNia.Controller
{
    /// <summary>
    /// One trend view in a trend layout (.trd): the keys of its items, plotted or still waiting
    /// for their entity, in their order.
    /// </summary>
    public struct TrendViewSerializeInfo
    {
        public List<DisplayKeySerializeInfo> GadgetKey;
    }

    /// <summary>
    /// Writes and reads a trend layout, an XML list of the trend views in number order.
    /// </summary>
    public class TrendControllerSerializer
    {
        private static XmlSerializer _serializer =
            new XmlSerializer(typeof(List<TrendViewSerializeInfo>), new XmlRootAttribute("TrendLayout"));

        private List<TrendViewSerializeInfo> _trendViews = new List<TrendViewSerializeInfo>();

        /// <summary>
        /// The views read by Deserialize.
        /// </summary>
        public IEnumerable<TrendViewSerializeInfo> TrendViews
        {
            get { return _trendViews; }
        }

        public void Serialize(SortedList<int, ITrendView> trendViews, string filePath)
        {
            List<TrendViewSerializeInfo> infos = new List<TrendViewSerializeInfo>();
            foreach (ITrendView view in trendViews.Values)
            {
                TrendViewSerializeInfo info;
                info.GadgetKey = new List<DisplayKeySerializeInfo>();
                foreach (GadgetEntity entity in view.GadgetEntities)
                {
                    info.GadgetKey.Add(ToSerializeInfo(entity.ProtocolID));
                }
                foreach (DisplayKEY key in view.KeysOfNotGeneratedGadgetEntity)
                {
                    info.GadgetKey.Add(ToSerializeInfo(key));
                }
                infos.Add(info);
            }

            using (StreamWriter writer = new StreamWriter(filePath))
            {
                _serializer.Serialize(writer, infos);
            }
        }

        public void Deserialize(string filePath)
        {
            using (StreamReader reader = new StreamReader(filePath))
            {
                _trendViews = (List<TrendViewSerializeInfo>)_serializer.Deserialize(reader);
            }
        }

        private static DisplayKeySerializeInfo ToSerializeInfo(DisplayKEY key)
        {
            DisplayKeySerializeInfo info;
            info.Address = key.DeviceAddr;
            info.ProtocolID = key.ProtocolID;
            return info;
        }
    }
}
