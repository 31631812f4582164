namespace TorroVan.Messages
{
    using System;
    using System.Collections.Generic;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;
    
    /// <summary>
    /// Message type used to communicate information about a database
    /// </summary>
    [Serializable]
    public class MDatabaseInfo : MDatabaseData
    {
        /// <summary>
        /// The 'dialect' of the database: MSSQL
        /// </summary>
        public static readonly string DIALECT_MSSQL = "mssql";
        /// <summary>
        /// The 'dialect' of the database: DB2
        /// </summary>
        public static readonly string DIALECT_DB2 = "db2";
        /// <summary>
        /// The 'dialect' of the database: PostgreSQL
        /// </summary>
        public static readonly string DIALECT_POSTGRESQL = "postgresql";
        /// <summary>
        /// The 'dialect' of the database: Oracle
        /// </summary>
        public static readonly string DIALECT_ORACLE = "oracle";
        /// <summary>
        /// Dialect is a plain string, not an enum, so this array is the only list of accepted
        /// values; nothing in this class checks Dialect against it on read or write.
        /// </summary>
        public static readonly string[] ALL_DIALECT = new[] {DIALECT_MSSQL, DIALECT_DB2, DIALECT_POSTGRESQL, DIALECT_ORACLE};
        
        /// <summary>
        /// An short code of the database
        /// </summary>
        public MCode Code;
        /// <summary>
        /// The state of the database
        /// </summary>
        public MState State;
        /// <summary>
        /// The 'dialect' of the database, one of ALL_DIALECT
        /// </summary>
        public string Dialect;
        /// <summary>
        /// A list of the languages supported by the database
        /// </summary>
        public IList<MDatabaseLanguage> Languages = new List<MDatabaseLanguage>();
        
        /// <summary>
        /// Constructs an empty message
        /// </summary>
        public MDatabaseInfo()
        {
            this.InitializeSpecificFields();
        }
        
        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The object to make a copy from</param>
        public MDatabaseInfo(MDatabaseInfo toCopy) : base(toCopy)
        {
            // Activator uses the runtime type of Code, so a subclass of MCode is copied as that
            // subclass and not cut down to MCode; this relies on the runtime type having a copy
            // constructor that takes its own type.
            this.Code = (toCopy.Code==null? null : (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code));
            this.State = (toCopy.State==null? null : (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State));
            this.Dialect = toCopy.Dialect;
            // Only the list is new; the MDatabaseLanguage items are shared with toCopy, so
            // changing an item through one message changes it in the other.
            this.Languages = new List<MDatabaseLanguage>(toCopy.Languages);
        }
        
        /// <summary>
        /// Initializes the message to its default values
        /// </summary>
        public override void Initialize()
        {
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
            // For a self-closing element, the first Read would already leave the element and land
            // on a sibling at the same depth as the start tag, so the loop below would never see a
            // depth below myDepth.
            if (context.XmlTextReader.IsEmptyElement) {
                // early exit for empty elements (avoid pathological self-empty loop)
                return;
            }
            while (true)
            {
                // Every node is read here, including text and closing tags; only direct child
                // elements at myDepth are handed on, and deeper nodes are expected to be consumed
                // by ReadFromXMLElem.
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that warnings or errors raised while reading this
                    // child carry its path; each push must be matched by the PopContext below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unknown child only adds a warning, so messages from a newer schema
                        // still load. Its content is not skipped here; the loop passes over it
                        // because its nodes sit deeper than myDepth.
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
                // Base tags are tried first, so a tag name used by both MDatabaseData and this
                // class is always read into the base field.
                return true;
            }
            // then our one
            switch (context.XmlTextReader.Name)
            {
                case "code": 
                    this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state": 
                    this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "dialect": 
                    this.Dialect = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "languages": 
                    // Items are appended to the existing Languages list and it is not cleared
                    // first, so reading twice into the same instance keeps the earlier entries.
                    ListTools<MDatabaseLanguage>.ReadListInElement(this.Languages, context, "language", typeof(MDatabaseLanguage));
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
                context.XmlTextWriter.WriteStartElement("MDatabaseInfo");
            }
            // The sdstype attribute is written only when the runtime type differs from the type
            // the reader expects, so the reader can create the right subclass; a null defaultType
            // never writes it.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            // WriteToXMLElem is virtual, so a subclass writes its extra fields inside the same
            // start and end element.
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // first write parent class member
            base.WriteToXMLElem(context);
            // then my own ones
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            // The code is written before the state and the dialect, and the base fields come
            // first. Readers pick fields by tag name, so this order sets only the output layout.
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            XMLTools.WriteMandatoryStringInElement(this.Dialect, context, "dialect");
            // The languages wrapper is always written, even when the list is empty, so an empty
            // list still gives an empty element.
            context.XmlTextWriter.WriteStartElement("languages");
            foreach (MDatabaseLanguage iter in Languages)
            {
                // Each item is written under the tag name "language", the same name the reader
                // looks for in the list.
                iter.WriteToXML(context, "language", typeof(MDatabaseLanguage));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>
        /// Write data to a JSON stream
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes an object with no property name, as needed for array items and
            // the top-level value.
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
                context.JsonTextWriter.WritePropertyName("MDatabaseInfo");
            }
            // The property name must come before the object starts, or the JSON writer rejects the
            // object inside an enclosing object.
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
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            // The dialect is written as a string with no check that it belongs to ALL_DIALECT.
            JSONTools.WriteMandatoryStringInElement(this.Dialect, context, "dialect");
            // An empty Languages list gives an empty array, not a missing property.
            context.JsonTextWriter.WritePropertyName("languages");
            context.JsonTextWriter.WriteStartArray();
            foreach (MDatabaseLanguage iter in Languages)
            {
                iter.WriteToJSON(context, typeof(MDatabaseLanguage));
            }
            context.JsonTextWriter.WriteEndArray();
        }
        
        /// <summary>
        /// Read data from a JSON stream
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // The reader is expected to be inside this object already; the loop stops at the first
            // EndObject at this nesting level, because nested objects are consumed by the element
            // readers or by Skip.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // On a property name the element reader moves the reader to the end of the
                    // value it read; the Read below then moves on to the next property.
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
                // Base properties are tried first, as in the XML reader.
                return true;
            }
            // then our one
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code": 
                    // This moves from the property name to the start of the object value before
                    // ReadCompatibleObject is called; the dialect and languages helpers advance
                    // the reader themselves.
                    context.JsonTextReader.Read();
                    this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state": 
                    context.JsonTextReader.Read();
                    this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "dialect": 
                    this.Dialect = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "languages": 
                    // Items are appended, not cleared first, as in the XML reader.
                    ListTools<MDatabaseLanguage>.ReadListInJsonElement(this.Languages, context, "language", typeof(MDatabaseLanguage));
                    return true;
            }
            // base class or this class did not recognize the tag
            return false;
        }
    }
}
