// The missing part of IPSxServiceApi: the repository's mail settings, kept as the attributes of its EmailService element of settings.xml.
using System.Collections.Generic;
using System.Xml;

namespace IPSxServiceApi
{
    public class EmailService
    {
        public Dictionary<string, string> Settings { get; } = new Dictionary<string, string>();

        public void Write(XmlWriter xml)
        {
            xml.WriteStartElement("EmailService");
            foreach (var kv in Settings) xml.WriteAttributeString(kv.Key, kv.Value);
            xml.WriteEndElement();
        }

        public void Read(XmlReader xml)
        {
            Settings.Clear();
            for (int i = 0; i < xml.AttributeCount; i++)
            {
                xml.MoveToAttribute(i);
                Settings[xml.Name] = xml.Value;
            }
            xml.MoveToElement();
        }
    }
}
