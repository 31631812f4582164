namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;
    
    /// <summary>
    /// Message type used to describe a language supported by a database
    /// </summary>
    [Serializable]
    public class MDatabaseLanguage : MLocalizedItem
    {
        /// <summary>
        /// Whether this language is mandatory
        /// </summary>
        public bool Required;
        
        /// <summary>
        /// Constructs an empty message
        /// </summary>
        public MDatabaseLanguage()
        {
            this.InitializeSpecificFields();
        }
        
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The object to make a copy from</param>
        public MDatabaseLanguage(MDatabaseLanguage toCopy) : base(toCopy)
        {
            // A bool is a value type, so this copy is independent of toCopy.
            this.Required = toCopy.Required;
        }
        
        /// <summary>
        /// Initializes the message to its default values
        /// </summary>
        public override void Initialize()
        {
            // The base fields are reset before this class's own fields.
            base.Initialize();
            this.InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }
        
        /// <summary>
        /// Read data from an XML stream
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            // keep track of the depth of the current element in the xml, so we know exactly
            // what is the end of the current element - it might not be the end of the file
            int myDepth = context.XmlTextReader.Depth + 1;
            // Returning early keeps the loop from running past a self-closing element.
            if (context.XmlTextReader.IsEmptyElement) {
                // early exit for empty elements (avoid pathological self-empty loop)
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // The base tag "language" is resolved through the virtual ReadFromXMLElem,
                    // which asks the base class first.
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < myDepth)
                {
                    // we quit our element (we already test for .IsEmptyElement on entry , so not tested again here)
                    break;
                }
            }
        }
        
        /// <returns>whether we recognized that element of not</returns>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // test base class, if it knows that tag
            if (base.ReadFromXMLElem(context))
            {
                // The base class is asked first, so "language" goes to MLocalizedItem.
                return true;
            }
            // then our one
            switch (context.XmlTextReader.Name)
            {
                case "required": 
                    // A missing "required" tag leaves Required at its current value, false on a
                    // new instance.
                    this.Required = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            // base class or this class did not recognize the tag
            return false;
        }
        
        /// <summary>
        /// Write data to an XML stream
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                // write our own root tag
                context.XmlTextWriter.WriteStartElement("MDatabaseLanguage");
            }
            // sdstype is written only when the runtime type differs from the expected type, so a
            // subclass can be created on read.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>
        /// The base "language" field is written before "required".
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // first write parent class member
            base.WriteToXMLElem(context);
            // then my own ones
            XMLTools.WriteMandatoryBoolInElement(this.Required, context, "required");
        }
        
        /// <summary>
        /// Write data to a JSON stream
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>
        /// Write data to a JSON stream with root tag. This is used when
        /// this message appear inside other messages, to start the object
        /// and write the root tag
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                // write our own root tag
                context.JsonTextWriter.WritePropertyName("MDatabaseLanguage");
            }
            // The property name comes first, then the object as its value.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        protected override void WriteToJSONElem(SerializationContext context)
        {
            // first write parent class member
            base.WriteToJSONElem(context);
            // then my own ones
            JSONTools.WriteMandatoryBoolInElement(this.Required, context, "required");
        }
        
        /// <summary>
        /// Read data from a JSON stream
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop stops at this object's EndObject; unknown values are skipped whole.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    bool bRead = ReadFromJSONElem(context);
                    if (!bRead)
                    {
                        // move to end value to have reader ready
                        // for next elements
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }
        
        /// <returns>whether we recognized that element of not</returns>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // test base class, if it knows that tag
            if (base.ReadFromJSONElem(context))
            {
                // The base class is asked first, so "language" goes to MLocalizedItem.
                return true;
            }
            // then our one
            switch (context.JsonTextReader.Value.ToString())
            {
                case "required": 
                    // The reader is left on the property name; the helper is expected to read the
                    // bool value itself.
                    this.Required = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            // base class or this class did not recognize the tag
            return false;
        }
    }
}
