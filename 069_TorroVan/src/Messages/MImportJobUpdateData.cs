using System;


using System.Xml;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable()]
    // <summary>
    // Data used to update a job (job details, type unchanged)
    // </summary>
    public partial class MImportJobUpdateData : MJobData
    {


        /// <summary>
        /// May be null. The object can be any subclass of MImportJobDetails, and that type is
        /// preserved when it is copied or serialized.
        /// </summary>
        public MImportJobDetails Details;



        // <summary>
        // Default constructor.
        // </summary>
        public MImportJobUpdateData() : base()
        {
            InitializeSpecificFields();
        }

        // <summary>
        // Copy constructor.
        // </summary>
        // <param name="toCopy">Object to copy, mustn't be null.</param>
        public MImportJobUpdateData(MImportJobUpdateData toCopy) : base(toCopy)
        {
            // The copy is built through the runtime type's copy constructor, so a subclass of the
            // details keeps its own type and fields. This requires every subclass to have a
            // constructor that takes one argument of its own type.
            Details = toCopy.Details != null ? (MImportJobDetails)System.Activator.CreateInstance(toCopy.Details.GetType(), toCopy.Details) : null;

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
            // This is the same child loop as in the base class. It is repeated here so that the
            // overridden element reader is used.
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
            // The base tags are tried first, so a base field always takes precedence over a tag of
            // the same name.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
                case "" :
                default:
                    return false;
                case "details":
                    // Reads whatever type the element declares, as long as it is compatible with
                    // MImportJobDetails.
                    Details = (MImportJobDetails)XMLTools.ReadCompatibleObject(context, typeof(MImportJobDetails));
                    return true;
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
                context.XmlTextWriter.WriteStartElement("MImportJobUpdateData");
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
            base.WriteToXMLElem(context);
            // Details comes after all of the base elements. The reader does not depend on this
            // order.
            XMLTools.WriteMessageInElement(Details, context, "details", typeof(MImportJobDetails));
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
                context.JsonTextWriter.WritePropertyName("MImportJobUpdateData");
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
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(Details, context, "details", typeof(MImportJobDetails));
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
                case "details":
                    // The JSON path moves from the property name onto the value before reading the
                    // object, which the list and scalar readers above do not do.
                    context.JsonTextReader.Read();
                    Details = (MImportJobDetails)JSONTools.ReadCompatibleObject(context, typeof(MImportJobDetails));
                    return true;
            }
        }
    }
}
