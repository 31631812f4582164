using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// MState
    /// </summary>
    [Serializable]
    public class MState : IMessage
    {
        /// <summary>
        /// Mandatory in both formats. Its meaning is left to the code that exchanges MState.
        /// </summary>
        public string Value;

        /// <summary>
        /// Default constructor
        /// </summary>
        public MState()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Unlike the default constructor, this does not call InitializeSpecificFields, which is
        /// empty at present. Code added there would not run for this path.
        /// </summary>
        public MState(string value)
        {
            this.Value = value;
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The instance to copy</param>
        public MState(MState toCopy)
        {
            this.Value = toCopy.Value;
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
            // Fields are direct children, one level below the element the reader is on now.
            int myDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag, so the loop would run into the parent.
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
                    // Warnings from this field are reported under its name. Push and Pop must stay
                    // paired.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    bool parsed = ReadFromXMLElem(context);

                    if (!parsed)
                    {
                        // An unknown child tag is logged and stepped over, not treated as a
                        // failure.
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
                case "value":
                    Value = XMLTools.ReadMandatoryStringInElement(context);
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
                context.XmlTextWriter.WriteStartElement("MState");
            }
            // sdstype is written only when a subclass stands in for the expected type.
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
            XMLTools.WriteMandatoryStringInElement(Value, context, "value");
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
            // Writes a property name before the object, so the writer must be inside an enclosing
            // object.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MState");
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
            JSONTools.WriteMandatoryStringInElement(Value, context, "value");
        }

        /// <summary>
        /// Read from JSON
        /// </summary>
        /// <param name="context">The deserialization context</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Reads until this object's EndObject, with nested values consumed by the reader or
            // Skip.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    bool parsed = ReadFromJSONElem(context);

                    if (!parsed)
                    {
                        // Skips the whole value of an unknown property, without a warning.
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
            // Called only on a PropertyName token, so Value is the name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "value":
                    Value = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
