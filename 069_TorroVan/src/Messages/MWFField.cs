namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    
    using TorroVan.LowLevel;
    
    using ZalmeZa.Tools;
    
    using Newtonsoft.Json;
    
    /// <summary>
    /// Instances of this class are used to hold the data pertaining to a single field of a work flow form
    /// </summary>
    [Serializable]
    public class MWFField : MFormField
    {
        /// <summary>Default constructor</summary>
        public MWFField() : base()
        {
            // The default constructor and Initialize share this step, so a reused object ends up
            // with the same defaults as a new one.
            this.InitializeSpecificFields();
        }
        
        /// <summary>Copy constructor</summary>
        /// <param name = "toCopy">Object to copy from</param>
        public MWFField(MWFField toCopy) : base(toCopy)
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
            // Only direct children of this element are dispatched; deeper nodes are left to the
            // child readers.
            int ownDepth = context.XmlTextReader.Depth + 1;
            
            // A self-closing element has no children and no end tag to wait for.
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
                    
                    // This class adds no tags of its own, so every known tag is one that the base
                    // form field reads.
                    if(!this.ReadFromXMLElem(context))
                    {
                        // An unknown tag is noted as a warning and reading goes on.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    
                    context.ErrorBag.PopContext();
                }
                else if(context.XmlTextReader.Depth < ownDepth)
                {
                    // A node shallower than the children marks the end of this element.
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
                context.XmlTextWriter.WriteStartElement("MWFField");
            }
            
            // The type attribute lets a reader that expects the base type build this subclass.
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
            // All content comes from the base class; only the root tag name and type attribute are
            // set here.
            base.WriteToXMLElem(context);
        }
        
        /// <summary>Writes (without key) the object to a JSON stream</summary>
        /// <param name = "context">Current serialization context</param>
        /// <param name = "defaultType">The type that would normally be assumed to be the actual type if the tag specifying the actual type is not present. Use "null" if not relevant.</param>
        /// <exception cref = "ArgumentException">One of the parameter is invalid</exception>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Writes an object with no preceding name, as used for items in an array.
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
            // Writes a name and then the object, so the writer must be inside an enclosing object.
            if(rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MWFField");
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
            // On entry the reader sits on a property name or on the end of the object.
            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                //Here, we know we're at the start of an element or at the end of the object
                if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Unknown properties are skipped, values included, so input with extra fields
                    // still reads.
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
            
            // No keys of its own; every known property is handled by the base class.
            switch(context.JsonTextReader.Value.ToString())
            {
            default:
                return false;
            }
       }
    }
}
