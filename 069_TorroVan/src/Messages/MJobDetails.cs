using System;


using System.Xml;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable()]
    // <summary>
    // Base class for job details.
    // </summary>
    public partial class MJobDetails : IMessage
    {


        // <summary>
        // Default constructor.
        // </summary>
        public MJobDetails()
        {
            // This base has no fields, so its serialized form is an empty element or an empty
            // object plus the type tag. That tag lets the receiver rebuild a concrete subclass.
            InitializeSpecificFields();
        }

        // <summary>
        // Copy constructor.
        // </summary>
        // <param name="toCopy">Object to copy, mustn't be null.</param>
        public MJobDetails(MJobDetails toCopy)
        {

        }

        // <inheritdoc/>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        // <summary>
        // Deserializes an object from an XML stream.
        // </summary>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Each subclass relies on this loop to reach its overridden element reader, so the
            // loop and the reader must stay in step.
            int parentDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                if ((context.XmlTextReader.Depth == parentDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    bool processed = ReadFromXMLElem(context);
                    if (!processed)
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < parentDepth)
                {
                    break;
                }
            }
        }

        // <summary>
        // Read specifc Xml element into the structure. Should contain the generic inherited elements.
        // </summary>
        // <returns>true if a processing has been done</returns>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // No tags are known here. Every child element is left to subclasses and is otherwise
            // reported as unknown.
            switch (context.XmlTextReader.Name)
            {
                case "" :
                default:
                    return false;
            }
        }

        // <summary>
        // Serializes the structure into an XML stream.
        // </summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info.</param>
        // <param name="rootTagOverride">Root tag to use if not the standard one for that class</param>
        // <param name="defaultType">Default type expected to be guessed at example time</param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MJobDetails");
            }
            // Because this class is itself the declared type of Details, the type tag appears
            // whenever a subclass instance is written.
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        // <summary>
        // Write specifc XML element into the structure. Should contain only the subclasse's elements.
        // <summary>
        // <param name="context">Context of the serialization process, keeps readers and error record</param>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
        }

        // <summary>
        // Serializes the structure into a JSON stream.
        // </summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info.</param>
        // <param name="defaultType">Default type expected to be guessed at example time</param>
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        // <summary>
        // Serializes the structure into a JSON stream.
        // </summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info.</param>
        // <param name="rootTagOverride">Root tag to use if not the standard one for that class</param>
        // <param name="defaultType">Default type expected to be guessed at example time</param>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MJobDetails");
            }
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        // <summary>
        // Write specifc JSON element into the structure. Should contain only the subclasse's elements.
        // <summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info</param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
        }

        // <summary>
        // Deserializes an object from an JSON stream.
        // </summary>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Properties that no subclass claims are skipped without a warning, unlike the XML
            // path.
            while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    bool processed = ReadFromJSONElem(context);
                    if (!processed)
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        // <summary>
        // Read specifc Json element into the structure. Should contain the generic inherited elements.
        // </summary>
        // <returns>true if a processing has been done</returns>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch(context.JsonTextReader.Value.ToString())
            {
                case "":
                default:
                    return false;
            }
        }
    }
}
