/*
 * Turns a code, three lists of localized value changes (labels, descriptions, synonyms), three
 * single value changes (state, type, microthesaurus), and link and notification change objects
 * into XML or JSON, and reads them back. WriteToXML and the two WriteToJSON overloads open the
 * element or object and add an sdstype marker when the caller's expected type is not the runtime
 * class. They then call WriteToXMLElem or WriteToJSONElem, which emit every field in a fixed
 * order. ReadFromXML and ReadFromJSON walk the children and call ReadFromXMLElem or
 * ReadFromJSONElem, whose switch maps each name back to its field and reports unknown names. The
 * write names and the read switch cases form one contract and must be edited together.
 */
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Schema;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MThesaurusConceptUpdateLogInfo : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// Optional. The copy constructor copies it only when it is non-null.
        /// </summary>
        public MCode Code;

        /// <summary>
        /// Initialized so the writers can always enumerate it. An empty list still produces an
        /// empty "labels" element or an empty JSON array.
        /// </summary>
        public IList<MLocalizedValueChangeInfo> Labels = new List<MLocalizedValueChangeInfo>();

        /// <summary>
        /// Written under "descriptions", with each XML item tagged "description".
        /// </summary>
        public IList<MLocalizedValueChangeInfo> Descriptions = new List<MLocalizedValueChangeInfo>();

        /// <summary>
        /// Written under "synonyms" with each XML item tagged "description". ReadFromXMLElem passes
        /// the same item name, so the two sides agree and must change together.
        /// </summary>
        public IList<MLocalizedValueChangeInfo> Synonyms = new List<MLocalizedValueChangeInfo>();

        /// <summary>
        /// State, Type and Microthesaurus share the MValueChangeInfo type and differ only by the
        /// element or property name they are written under.
        /// </summary>
        public MValueChangeInfo State;

        public MValueChangeInfo Type;

        public MValueChangeInfo Microthesaurus;

        /// <summary>
        /// A nested change object, read and written whole through the tools helpers under "links".
        /// </summary>
        public MThesaurusConceptLinkChangeLogInfo Links;

        /// <summary>
        /// Like Links, but under "notifications".
        /// </summary>
        public MThesaurusConceptNotificationChangeLogInfo Notifications;

        /// <summary>
        /// Standard initialization
        /// </summary>
        public MThesaurusConceptUpdateLogInfo()
        {
            // The helper is empty, so a new instance has all five object fields null and the three
            // lists empty.
            InitializeSpecificFields();
        }

        /// <summary>
        /// Standard copy constructor
        /// </summary>
        public MThesaurusConceptUpdateLogInfo(MThesaurusConceptUpdateLogInfo toCopy)
        {
            // Every object field is cloned the same way: a new instance of the source's runtime
            // type, built with the source as the constructor argument, so subclasses keep their
            // type. Each runtime type needs a public constructor taking such an instance, or
            // Activator throws.
            Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
            // The three list copies are new lists, so adding or removing entries on them leaves
            // the source alone, but they hold the same entry objects.
            Labels = new List<MLocalizedValueChangeInfo>(toCopy.Labels);
            Descriptions = new List<MLocalizedValueChangeInfo>(toCopy.Descriptions);
            Synonyms = new List<MLocalizedValueChangeInfo>(toCopy.Synonyms);
            State = toCopy.State != null ? (MValueChangeInfo)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
            Type = toCopy.Type != null ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Type.GetType(), toCopy.Type) : null;
            Microthesaurus = toCopy.Microthesaurus != null ? (MValueChangeInfo)Activator.CreateInstance(toCopy.Microthesaurus.GetType(), toCopy.Microthesaurus) : null;
            // Links and Notifications are cloned through their own copy constructors, so how deep
            // their copy goes depends on those types.
            Links = toCopy.Links != null ? (MThesaurusConceptLinkChangeLogInfo)Activator.CreateInstance(toCopy.Links.GetType(), toCopy.Links) : null;
            Notifications = toCopy.Notifications != null ? (MThesaurusConceptNotificationChangeLogInfo)Activator.CreateInstance(toCopy.Notifications.GetType(), toCopy.Notifications) : null;
        }

        /// <summary>
        /// Standard initialization
        /// </summary>
        public virtual void Initialize()
        {
            // InitializeSpecificFields does nothing, so this call changes no field and leaves list
            // contents in place.
            InitializeSpecificFields();
        }
        /// <summary>
        /// Private and non-virtual, so it always runs this class's own setup.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Standard xml deserialization
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Children sit one level below the current element. For example, a message element at
            // depth 4 has its fields at depth 5, and the loop ends on the first node found at
            // depth 4 or shallower, which is this element's end tag.
            int depth = context.XmlTextReader.Depth+1;
            // A self-closing element has no end tag to stop on, so the loop would read past it.
            // Returning here keeps every field unchanged.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched. Whitespace, text and the nodes inside
                // an unknown child fall through and are passed over one at a time.
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    // The child's name stays on the error bag context while the child is handled,
                    // and the following pop restores the previous context.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unrecognized child is reported as a warning and does not stop the
                        // read.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else
                {
                    // Reaching a shallower node means this element's end tag was consumed, so the
                    // reader is left there for the enclosing reader.
                    if (context.XmlTextReader.Depth < depth)
                    {
                        break;
                    }
                }
            };
        }
        /// <summary>
        /// Returns true when the element name matches one of the nine fields and its helper read
        /// it. False makes ReadFromXML warn.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            string tagName = context.XmlTextReader.Name;
            switch (tagName)
            {
                case "code":
                    {
                        Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "labels":
                    {
                        // Labels are read from "label" items inside "labels", the same names
                        // WriteToXMLElem uses.
                        ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Labels, context, "label", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "descriptions":
                    {
                        ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "synonyms":
                    {
                        // Synonym items are read under the "description" item name, the same name
                        // WriteToXMLElem writes inside "synonyms".
                        ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Synonyms, context, "description", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "state":
                    {
                        State = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                        return true;
                    }
                case "type":
                    {
                        Type = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                        return true;
                    }
                case "microthesaurus":
                    {
                        Microthesaurus = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                        return true;
                    }
                case "links":
                    {
                        // The tools helper is given the declared field type, and the result is
                        // cast back to it.
                        Links = (MThesaurusConceptLinkChangeLogInfo)XMLTools.ReadCompatibleObject(context, typeof(MThesaurusConceptLinkChangeLogInfo));
                        return true;
                    }
                case "notifications":
                    {
                        Notifications = (MThesaurusConceptNotificationChangeLogInfo)XMLTools.ReadCompatibleObject(context, typeof(MThesaurusConceptNotificationChangeLogInfo));
                        return true;
                    }
            }
            return false;
        }

        /// <summary>
        /// Standard xml serialization.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // A caller embedding this message as a field passes the field name here. Otherwise the
            // element is named after the class.
            if (rootTagOverride!=null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MThesaurusConceptUpdateLogInfo");
            }
            // sdstype carries the runtime class name only when defaultType is non-null and differs
            // from it. A null defaultType never produces the attribute.
            if ((defaultType!=null) && (!defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            // The call is virtual, so subclass fields are written inside the same element before
            // it closes.
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Fields are written in the order code, labels, descriptions, synonyms, state, type,
            // microthesaurus, links, notifications. Reading matches by name, so this order does
            // not matter when reading.
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            context.XmlTextWriter.WriteStartElement("labels");
            foreach(MLocalizedValueChangeInfo val in Labels)
            {
                val.WriteToXML(context, "label", typeof(MLocalizedValueChangeInfo));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach(MLocalizedValueChangeInfo val in Descriptions)
            {
                val.WriteToXML(context, "description", typeof(MLocalizedValueChangeInfo));
            }
            context.XmlTextWriter.WriteEndElement();
            // The synonyms container is always written, even with no entries.
            context.XmlTextWriter.WriteStartElement("synonyms");
            foreach(MLocalizedValueChangeInfo val in Synonyms)
            {
                // Synonym items are written with the "description" tag, matching the item name
                // ReadFromXMLElem uses for synonyms.
                val.WriteToXML(context, "description", typeof(MLocalizedValueChangeInfo));
            }
            context.XmlTextWriter.WriteEndElement();
            // The five object fields are passed to the tools helper whether or not they are null.
            XMLTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Type, context, "type", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Microthesaurus, context, "microthesaurus", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Links, context, "links", typeof(MThesaurusConceptLinkChangeLogInfo));
            XMLTools.WriteMessageInElement(Notifications, context, "notifications", typeof(MThesaurusConceptNotificationChangeLogInfo));
        }

        /// <summary>
        /// Standard Json serialization
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes an unnamed object, as used for the entries of the JSON arrays
            // below.
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType!=null) && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride!=null)
			{
				// This overload writes a named property first, so the writer must be inside an
				// open object. The name is rootTagOverride or, if that is null, the class name.
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptUpdateLogInfo");
			}
			context.JsonTextWriter.WriteStartObject();
            if ((defaultType!=null) && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            // Each list becomes an array, present even when empty, with every entry written as an
            // unnamed object.
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach(MLocalizedValueChangeInfo val in Labels)
            {
                val.WriteToJSON(context, typeof(MLocalizedValueChangeInfo));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach(MLocalizedValueChangeInfo val in Descriptions)
            {
                val.WriteToJSON(context, typeof(MLocalizedValueChangeInfo));
            }
            context.JsonTextWriter.WriteEndArray();
            // In JSON the synonym entries have no per-item name. ReadFromJSONElem still passes
            // "description" to ListTools for this list.
            context.JsonTextWriter.WritePropertyName("synonyms");
            context.JsonTextWriter.WriteStartArray();
            foreach(MLocalizedValueChangeInfo val in Synonyms)
            {
                val.WriteToJSON(context, typeof(MLocalizedValueChangeInfo));
            }
            context.JsonTextWriter.WriteEndArray();
            // The object fields follow the arrays in the same order as in the XML writer.
            JSONTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
            JSONTools.WriteMessageInElement(Type, context, "type", typeof(MValueChangeInfo));
            JSONTools.WriteMessageInElement(Microthesaurus, context, "microthesaurus", typeof(MValueChangeInfo));
            JSONTools.WriteMessageInElement(Links, context, "links", typeof(MThesaurusConceptLinkChangeLogInfo));
            JSONTools.WriteMessageInElement(Notifications, context, "notifications", typeof(MThesaurusConceptNotificationChangeLogInfo));
        }

        /// <summary>
        /// Standard Json deserialization
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Property names are dispatched until the reader reaches EndObject, where it is left.
            // A leading StartObject or any other token is simply read past.
            while (context.JsonTextReader.TokenType!=JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip on a property name consumes that property's value, including any
                        // nested object or array, so unknown properties are ignored whole.
                        context.JsonTextReader.Skip();
                    }
                }
                // Moves past the token a handler left the reader on, ready for the next property.
                context.JsonTextReader.Read();
            };
        }
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // The reader is on a PropertyName token here, so Value is the property's name.
            string tagName = context.JsonTextReader.Value.ToString();
            switch (tagName)
            {
                case "code":
                    {
                        // Each object case steps from the property name onto its value before
                        // calling JSONTools. The three list cases pass the reader to ListTools
                        // still on the name.
                        context.JsonTextReader.Read();
                        Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "labels":
                    {
                        ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "descriptions":
                    {
                        ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "synonyms":
                    {
                        // The item name passed matches the one used for Descriptions.
                        ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Synonyms, context, "description", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "state":
                    {
                        context.JsonTextReader.Read();
                        State = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                        return true;
                    }
                case "type":
                    {
                        context.JsonTextReader.Read();
                        Type = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                        return true;
                    }
                case "microthesaurus":
                    {
                        context.JsonTextReader.Read();
                        Microthesaurus = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                        return true;
                    }
                case "links":
                    {
                        context.JsonTextReader.Read();
                        // The result is cast to the field's declared type, the same type passed to
                        // JSONTools.
                        Links = (MThesaurusConceptLinkChangeLogInfo)JSONTools.ReadCompatibleObject(context, typeof(MThesaurusConceptLinkChangeLogInfo));
                        return true;
                    }
                case "notifications":
                    {
                        context.JsonTextReader.Read();
                        Notifications = (MThesaurusConceptNotificationChangeLogInfo)JSONTools.ReadCompatibleObject(context, typeof(MThesaurusConceptNotificationChangeLogInfo));
                        return true;
                    }
            }
            // False makes ReadFromJSON skip the property's value.
            return false;
        }
    }
}
