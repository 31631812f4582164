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
    /// Is part of the form. Associates a code to a value.
    /// </summary>
    [System.SerializableAttribute()]
    public class MFormField : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// The code of the field.
        /// </summary>
        public MCode Code;
        /// <summary>
        /// The value of the field.
        /// </summary>
        public string Value;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public MFormField()
        {
            // Code and Value both start as null.
            InitializeSpecificFields();
        }
        /// <summary>
        /// Copy constructor.
        /// </summary>
        public MFormField(MFormField toCopy)
        {
            // The copy constructor of Code's runtime type is invoked so that a subclass of MCode
            // is copied as itself; this needs that type to have a public constructor taking one
            // argument of a matching type.
            Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
            // The value is optional and may stay null.
            Value = toCopy.Value;
        }
        /// <summary>
        /// Method you will have to call to re-initialize an object previously used.
        /// <para>It will set every fields to their default value</para>
        /// </summary>
        public virtual void Initialize()
        {
            // Code and Value are not reset here, so a reused field keeps its previous code and
            // value.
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
            // Children of the field element are one level deeper than the element itself.
            int childDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element leaves both Code and Value unchanged.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown child tag only produces a warning.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < childDepth)
                {
                    // Leaving the child depth marks the end of this field element.
                    break;
                }
            }
        }
        /// <summary>
        /// Reads one child element from XML. Returns false if the tag is unknown.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    // The declared type is passed so that an sdstype attribute can pick a subclass
                    // of MCode.
                    Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "value":
                    // The value is optional, so the element may be absent or empty.
                    Value = XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Writes this message as an XML element.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            context.XmlTextWriter.WriteStartElement(rootTagOverride ?? "MFormField");
            // The sdstype attribute is written only when this field's runtime type differs from
            // the declared one.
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
            // MCode is passed as the declared type so that a subclass is written with its own type
            // name.
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            // The value is written as optional, which lets a null value be stored.
            XMLTools.WriteOptionalStringInElement(Value, context, "value");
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
            // The property name comes first, so the caller must already be inside an object.
            context.JsonTextWriter.WritePropertyName(rootTagOverride ?? "MFormField");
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
            // MCode is the declared type here, so a subclass of MCode is tagged with sdstype.
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(Value, context, "value");
        }
        /// <summary>
        /// Reads the properties of the current JSON object.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Reading stops at the first EndObject, so the code object must be consumed completely
            // by its handler.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                // Each pass advances one token after the current property has been handled.
                context.JsonTextReader.Read();
            }
        }
        /// <summary>
        /// Reads one property from JSON. Returns false if the property is unknown.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // This advances from the property name to the start of the code object, which
                    // the object reader expects to be positioned on.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "value":
                    // Unlike "code", the string reader is called on the property name and does its
                    // own advance to the value.
                    Value = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
