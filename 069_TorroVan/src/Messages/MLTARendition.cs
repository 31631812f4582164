namespace TorroVan.Messages {
    using TorroVan.LowLevel;
    using TorroVan.Messages;
    using Newtonsoft.Json;
    using ZalmeZa.Tools;
    using System;
    using System.Xml;
    
    
    /// <summary>
    /// Auto-generated class for MLTARendition.
    /// </summary>
    [Serializable()]
    public class MLTARendition : TorroVan.LowLevel.IMessage {
        
        /// <summary>
        /// Seq and BinaryInfo are messages and are copied by building a new instance of their
        /// runtime type; Date and Type are copied by value or shared immutable reference.
        /// </summary>
        public MLTASEQ Seq;

        /// <summary>
        /// A DateTime struct, so a missing "date" element leaves it at DateTime.MinValue rather
        /// than null.
        /// </summary>
        public System.DateTime Date;

        public string Type;

        public MLTABinaryContent BinaryInfo;

        public MLTARendition() {
            // Provides an opportunity to initialize specific member fields
            InitializeSpecificFields();
        }

        public MLTARendition(MLTARendition toCopy) {
            // COPY BASIC TYPES
            // Seq ([TorroVan.Lowlevel.IMessage])
            this.Seq = ((toCopy.Seq == null) ? null : ((MLTASEQ)(Activator.CreateInstance(toCopy.Seq.GetType(), toCopy.Seq))));
            // DateTime is a value type, so this is a full copy including its Kind.
            this.Date = toCopy.Date;
            this.Type = toCopy.Type;
            
            // BinaryInfo ([TorroVan.Lowlevel.IMessage])
            this.BinaryInfo = ((toCopy.BinaryInfo == null) ? null : ((MLTABinaryContent)(Activator.CreateInstance(toCopy.BinaryInfo.GetType(), toCopy.BinaryInfo))));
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
            
            // If the message element was empty, then it signifies that an instance of a MLTARendition should be created,
            // and no additional reading is required.
            if (context.XmlTextReader.IsEmptyElement) {
                // An empty element leaves every member unset: Seq and BinaryInfo null, Date at its
                // default.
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
                        // Unknown tags only warn, so input with extra elements still loads.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    
                    // Must run on both paths so the context stack stays in step with the depth of
                    // the XML.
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
        /// Tag names must stay in step with WriteToXMLElem, or values are lost on a round trip.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.XmlTextReader.Name) {
                case "seq":
                    this.Seq = ((MLTASEQ)(XMLTools.ReadCompatibleObject(context, typeof(MLTASEQ))));
                    return true;
                case "date":
                    // Date goes through the mandatory DateTime helper both ways; its text format
                    // is set by XMLTools.
                    this.Date = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "type":
                    this.Type = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "binaryInfo":
                    // May yield a subclass of MLTABinaryContent named by sdstype; the cast fails
                    // on an incompatible type.
                    this.BinaryInfo = ((MLTABinaryContent)(XMLTools.ReadCompatibleObject(context, typeof(MLTABinaryContent))));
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
                context.XmlTextWriter.WriteStartElement("MLTARendition");
            }
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Written only for a subtype of the expected type; with defaultType null it is
                // never written.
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
            // Seq and BinaryInfo may be null; how null is written is left to XMLTools.
            XMLTools.WriteMessageInElement(this.Seq, context, "seq", typeof(MLTASEQ));
            XMLTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
            XMLTools.WriteMandatoryStringInElement(this.Type, context, "type");
            XMLTools.WriteMessageInElement(this.BinaryInfo, context, "binaryInfo", typeof(MLTABinaryContent));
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
            // Writes a property name first, so the writer must be positioned inside an object.
            if ((rootTagOverride != null)) {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName("MLTARendition");
            }
            
            // Write Start Element
            context.JsonTextWriter.WriteStartObject();
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Placed before the body properties so a reader sees the type first.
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
            // These names must equal the cases in ReadFromJSONElem.
            JSONTools.WriteMessageInElement(this.Seq, context, "seq", typeof(MLTASEQ));
            JSONTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
            JSONTools.WriteMandatoryStringInElement(this.Type, context, "type");
            JSONTools.WriteMessageInElement(this.BinaryInfo, context, "binaryInfo", typeof(MLTABinaryContent));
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
        /// Object-valued properties step onto their value before reading; string and date
        /// properties hand over on the property name.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.JsonTextReader.Value.ToString()) {
                case "seq":
                    // Moves off the property name onto the start of the Seq object.
                    context.JsonTextReader.Read();
                    this.Seq = ((MLTASEQ)(JSONTools.ReadCompatibleObject(context, typeof(MLTASEQ))));
                    return true;
                case "date":
                    // No Read beforehand; the date helper starts on the property name.
                    this.Date = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "type":
                    this.Type = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "binaryInfo":
                    context.JsonTextReader.Read();
                    this.BinaryInfo = ((MLTABinaryContent)(JSONTools.ReadCompatibleObject(context, typeof(MLTABinaryContent))));
                    return true;
                default:
                    // Unknown tag found
                    return false;
            }
        }
        #endregion
    }
}
