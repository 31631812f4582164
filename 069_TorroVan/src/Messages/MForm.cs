using System;
using System.Xml;
using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using Newtonsoft.Json.Bson;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Schema;
using Newtonsoft.Json.Serialization;

namespace TorroVan.Messages
{
    /// <summary>
    /// A form with a list of fields.
    /// </summary>
    [System.SerializableAttribute()]
    public class MForm : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public MForm()
        {
            // The form has no fields of its own, so construction sets nothing up.
            InitializeSpecificFields();
        }
        /// <summary>
        /// Copy constructor.
        /// </summary>
        public MForm(MForm toCopy)
        {
        }
        /// <summary>
        /// Method you will have to call to re-initialize an object previously used.
        /// <para>It will set every fields to their default value</para>
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        /// <summary>
        /// Initializes the specific fields.
        /// </summary>
        void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Reads the content of the current element from XML.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // The depth check and read loop are kept even though no child tag is recognised here.
            int childDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                // Every child element at this depth is reported as unknown, since ReadFromXMLElem
                // accepts none.
                if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < childDepth)
                {
                    // Leaving the child depth means the end of the form element has been reached.
                    break;
                }
            }
        }
        /// <summary>
        /// Reads one child element from XML. Returns false if the tag is unknown.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // No tag is known here; subclasses override this to claim their tags.
            return false;
        }
        /// <summary>
        /// Writes this message as an XML element.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            context.XmlTextWriter.WriteStartElement(rootTagOverride ?? "MForm");
            // The type name lets a subclass be written where MForm is declared and rebuilt on
            // read.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes the child elements to XML.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
        }
        /// <summary>
        /// Writes this message as a JSON object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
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
        /// Writes this message as a named JSON property.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The property name comes first, so the caller must be writing inside an object.
            context.JsonTextWriter.WritePropertyName(rootTagOverride ?? "MForm");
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
        /// Writes the properties to JSON.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
        }
        /// <summary>
        /// Reads the properties of the current JSON object.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Every property in the object is skipped, because ReadFromJSONElem accepts none.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }
        /// <summary>
        /// Reads one property from JSON. Returns false if the property is unknown.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Returning false makes the caller skip the property together with its value.
            return false;
        }
    }
}
