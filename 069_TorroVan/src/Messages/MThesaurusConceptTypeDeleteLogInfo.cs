/*
 * Records a deleted thesaurus concept type by its code string and localized labels, and serializes
 * it to and from XML and JSON with hand-written readers and writers. It follows the same pattern
 * as MThesaurusConceptTypeCreateLogInfo but carries no descriptions and no state. The public
 * methods manage the wrapper element or object and the sdstype marker, and the protected virtual
 * *Elem methods map the code and labels tags. A descriptions or state tag in the input is unknown
 * here: XML reading records a warning and JSON reading skips it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Linq;
using ZalmeZa.Tools;
using Newtonsoft.Json;

using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// [Serializable] allows .NET runtime serialization of the two fields alongside the
    /// hand-written XML and JSON methods.
    /// </summary>
    [Serializable()]
    public class MThesaurusConceptTypeDeleteLogInfo : IMessage
    {
        public string Code;
        /// <summary>
        /// Starts empty, so a new instance writes an empty labels container instead of failing in
        /// the writers' loops.
        /// </summary>
        public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();

        public MThesaurusConceptTypeDeleteLogInfo()
        {
            InitializeSpecificFields();
        }

        public MThesaurusConceptTypeDeleteLogInfo(MThesaurusConceptTypeDeleteLogInfo toCopy)
        {
            Code = toCopy.Code;
            // A separate list holding the same entries, so changes to the copy's membership do not
            // reach the source.
            Labels = new List<MLocalizedLabel>(toCopy.Labels);
        }

        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Field elements are one level deeper than the current element; the loop ends once the
            // reader climbs back to this element's own depth at its end tag.
            int startingDepth = context.XmlTextReader.Depth + 1;
            // Returns at once for a self-closing element, since there is no content and no end tag
            // to read.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == startingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // A false result logs a warning and leaves the unknown element unread; its
                    // deeper nodes are passed over by the next reads.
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

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            string name = context.XmlTextReader.Name;
            switch (name) {
                case "code":
                    // Code is text here, read with the mandatory-string helper.
                    Code = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    // label must match the item tag WriteToXMLElem gives each entry.
                    ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
            }
            return false;
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MThesaurusConceptTypeDeleteLogInfo");
            // The runtime class name is written only when a non-null expected type differs from
            // it; a matching or null defaultType adds no attribute.
            if (defaultType != null && ! defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(Code, context, "code");
            // The labels wrapper is always written, so an empty list gives an empty element.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach (MLocalizedLabel el_labels in Labels)
            {
                el_labels.WriteToXML(context, "label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Unnamed object for array items; the overload below writes a property name first, taken
        /// from rootTagOverride or the class name.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MThesaurusConceptTypeDeleteLogInfo");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && ! defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Code, context, "code");
            // An empty list still writes labels with an empty array.
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedLabel el_labels in Labels)
            {
                el_labels.WriteToJSON(context, typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Ends with the reader on this object's EndObject, leaving the closing token for the
            // caller.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Skip passes over the whole value of a property this class does not know,
                    // such as descriptions or state.
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            string currentTag = context.JsonTextReader.Value.ToString();
            switch (currentTag) {
                case "code":
                    // Code is a string, so no Read is needed before the helper, unlike the
                    // object-valued code of MThesaurusConceptType.
                    Code = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
            }
            return false;
        }
    }
}
