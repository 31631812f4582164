/*
 * Records a created thesaurus concept type (its code as a plain string, localized labels and
 * descriptions, and a state) and converts it to and from XML and JSON by hand. The public
 * Read/Write methods handle the enclosing element or object, the optional sdstype attribute or
 * property, and unknown tags. Field content goes to the protected virtual *Elem methods. Writers
 * emit code, labels, descriptions and state in that order; readers dispatch on the tag name, so
 * any order is accepted. The tags match those of MThesaurusConceptType, except that code is text
 * rather than a nested object.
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
    public class MThesaurusConceptTypeCreateLogInfo : IMessage
    {
        /// <summary>
        /// Stored as text, so the copy constructor can share it and both readers use the
        /// mandatory-string helper rather than an object reader.
        /// </summary>
        public string Code;
        public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
        public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
        public static readonly string STATE_ACTIVE = "A";
        public static readonly string STATE_INACTIVE = "I";
        /// <summary>
        /// ALL_STATE lists the two state codes; State is read and written as a plain string and not
        /// checked against it here.
        /// </summary>
        public static readonly string[] ALL_STATE = {STATE_ACTIVE, STATE_INACTIVE };
        public string State;

        public MThesaurusConceptTypeCreateLogInfo()
        {
            InitializeSpecificFields();
        }

        public MThesaurusConceptTypeCreateLogInfo(MThesaurusConceptTypeCreateLogInfo toCopy)
        {
            Code = toCopy.Code;
            // The copied lists hold the same entries but are separate lists, so adding or removing
            // entries in the copy leaves the source unchanged.
            Labels = new List<MLocalizedLabel>(toCopy.Labels);
            Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
            State = toCopy.State;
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
            // The fields lie one level below the current element, e.g. depth 1 under a root at
            // depth 0; reaching depth 0 again means this element's end tag has been read.
            int startingDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no content and no end tag, so the method returns at once
            // and leaves all fields as they were.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == startingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // A false result leaves the unknown element unread; its nested nodes are
                    // deeper than startingDepth and are passed over by the following reads.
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
                    // Code is read with the same mandatory-string helper as state, because here it
                    // is text and not an MCode object.
                    Code = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    // The item tag label must match the tag WriteToXMLElem writes for each entry.
                    ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "state":
                    State = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MThesaurusConceptTypeCreateLogInfo");
            // sdstype is added only when a non-null expected type differs from the runtime type,
            // e.g. when a subclass instance is written where this class is expected.
            if (defaultType != null && ! defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(Code, context, "code");
            // The labels and descriptions wrappers are written even for empty lists, giving empty
            // elements.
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
            XMLTools.WriteMandatoryStringInElement(State, context, "state");
        }

        /// <summary>
        /// Writes an unnamed object for array items; the overload below writes a property name
        /// first, named by rootTagOverride or the class name.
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
                context.JsonTextWriter.WritePropertyName("MThesaurusConceptTypeCreateLogInfo");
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
            // State is written last in both writers, after the two arrays, mirroring the XML
            // order.
            JSONTools.WriteMandatoryStringInElement(Code, context, "code");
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
            JSONTools.WriteMandatoryStringInElement(State, context, "state");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Loops until the reader stands on this object's EndObject and stops there, so the
            // caller sees the object's closing token next.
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
                    // Unlike the code case in MThesaurusConceptType, no Read comes before this
                    // call, because Code is a string read by the same helper as state.
                    Code = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "labels":
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "state":
                    State = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
