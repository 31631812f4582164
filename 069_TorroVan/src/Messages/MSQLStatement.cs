using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// MSQLStatement
    /// </summary>
    [Serializable]
    public class MSQLStatement : IMessage
    {
        public static readonly string DIALECT_MSSQL = "mssql";
        public static readonly string DIALECT_POSTGRESQL = "postgresql";
        public static readonly string DIALECT_ORACLE = "oracle";
        public static readonly string DIALECT_DB2 = "db2";

        /// <summary>
        /// Lists every supported dialect in declaration order. Being an array, its entries can
        /// still be replaced at runtime despite readonly.
        /// </summary>
        public static readonly string[] ALL_DIALECT = 
        {
            DIALECT_MSSQL,
            DIALECT_POSTGRESQL,
            DIALECT_ORACLE,
            DIALECT_DB2
        };

        /// <summary>
        /// Meant to hold one of ALL_DIALECT. Neither reader checks it, so any string is kept as is.
        /// </summary>
        public string Dialect;

        public string Command;

        /// <summary>
        /// Default constructor
        /// </summary>
        public MSQLStatement()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The instance to copy</param>
        public MSQLStatement(MSQLStatement toCopy)
        {
            // Both fields are strings, so copying the references gives an independent copy.
            this.Dialect = toCopy.Dialect;
            this.Command = toCopy.Command;
        }

        /// <summary>
        /// Initialize the fields
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Read from XML
        /// </summary>
        /// <param name="context">The deserialization context</param>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Child elements are one level below the current element. Depth is what separates this
            // message's fields from deeper content.
            int myDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag, so returning here keeps the loop from reading
            // into the parent.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == myDepth
                    && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Tags warnings from this field with its element name. Push and Pop must stay
                    // paired.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    bool parsed = ReadFromXMLElem(context);

                    if (!parsed)
                    {
                        // Unknown tags become a warning, not a failure, so extra fields from other
                        // senders do not abort the read.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < myDepth)
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Read from XML element
        /// </summary>
        /// <param name="context">The deserialization context</param>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "dialect":
                    // Both fields use the mandatory readers, unlike the optional strings of
                    // MSessionInfo.
                    Dialect = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "command":
                    Command = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Write to XML
        /// </summary>
        /// <param name="context">The serialization context</param>
        /// <param name="rootTagOverride">The root tag to use instead of the default one</param>
        /// <param name="defaultType">The dafault type of the object (used to write the sdstype attribute if necessary)</param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MSQLStatement");
            }
            // The type attribute is emitted only for subclasses, so a plain statement stays
            // unannotated.
            if ((defaultType != null) && (!defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Write to XML element
        /// </summary>
        /// <param name="context">The serialization context</param>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(Dialect, context, "dialect");
            XMLTools.WriteMandatoryStringInElement(Command, context, "command");
        }

        /// <summary>
        /// Write to JSON
        /// </summary>
        /// <param name="context">The serialization context</param>
        /// <param name="defaultType">The dafault type of the object (used to write the sdstype attribute if necessary)</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write to JSON
        /// </summary>
        /// <param name="context">The serialization context</param>
        /// <param name="rootTagOverride">The root tag name to use instead of the default one</param>
        /// <param name="defaultType">The dafault type of the object (used to write the sdstype attribute if necessary)</param>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The named variant writes a property name first, so the writer must currently be
            // inside an object.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MSQLStatement");
            }
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write to JSON element
        /// </summary>
        /// <param name="context">The serialization context</param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Dialect, context, "dialect");
            JSONTools.WriteMandatoryStringInElement(Command, context, "command");
        }

        /// <summary>
        /// Read from JSON
        /// </summary>
        /// <param name="context">The deserialization context</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Runs from the first token to this object's EndObject. Nested values are consumed by
            // the field readers or Skip.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    bool parsed = ReadFromJSONElem(context);

                    if (!parsed)
                    {
                        // Passes over the value of an unknown property, including nested objects
                        // or arrays, without a warning.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Read from JSON element
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Called only on PropertyName tokens, so Value is the property name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "dialect":
                    Dialect = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "command":
                    Command = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
