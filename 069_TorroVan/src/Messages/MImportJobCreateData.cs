using System;


using System.Xml;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable()]
    // <summary>
    // Data used to create a job
    // </summary>
    public partial class MImportJobCreateData : MImportJobUpdateData
    {



        // <summary>
        // Default constructor.
        // </summary>
        public MImportJobCreateData() : base()
        {
            // The class adds no fields of its own, so it keeps the update payload's content and
            // only changes the root name and the type tag that are written.
            InitializeSpecificFields();
        }

        // <summary>
        // Copy constructor.
        // </summary>
        // <param name="toCopy">Object to copy, mustn't be null.</param>
        public MImportJobCreateData(MImportJobCreateData toCopy) : base(toCopy)
        {

        }

        // <inheritdoc/>
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        // <summary>
        // Deserializes an object from an XML stream.
        // </summary>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        public override void ReadFromXML(DeserializationContext context)
        {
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
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Every known tag is handled by the base classes, so this only reports unknown tags.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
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
        public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                // The default root name lets the receiver tell a create payload from an update
                // payload with the same body.
                context.XmlTextWriter.WriteStartElement("MImportJobCreateData");
            }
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
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Nothing is added, so the XML body is the same as an update payload's.
            base.WriteToXMLElem(context);
        }

        // <summary>
        // Serializes the structure into a JSON stream.
        // </summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info.</param>
        // <param name="defaultType">Default type expected to be guessed at example time</param>
        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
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
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MImportJobCreateData");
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
        protected override void WriteToJSONElem(SerializationContext context)
        {
            // Nothing is added, so the JSON body is the same as an update payload's.
            base.WriteToJSONElem(context);
        }

        // <summary>
        // Deserializes an object from an JSON stream.
        // </summary>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        public override void ReadFromJSON(DeserializationContext context)
        {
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
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch(context.JsonTextReader.Value.ToString())
            {
                case "":
                default:
                    return false;
            }
        }
    }
}
