/*
 * Carries a code, a state record and two lists of localized change entries (labels and
 * descriptions), and moves them to and from XML and JSON. Writers emit code, labels, descriptions
 * and state in that order, with each list wrapped in its own element or array. Readers dispatch
 * each child element or property by name, so input order does not matter. The public read and
 * write methods handle the surrounding element or object and the optional sdstype tag. The
 * protected *Elem methods handle the fields and are the hooks a subclass overrides.
 */
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MMicroThesaurusUpdateLogInfo : IMessage
    {

    #pragma warning disable 108, 114
        public MCode Code;
        public MValueChangeInfo State;
        /// <summary>
        /// Both lists start empty rather than null, so the write loops can iterate them without a
        /// check; a null list here would make WriteToXMLElem and WriteToJSONElem throw.
        /// </summary>
        public System.Collections.Generic.IList<MLocalizedValueChangeInfo> Labels = new System.Collections.Generic.List<MLocalizedValueChangeInfo>();
        public System.Collections.Generic.IList<MLocalizedValueChangeInfo> Descriptions = new System.Collections.Generic.List<MLocalizedValueChangeInfo>();
    #pragma warning restore 108, 114

        public MMicroThesaurusUpdateLogInfo()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// Code and State are rebuilt through a public constructor of their runtime type that takes
        /// an instance, so a subclass of MCode stays that subclass in the copy. The lists are new
        /// List instances holding the same item references, so changing a label object shows in
        /// both copies.
        /// </summary>
        public MMicroThesaurusUpdateLogInfo(MMicroThesaurusUpdateLogInfo toCopy)
        {
            Code = toCopy.Code != null ? (MCode) System.Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
            Labels = new System.Collections.Generic.List<MLocalizedValueChangeInfo>(toCopy.Labels);
            Descriptions = new System.Collections.Generic.List<MLocalizedValueChangeInfo>(toCopy.Descriptions);
            State = toCopy.State != null ? (MValueChangeInfo) System.Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
        }
        
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Expects the reader on this object's start element. For a start element at depth 2, depth
        /// is 3: direct children at 3 go to ReadFromXMLElem, grandchildren at 4 pass by unless a
        /// handler consumes them, and the first node back at 2, the closing tag, ends the loop.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            int depth = context.XmlTextReader.Depth + 1;
            // An empty element such as <x/> has no end tag, so reading on would walk into
            // following siblings; returning leaves the reader on that element.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the tag name gives any entry logged while reading this child its
                    // element path; the PopContext after it keeps the stack matched to the
                    // nesting.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // Unknown tags only add a warning, and the depth check passes over their
                        // contents, so an extra element does not stop the read.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    break;
                }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
                case "labels":
                    // The item tag "label" must match the one WriteToXMLElem uses, or written
                    // items will not be recognised on read.
                    ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Labels, context, "label", typeof (MLocalizedValueChangeInfo));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedValueChangeInfo>.ReadListInElement(Descriptions, context, "description", typeof (MLocalizedValueChangeInfo));
                    return true;
                case "state":
                    State = (MValueChangeInfo) XMLTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
                    return true;
            }
            return false;
        }

        /// <summary>
        /// rootTagOverride lets a parent choose the element name. sdstype is added only when
        /// defaultType is given and differs from the runtime type: a subclass instance written with
        /// defaultType MMicroThesaurusUpdateLogInfo gets its short class name, and a plain instance
        /// gets none.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MMicroThesaurusUpdateLogInfo");
            }
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(Code, context, "code", typeof (MCode));
            // The labels wrapper is written even for an empty list. Each item gets the expected
            // item type, so plain items carry no sdstype.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach (MLocalizedValueChangeInfo label in Labels)
            {
                label.WriteToXML(context, "label", typeof (MLocalizedValueChangeInfo));   
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach (MLocalizedValueChangeInfo description in Descriptions)
            {
                description.WriteToXML(context, "description", typeof (MLocalizedValueChangeInfo));   
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMessageInElement(State, context, "state", typeof (MValueChangeInfo));
        }

        /// <summary>
        /// Writes an unnamed object, the form the array loops in WriteToJSONElem use for items; the
        /// next overload writes a property name first.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MMicroThesaurusUpdateLogInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMessageInElement(Code, context, "code", typeof (MCode));
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedValueChangeInfo label in Labels)
            {
                label.WriteToJSON(context, typeof (MLocalizedValueChangeInfo));   
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedValueChangeInfo description in Descriptions)
            {
                description.WriteToJSON(context, typeof (MLocalizedValueChangeInfo));   
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMessageInElement(State, context, "state", typeof (MValueChangeInfo));
        }

        /// <summary>
        /// Stops on this object's EndObject and leaves the reader there. For a property no handler
        /// accepts, Skip passes over its whole value, and Read then moves on.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
                {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // Moves from the property name onto its value before the object reader runs;
                    // the list helpers below are handed the reader still on the name.
                    context.JsonTextReader.Read();
                    Code = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
                    return true;
                case "labels":
                    ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Labels, context, "label", typeof (MLocalizedValueChangeInfo));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedValueChangeInfo>.ReadListInJsonElement(Descriptions, context, "description", typeof (MLocalizedValueChangeInfo));
                    return true;
                case "state":
                    context.JsonTextReader.Read();
                    State = (MValueChangeInfo) JSONTools.ReadCompatibleObject(context, typeof (MValueChangeInfo));
                    return true;
            }
            return false;
        }
    }

}
