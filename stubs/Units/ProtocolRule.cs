// Stand-in for the air-conditioning units: reads the protocol rule (Projects\RuleScript\
// ProtocolRule.xml, format in the comment at its top) and encodes a unit's values into the data
// bytes of its frames, so the frames always match what the program decodes; the EEPROM history
// records take their keys from it too.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Xml;

namespace TalbeNia.Units
{
    internal sealed class FieldRule
    {
        public string ID;
        public int Byte;
        public int Length;
        public int Bit;
        public int Bits;
        public string Type;
        public string Format;
        public double Scale;
        public double Offset;
        public Dictionary<string, long> Items = new Dictionary<string, long>();

        /// <summary>
        /// Puts value into the 8 data bytes: a text for Ascii and Version fields, an item text or
        /// a raw number for LIST and MASK, a value for NUMERIC (raw = (value - Offset) / Scale)
        /// and BOOL. Bits outside the field are kept.
        /// </summary>
        public void Encode(object value, byte[] data)
        {
            if (Format == "Ascii")
            {
                byte[] text = Encoding.ASCII.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture));
                for (int i = 0; i < Length; i++)
                {
                    data[Byte + i] = i < text.Length ? text[i] : (byte)0;
                }
                return;
            }
            if (Format == "Version")
            {
                string[] parts = Convert.ToString(value, CultureInfo.InvariantCulture).Split('-');
                for (int i = 0; i < Length; i++)
                {
                    data[Byte + i] = i < parts.Length ? byte.Parse(parts[i], CultureInfo.InvariantCulture) : (byte)0;
                }
                return;
            }

            long raw;
            string valueText = value as string;
            if (valueText != null)
            {
                raw = Items.TryGetValue(valueText, out raw) ? raw : long.Parse(valueText, CultureInfo.InvariantCulture);
            }
            else if (Type == "BOOL")
            {
                raw = Convert.ToDouble(value) != 0 ? 1 : 0;
            }
            else
            {
                raw = (long)Math.Round((Convert.ToDouble(value) - Offset) / Scale);
            }

            long whole = 0;
            for (int i = 0; i < Length; i++)
            {
                whole = (whole << 8) | data[Byte + i];
            }
            long mask = ((1L << Bits) - 1) << Bit;
            whole = (whole & ~mask) | ((raw << Bit) & mask);
            for (int i = Length - 1; i >= 0; i--)
            {
                data[Byte + i] = (byte)whole;
                whole >>= 8;
            }
        }
    }

    internal sealed class CommandRule
    {
        public byte Code;
        public List<FieldRule> Fields = new List<FieldRule>();
    }

    internal sealed class CategoryRule
    {
        public string Name;
        public int Min;
        public int Max;
        public List<CommandRule> Commands = new List<CommandRule>();
    }

    internal static class ProtocolRule
    {
        public static List<CategoryRule> Load(string path)
        {
            XmlDocument document = new XmlDocument();
            document.Load(path);
            List<CategoryRule> categories = new List<CategoryRule>();
            foreach (XmlElement c in document.DocumentElement.SelectNodes("DeviceCategory"))
            {
                CategoryRule category = new CategoryRule();
                category.Name = c.GetAttribute("Name");
                category.Min = int.Parse(c.GetAttribute("Min"), CultureInfo.InvariantCulture);
                category.Max = int.Parse(c.GetAttribute("Max"), CultureInfo.InvariantCulture);
                foreach (XmlElement m in c.SelectNodes("Command"))
                {
                    CommandRule command = new CommandRule();
                    command.Code = Convert.ToByte(m.GetAttribute("Code"), 16);
                    foreach (XmlElement f in m.SelectNodes("Field"))
                    {
                        FieldRule field = new FieldRule();
                        field.ID = f.GetAttribute("ID");
                        field.Byte = Number(f, "Byte", 0);
                        field.Length = Number(f, "Length", 1);
                        field.Bit = Number(f, "Bit", 0);
                        field.Bits = Number(f, "Bits", 8 * field.Length);
                        field.Type = f.HasAttribute("Type") ? f.GetAttribute("Type") : "NUMERIC";
                        field.Format = f.GetAttribute("Format");
                        field.Scale = f.HasAttribute("Scale") ? double.Parse(f.GetAttribute("Scale"), CultureInfo.InvariantCulture) : 1;
                        field.Offset = f.HasAttribute("Offset") ? double.Parse(f.GetAttribute("Offset"), CultureInfo.InvariantCulture) : 0;
                        foreach (XmlElement item in f.SelectNodes("Item"))
                        {
                            field.Items[item.InnerText] = long.Parse(item.GetAttribute("Value"), CultureInfo.InvariantCulture);
                        }
                        command.Fields.Add(field);
                    }
                    category.Commands.Add(command);
                }
                categories.Add(category);
            }
            return categories;
        }

        /// <summary>
        /// The keys of the values in an EEPROM history record of the model, in their order.
        /// </summary>
        public static List<string> LoadEepromRecordKeys(string path, string model)
        {
            XmlDocument document = new XmlDocument();
            document.Load(path);
            List<string> keys = new List<string>();
            foreach (XmlElement r in document.DocumentElement.SelectNodes("EepromRecord"))
            {
                if (r.GetAttribute("Model") != model)
                {
                    continue;
                }
                foreach (XmlElement v in r.SelectNodes("Values"))
                {
                    for (int n = Number(v, "First", 0); n <= Number(v, "Last", 0); n++)
                    {
                        foreach (string name in v.InnerText.Split(','))
                        {
                            keys.Add(v.GetAttribute("Prefix").Replace("{0}", n.ToString(CultureInfo.InvariantCulture)) + name.Trim());
                        }
                    }
                }
            }
            return keys;
        }

        private static int Number(XmlElement element, string name, int defaultValue)
        {
            return element.HasAttribute(name) ? int.Parse(element.GetAttribute(name), CultureInfo.InvariantCulture) : defaultValue;
        }
    }
}
