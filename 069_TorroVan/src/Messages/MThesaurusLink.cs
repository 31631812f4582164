using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace TorroVan.Messages
{
    /// <summary>
    /// A link between two concepts, carrying the link type code and the source and destination
    /// concept codes. Any of the three may be null; the writers pass nulls on to the shared tools
    /// unchanged.
    /// </summary>
    [Serializable()]
    public class MThesaurusLink : LowLevel.IMessage
    {
        public MCode Type;
        
        public MCode SourceConcept;
        
        public MCode DestinationConcept;
        
#region Constructors and Initializers

        public MThesaurusLink() 
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructor from a given MThesaurusLink object
        /// </summary>
        public MThesaurusLink(MThesaurusLink toCopy)
        {
            // Each code is rebuilt with Activator.CreateInstance on its runtime type, so a
            // subclass of MCode stays that subclass in the copy; this needs every MCode subtype to
            // have a public constructor taking one instance of itself, or the copy throws.
            this.Type = toCopy.Type != null ? ((MCode)Activator.CreateInstance(toCopy.Type.GetType(), toCopy.Type)) : null;
            // A null source concept stays null in the copy rather than becoming an empty MCode.
            this.SourceConcept = toCopy.SourceConcept != null ? ((MCode)Activator.CreateInstance(toCopy.SourceConcept.GetType(), toCopy.SourceConcept)) : null;
            this.DestinationConcept = toCopy.DestinationConcept != null ? ((MCode)Activator.CreateInstance(toCopy.DestinationConcept.GetType(), toCopy.DestinationConcept)) : null;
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
        /// Expects the reader positioned on this object's start tag. Child elements are looked for
        /// one level deeper than that tag, and the loop stops at the first node shallower than
        /// them, which is this object's end tag.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // A self-closing tag has no end tag to wait for, so reading on would consume the
            // following sibling.
            if (context.XmlTextReader.IsEmptyElement) return; // Empty tag : consider that the object is initialized as expected 
            int elementDepth = context.XmlTextReader.Depth + 1;
             while(true) { // Read until the end tag of the current class is read
                context.XmlTextReader.Read();
   
                // Only direct children are dispatched; deeper nodes are left to the reader of each
                // child, and text or whitespace at child depth is passed over.
                if ((context.XmlTextReader.Depth == elementDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!this.ReadFromXMLElem(context)) {
                        // An unknown tag is only logged and does not stop reading, so newer
                        // senders with extra fields are still accepted.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth < elementDepth) {
                    break;
                }
            };
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name) {
                case "type":
                    this.Type = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "sourceConcept":
                    this.SourceConcept = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "destinationConcept":
                    this.DestinationConcept = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
                context.XmlTextWriter.WriteStartElement("MThesaurusLink");
            }
            
             // If current type is not the default one (based on xsi:type in the XML), we must override it because the XML tag is reserved to the default type of the class 
            if ((defaultType != null) && !(defaultType.Equals(this.GetType()))) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            
            // Write end tag
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(this.Type, context, "type", typeof(MCode));
            XMLTools.WriteMessageInElement(this.SourceConcept, context, "sourceConcept", typeof(MCode));
            XMLTools.WriteMessageInElement(this.DestinationConcept, context, "destinationConcept", typeof(MCode));
        }

        /// <summary>
        /// Writes an anonymous object, as used for array items; the other overload writes a named
        /// property first.
        /// </summary>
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
                context.JsonTextWriter.WritePropertyName("MThesaurusLink");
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
            JSONTools.WriteMessageInElement(this.Type, context, "type", typeof(MCode));
            JSONTools.WriteMessageInElement(this.SourceConcept, context, "sourceConcept", typeof(MCode));
            JSONTools.WriteMessageInElement(this.DestinationConcept, context, "destinationConcept", typeof(MCode));
        }
        public virtual void ReadFromJSON(DeserializationContext context)
        {
             // Expects the reader positioned inside the object and returns with it on the matching
             // EndObject. Property names are dispatched, and every other token is stepped over.
             while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) { // Read until the end tag of the current class is read
                    if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                        if (!this.ReadFromJSONElem(context)) {
                            // For an unknown property, Skip passes over its value, including a
                            // whole nested object or array, so its EndObject cannot end this loop
                            // early.
                            context.JsonTextReader.Skip();
                        }
                    }
                context.JsonTextReader.Read();
            };
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value is the property name here, since this is only called on a PropertyName token.
            switch (context.JsonTextReader.Value.ToString()) {
                case "type":
                    // The reader is moved from the property name onto its value before the object
                    // is read.
                    context.JsonTextReader.Read();
                    this.Type = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "sourceConcept":
                    context.JsonTextReader.Read();
                    this.SourceConcept = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "destinationConcept":
                    context.JsonTextReader.Read();
                    this.DestinationConcept = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
#endregion
        
    }
}
