/*
 * Wraps a single permission value, one of the codes in ALL_VALUE for grant, unspecified and deny,
 * and serializes it as a one-field message in XML and JSON. WriteToXML and WriteToJSON open the
 * node, add sdstype when the runtime type differs from the expected type, and let WriteTo*Elem
 * write the value. ReadFromXML and ReadFromJSON walk the children and pass each name to
 * ReadFrom*Elem, which recognises only value.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MPermission : IMessage
    {
        public static readonly string VALUE_GRANT = "G";
        public static readonly string VALUE_UNSPECIFIED = "U";
        public static readonly string VALUE_DENY = "D";
        /// <summary>
        /// Lists the three codes in grant, unspecified, deny order. Neither the constructors nor
        /// the readers compare Value with this list, so any string read is stored as is.
        /// </summary>
        public static readonly string[] ALL_VALUE = new string[]
        {
            VALUE_GRANT,
            VALUE_UNSPECIFIED,
            VALUE_DENY
        };

        public string Value;

        /// <summary>
        /// Value starts null, so a new permission has no code until one is assigned or read.
        /// </summary>
        public MPermission()
        {
            InitializeSpecificFields();
        }

        public MPermission(
            MPermission toCopy
        ) {
            // Strings are immutable, so sharing the reference gives the copy an independent value.
            Value = toCopy.Value;
        }

        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Example: on <MPermission> at depth 2, level is 3, so <value> at depth 3 is read and
            // the </MPermission> end tag at depth 2 ends the loop. A self-closing <MPermission/>
            // returns at once and leaves Value unchanged.
            int level = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (
                    context.XmlTextReader.Depth == level &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element
                )
                {
                    // Every child other than value produces an Unknown tag read warning, recorded
                    // while that child's name is pushed.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < level)
                    break;
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "value":
                    Value = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }

        public virtual void WriteToXML(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType
        ) {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MPermission");
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(Value, context, "value");
        }

        public virtual void WriteToJSON(
            SerializationContext context,
            Type defaultType
        ) {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the property name, rootTagOverride or MPermission, and then the object, so it
        /// must be called while an enclosing JSON object is open.
        /// </summary>
        public virtual void WriteToJSON(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType
        ) {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MPermission");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Value, context, "value");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Stops on this object's EndObject and leaves the reader there. A property other than
            // value is skipped together with its whole value, with no warning.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (
                    context.JsonTextReader.TokenType == JsonToken.PropertyName &&
                    !ReadFromJSONElem(context)
                )
                {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // The value helper is called while the reader is still on the property name, so
            // advancing to the value is left to it.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "value":
                    Value = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
