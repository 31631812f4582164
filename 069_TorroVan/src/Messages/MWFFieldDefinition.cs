namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    
    using TorroVan.LowLevel;
    
    using ZalmeZa.Tools;
    
    using Newtonsoft.Json;
    
    /// <summary>
    /// Instances of this class are used to hold the definition of a field of a workflow form
    /// </summary>
    [Serializable]
    public class MWFFieldDefinition : MFormFieldInfo
    {
        /// <summary>Default constructor</summary>
        public MWFFieldDefinition() : base()
        {
            // Shared with Initialize so both give the same defaults.
            this.InitializeSpecificFields();
        }
        
        /// <summary>Copy constructor</summary>
        /// <param name = "toCopy">Object to copy from</param>
        public MWFFieldDefinition(MWFFieldDefinition toCopy) : base(toCopy)
        {
        }
        
        /// <summary>Initializes the fields of the object to their default values</summary>
        public override void Initialize()
        {
            base.Initialize();
            
            this.InitializeSpecificFields();
        }
        
        ///<summary>Initializes the field that are specific to this type of message to their default values</summary>
        private void InitializeSpecificFields()
        {
            
        }
        
        /// <summary>Reads the contents of the object from an XML stream</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void ReadFromXML(DeserializationContext context)
        {
            // Children of this element are one level deeper than the element itself.
            int ownDepth = context.XmlTextReader.Depth + 1;
            
            // A self-closing element has no content and no end tag.
            if(context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            
            while(true)
            {
                context.XmlTextReader.Read();
                
                if(context.XmlTextReader.Depth == ownDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    
                    // This class adds no tags, so only tags known to the base field information
                    // are accepted.
                    if(!this.ReadFromXMLElem(context))
                    {
                        // An unknown tag is recorded as a warning and does not stop the read.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    
                    context.ErrorBag.PopContext();
                }
                else if(context.XmlTextReader.Depth < ownDepth)
                {
                    // A shallower node means the end tag was reached.
                    break;
                }
            }
        }
        
        /// <summary>Reads the contents of the object from an XML stream based on an element</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <returns>true if initialisation has been made from current element, false of it has been something else</returns>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if(base.ReadFromXMLElem(context))
            {
                return true;
            }
            
            switch(context.XmlTextReader.Name)
            {
            default:
                return false;
            }
       }
        
        /// <summary>Writes the object to an XML stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <param name = "rootTagOverride">If specified, this string will be used in the start and end tags instead of the actual name of the class</param>
        /// <param name = "defaultType">The type that would normally be assumed to be the actual type if the attribute specifying the actual type is not present. Use "null" if not relevant.</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if(rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MWFFieldDefinition");
            }
            
            // The type attribute is written only when it differs from the type the reader would
            // assume.
            if(defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>Writes the contents of the object to an XML stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // All content is the base class's; this class only sets its root tag name.
            base.WriteToXMLElem(context);
        }
        
        /// <summary>Writes (without key) the object to a JSON stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <param name = "defaultType">The type that would normally be assumed to be the actual type if the tag specifying the actual type is not present. Use "null" if not relevant.</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Writes a bare object, used for array items.
            context.JsonTextWriter.WriteStartObject();
            
            if(defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>Writes the object to a JSON stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <param name = "rootTagOverride">If specified, this string will be used in the start and end tags instead of the actual name of the class</param>
        /// <param name = "defaultType">The type that would normally be assumed to be the actual type if the tag specifying the actual type is not present. Use "null" if not relevant.</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Writes a property name first, so it is used inside an enclosing object.
            if(rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MWFFieldDefinition");
            }
            
            context.JsonTextWriter.WriteStartObject();
            
            if(defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>Writes the contents of the object to a JSON stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
        }
        
        /// <summary>Reads the contents of the object from a JSON stream</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop ends on this object's end token.
            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                //Here, we know we're at the start of an element or at the end of the object
                if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // An unknown property is skipped together with its value.
                    if(!this.ReadFromJSONElem(context))
                    {
                        //Read past the unknown element
                        context.JsonTextReader.Skip();
                    }
                }
                
                //Here, we moved past an element and we need to move to the start of the next element or the end of the object
                context.JsonTextReader.Read();
            }
        }
        
        /// <summary>Reads the contents of the object from a JSON stream based on an token which was already read from the stream</summary>
        /// <param name = "context">Current deserialization context</param>
        /// <returns>true if initialisation has been made from current element, false of it has been something else</returns>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if(base.ReadFromJSONElem(context))
            {
                return true;
            }
            
            // No keys of its own; anything the base class does not read is unknown here.
            switch(context.JsonTextReader.Value.ToString())
            {
            default:
                return false;
            }
       }
    }
}
