/*
 * Holds one session's record (client address, user code, language, connection and last-request
 * timestamps, and an integer status) and converts it to and from XML and JSON. Reading walks the
 * child elements or properties of the current node and sends each name to a per-field switch.
 * Unknown XML tags only log a warning, and unknown JSON properties are skipped. Writing opens the
 * element or object, adds an "sdstype" marker when the runtime type differs from the expected one,
 * then writes the fields in a fixed order through the overridable Elem methods.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// MSessionInfo
    /// </summary>
    [Serializable]
    public class MSessionInfo : IMessage
    {
        /// <summary>
        /// Nothing in this class checks Status against these values, so any integer read from XML
        /// or JSON is stored as is.
        /// </summary>
        public static readonly int STATUS_IDLE = 0;
        public static readonly int STATUS_PROCESSING = 1;

        /// <summary>
        /// Ip and Language are read and written with the optional string helpers, while the dates
        /// and Status use the mandatory ones.
        /// </summary>
        public string Ip;

        /// <summary>
        /// User can be any MCode subtype: it is read with MCode as the base type and written with
        /// typeof(MCode) as the default type, so a subtype's name can travel with it.
        /// </summary>
        public MCode User;

        public string Language;

        /// <summary>
        /// The constructors never set the DateTime fields, so an instance that never read these
        /// tags keeps default(DateTime), which is DateTime.MinValue.
        /// </summary>
        public DateTime ConnectionTime;

        public DateTime LastRequestTime;

        public int Status;

        /// <summary>
        /// Default constructor
        /// </summary>
        public MSessionInfo()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">The instance to copy</param>
        public MSessionInfo(MSessionInfo toCopy)
        {
            this.Ip = toCopy.Ip;
            // User is copied by calling the copy constructor of its runtime type through
            // Activator.CreateInstance, which keeps the subtype but needs that type to have a
            // public constructor taking the instance. The other fields are strings or value types,
            // so assignment is enough.
            this.User = toCopy.User == null ? (MCode)null : (MCode)Activator.CreateInstance(toCopy.User.GetType(), toCopy.User);
            this.Language = toCopy.Language;
            this.ConnectionTime = toCopy.ConnectionTime;
            this.LastRequestTime = toCopy.LastRequestTime;
            this.Status = toCopy.Status;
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
            // The reader sits on this object's start tag, so direct children are one level deeper.
            // For example, a start tag at depth 2 means children at depth 3. A self-closing
            // element has no end tag, so returning here stops the loop from reading into sibling
            // content.
            int myDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                // Each pass advances one node. Only elements at myDepth are handled, and the loop
                // ends at the first node shallower than myDepth, which is this element's end tag
                // (depth 2 in the example, since 2 < 3).
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == myDepth
                    && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that entries logged while reading this child are
                    // tied to it, and it is popped once the child is handled.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    bool parsed = ReadFromXMLElem(context);

                    if (!parsed)
                    {
                        // An unrecognised tag is only a warning, so documents with extra elements
                        // still load.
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
            // Tag names must match exactly, including case. Returning false is how the caller
            // knows the tag was unknown.
            switch (context.XmlTextReader.Name)
            {
                case "ip":
                    Ip = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "user":
                    User = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "language":
                    Language = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "connectionTime":
                    ConnectionTime = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "lastRequestTime":
                    LastRequestTime = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "status":
                    Status = XMLTools.ReadMandatoryIntInElement(context);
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
                context.XmlTextWriter.WriteStartElement("MSessionInfo");
            }
            // The sdstype attribute appears only when the caller passes a default type and this
            // object's runtime type differs from it. GetType().Name gives the short type name with
            // no namespace. A null defaultType never writes it.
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
            // The element names written here match the cases in ReadFromXMLElem, so output from
            // this method reads back into the same fields.
            XMLTools.WriteOptionalStringInElement(Ip, context, "ip");
            XMLTools.WriteMessageInElement(User, context, "user", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(Language, context, "language");
            XMLTools.WriteMandatoryDateTimeInElement(ConnectionTime, context, "connectionTime");
            XMLTools.WriteMandatoryDateTimeInElement(LastRequestTime, context, "lastRequestTime");
            XMLTools.WriteMandatoryIntInElement(Status, context, "status");
        }

        /// <summary>
        /// Write to JSON
        /// </summary>
        /// <param name="context">The serialization context</param>
        /// <param name="defaultType">The dafault type of the object (used to write the sdstype attribute if necessary)</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes a bare object, as MSQLStatements does for array items. The
            // overload below writes a property name first, so it must be called inside an open
            // object.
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
                context.JsonTextWriter.WritePropertyName("MSessionInfo");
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
            JSONTools.WriteOptionalStringInElement(Ip, context, "ip");
            JSONTools.WriteMessageInElement(User, context, "user", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(Language, context, "language");
            JSONTools.WriteMandatoryDateTimeInElement(ConnectionTime, context, "connectionTime");
            JSONTools.WriteMandatoryDateTimeInElement(LastRequestTime, context, "lastRequestTime");
            JSONTools.WriteMandatoryIntInElement(Status, context, "status");
        }

        /// <summary>
        /// Read from JSON
        /// </summary>
        /// <param name="context">The deserialization context</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Properties are handled until the reader reaches an EndObject token. For an unknown
            // property, Skip moves past its whole value, including any nested object or array, so
            // that value's own tokens are not taken as this object's properties.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // ReadFromJSONElem is entered with the reader on the property name token.
                    bool parsed = ReadFromJSONElem(context);

                    if (!parsed)
                    {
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
            // The property name is the token's value, so it is matched exactly, like the XML tag
            // names.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "ip":
                    Ip = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "user":
                    // Unlike the other cases, "user" steps from the property name onto the value
                    // token before calling ReadCompatibleObject.
                    context.JsonTextReader.Read();
                    User = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "language":
                    Language = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "connectionTime":
                    ConnectionTime = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "lastRequestTime":
                    LastRequestTime = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "status":
                    Status = JSONTools.ReadMandatoryIntInElement(context);
                    return true;
            }
            return false;
        }
    }
}
