using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
    /// <summary>
    /// Import source for a POP3 mailbox; all of its settings come from MImportMailDataSource, and
    /// only its root tag and type name differ.
    /// </summary>
    [Serializable]


    /**
        @brief       MImportPOP3DataSource               
        @date        2018-10-01
    */
    public class MImportPOP3DataSource : MImportMailDataSource
    {
        #region Public methods
        #region Initialization
        /// public default constructor
        public MImportPOP3DataSource() : base()
        {
            InitializeSpecificFields();
        }
        /// public copy constructor
        public MImportPOP3DataSource(MImportPOP3DataSource toCopy) : base(toCopy)
        {
        }
        /// public initializer
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
        /// initializer of specific fields
        private void InitializeSpecificFields()
        {
        }
        #endregion // Initialization



        #region Deserialization
        public override void ReadFromXML(DeserializationContext context)
        {
            // Only elements exactly one level below the start tag are read as fields.
            int expecting_depth = context.XmlTextReader.Depth + 1;
            // A self-closing tag carries no fields and no end tag, so the method returns at once.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == expecting_depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,
                          "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < expecting_depth)
                {
                    break; // end of object reached
                }
                // else pass
            }
            return;
        }


        /// <summary>
        /// Base method to read an element from an XML representation, typically in the context of reading an object
        /// </summary>
        /// <param name="context">deserialization context</param>
        /// <returns>true if current element has been read from the XML, false otherwise</returns>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Every known tag is handled in the mail data source or above it; anything else
            // returns false and is logged as a warning.
            if (base.ReadFromXMLElem(context)) return true;

            switch (context.XmlTextReader.Name)
            {
                
            }

            return (false);
        }
        #endregion
        #region Serialization


        /// <summary>
        /// Public method to write a message in XML format
        /// </summary>
        /// <param name="context">serialization context</param>
        /// <param name="rootTagOverride">if not null, override the prefixed root tag with the one specified</param>
        /// <param name="defaultType">type to avoid writing the sdstype attribute when message type is equal to this</param>
        public override void WriteToXML(SerializationContext context, String rootTagOverride = null, Type defaultType = null)
        {
            if (rootTagOverride!=null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MImportPOP3DataSource");

            // The type name is written so a reader that expects the base mail or import source
            // type can build this subclass.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Method to write a subelement of a message in XML format
        /// </summary>
        /// <param name="context">serialization context</param>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
        }
        #endregion

        #region JSON

        /// <summary>
        /// Public method to write a message in JSON format
        /// </summary>
        /// <param name="context">serialization context</param>
        /// <param name="defaultType">type to avoid writing the sdstype attribute when message type is equal to this</param>
        public override void WriteToJSON(SerializationContext context, Type defaultType = null)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);


}
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

                /// <summary>
        /// Public method to write a message in JSON format
        /// </summary>
        /// <param name="context">serialization context</param>
        /// <param name="rootTagOverride">if not null, override the prefixed root tag with the one specified</param>
        /// <param name="defaultType">type to avoid writing the sdstype attribute when message type is equal to this</param>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType = null)
        {
            // This overload writes a property name and is valid only within an open JSON object.
            if (rootTagOverride!=null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MImportPOP3DataSource");

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }


            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Method to write a subelement of a message in JSON format
        /// </summary>
        /// <param name="context">serialization context</param>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
        }

        /// <summary>
        /// Public method to read a message from a JSON representation
        /// </summary>
        /// <param name="context">deserialization context</param>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop ends on the EndObject at this level; nested values are used up by field
            // readers or by Skip.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // Skip passes over the whole value of an unknown property, so the Read after it
                // lands on the next token at this level.
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName && !ReadFromJSONElem(context)) {  context.JsonTextReader.Skip(); }
                context.JsonTextReader.Read();
            }
            return;
        }

        /// <summary>
        /// Base method to read an element from an JSON representation, typically in the context of reading an object
        /// </summary>
        /// <param name="context">deserialization context</param>
        /// <returns>true if current element has been read from the JSON, false otherwise</returns>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) return true;

            // Empty switch; every property name is handled by the base classes.
            switch (context.JsonTextReader.Value.ToString()) {
            }
            return (false);
        }
#endregion // JSON
        #endregion // public methods 
    } // MImportPOP3DataSource
}
