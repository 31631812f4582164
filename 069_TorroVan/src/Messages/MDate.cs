/*
 * Wraps a single DateTime as a message. It is written as a child element or property named value,
 * inside an element or object named MDate unless the caller overrides that name. Reading walks the
 * children or properties and assigns Value only when a value entry is present.
 */
using System;
using System.Xml;

using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MDate : IMessage
    {
        /// <summary>
        /// Starts as default(DateTime), the earliest representable date, and keeps it after reading
        /// input that has no value entry.
        /// </summary>
        public DateTime Value;

        public MDate() { InitializeSpecificFields(); }
        /// <summary>
        /// DateTime is a struct, so this assignment copies the value and the two instances are
        /// independent.
        /// </summary>
        public MDate(MDate toCopy)
        {
            Value = toCopy.Value;
        }
        /// <summary>
        /// Calls the empty InitializeSpecificFields, so Value is not reset.
        /// </summary>
        public virtual void Initialize() { InitializeSpecificFields(); }
        private void InitializeSpecificFields() { }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Only direct children are dispatched. An unknown child raises a warning and its
            // content is passed over.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing MDate element carries no value and leaves Value unchanged.
            if (context.XmlTextReader.IsEmptyElement) { return; }
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) { context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read"); }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth) { break; }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "value": Value = XMLTools.ReadMandatoryDateTimeInElement(context); return true;
                default: return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
        {
            if (rootTagOverride != null) { context.XmlTextWriter.WriteStartElement(rootTagOverride); }
            else { context.XmlTextWriter.WriteStartElement("MDate"); }
            // The sdstype attribute records the short runtime class name only when a defaultType
            // is given and differs from it.
            if (defaultType != null && !defaultType.Equals(GetType())) { context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name); }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Value is always written, even while it still holds its default.
            XMLTools.WriteMandatoryDateTimeInElement(Value, context, "value");
        }

        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType = null)
        {
            if (rootTagOverride != null) { context.JsonTextWriter.WritePropertyName(rootTagOverride); }
            else { context.JsonTextWriter.WritePropertyName("MDate"); }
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
            JSONTools.WriteMandatoryDateTimeInElement(Value, context, "value");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Stops on this object's EndObject. Unknown properties have their values skipped, so
            // the loop never takes a nested EndObject for its own.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if ((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) && (!ReadFromJSONElem(context))) { context.JsonTextReader.Skip(); }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Names are matched case-sensitively, and value is the only one recognised.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "value": Value = JSONTools.ReadMandatoryDateTimeInElement(context); return true;
                default: return false;
            }
        }

    }
}
