namespace TorroVan.Messages
{
    using System;
    using System.Collections.Generic;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;
    
    /// <summary>
    /// Message type used to communicate the options of a label search in a database
    /// </summary>
    [Serializable]
    public class MDatabaseLabelSearchOptions : IMessage
    {
        /// <summary>
        /// The type of the objects whose labels are searched for for which those options
        /// apply. May be @Emi.D_TYPE_ALL
        /// </summary>
        public MCode ObjectType;
        /// <summary>
        /// List of fields that can be used for this ObjectType or May be @Emi.D_TYPE_ALL
        /// </summary>
        public IList<MCode> DisplayFields = new List<MCode>();
        
        /// <summary>
        /// Constructs an empty message
        /// </summary>
        public MDatabaseLabelSearchOptions()
        {
            this.InitializeSpecificFields();
        }
        
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The object to make a copy from</param>
        public MDatabaseLabelSearchOptions(MDatabaseLabelSearchOptions toCopy)
        {
            // The copy keeps the runtime subtype of ObjectType through Activator and that type's
            // copy constructor.
            this.ObjectType = (toCopy.ObjectType==null? null : (MCode)Activator.CreateInstance(toCopy.ObjectType.GetType(), toCopy.ObjectType));
            // Only the list is new; the MCode items are shared with toCopy.
            this.DisplayFields = new List<MCode>(toCopy.DisplayFields);
        }
        
        /// <summary>
        /// Initializes the message to its default values
        /// </summary>
        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }
        
        /// <summary>
        /// Read data from an XML stream
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // keep track of the depth of the current element in the xml, so we know exactly
            // what is the end of the current element - it might not be the end of the file
            int myDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so the loop below would run
            // past it.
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
                    // An unknown tag only adds a warning, and its children are passed over by the
                    // depth checks.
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
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // This class has no base message type, so only its own tags are matched.
            switch (context.XmlTextReader.Name)
            {
                case "objectType": 
                    this.ObjectType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "displayFields": 
                    // Items are added to the existing list, so earlier content is kept.
                    ListTools<MCode>.ReadListInElement(this.DisplayFields, context, "displayField", typeof(MCode));
                    return true;
            }
            return false;
        }
        
        /// <summary>
        /// Write data to an XML stream
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                // write our own root tag
                context.XmlTextWriter.WriteStartElement("MDatabaseLabelSearchOptions");
            }
            // The runtime type name is written only when it differs from the expected type, so
            // that the reader can create the subclass.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(this.ObjectType, context, "objectType", typeof(MCode));
            // The displayFields element is written even when the list is empty.
            context.XmlTextWriter.WriteStartElement("displayFields");
            foreach (MCode iter in DisplayFields)
            {
                // Each item uses the tag "displayField", which is the same name the reader
                // expects.
                iter.WriteToXML(context, "displayField", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>
        /// Write data to a JSON stream
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                // write our own root tag
                context.JsonTextWriter.WritePropertyName("MDatabaseLabelSearchOptions");
            }
            // The property name has already been written, so the object becomes its value.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            // This writer always puts ObjectType before DisplayFields; readers match by name and
            // do not depend on this order.
            JSONTools.WriteMessageInElement(this.ObjectType, context, "objectType", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("displayFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode iter in DisplayFields)
            {
                iter.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
        }
        
        /// <summary>
        /// Read data from a JSON stream
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The loop stops only at EndObject, so the reader must already be inside this object
            // when it is called.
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
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "objectType": 
                    // This moves onto the value token before ReadCompatibleObject is called.
                    context.JsonTextReader.Read();
                    this.ObjectType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "displayFields": 
                    // Items are appended to DisplayFields.
                    ListTools<MCode>.ReadListInJsonElement(this.DisplayFields, context, "displayField", typeof(MCode));
                    return true;
            }
            return false;
        }
    }
}
