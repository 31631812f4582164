/*
 * Holds two strings, a boolean and a list of localized descriptions, and converts them to and from
 * XML and JSON. Each reader walks the children of the current element or object and passes each
 * child to a switch on its name that fills the matching field. Children can therefore arrive in
 * any order, and unknown ones are passed over. Each writer opens the element or object and adds an
 * sdstype marker when the runtime class differs from the expected one. It then emits type,
 * referencedCode, referencedLabels and from, in that order.
 */
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace TorroVan.Messages
{
    [Serializable()]
    public class MThesaurusLinkLogInfo : LowLevel.IMessage
    {
        public string Type;
        
        public string ReferencedCode;
        
        /// <summary>
        /// Stays false unless a from element or property is read, because the parameterless
        /// constructor leaves it unset.
        /// </summary>
        public bool From;
        
        /// <summary>
        /// Created empty so the writers can enumerate it at once. The readers fill this same
        /// instance through ListTools instead of replacing it. Both writers enumerate it without a
        /// null check, so it must not be set to null.
        /// </summary>
        public IList<MLocalizedDescription> ReferencedLabels = new System.Collections.Generic.List<MLocalizedDescription>();
        
#region Constructors and Initializers

        public MThesaurusLinkLogInfo() 
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructor from a given MThesaurusLinkLogInfo object
        /// </summary>
        public MThesaurusLinkLogInfo(MThesaurusLinkLogInfo toCopy)
        {
            // Strings are immutable, so sharing the references with the source is enough.
            this.Type = toCopy.Type;
            this.ReferencedCode = toCopy.ReferencedCode;
            // A new list is built, so adding to or removing from either object's list leaves the
            // other unchanged; the entries themselves are not cloned here.
            this.ReferencedLabels = new List<MLocalizedDescription>(toCopy.ReferencedLabels);
            this.From = toCopy.From;
        }

        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

#endregion

#region XML and JSON deserialization functions

        /// <summary>
        /// Expects the reader on this object's start tag. Children sit one level deeper. With the
        /// start tag at depth 2, elementDepth is 3, so each depth-3 element is dispatched, and the
        /// first node back at depth 2 (the end tag) ends the loop.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // A self-closing tag has no children and no end tag. Returning here leaves the reader
            // on it and keeps the fields at their current values, instead of letting the loop
            // consume the node that follows.
            if (context.XmlTextReader.IsEmptyElement) return; // Empty tag : consider that the object is initialized as expected 
            int elementDepth = context.XmlTextReader.Depth + 1;
             while(true) { // Read until the end tag of the current class is read
                context.XmlTextReader.Read();
   
                // Only elements exactly one level below are dispatched. Deeper nodes, such as the
                // content of an unknown child, and non-element nodes are read past without action.
                if ((context.XmlTextReader.Depth == elementDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!this.ReadFromXMLElem(context)) {
                        // An unrecognized child only adds a warning, tagged with the child name
                        // pushed above, and reading goes on. The pop afterwards keeps the context
                        // stack balanced in both cases.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth < elementDepth) {
                    break;
                }
            };
        }

        /// <summary>
        /// Returns false for any name not listed, so the caller can warn. The match is
        /// case-sensitive.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name) {
                case "type":
                    this.Type = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "referencedCode":
                    this.ReferencedCode = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "referencedLabels":
                    // The wrapper holds one srcLabel entry per item, and the entries go into the
                    // existing ReferencedLabels list.
                    ListTools<MLocalizedDescription>.ReadListInElement(this.ReferencedLabels, context, "srcLabel", typeof(MLocalizedDescription));
                    return true;
                case "from":
                    this.From = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Write start tag
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MThesaurusLinkLogInfo");
            }
            
             // If current type is not the default one (based on xsi:type in the XML), we must override it because the XML tag is reserved to the default type of the class 
            if ((defaultType != null) && !(defaultType.Equals(this.GetType()))) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            
            // Write end tag
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Every field is written on each call, including an empty referencedLabels wrapper when
        /// the list has no items.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(this.Type, context, "type");
            XMLTools.WriteMandatoryStringInElement(this.ReferencedCode, context, "referencedCode");
            context.XmlTextWriter.WriteStartElement("referencedLabels");
            foreach (var item in this.ReferencedLabels) {
                item.WriteToXML(context, "srcLabel", typeof(MLocalizedDescription));
            }            
            context.XmlTextWriter.WriteEndElement();
            
            XMLTools.WriteMandatoryBoolInElement(this.From, context, "from");
        }

        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Write start tag
            context.JsonTextWriter.WriteStartObject();
            // If current type is not the default one (based on xsi:type in the XML), we must override it because the XML tag is reserved to the default type of the class 
            if ((defaultType != null) && !(defaultType.Equals(this.GetType()))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            
            // Write end tag
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Write start tag
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
                context.JsonTextWriter.WritePropertyName("MThesaurusLinkLogInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            // If current type is not the default one (based on xsi:type in the XML), we must override it because the XML tag is reserved to the default type of the class 
            if ((defaultType != null) && !(defaultType.Equals(this.GetType()))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            
            // Write end tag
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(this.Type, context, "type");
            JSONTools.WriteMandatoryStringInElement(this.ReferencedCode, context, "referencedCode");
            context.JsonTextWriter.WritePropertyName("referencedLabels");
            context.JsonTextWriter.WriteStartArray();
            foreach (var item in this.ReferencedLabels) {
                // Array items have no property name, so each entry uses the overload that writes a
                // bare object.
                item.WriteToJSON(context, typeof(MLocalizedDescription));
            }            
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMandatoryBoolInElement(this.From, context, "from");
        }
        /// <summary>
        /// Loops until this object's EndObject. On each PropertyName the name is dispatched: known
        /// handlers consume the value, and unknown properties are skipped along with their value.
        /// Read then moves to the next token. Unlike the XML reader, nothing is logged for unknown
        /// names.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
             while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) { // Read until the end tag of the current class is read
                    if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                        if (!this.ReadFromJSONElem(context)) {
                            context.JsonTextReader.Skip();
                        }
                    }
                context.JsonTextReader.Read();
            };
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // This runs only while the reader sits on a PropertyName token, where Value holds the
            // property name.
            switch (context.JsonTextReader.Value.ToString()) {
                case "type":
                    this.Type = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "referencedCode":
                    this.ReferencedCode = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "referencedLabels":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(this.ReferencedLabels, context, "srcLabel", typeof(MLocalizedDescription));
                    return true;
                case "from":
                    this.From = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                default:
                    return false;
            }
        }
#endregion
        
    }
}
