using System;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// MSQLStatements
    /// </summary>
    [Serializable]
    public class MSQLStatements : IMessage
    {
        /// <summary>
        /// Never null after construction. Reads append to this list rather than replace it, so
        /// reading into a reused instance keeps earlier items.
        /// </summary>
        public System.Collections.Generic.IList<MSQLStatement> Statements = new System.Collections.Generic.List<MSQLStatement>();

        /// <summary>
        /// Default constructor
        /// </summary>
        public MSQLStatements()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The instance to copy</param>
        public MSQLStatements(MSQLStatements toCopy)
        {
            // Copies only the list. The copy shares the same MSQLStatement objects, so changing an
            // item through one is visible through the other.
            this.Statements = new System.Collections.Generic.List<MSQLStatement>(toCopy.Statements);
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
            // Children are one level below the current element. Only those are dispatched, and
            // deeper statement content is left to the list reader.
            int myDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has nothing to read and no end tag to wait for.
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
                    // Warnings raised inside the list are reported under the element name. Push
                    // and Pop must stay paired.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    bool parsed = ReadFromXMLElem(context);

                    if (!parsed)
                    {
                        // Unknown tags log a warning and are then stepped over node by node.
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
                case "statements":
                    // Each child of the statements element is read as a "statement" item of type
                    // MSQLStatement.
                    ListTools<MSQLStatement>.ReadListInElement(Statements, context, "statement", typeof(MSQLStatement));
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
                context.XmlTextWriter.WriteStartElement("MSQLStatements");
            }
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
            // The wrapper element is always written, so an empty list comes out as an empty
            // statements element, not a missing one.
            context.XmlTextWriter.WriteStartElement("statements");
            foreach (MSQLStatement item in Statements)
            {
                // Passing MSQLStatement as the default type makes subclasses carry sdstype, so
                // they can be recreated on read.
                item.WriteToXML(context, "statement", typeof(MSQLStatement));
            }
            context.XmlTextWriter.WriteEndElement();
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
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MSQLStatements");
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
            // An empty list is written as an empty array, never omitted.
            context.JsonTextWriter.WritePropertyName("statements");
            context.JsonTextWriter.WriteStartArray();
            foreach (MSQLStatement item in Statements)
            {
                // Array items have no property name, so the overload without a root tag is used.
                item.WriteToJSON(context, typeof(MSQLStatement));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        /// <summary>
        /// Read from JSON
        /// </summary>
        /// <param name="context">The deserialization context</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Loops until this object's EndObject. The array is consumed by the list reader, and
            // unknown values by Skip.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    bool parsed = ReadFromJSONElem(context);

                    if (!parsed)
                    {
                        // Unknown properties and their whole values are skipped without a warning.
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
            switch (context.JsonTextReader.Value.ToString())
            {
                case "statements":
                    // Items read from the array are appended to Statements.
                    ListTools<MSQLStatement>.ReadListInJsonElement(Statements, context, "statement", typeof(MSQLStatement)); 
                    return true;
            }
            return false;
        }
    }
}
