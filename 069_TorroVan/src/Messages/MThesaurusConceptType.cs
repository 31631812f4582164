/*
 * Holds a thesaurus concept type (a code object, a one-letter state, and lists of localized labels
 * and descriptions) and converts it to and from XML and JSON by hand. The public Read/Write
 * methods manage the enclosing element or object, the sdstype runtime-type marker and unknown
 * tags. They call the protected virtual *Elem methods, which map the tags code, state, labels and
 * descriptions onto the fields. Writers emit the fields in a fixed order, while readers dispatch
 * on the tag name, so input order does not matter. List items are written under the item tags
 * label and description, the same names passed to the list readers.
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
    /// [Serializable] allows .NET runtime serialization of the fields alongside the hand-written
    /// XML and JSON methods.
    /// </summary>
    [Serializable()]
    public class MThesaurusConceptType : IMessage
    {
        /// <summary>
        /// Declared as MCode but may hold a subclass; writers pass typeof(MCode) as the default
        /// type, and the copy constructor re-creates the runtime type.
        /// </summary>
        public MCode Code;
        public static readonly string STATE_ACTIVE = "A";
        public static readonly string STATE_INACTIVE = "I";
        /// <summary>
        /// ALL_STATE lists the two state codes; the serializers here read and write State as a
        /// plain string and do not compare it against this list.
        /// </summary>
        public static readonly string[] ALL_STATE = {STATE_ACTIVE, STATE_INACTIVE };
        public string State;
        /// <summary>
        /// Both lists start empty, so the writers can iterate them at once and a fresh instance
        /// serializes as empty labels and descriptions containers.
        /// </summary>
        public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
        public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

        public MThesaurusConceptType()
        {
            InitializeSpecificFields();
        }

        public MThesaurusConceptType(MThesaurusConceptType toCopy)
        {
            // Activator.CreateInstance calls the runtime type's constructor that takes the source
            // code, so an MCode subclass is copied as that subclass. The type needs such a public
            // constructor, or the call throws.
            Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new[] { toCopy.Code }) : null;
            State = toCopy.State;
            // The new lists hold the same entries as the source's, but adding or removing entries
            // in one leaves the other unchanged.
            Labels = new List<MLocalizedLabel>(toCopy.Labels);
            Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
        }

        /// <summary>
        /// Repeats the constructor's field setup; because InitializeSpecificFields is empty, fields
        /// already set are not reset.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            int startingDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched; text, whitespace and the nested nodes
                // of unknown children fall through until the reader rises above child depth at
                // this element's end tag.
                if (context.XmlTextReader.Depth == startingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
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
                    // MCode is passed as the expected type, matching the default type
                    // WriteToXMLElem uses when writing Code.
                    Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    State = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    // The item tag label must match the tag WriteToXMLElem gives each entry, or
                    // the entries are not matched on reading.
                    ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
            }
            return false;
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MThesaurusConceptType");
            if (defaultType != null && ! defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            XMLTools.WriteMandatoryStringInElement(State, context, "state");
            // The labels and descriptions wrappers are always written, so empty lists produce
            // empty elements rather than being left out.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach (MLocalizedLabel el_labels in Labels)
            {
                el_labels.WriteToXML(context, "label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach (MLocalizedDescription el_descriptions in Descriptions)
            {
                el_descriptions.WriteToXML(context, "description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object, which is what the label and description array loops below rely
        /// on; the overload taking rootTagOverride writes a named property before the object.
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
                context.JsonTextWriter.WritePropertyName("MThesaurusConceptType");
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
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(State, context, "state");
            // An empty list still writes the property, with an empty array as its value.
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedLabel el_labels in Labels)
            {
                el_labels.WriteToJSON(context, typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedDescription el_descriptions in Descriptions)
            {
                el_descriptions.WriteToJSON(context, typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Starts with the reader on or before this object's first property and ends with it on
            // the matching EndObject; unknown properties are skipped together with their whole
            // value.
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

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            string currentTag = context.JsonTextReader.Value.ToString();
            switch (currentTag) {
                case "code":
                    // Only the code case moves from the property name onto its value here before
                    // reading; the state and list readers are handed the reader still on the
                    // property name.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode)); 
                    return true;
                case "state":
                    State = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
            }
            return false;
        }
    }
}
