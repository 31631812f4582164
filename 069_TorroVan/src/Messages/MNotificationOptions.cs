/*
 * Five on/off notification settings serialized to and from XML and JSON, at the root of a chain
 * that MNotificationCreateData and MNotificationInfo extend. The subclasses override the protected
 * *Elem hooks and call these versions first. The public read and write methods frame the element
 * or object and the optional sdstype tag, and the *Elem methods read or write the flags by name. A
 * fresh instance has all five flags false. A read assigns only the flags whose names appear in the
 * input and leaves the others unchanged.
 */
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MNotificationOptions : IMessage
    {

    #pragma warning disable 108, 114
        public bool NotifyOpenings;
        public bool NotifyUpdates;
        public bool NotifyMoves;
        public bool NotifyCreations;
        public bool NotifyDeletions;
    #pragma warning restore 108, 114

        public MNotificationOptions()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// Copies the five bools by value; derived copy constructors chain here first.
        /// </summary>
        public MNotificationOptions(MNotificationOptions toCopy)
        {
            NotifyOpenings = toCopy.NotifyOpenings;
            NotifyUpdates = toCopy.NotifyUpdates;
            NotifyMoves = toCopy.NotifyMoves;
            NotifyCreations = toCopy.NotifyCreations;
            NotifyDeletions = toCopy.NotifyDeletions;
        }
        
        /// <summary>
        /// Root of the Initialize chain; overrides call base.Initialize() before their own fields.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// The loop breaks on the first node above child depth, which is this element's end tag, so
        /// the reader is left there.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            int depth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                // Text, whitespace and comment nodes at child depth are ignored, because only
                // Element nodes are dispatched.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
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
            // Matched case-sensitively on exact names, so "NotifyOpenings" with a capital N is
            // reported as an unknown tag and its flag keeps its old value.
            switch (context.XmlTextReader.Name)
            {
                case "notifyOpenings":
                    NotifyOpenings = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyUpdates":
                    NotifyUpdates = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyMoves":
                    NotifyMoves = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyCreations":
                    NotifyCreations = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyDeletions":
                    NotifyDeletions = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            return false;
        }

        /// <summary>
        /// The sdstype attribute must be written before WriteToXMLElem adds any child, since
        /// XmlWriter rejects attributes after element content.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MNotificationOptions");
            }
            if ((object) defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Called for each of the five flags whatever its value, in this fixed order, which the
        /// name-based reader does not depend on.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryBoolInElement(NotifyOpenings, context, "notifyOpenings");
            XMLTools.WriteMandatoryBoolInElement(NotifyUpdates, context, "notifyUpdates");
            XMLTools.WriteMandatoryBoolInElement(NotifyMoves, context, "notifyMoves");
            XMLTools.WriteMandatoryBoolInElement(NotifyCreations, context, "notifyCreations");
            XMLTools.WriteMandatoryBoolInElement(NotifyDeletions, context, "notifyDeletions");
        }

        /// <summary>
        /// Writes a bare object with no property name, for use as an array item or a standalone
        /// value.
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

        /// <summary>
        /// Use this form when the object is a member of an enclosing object; with no override, the
        /// member name is "MNotificationOptions".
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MNotificationOptions");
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
            JSONTools.WriteMandatoryBoolInElement(NotifyOpenings, context, "notifyOpenings");
            JSONTools.WriteMandatoryBoolInElement(NotifyUpdates, context, "notifyUpdates");
            JSONTools.WriteMandatoryBoolInElement(NotifyMoves, context, "notifyMoves");
            JSONTools.WriteMandatoryBoolInElement(NotifyCreations, context, "notifyCreations");
            JSONTools.WriteMandatoryBoolInElement(NotifyDeletions, context, "notifyDeletions");
        }

        /// <summary>
        /// Skip consumes an unknown property's whole value, nested objects included, so an
        /// EndObject inside that value cannot end this loop early.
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
            // Receives the reader on a property name and returns false for any name outside these
            // five, so a subclass switch or the Skip in ReadFromJSON takes over.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "notifyOpenings":
                    NotifyOpenings = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyUpdates":
                    NotifyUpdates = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyMoves":
                    NotifyMoves = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyCreations":
                    NotifyCreations = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "notifyDeletions":
                    NotifyDeletions = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            return false;
        }
    }

}
