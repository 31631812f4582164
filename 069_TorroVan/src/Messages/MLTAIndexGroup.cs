namespace TorroVan.Messages {
    using TorroVan.LowLevel;
    using TorroVan.Messages;
    using Newtonsoft.Json;
    using ZalmeZa.Tools;
    using System;
    using System.Collections.Generic;
    using System.Xml;
    
    
    /// <summary>
    /// Auto-generated class for MLTAIndexGroup.
    /// </summary>
    [Serializable()]
    public class MLTAIndexGroup : TorroVan.LowLevel.IMessage {
        
        /// <summary>
        /// Copied by building a new instance of the runtime type, so a subclass of MCode stays a
        /// subclass in the copy; the copy therefore needs a public constructor on that type taking
        /// an instance of it.
        /// </summary>
        public MCode Code;

        /// <summary>
        /// Starts as an empty list rather than null, so writing an index group with no fields still
        /// emits an empty "fields" element in XML and an empty array in JSON.
        /// </summary>
        public IList<MLTAIndexField> Fields = new List<MLTAIndexField>();

        public MLTAIndexGroup() {
            // Provides an opportunity to initialize specific member fields
            InitializeSpecificFields();
        }

        /// <summary>
        /// The list is new, but the MLTAIndexField entries are the same objects as in the source,
        /// so changing a field through either group is seen by both. Code, by contrast, is copied.
        /// </summary>
        public MLTAIndexGroup(MLTAIndexGroup toCopy) {
            // COPY BASIC TYPES
            // Code ([TorroVan.Lowlevel.IMessage])
            this.Code = ((toCopy.Code == null) ? null : ((MCode)(Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code))));
            
            // COPY LIST TYPES
            this.Fields = new List<MLTAIndexField>(toCopy.Fields);
        }

        #region Initialization
        public virtual void Initialize() {
            // Provides an opportunity to initialize specific member fields
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields() {
        }
        #endregion

        #region XML Reader
        /// <summary>
        /// Reads the root node of this message object from the current XMLTextReader location.
        /// </summary>
        /// <param name="context">The serialization context for the XML Reader information.</param>
        public virtual void ReadFromXML(DeserializationContext context) {
            // The depth of the base message node
            int baseDepth = (context.XmlTextReader.Depth + 1);
            
            // If the message element was empty, then it signifies that an instance of a MLTAIndexGroup should be created,
            // and no additional reading is required.
            if (context.XmlTextReader.IsEmptyElement) {
                // An empty element leaves Code null and Fields as it was; nothing is read and the
                // reader stays on the empty element.
                return;
            }
            
            // Otherwise, load each element contained in this message
            while (true) {
                // Read in the next node.
                context.XmlTextReader.Read();
                
                // If this node is at the same level as our message element, then it needs to be parsed, as it is one of our message elements.
                if (((context.XmlTextReader.Depth == baseDepth) 
                            && (context.XmlTextReader.NodeType == XmlNodeType.Element))) {
                    // Push this element onto the stack to provide for accurate debugging of
                    // any errors encountered while deserializing
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    
                    // Attempt to read from the XML reader at our current position based on our tag name.
                    // Returns "true" if our element is located and read, false otherwise
                    if ((ReadFromXMLElem(context) == false)) {
                        // Unknown elements only raise a warning, so newer or extra tags do not
                        // stop the read.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    
                    // Popped on both the known and the unknown path, so the error context stack
                    // stays balanced for the following elements.
                    context.ErrorBag.PopContext();
                }
                // If this node is less that the same level as our messae element, then the message is over, and no additional
                // elements are contained within this element.  Exit the loop.
                else if ((context.XmlTextReader.Depth < baseDepth)) {
                    // Exit the loop
                    break;
                }
            }
        }
        
        /// <summary>
        /// Tag names are matched case-sensitively and must equal the names WriteToXMLElem uses, or
        /// a round trip drops the value.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.XmlTextReader.Name) {
                case "code":
                    // The reader may return a subclass of MCode named by an sdstype attribute; the
                    // cast fails if the object is not compatible with MCode.
                    this.Code = ((MCode)(XMLTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "fields":
                    // Entries are added to the existing list, so reading into a group that already
                    // holds fields keeps the old ones in front of the new ones.
                    ListTools<MLTAIndexField>.ReadListInElement(this.Fields, context, "field", typeof(MLTAIndexField));
                    return true;
                default:
                    // Unknown tag found
                    return false;
            }
        }
        #endregion
        
        #region XML Writer

        /// <summary>
        /// Writes the contents of this message to the provided SerializationContext under
        /// the root tag name provided.
        /// </summary>
        /// <param name="context">The serialization context to write the XML contents to.</param>
        /// <param name="rootTagOverride">The root tag of the message is written using this name rather than the default.</param>
        /// <param name="defaultType">
        /// A type that represents the default type that the property will be assumed to be if there is no explicit
        /// SDSType attribute defined.  If the type of the property matches the default type, it will not be explicitly
        /// written into the XML output.
        /// </param>
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType) {
            if ((rootTagOverride != null)) {
                // Write the root tag for this element
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                // Write the root tag for this element
                context.XmlTextWriter.WriteStartElement("MLTAIndexGroup");
            }
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // The type name is written only when it differs from the expected type, so a
                // reader can rebuild a subclass; when defaultType is null it is never written.
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            
            // Write the message body
            WriteToXMLElem(context);
            
            // Write the end tag for this element
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes the contents of this message to the SerializationContext as the elements of another XML
        /// element.  This allows other message objects to embed message information without
        /// redefining a lot of common XML writing code.
        /// </summary>
        /// <param name="context">The serialization context to write the XML contents to.</param>
        protected virtual void WriteToXMLElem(SerializationContext context) {      
            // Code is passed through even when null; what is written for null is left to XMLTools.
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            // The wrapper element is written even for an empty list, and each entry goes inside it
            // under "field".
            context.XmlTextWriter.WriteStartElement("fields");
            foreach (MLTAIndexField curObject in this.Fields) {
                curObject.WriteToXML(context, "field", typeof(MLTAIndexField));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        #endregion
        
        #region JSON Writer

        /// <summary>
        /// Writes the contents of this message to the provided SerializationContext using
        /// an automatically generated root tag name.
        /// </summary>
        /// <param name="context">The serialization context to write the XML contents to.</param>
        /// <param name="defaultType">
        /// A type that represents the default type that the property will be assumed to be if there is no explicit
        /// SDSType attribute defined.  If the type of the property matches the default type, it will not be explicitly
        /// written into the XML output.
        /// </param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
            // Write Start Element
            context.JsonTextWriter.WriteStartObject();
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Must come before the body properties so a reader sees the type before the fields
                // it selects.
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            
            // Write the message body
            WriteToJSONElem(context);
            
            // Write End Element
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the contents of this message to the provided SerializationContext under
        /// the root tag name provided.
        /// </summary>
        /// <param name="context">The serialization context to write the XML contents to.</param>
        /// <param name="rootTagOverride">The root tag of the message is written using this name rather than the default.</param>
        /// <param name="defaultType">
        /// A type that represents the default type that the property will be assumed to be if there is no explicit
        /// SDSType attribute defined.  If the type of the property matches the default type, it will not be explicitly
        /// written into the XML output.
        /// </param>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) {
            // This overload writes a named property before the object, so it is only valid where
            // the writer expects a property name, inside an enclosing object.
            if ((rootTagOverride != null)) {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName("MLTAIndexGroup");
            }
            
            // Write Start Element
            context.JsonTextWriter.WriteStartObject();
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Same rule as the XML writer: the type name is written only when it differs from
                // defaultType.
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            
            // Write the message body
            WriteToJSONElem(context);
            
            // Write End Element
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the contents of this message to the SerializationContext as the elements of another XML
        /// element.  This allows other message objects to embed message information without
        /// redefining a lot of common XML writing code.
        /// </summary>
        /// <param name="context">The serialization context to write the XML contents to.</param>
        protected virtual void WriteToJSONElem(SerializationContext context) {               
            // Property names must match those ReadFromJSONElem switches on.
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("fields");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLTAIndexField curObject in this.Fields) {
                // Array entries are written as plain objects without a property name, using the
                // overload that takes no root tag.
                curObject.WriteToJSON(context, typeof(MLTAIndexField));
            }
            context.JsonTextWriter.WriteEndArray();
        }
        #endregion
        
        #region JSON Reader
        /// <summary>
        /// Reads the root node of this message object from the current XMLTextReader location.
        /// </summary>
        /// <param name="context">The serialization context to write the XML contents to.</param>
        public virtual void ReadFromJSON(DeserializationContext context) {
            // Loop until we reach an end element
            while (((context.JsonTextReader.TokenType == JsonToken.EndObject) == false)) {
                // If this is a property node, then attempt to load the element based on the
                // name of the property
                if (((context.JsonTextReader.TokenType == JsonToken.PropertyName) 
                            && (ReadFromJSONElem(context) == false))) {
                    // If the element was unrecognized, then skip it's contents.
                    context.JsonTextReader.Skip();
                }
                
                // Read the next node in the tree
                context.JsonTextReader.Read();
            }
        }
        
        /// <summary>
        /// Called with the reader on a property name; Value is the name. A null Value would throw
        /// here.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.JsonTextReader.Value.ToString()) {
                case "code":
                    // Moves from the property name onto its value before the object reader takes
                    // over; the list reader below is given the reader still on the name.
                    context.JsonTextReader.Read();
                    this.Code = ((MCode)(JSONTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "fields":
                    ListTools<MLTAIndexField>.ReadListInJsonElement(this.Fields, context, "field", typeof(MLTAIndexField));
                    return true;
                default:
                    // Unknown tag found
                    return false;
            }
        }
        #endregion
    }
}
