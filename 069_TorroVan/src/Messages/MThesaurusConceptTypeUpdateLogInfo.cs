/*
 * Turns a code, lists of label and description changes and a state change into an XML element or
 * JSON object, and reads them back. WriteToXML or either WriteToJSON overload opens the element or
 * object, adds an sdstype marker when the caller's expected type differs from the runtime class,
 * and then calls the virtual WriteToXMLElem or WriteToJSONElem for the fields. Reading goes the
 * other way: ReadFromXML and ReadFromJSON walk the children and pass each name to ReadFromXMLElem
 * or ReadFromJSONElem, whose switch fills the matching field. The names in the write methods and
 * the read switches must match for a round trip to work.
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
    public class MThesaurusConceptTypeUpdateLogInfo : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// May be null. The copy constructor then leaves the copy's Code null, and both writers
        /// hand it to the tools helpers under "code".
        /// </summary>
        public MCode Code;

        /// <summary>
        /// Starts as an empty list so the writers can enumerate it without a null check. An empty
        /// list still produces an empty "labels" element or an empty JSON array.
        /// </summary>
        public IList<MLocalizedValueChangeInfo> Labels = new List<MLocalizedValueChangeInfo>();

        /// <summary>
        /// Serialized like Labels but under "descriptions", with each XML item tagged
        /// "description".
        /// </summary>
        public IList<MLocalizedValueChangeInfo> Descriptions = new List<MLocalizedValueChangeInfo>();

        /// <summary>
        /// Optional like Code, and written last by both writers.
        /// </summary>
        public MValueChangeInfo State;

        /// <summary>
        /// Standard initialization
        /// </summary>
        public MThesaurusConceptTypeUpdateLogInfo()
        {
            // The helper is empty, so a new instance starts with Code and State null and both
            // lists empty.
            InitializeSpecificFields();
        }

        /// <summary>
        /// Standard copy constructor
        /// </summary>
        public MThesaurusConceptTypeUpdateLogInfo(MThesaurusConceptTypeUpdateLogInfo toCopy)
        {
            // Each single-object field is copied by constructing a new object of the source's
            // runtime type, with the source as the constructor argument, so a subclass stays a
            // subclass. That runtime type needs a public constructor accepting the instance, or
            // Activator throws.
            Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
            // The lists are new, so adding or removing entries on the copy leaves the source
            // alone, but both lists hold the same MLocalizedValueChangeInfo objects.
            Labels = new List<MLocalizedValueChangeInfo>(toCopy.Labels);
            Descriptions = new List<MLocalizedValueChangeInfo>(toCopy.Descriptions);
            State = toCopy.State != null ? (MValueChangeInfo)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
        }

        /// <summary>
        /// Standard initialization
        /// </summary>
        public virtual void Initialize()
        {
            // InitializeSpecificFields is empty, so this call leaves every field, including list
            // contents, as it is.
            InitializeSpecificFields();
        }
        /// <summary>
        /// Private and non-virtual, so it runs only this class's setup, whoever calls the
        /// constructor.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Standard xml deserialization
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Fields are the children one level below the current element. For example, with the
            // message element at depth 2, fields are read at depth 3 and the loop stops on the
            // first node back at depth 2, which is this element's end tag.
            int depth = context.XmlTextReader.Depth+1;
            // A self-closing element has no children and no end tag, so entering the loop would
            // read one node past it. Fields keep their current values.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                // Only elements directly below this one are dispatched. Text, end tags and
                // anything nested deeper fall through, so the contents of an unknown child are
                // passed over node by node.
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    // The child's tag name is pushed onto the error bag context before its read
                    // and popped after it.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unknown child only adds a warning, and reading carries on with the
                        // next sibling.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else
                {
                    // A node shallower than the children can only be this element's end tag, so
                    // the reader is left on it for the caller.
                    if (context.XmlTextReader.Depth < depth)
                    {
                        break;
                    }
                }
            };
        }
        /// <summary>
        /// Returns true when the current element name matched a field and its helper read it. False
        /// makes ReadFromXML log the tag as unknown.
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
                        // Items are read as "label" children of "labels", the names WriteToXMLElem
                        // writes.
                        ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Labels, context, "label", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "descriptions":
                    {
                        ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedValueChangeInfo));
                        return true;
                    }
                case "state":
                    {
                        State = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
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
            // The override lets an enclosing writer name the element after its own field, as
            // WriteToXMLElem does with "label". Without it, the class name is used.
            if (rootTagOverride!=null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MThesaurusConceptTypeUpdateLogInfo");
            }
            // The sdstype attribute is written only when defaultType is given and differs from the
            // runtime class, for example a subclass written where this class was expected.
            if ((defaultType!=null) && (!defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            // The call is virtual, so a subclass's fields land inside this same element.
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Fields go out as code, labels, descriptions, state. The readers match by name, so
            // this order is not required when reading.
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
            XMLTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
        }

        /// <summary>
        /// Standard Json serialization
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes an unnamed object, as used for the list entries in
            // WriteToJSONElem.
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
				// Here the object becomes the value of a property, so the writer must already be
				// inside an open JSON object.
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptTypeUpdateLogInfo");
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
            // Lists are always written as arrays, even when empty, and each entry is an unnamed
            // object.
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
            JSONTools.WriteMessageInElement(State, context, "state", typeof(MValueChangeInfo));
        }

        /// <summary>
        /// Standard Json deserialization
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The loop stops on an EndObject token and leaves the reader there. Tokens other than
            // property names, such as a leading StartObject, are stepped over.
            while (context.JsonTextReader.TokenType!=JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip on a property name passes over that property's whole value, so an
                        // unknown nested object or array is ignored in one step.
                        context.JsonTextReader.Skip();
                    }
                }
                // After a known property's handler has finished, this moves to the next token.
                context.JsonTextReader.Read();
            };
        }
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // The caller invokes this only on a PropertyName token, so Value is the property name.
            string tagName = context.JsonTextReader.Value.ToString();
            switch (tagName)
            {
                case "code":
                    {
                        // Moves from the property name onto its value before the object is read.
                        // The list cases instead pass the reader to ListTools still on the
                        // property name.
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
                case "state":
                    {
                        context.JsonTextReader.Read();
                        State = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                        return true;
                    }
            }
            return false;
        }
    }
}
