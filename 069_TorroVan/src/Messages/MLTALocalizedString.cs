namespace TorroVan.Messages {
    using TorroVan.LowLevel;
    using TorroVan.Messages;
    using Newtonsoft.Json;
    using ZalmeZa.Tools;
    using System;
    using System.Xml;
    
    
    /// <summary>
    /// Auto-generated class for MLTALocalizedString.
    /// </summary>
    [Serializable()]
    public class MLTALocalizedString : TorroVan.LowLevel.IMessage {
        
        /// <summary>
        /// Both Value and Language go through the mandatory string helpers on read and write, so
        /// what happens with null is up to those helpers.
        /// </summary>
        public string Value;

        public string Language;

        public MLTALocalizedString() {
            // Provides an opportunity to initialize specific member fields
            InitializeSpecificFields();
        }

        /// <summary>
        /// Strings are immutable, so sharing the references gives an independent copy.
        /// </summary>
        public MLTALocalizedString(MLTALocalizedString toCopy) {
            // COPY BASIC TYPES
            this.Value = toCopy.Value;
            this.Language = toCopy.Language;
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
            
            // If the message element was empty, then it signifies that an instance of a MLTALocalizedString should be created,
            // and no additional reading is required.
            if (context.XmlTextReader.IsEmptyElement) {
                // An empty element leaves Value and Language as they were, null on a fresh
                // instance.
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
                        // An unknown child only adds a warning; reading goes on with the next
                        // sibling.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    
                    // Keeps the error context stack balanced whatever ReadFromXMLElem returned.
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
        /// Names must match the "value" and "language" tags written by WriteToXMLElem.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.XmlTextReader.Name) {
                case "value":
                    // If the same tag occurs twice, the later one wins.
                    this.Value = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "language":
                    this.Language = XMLTools.ReadMandatoryStringInElement(context);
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
                context.XmlTextWriter.WriteStartElement("MLTALocalizedString");
            }
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Written only when the actual type differs from the expected one, so a subclass
                // can be rebuilt on read.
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
            // Written in this order; the reader does not depend on order since it switches on the
            // name.
            XMLTools.WriteMandatoryStringInElement(this.Value, context, "value");
            XMLTools.WriteMandatoryStringInElement(this.Language, context, "language");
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
            // Emits a property name before the object, so the caller must be inside a JSON object.
            if ((rootTagOverride != null)) {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName("MLTALocalizedString");
            }
            
            // Write Start Element
            context.JsonTextWriter.WriteStartObject();
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Written before the body so the type is known before its properties.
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
            // Property names here must equal the cases in ReadFromJSONElem.
            JSONTools.WriteMandatoryStringInElement(this.Value, context, "value");
            JSONTools.WriteMandatoryStringInElement(this.Language, context, "language");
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
        /// Unlike object-valued properties, no Read is made here before the string helper, so that
        /// helper starts on the property name.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.JsonTextReader.Value.ToString()) {
                case "value":
                    // A repeated "value" property overwrites the earlier one.
                    this.Value = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "language":
                    this.Language = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    // Unknown tag found
                    return false;
            }
        }
        #endregion
    }
}
