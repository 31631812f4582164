using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
    /// <summary>
    /// Criteria for import jobs; they add no fields to the job criteria, so the search is the same,
    /// but this type has its own root tag and type name.
    /// </summary>
    [Serializable]


    /**
        @brief       MImportJobSearchCriteria               
        @date        2018-10-01
    */
    public class MImportJobSearchCriteria : MJobSearchCriteria
    {
        #region Public methods
        #region Initialization
        /// public default constructor
        public MImportJobSearchCriteria() : base()
        {
            InitializeSpecificFields();
        }
        /// public copy constructor
        public MImportJobSearchCriteria(MImportJobSearchCriteria toCopy) : base(toCopy)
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
            // Depth and empty-element handling work as in the job criteria: direct children only,
            // and a self-closing tag leaves every field as it is.
            int expecting_depth = context.XmlTextReader.Depth + 1;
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
                    // A shallower depth marks the end of this object.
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
            // Every known tag belongs to a base class, so this returns false exactly when the base
            // rejects the tag, and the caller then logs a warning.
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
                context.XmlTextWriter.WriteStartElement("MImportJobSearchCriteria");

            // Writes the actual type name so a reader that expects a job-criteria base can build
            // this subclass.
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
            // This overload must be used inside an open JSON object, because it writes a property
            // name before the value.
            if (rootTagOverride!=null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MImportJobSearchCriteria");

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
            // Expects to start inside the object; stops at the EndObject on this level.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // Unknown properties and their values are skipped as a whole, so new fields from a
                // peer do not break the read.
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

            // The empty switch keeps the layout of the other message types; every property is
            // handled by the base classes.
            switch (context.JsonTextReader.Value.ToString()) {
            }
            return (false);
        }
#endregion // JSON
        #endregion // public methods 
    } // MImportJobSearchCriteria
}
