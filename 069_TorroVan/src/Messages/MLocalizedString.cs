/*
 * Adds a single text Value to MLocalizedItem and is the parent of the description and label
 * variants. Reading and writing use two layers. Outer methods open or scan the element or object,
 * and the virtual Elem methods handle the fields, each letting MLocalizedItem go first before
 * dealing with "value". Value goes through the mandatory string helpers in both formats, unlike
 * the optional helpers used for the search-criteria text filters.
 */
using System;
using System.Xml;
using ZalmeZa;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using ZalmeZa.Tools;
using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MLocalizedString : MLocalizedItem
    {
        /// <summary>
        /// The localized text, written under the name "value" in both XML and JSON.
        /// </summary>
        public string Value;
        public MLocalizedString()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// The base copy constructor copies MLocalizedItem's fields; Value is a string, so sharing
        /// the reference is enough.
        /// </summary>
        public MLocalizedString(MLocalizedString toCopy)
            : base((MLocalizedItem)toCopy)
        {
            Value = toCopy.Value;
        }

        public override void Initialize()
        {
            // Base fields are reset before this class's own step, which sets nothing.
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields are the direct children, one level below the current element.
            int depth = context.XmlTextReader.Depth + 1;

            // Returns at once on a self-closing element, which has no end tag.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == depth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!ReadFromXMLElem(context))
                    {
                        // An unrecognised child is reported as a warning and its contents are
                        // stepped over.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // Stops on this element's end tag, leaving the reader there for the caller.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // MLocalizedItem gets each tag first; only names it rejects reach the "value" case.
            if (base.ReadFromXMLElem(context)) { return true; }

            switch (context.XmlTextReader.Name)
            {
                case "value":
                    // Read with the mandatory helper, the counterpart of the writer below.
                    Value = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MLocalizedString");
            }
            // For example, a description written where MLocalizedString is the default type gets
            // sdstype="MLocalizedDescription"; a plain MLocalizedString gets nothing.
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);

            // Value is written after the inherited fields.
            XMLTools.WriteMandatoryStringInElement(Value, context, "value");
        }

        /// <summary>
        /// Bare object form; the overload below writes a property name before the object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MLocalizedString");
            }
            context.JsonTextWriter.WriteStartObject();
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);

            // The JSON side uses the same mandatory helper and the same "value" name as XML.
            JSONTools.WriteMandatoryStringInElement(Value, context, "value");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Consumes properties up to the object's EndObject token, skipping the value of any
            // name the chain rejects.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) { return true; }

            switch (context.JsonTextReader.Value.ToString())
            {
                case "value":
                    // Reached only when MLocalizedItem did not claim the name, with the reader on
                    // the "value" property name.
                    Value = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
    }
}
