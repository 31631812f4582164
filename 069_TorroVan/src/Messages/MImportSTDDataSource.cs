using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
    /// <summary>
    /// Import source that reads from a directory and, by the field names, from MFP or an AMQ queue;
    /// the flags and the settings for each are kept as independent fields.
    /// </summary>
    [Serializable]


    /**
        @brief       MImportSTDDataSource               
        @date        2018-10-01
    */
    public class MImportSTDDataSource : MImportDataSource
    {
        #region Members

        /**
        [Public Member] 
        Type: boolean
        */
        public bool ReadFromMFP;
        
        /**
        [Public Member] 
        Type: string
        */
        public string Directory;
        
        /**
        [Public Member] 
        Type: integer
        */
        public Nullable<int> QuietPeriod;
        
        /**
        [Public Member] 
        Type: boolean
        */
        public bool ReadFromAMQ;
        
        /**
        [Public Member] 
        Type: string
        */
        public string Url;
        
        /**
        [Public Member] 
        Type: string
        */
        public string Queue;
        
        /**
        [Public Member] 
        Type: integer
        */
        public Nullable<int> MessagesToRead;

        #endregion //  Members

        #region Public methods
        #region Initialization
        /// public default constructor
        public MImportSTDDataSource() : base()
        {
            InitializeSpecificFields();
        }
        /// public copy constructor
        public MImportSTDDataSource(MImportSTDDataSource toCopy) : base(toCopy)
        {
            // Every field is a value type, a nullable or a string, so copying them one by one
            // gives a full copy.
            ReadFromMFP = toCopy.ReadFromMFP;
            Directory = toCopy.Directory;
            QuietPeriod = toCopy.QuietPeriod;
            ReadFromAMQ = toCopy.ReadFromAMQ;
            Url = toCopy.Url;
            Queue = toCopy.Queue;
            MessagesToRead = toCopy.MessagesToRead;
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
            // Only direct children of this element are fields; deeper nodes belong to values
            // already read.
            int expecting_depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no fields and no end tag, so every field keeps its prior
            // value.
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
            // Base tags come first; the names below must not clash with base tags or they would
            // never be reached.
            if (base.ReadFromXMLElem(context)) return true;

            switch (context.XmlTextReader.Name)
            {
                case "readFromMFP":
                    // Read as mandatory, so an element that is present must hold a bool; leaving
                    // the element out keeps the previous value.
                    ReadFromMFP = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "directory":
                    Directory = XMLTools.ReadOptionalStringInElement(context); return true;
                case "quietPeriod":
                    QuietPeriod = XMLTools.ReadOptionalIntInElement(context); return true;
                case "readFromAMQ":
                    ReadFromAMQ = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "url":
                    Url = XMLTools.ReadOptionalStringInElement(context); return true;
                case "queue":
                    Queue = XMLTools.ReadOptionalStringInElement(context); return true;
                case "messagesToRead":
                    MessagesToRead = XMLTools.ReadOptionalIntInElement(context); return true;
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
                context.XmlTextWriter.WriteStartElement("MImportSTDDataSource");

            // Emits the runtime type name so a reader that expects the import source base can
            // build this subclass.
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
            // Field order matches the reader only by convention; the reader dispatches on names,
            // so the order is not needed for reading.
            XMLTools.WriteMandatoryBoolInElement(ReadFromMFP, context, "readFromMFP");
            XMLTools.WriteOptionalStringInElement(Directory, context, "directory");
            XMLTools.WriteOptionalIntInElement(QuietPeriod, context, "quietPeriod");
            XMLTools.WriteMandatoryBoolInElement(ReadFromAMQ, context, "readFromAMQ");
            XMLTools.WriteOptionalStringInElement(Url, context, "url");
            XMLTools.WriteOptionalStringInElement(Queue, context, "queue");
            XMLTools.WriteOptionalIntInElement(MessagesToRead, context, "messagesToRead");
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
            // This overload writes a property name and must be called within an open JSON object.
            if (rootTagOverride!=null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MImportSTDDataSource");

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
            JSONTools.WriteMandatoryBoolInElement(ReadFromMFP, context, "readFromMFP");
            JSONTools.WriteOptionalStringInElement(Directory, context, "directory");
            JSONTools.WriteOptionalIntInElement(QuietPeriod, context, "quietPeriod");
            JSONTools.WriteMandatoryBoolInElement(ReadFromAMQ, context, "readFromAMQ");
            JSONTools.WriteOptionalStringInElement(Url, context, "url");
            JSONTools.WriteOptionalStringInElement(Queue, context, "queue");
            JSONTools.WriteOptionalIntInElement(MessagesToRead, context, "messagesToRead");
        }

        /// <summary>
        /// Public method to read a message from a JSON representation
        /// </summary>
        /// <param name="context">deserialization context</param>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // Starts inside the object and stops at its EndObject.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // Unknown properties are skipped with their whole value.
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

            // The names match the XML tags, so both formats share the same field names.
            switch (context.JsonTextReader.Value.ToString()) {
                case "readFromMFP":
                    ReadFromMFP = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "directory":
                    Directory = JSONTools.ReadOptionalStringInElement(context); return true;
                case "quietPeriod":
                    QuietPeriod = JSONTools.ReadOptionalIntInElement(context); return true;
                case "readFromAMQ":
                    ReadFromAMQ = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "url":
                    Url = JSONTools.ReadOptionalStringInElement(context); return true;
                case "queue":
                    Queue = JSONTools.ReadOptionalStringInElement(context); return true;
                case "messagesToRead":
                    MessagesToRead = JSONTools.ReadOptionalIntInElement(context); return true;
            }
            return (false);
        }
#endregion // JSON
        #endregion // public methods 
    } // MImportSTDDataSource
}
