using System;
using System.IO;
using System.Xml;
using System.Collections.Generic;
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
    /// An entry of the file system: a file or a directory.
    /// </summary>
    [System.SerializableAttribute()]
    public class MFileSystemEntry : MPath
    {
        /// <summary>
        /// The name of the entry.
        /// </summary>
        public string Name;
        /// <summary>
        /// The type of the entry, one of the TYPE_ values.
        /// </summary>
        public string Type;
        /// <summary>
        /// Whether the entry can be read.
        /// </summary>
        public bool CanRead;
        /// <summary>
        /// Whether the entry can be written.
        /// </summary>
        public bool CanWrite;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public MFileSystemEntry()
        {
            // Only this class's fields are set up here; the base constructor has already run for
            // Path.
            InitializeSpecificFields();
        }
        /// <summary>
        /// Copy constructor.
        /// </summary>
        public MFileSystemEntry(MFileSystemEntry toCopy) : base(toCopy)
        {
            Name = toCopy.Name;
            Type = toCopy.Type;
            CanRead = toCopy.CanRead;
            CanWrite = toCopy.CanWrite;
        }
        /// <summary>
        /// Method you will have to call to re-initialize an object previously used.
        /// <para>It will set every fields to their default value</para>
        /// </summary>
        public override void Initialize()
        {
            // The base reset runs first so that inherited fields are handled before this class's
            // own fields.
            base.Initialize();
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
        public override void ReadFromXML(DeserializationContext context)
        {
            // This loop repeats the base one; the virtual ReadFromXMLElem call is what reaches
            // this class's tags.
            int childDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element carries no fields and leaves every member unchanged.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // Tags neither this class nor MPath knows about produce only a warning.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < childDepth)
                {
                    // Rising above the child depth marks the end of this entry's element.
                    break;
                }
            }
        }
        /// <summary>
        /// Reads one child element from XML. Returns false if the tag is unknown.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Inherited tags are tried first, so a subclass cannot take over the "path" tag.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "name":
                    Name = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "type":
                    Type = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "canRead":
                    // A missing canRead or canWrite tag leaves the bool at its current value,
                    // false on a new object.
                    CanRead = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canWrite":
                    CanWrite = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Writes this message as an XML element.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            context.XmlTextWriter.WriteStartElement(rootTagOverride ?? "MFileSystemEntry");
            // The sdstype attribute is written when this entry is stored where a different type,
            // such as MPath, is declared.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes the child elements to XML.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Path is written before the fields declared here, matching the order the base class
            // uses.
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryStringInElement(Name, context, "name");
            XMLTools.WriteMandatoryStringInElement(Type, context, "type");
            XMLTools.WriteMandatoryBoolInElement(CanRead, context, "canRead");
            XMLTools.WriteMandatoryBoolInElement(CanWrite, context, "canWrite");
        }
        /// <summary>
        /// Writes this message as a JSON object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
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
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            context.JsonTextWriter.WritePropertyName(rootTagOverride ?? "MFileSystemEntry");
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
        protected override void WriteToJSONElem(SerializationContext context)
        {
            // Base properties are written first, so "path" leads the JSON object.
            base.WriteToJSONElem(context);
            JSONTools.WriteMandatoryStringInElement(Name, context, "name");
            JSONTools.WriteMandatoryStringInElement(Type, context, "type");
            JSONTools.WriteMandatoryBoolInElement(CanRead, context, "canRead");
            JSONTools.WriteMandatoryBoolInElement(CanWrite, context, "canWrite");
        }
        /// <summary>
        /// Reads the properties of the current JSON object.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // This loop reads until EndObject and relies on ReadFromJSONElem to route both
            // inherited and local properties.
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
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // The base handler is tried first; only names it rejects reach the switch below.
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "name":
                    Name = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "type":
                    Type = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                // Only properties that appear are assigned; absent flags keep their current
                // values.
                case "canRead":
                    CanRead = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canWrite":
                    CanWrite = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Possible value for type. File.
        /// </summary>
        public static readonly string TYPE_FILE = "F";
        /// <summary>
        /// Possible value for type. Directory.
        /// </summary>
        public static readonly string TYPE_DIRECTORY = "D";
        /// <summary>
        /// List of every possible value for type
        /// </summary>
        public static readonly string[] ALL_TYPE = new string[] {
                TYPE_FILE,
                TYPE_DIRECTORY,
        };

    }
}
