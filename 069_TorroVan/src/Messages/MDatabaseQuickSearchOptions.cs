/*
 * Describes a quick-search setup: a mode code, an MCode object type, a script string and a list of
 * MCode display fields. It converts them to and from XML and JSON. The write methods pass through
 * WriteToXMLElem or WriteToJSONElem, which write the strings with the Optional helpers and the
 * object type as a nested message with MCode as the expected type. The list is written as a
 * wrapper element in XML or as an array in JSON. Reading passes each child by name to its field;
 * nested MCode values go through ReadCompatibleObject and the list through ListTools.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.Messages;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MDatabaseQuickSearchOptions : IMessage
    {
        public static readonly String SEARCHMODE_DISABLED = "D";
        public static readonly String SEARCHMODE_OBJECT_TYPE = "O";
        public static readonly String SEARCHMODE_GLOBAL = "G";
        /// <summary>
        /// Nothing in this class checks SearchMode against ALL_SEARCHMODE, so any string read is
        /// kept.
        /// </summary>
        public static readonly String[] ALL_SEARCHMODE = { SEARCHMODE_DISABLED, SEARCHMODE_OBJECT_TYPE, SEARCHMODE_GLOBAL };

        public String SearchMode;
        public MCode ObjectType;
        public String SearchScript;
        /// <summary>
        /// The list is created at construction so that the write loops and list readers always have
        /// one. Setting it to null would make the write methods throw.
        /// </summary>
        public IList<MCode> DisplayFields = new List<MCode>();

        public MDatabaseQuickSearchOptions()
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

        public MDatabaseQuickSearchOptions(MDatabaseQuickSearchOptions toCopy)
        {
            this.SearchMode = toCopy.SearchMode;
            // Activator.CreateInstance uses the source's runtime type with the source as the
            // constructor argument. A subclass therefore copies as that subclass, provided it has
            // a public constructor taking such an object. A null ObjectType stays null.
            this.ObjectType = toCopy.ObjectType != null ? (MCode)Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType) : null;
            this.SearchScript = toCopy.SearchScript;
            // The new list is separate from the source's, but its MCode entries are the same
            // objects. ObjectType, by contrast, gets a new instance.
            this.DisplayFields = new List<MCode>(toCopy.DisplayFields);
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Fields are read one level below this element. For example, at depth 0 the children
            // are matched at depth 1, and the loop breaks on the first node back at depth 0.
            var minDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so reading stops here.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == minDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // Unknown tags produce a warning under their own error context. Nodes inside
                    // them are deeper than minDepth and are not read.
                    if (!this.ReadFromXMLElem(context))
                    {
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
                case "searchMode":
                    SearchMode = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "objectType":
                    ObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "searchScript":
                    SearchScript = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "displayFields":
                    ListTools<MCode>.ReadListInElement(DisplayFields, context, "displayField", typeof(MCode));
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
                context.XmlTextWriter.WriteStartElement("MDatabaseQuickSearchOptions");

            // sdstype is written only when defaultType is non-null and differs from the runtime
            // type.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteOptionalStringInElement(SearchMode, context, "searchMode");
            XMLTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(SearchScript, context, "searchScript");
            // The wrapper element is written even when DisplayFields is empty. Each entry becomes
            // a displayField child and must not be null, since it is dereferenced.
            context.XmlTextWriter.WriteStartElement("displayFields");
            foreach (MCode displayField in DisplayFields) 
            {
                displayField.WriteToXML(context, "displayField", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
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

        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDatabaseQuickSearchOptions");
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
            JSONTools.WriteOptionalStringInElement(SearchMode, context, "searchMode");
            JSONTools.WriteMessageInElement(ObjectType, context, "objectType", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(SearchScript, context, "searchScript");
            // In JSON the list is a plain array; the item name "displayField" appears only in the
            // XML form. Entries use the overload without a property name, because array items have
            // none.
            context.JsonTextWriter.WritePropertyName("displayFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode displayField in DisplayFields) 
            {
                displayField.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {

            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {

                // Reading stops at the first EndObject token. Unknown properties are skipped whole
                // so that the closing token of a nested value does not end the loop.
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
                case "searchMode":
                    SearchMode = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "objectType":
                    // Unlike the other cases, this one first moves the reader from the property
                    // name onto the value's first token, which ReadCompatibleObject then receives.
                    context.JsonTextReader.Read();
                    ObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "searchScript":
                    SearchScript = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "displayFields":
                    // The same item name is passed as in XML, although JSON array items carry no
                    // names.
                    ListTools<MCode>.ReadListInJsonElement(DisplayFields, context, "displayField", typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
        #endregion JSON

    }
}
