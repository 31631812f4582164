/*
 * Holds two settings, an Active flag and an integer Delay, and converts them to and from XML and
 * JSON through the shared context objects. WriteToXML and WriteToJSON open the element or object,
 * add an sdstype marker when needed, and hand the fields to the matching *Elem method. The read
 * methods walk the children and pass each one by name to ReadFromXMLElem or ReadFromJSONElem.
 * Subclasses can override these to add fields. Both formats use the names "active" and "delay".
 */
using TorroVan.LowLevel;
using System;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.Messages;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MDatabaseMarkUnreadOptions : IMessage
    {
        public Boolean Active;
        public Int32 Delay;

        /// <summary>
        /// InitializeSpecificFields has an empty body, so a new instance keeps the field defaults:
        /// false and 0.
        /// </summary>
        public MDatabaseMarkUnreadOptions()
        {
            InitializeSpecificFields();
        }

        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Both fields are value types, so the copy shares nothing with the source.
        /// </summary>
        public MDatabaseMarkUnreadOptions(MDatabaseMarkUnreadOptions toCopy)
        {
            this.Active = toCopy.Active;
            this.Delay = toCopy.Delay;
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Direct children sit one level deeper than this element. For example, with the reader
            // on this element at depth 2, "active" and "delay" are matched at depth 3. The loop
            // ends at the first node back at depth 2, which is this element's end tag.
            var minDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so reading on would move past
            // this element.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == minDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!this.ReadFromXMLElem(context))
                    {
                        // Unknown tags only produce a warning. Nodes inside them are deeper than
                        // minDepth and match neither branch, so they are passed over.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < minDepth)
                    break;
            }
        }

        protected virtual Boolean ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "active":
                    Active = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "delay":
                    Delay = XMLTools.ReadMandatoryIntInElement(context);
                    return true;
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDatabaseMarkUnreadOptions");

            // The marker is written only when defaultType is given and differs from the runtime
            // type. For example, a subclass written where this class is expected gets sdstype set
            // to the subclass name.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryBoolInElement(Active, context, "active");
            XMLTools.WriteMandatoryIntInElement(Delay, context, "delay");
        }
        #region JSON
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

        /// <summary>
        /// This overload writes a property name first, so the writer must already be inside an
        /// enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDatabaseMarkUnreadOptions");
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
            JSONTools.WriteMandatoryBoolInElement(Active, context, "active");
            JSONTools.WriteMandatoryIntInElement(Delay, context, "delay");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {

            // The loop stops at the first EndObject token it meets. Each field reader must
            // therefore leave the reader past the end of any nested object it reads.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {

                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!this.ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }

                context.JsonTextReader.Read();
            }
        }
        protected virtual Boolean ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "active":
                    Active = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "delay":
                    Delay = JSONTools.ReadMandatoryIntInElement(context);
                    return true;
                default:
                    return false;
            }
        }
        #endregion JSON

    }
}
