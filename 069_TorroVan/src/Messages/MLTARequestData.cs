namespace TorroVan.Messages {
    using TorroVan.LowLevel;
    using TorroVan.Messages;
    using Newtonsoft.Json;
    using ZalmeZa.Tools;
    using System;
    using System.Xml;
    
    
    /// <summary>
    /// Auto-generated class for MLTARequestData.
    /// </summary>
    [Serializable()]
    public class MLTARequestData : TorroVan.LowLevel.IMessage {
        
        /// <summary>
        /// The request types are single-letter codes; ALL_TYPE lists the three of them.
        /// </summary>
        public static readonly string TYPE_STORE = "S";

        public static readonly string TYPE_RESTORE = "R";

        public static readonly string TYPE_CHECK = "C";

        /// <summary>
        /// The array is readonly but its entries are not, so any code can overwrite an element and
        /// change the shared list.
        /// </summary>
        public static readonly string[] ALL_TYPE = new String[] {
                TYPE_STORE,
                TYPE_RESTORE,
                TYPE_CHECK};

        public MCode Code;

        /// <summary>
        /// Same type as Code but carried under its own tag, "object".
        /// </summary>
        public MCode Object;

        public MLTAID LtaId;

        public MLTATransferID Transfer;

        /// <summary>
        /// Not checked against ALL_TYPE on read or write, so any string, or null, is kept as is.
        /// </summary>
        public string Type;

        public MLTARequestData() {
            // Provides an opportunity to initialize specific member fields
            InitializeSpecificFields();
        }

        /// <summary>
        /// Each message member is rebuilt from its runtime type so subclasses survive the copy;
        /// that type needs a constructor taking an instance of itself.
        /// </summary>
        public MLTARequestData(MLTARequestData toCopy) {
            // COPY BASIC TYPES
            // Code ([TorroVan.Lowlevel.IMessage])
            this.Code = ((toCopy.Code == null) ? null : ((MCode)(Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code))));
            
            // Object ([TorroVan.Lowlevel.IMessage])
            this.Object = ((toCopy.Object == null) ? null : ((MCode)(Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object))));
            
            // LtaId ([TorroVan.Lowlevel.IMessage])
            this.LtaId = ((toCopy.LtaId == null) ? null : ((MLTAID)(Activator.CreateInstance(toCopy.LtaId.GetType(), toCopy.LtaId))));
            
            // Transfer ([TorroVan.Lowlevel.IMessage])
            this.Transfer = ((toCopy.Transfer == null) ? null : ((MLTATransferID)(Activator.CreateInstance(toCopy.Transfer.GetType(), toCopy.Transfer))));
            this.Type = toCopy.Type;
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
            
            // If the message element was empty, then it signifies that an instance of a MLTARequestData should be created,
            // and no additional reading is required.
            if (context.XmlTextReader.IsEmptyElement) {
                // An empty element leaves all members null.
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
                        // Unknown tags only add a warning and are otherwise ignored.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    
                    // Popped whether or not the tag was known, keeping the context stack balanced.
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
        /// Tag names must equal the ones WriteToXMLElem writes.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.XmlTextReader.Name) {
                case "code":
                    this.Code = ((MCode)(XMLTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "object":
                    this.Object = ((MCode)(XMLTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "ltaId":
                    this.LtaId = ((MLTAID)(XMLTools.ReadCompatibleObject(context, typeof(MLTAID))));
                    return true;
                case "transfer":
                    this.Transfer = ((MLTATransferID)(XMLTools.ReadCompatibleObject(context, typeof(MLTATransferID))));
                    return true;
                case "type":
                    // Type is read as optional, unlike the mandatory strings of the other
                    // messages, so it may be absent.
                    this.Type = XMLTools.ReadOptionalStringInElement(context);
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
                context.XmlTextWriter.WriteStartElement("MLTARequestData");
            }
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Written only when the actual type differs from the expected one.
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
            // The message members are passed through even when null; how null is written is left
            // to XMLTools.
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            XMLTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
            XMLTools.WriteMessageInElement(this.LtaId, context, "ltaId", typeof(MLTAID));
            XMLTools.WriteMessageInElement(this.Transfer, context, "transfer", typeof(MLTATransferID));
            // Optional on write to match the optional read.
            XMLTools.WriteOptionalStringInElement(this.Type, context, "type");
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
            // Writes a property name before the object, so it must be called inside an enclosing
            // object.
            if ((rootTagOverride != null)) {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                // Write the root tag for this element
                context.JsonTextWriter.WritePropertyName("MLTARequestData");
            }
            
            // Write Start Element
            context.JsonTextWriter.WriteStartObject();
            
            // Write out the type attribute if necessary
            if ((defaultType != null) && (defaultType.Equals(GetType()) == false)) {
                // Placed ahead of the body so the type is seen first.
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
            // Names must match the cases in ReadFromJSONElem.
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            JSONTools.WriteMessageInElement(this.Object, context, "object", typeof(MCode));
            JSONTools.WriteMessageInElement(this.LtaId, context, "ltaId", typeof(MLTAID));
            JSONTools.WriteMessageInElement(this.Transfer, context, "transfer", typeof(MLTATransferID));
            JSONTools.WriteOptionalStringInElement(this.Type, context, "type");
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
        /// Called on a property name; the message cases step onto the value first, while "type" is
        /// handed to the string helper still on the name.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
            // Attempt to read properties one by one until one is found
            switch (context.JsonTextReader.Value.ToString()) {
                case "code":
                    // Without this Read the object reader would start on the property name rather
                    // than on the object.
                    context.JsonTextReader.Read();
                    this.Code = ((MCode)(JSONTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "object":
                    context.JsonTextReader.Read();
                    this.Object = ((MCode)(JSONTools.ReadCompatibleObject(context, typeof(MCode))));
                    return true;
                case "ltaId":
                    context.JsonTextReader.Read();
                    this.LtaId = ((MLTAID)(JSONTools.ReadCompatibleObject(context, typeof(MLTAID))));
                    return true;
                case "transfer":
                    context.JsonTextReader.Read();
                    this.Transfer = ((MLTATransferID)(JSONTools.ReadCompatibleObject(context, typeof(MLTATransferID))));
                    return true;
                case "type":
                    // Optional, matching the XML side; a missing "type" leaves the member
                    // unchanged.
                    this.Type = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                default:
                    // Unknown tag found
                    return false;
            }
        }
        #endregion
    }
}
