using System;
using System.IO;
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
    /// A full path describing a file or a directory.
    /// </summary>
    [System.SerializableAttribute()]
    public class MPath : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// The full path.
        /// </summary>
        public string Path;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public MPath()
        {
            // Path stays null until it is set or read.
            InitializeSpecificFields();
        }
        /// <summary>
        /// Copy constructor.
        /// </summary>
        public MPath(MPath toCopy)
        {
            // Only the string reference is copied, which is enough since strings are immutable.
            Path = toCopy.Path;
        }
        /// <summary>
        /// Method you will have to call to re-initialize an object previously used.
        /// <para>It will set every fields to their default value</para>
        /// </summary>
        public virtual void Initialize()
        {
            // Path is not cleared here; a reused object keeps its previous path until new input
            // overwrites it.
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
            // Children of the current element are one level deeper than the element itself.
            int childDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag to wait for.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag is logged as a warning and the rest of the message is still
                    // read.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < childDepth)
                {
                    // Leaving the child depth means this element's end tag has been reached.
                    break;
                }
            }
        }
        /// <summary>
        /// Reads one child element from XML. Returns false if the tag is unknown.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // Subclasses call this first and fall back to their own tags only when it returns
            // false, so "path" always belongs to this class.
            if (context.XmlTextReader.Name == "path")
            {
                Path = XMLTools.ReadMandatoryStringInElement(context);
                return true;
            }
            return false;
        }
        /// <summary>
        /// Writes this message as an XML element.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            context.XmlTextWriter.WriteStartElement(rootTagOverride ?? "MPath");
            // The type attribute lets a reader expecting MPath create a subclass such as
            // MFileSystemEntry instead.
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
            XMLTools.WriteMandatoryStringInElement(Path, context, "path");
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
            // The property name is written before the object, so the writer must already be inside
            // a containing object.
            context.JsonTextWriter.WritePropertyName(rootTagOverride ?? "MPath");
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
            // Subclasses call this first, so "path" always comes before their own properties.
            JSONTools.WriteMandatoryStringInElement(Path, context, "path");
        }
        /// <summary>
        /// Reads the properties of the current JSON object.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Reading stops at the first EndObject, so each handled property must fully consume
            // its value.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Skip discards an unknown property together with its value, including any nested
                // objects or arrays.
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
            // The name match is case-sensitive.
            if (context.JsonTextReader.Value.ToString() == "path")
            {
                Path = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            }
            return false;
        }
    }
}
