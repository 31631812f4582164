/*
 * Carries the data logged when a thesaurus entry is created: a plain string code, localized labels
 * and descriptions, and a state string. Each public method writes or reads the wrapper and
 * delegates the fields to a protected virtual *Elem method keyed by code, labels, descriptions and
 * state. Both XML and JSON writers emit state last, after the two lists, while the readers match
 * names in any order. Reading fills the current instance without clearing lists first.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// Only relevant to .NET runtime serialization; the XML and JSON output is produced by the
    /// explicit methods below.
    /// </summary>
    [Serializable]
    public class MMicroThesaurusCreateLogInfo : TorroVan.LowLevel.IMessage
    {
        // Possible states
        public static readonly string STATE_ACTIVE = "A";
        public static readonly string STATE_INACTIVE = "I";
        /// <summary>
        /// Both codes sit in ALL_STATE, but no method here checks State against them.
        /// </summary>
        public static readonly string[] ALL_STATE = { STATE_ACTIVE, STATE_INACTIVE };

        // Properties
        public string Code;
        /// <summary>
        /// Initialized empty so writing a new instance yields empty labels and descriptions
        /// wrappers.
        /// </summary>
        public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
        public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
        public string State;

        // Default constructor
        public MMicroThesaurusCreateLogInfo()
        {
            InitializeSpecificFields();
        }

        // Copy constructor
        public MMicroThesaurusCreateLogInfo(MMicroThesaurusCreateLogInfo toCopy)
        {
            // Strings are immutable, so assigning Code and State is a full copy.
            Code = toCopy.Code;
            // The lists are new, but the MLocalizedLabel and MLocalizedDescription objects in them
            // are shared with the original.
            Labels = new List<MLocalizedLabel>(toCopy.Labels);
            Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
            State = toCopy.State;
        }

        // Initialization
        public virtual void Initialize()
        {
            // Runs the empty hook again and resets no field.
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
            // Place any specific initialization here
        }

        // XML reading
        public virtual void ReadFromXML (TorroVan.LowLevel.DeserializationContext context)
        {
            // Children of this element sit one level deeper; an element at depth 1 has them at
            // depth 2.
            int baseDepth = context.XmlTextReader.Depth+1;
            // Without this return the next Read would move past the self-closing element into the
            // following node.
            if (context.XmlTextReader.IsEmptyElement) return;
            while (true) 
            {
                // Each pass reads one node; only direct child elements are dispatched, so whatever
                // an unknown child contains is read past here.
                context.XmlTextReader.Read ();
                if (context.XmlTextReader.Depth == baseDepth && 
                    context.XmlTextReader.NodeType == XmlNodeType.Element) 
                {
                    // Push and pop bracket each child so entries recorded during its read are
                    // tagged with its name.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem (context))
                    {
                        // An unrecognized child adds a warning and reading continues with the next
                        // node.
                        context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < baseDepth) 
                {
                    // Reached this element's end tag; the reader stays on it for the caller.
                    break;
                }
            }
        }

        /// <summary>
        /// Exact, case-sensitive match on the element name; true means the child was consumed.
        /// </summary>
        protected virtual bool ReadFromXMLElem (TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.XmlTextReader.Name) 
            {
                case "code":
                    Code = XMLTools.ReadMandatoryStringInElement(context);
                    return true;

                case "labels":
                    // Items are read from "label" children into the existing Labels list, which is
                    // not emptied first.
                    ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;

                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;

                case "state":
                    State = XMLTools.ReadMandatoryStringInElement(context);
                    return true;

                default:
                    return false;
            }
        }

        // XML writing
        public virtual void WriteToXML (TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // A null override falls back to the class name as the element tag.
            if (rootTagOverride != null) 
            {
                context.XmlTextWriter.WriteStartElement (rootTagOverride);
            } 
            else 
            {
                context.XmlTextWriter.WriteStartElement ("MMicroThesaurusCreateLogInfo");
            }

            // The attribute holds the short runtime class name and appears only when it differs
            // from a non-null defaultType; it has to come before WriteToXMLElem because XmlWriter
            // rejects attributes after content.
            if (defaultType != null && !defaultType.Equals (GetType ())) 
            {
                context.XmlTextWriter.WriteAttributeString ("sdstype", GetType().Name);
            }

            WriteToXMLElem (context);
            context.XmlTextWriter.WriteEndElement ();
        }

        protected virtual void WriteToXMLElem (TorroVan.LowLevel.SerializationContext context)
        {
            // Element order here is code, labels, descriptions, state.
            XMLTools.WriteMandatoryStringInElement(Code, context, "code");

            // The wrapper is written even with no items; entries use typeof(MLocalizedLabel) as
            // expected type so only subclass entries get sdstype.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach (MLocalizedLabel msg in Labels)
            {
                msg.WriteToXML(context, "label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();

            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach (MLocalizedDescription msg in Descriptions)
            {
                msg.WriteToXML(context, "description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();

            // State is written after the lists, unlike MMicroThesaurus, where it follows code.
            XMLTools.WriteMandatoryStringInElement(State, context, "state");
        }

        // JSON writing
        public virtual void WriteToJSON (TorroVan.LowLevel.SerializationContext context, Type defaultType)
        {
            // Writes a nameless object, the form used for items inside an array.
            context.JsonTextWriter.WriteStartObject ();

            if (defaultType != null && !defaultType.Equals (GetType())) 
            {
                context.JsonTextWriter.WritePropertyName ("sdstype");
                context.JsonTextWriter.WriteValue (GetType().Name);
            }

            WriteToJSONElem (context);

            context.JsonTextWriter.WriteEndObject ();
        }

        /// <summary>
        /// Writes a named property holding the object, so it must be called while the writer is
        /// inside an object.
        /// </summary>
        public virtual void WriteToJSON (TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null) 
            {
                context.JsonTextWriter.WritePropertyName (rootTagOverride);
            } 
            else 
            {
                context.JsonTextWriter.WritePropertyName ("MMicroThesaurusCreateLogInfo");
            }

            context.JsonTextWriter.WriteStartObject ();

            if (defaultType != null && !defaultType.Equals (GetType())) 
            {
                context.JsonTextWriter.WritePropertyName ("sdstype");
                context.JsonTextWriter.WriteValue (GetType().Name);
            }

            WriteToJSONElem (context);

            context.JsonTextWriter.WriteEndObject ();
        }

        protected virtual void WriteToJSONElem (TorroVan.LowLevel.SerializationContext context)
        {
            // Property order mirrors the XML writer: code, labels, descriptions, state.
            JSONTools.WriteMandatoryStringInElement(Code, context, "code");

            // An empty Labels list gives "labels": [].
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedLabel msg in Labels)
            {
                msg.WriteToJSON(context, typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();

            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedDescription msg in Descriptions)
            {
                msg.WriteToJSON(context, typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();

            JSONTools.WriteMandatoryStringInElement(State, context, "state");
        }

        // JSON reading
        public virtual void ReadFromJSON (TorroVan.LowLevel.DeserializationContext context)
        {
            // Loops until it lands on an EndObject; each handler has to leave no part of its value
            // unread, or a nested EndObject would stop the loop early.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem (context))
                {
                    // Unknown properties are skipped along with their values, silently, with no
                    // warning.
                    context.JsonTextReader.Skip();
                }
                // Steps to the next token.
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem (TorroVan.LowLevel.DeserializationContext context)
        {
            // The token's Value is the property name when TokenType is PropertyName.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // Unlike the MCode-typed code in MMicroThesaurus, this is read as a plain
                    // string with the reader still on the property name.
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

                default:
                    return false;
            }
        }
    }
}
