/*
 * Serializes a thesaurus concept notification log entry to and from XML and JSON without adding
 * fields of its own. Every element-level read and write is passed to the
 * MThesaurusConceptNotification overrides. The public methods ReadFromXML, WriteToXML, WriteToJSON
 * and ReadFromJSON handle the enclosing element or object, the optional sdstype marker and unknown
 * tags. For the content they call the protected virtual *Elem methods, so a further subclass can
 * extend those and still reuse the loops here.
 */
using System;
using System.Xml;
using System.Linq;
using ZalmeZa.Tools;
using Newtonsoft.Json;

using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable()]
    public class MThesaurusConceptNotificationLogInfo : MThesaurusConceptNotification
    {
        /// <summary>
        /// Runs InitializeSpecificFields after the base constructor; its body is empty here, so the
        /// instance keeps whatever state the base constructor leaves.
        /// </summary>
        public MThesaurusConceptNotificationLogInfo() : base()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// All copying is done by the base copy constructor, since this class declares no fields of
        /// its own.
        /// </summary>
        public MThesaurusConceptNotificationLogInfo(MThesaurusConceptNotificationLogInfo toCopy) : base(toCopy)
        {
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Field elements sit one level below the current element: an element at depth 2 has
            // its fields at depth 3. The loop stops at the first node above that level, which is
            // this element's end tag.
            int startingDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so the loop would otherwise
            // step onto the node after it before stopping.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == startingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed on the ErrorBag before dispatch and popped right
                    // after, so the unknown-tag warning is added while that tag is the current
                    // context; each push needs its pop.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unrecognized element is not consumed here; its descendants lie deeper
                    // than startingDepth, so later reads pass over them without matching either
                    // branch.
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < startingDepth)
                    break;
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base notification fields are tried first; a false result makes ReadFromXML record
            // the tag as unknown.
            if (base.ReadFromXMLElem(context))
                return true;
            
            string name = context.XmlTextReader.Name;
            
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MThesaurusConceptNotificationLogInfo");
            // sdstype is written only when the caller's expected type differs from the runtime
            // type. For example, defaultType MThesaurusConceptNotification gives
            // sdstype="MThesaurusConceptNotificationLogInfo", while a null or equal defaultType
            // writes nothing.
            if (defaultType != null && ! defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
        }

        /// <summary>
        /// This overload writes an unnamed object, as used for array items; the overload below
        /// writes a property name first, for use inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && ! defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MThesaurusConceptNotificationLogInfo");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && ! defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Runs until the reader sits on this object's EndObject and leaves it there; tokens
            // other than property names, such as the opening StartObject, are just stepped over.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // Same delegation as ReadFromXMLElem: a false result makes ReadFromJSON skip the
            // property.
            if (base.ReadFromJSONElem(context))
                return true;
            
            string currentTag = context.JsonTextReader.Value.ToString();
            
            return false;
        }
    }
}
