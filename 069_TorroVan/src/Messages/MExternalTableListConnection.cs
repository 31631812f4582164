/*
 * Holds the settings for a connection to an external database, all as strings: dialect, driver,
 * URL, username and password. It converts them to and from XML and JSON. The DIALECT_ constants
 * and ALL_DIALECT list the dialect values the class defines, but reading stores whatever string
 * arrives without comparing it to them. Public Read and Write methods handle the enclosing element
 * or object, and protected virtual *Elem methods handle each member by name. Unknown XML tags
 * produce a warning and unknown JSON properties are skipped.
 */
namespace TorroVan.Messages
{
    using TorroVan.LowLevel;
    using Newtonsoft.Json;
    using ZalmeZa.Tools;
    using System;
    using System.Xml;
    using System.Linq;
    using System.Web;

    [System.Serializable]
    public class MExternalTableListConnection : IMessage
    {
        /// <summary>
        /// Dialect values, shared by every instance as static readonly fields. Each one is also
        /// listed in ALL_DIALECT.
        /// </summary>
        public static readonly System.String DIALECT_MSSQL = "mssql";
        public static readonly System.String DIALECT_DB2 = "db2";
        public static readonly System.String DIALECT_POSTGRESQL = "postgresql";
        public static readonly System.String DIALECT_ORACLE = "oracle";
        public static readonly System.String DIALECT_DERBY = "derby";
        public static readonly System.String DIALECT_MYSQL = "mysql";

        //Public fields associated with the deserialization
        /// <summary>
        /// DIALECT_*
        /// </summary>
        public System.String Dialect;

        /// <summary>
        /// Stored, copied and serialized like the other string members. This class attaches no
        /// further meaning to it.
        /// </summary>
        public System.String Driver;

        /// <summary>
        /// Full URL to the server
        /// </summary>
        public System.String Url;

        /// <summary>
        /// Username
        /// </summary>
        public System.String Username;

        /// <summary>
        /// Password of the username
        /// </summary>
        public System.String Password;


        /// <summary>
        /// All six dialect values, in declaration order. A new DIALECT_ constant has to be added
        /// here as well.
        /// </summary>
        public static readonly String[] ALL_DIALECT =
													{
														DIALECT_MSSQL,
														DIALECT_DB2,
														DIALECT_POSTGRESQL,
														DIALECT_ORACLE,
														DIALECT_DERBY,
														DIALECT_MYSQL
													};


        /// <summary>
        /// All five strings start as null. The empty hook does not change them.
        /// </summary>
        public MExternalTableListConnection()
            : base()
        {
            InitializeSpecificFields();

        }

        /// <summary>
        /// Copies the five string references. Strings are immutable, so changing a field on the
        /// copy later does not affect the source.
        /// </summary>
        public MExternalTableListConnection(MExternalTableListConnection toCopy)
            : base()
        {
            Dialect = toCopy.Dialect;
            Driver = toCopy.Driver;
            Url = toCopy.Url;
            Username = toCopy.Username;
            Password = toCopy.Password;
        }


        /// <inheritdoc />
        public virtual void Initialize()
        {
            // Runs only the empty hook, so existing values are left in place.
            InitializeSpecificFields();
        }


        /// <summary>
        /// Hook for member defaults, shared by the default constructor and Initialize. It sets
        /// nothing.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }


        /// <inheritdoc />
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Member elements sit one level below the start tag. The loop stops at the first node
            // shallower than that, which is this element's end tag.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children, so every member keeps its current value.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            do
            {
                // Each pass reads one node. Deeper nodes, and non-element nodes at child depth,
                // are passed over.
                context.XmlTextReader.Read();
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag adds a warning under that tag's name on the error context,
                    // and reading continues.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
            while (true);
        }

        /// <summary>
        /// Every member goes through the optional-string helper. A member whose element is missing
        /// keeps its current value, which is null for a fresh object. The switch is case-sensitive,
        /// so a tag written URL would not match url.
        /// </summary>
        protected virtual Boolean ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "dialect":
                    Dialect = XMLTools.ReadOptionalStringInElement(context);
                    return (true);
                case "driver":
                    Driver = XMLTools.ReadOptionalStringInElement(context);
                    return (true);
                case "url":
                    Url = XMLTools.ReadOptionalStringInElement(context);
                    return (true);
                case "username":
                    Username = XMLTools.ReadOptionalStringInElement(context);
                    return (true);
                case "password":
                    Password = XMLTools.ReadOptionalStringInElement(context);
                    return (true);
    			default:
                    return (false);
            }
        }

        /// <inheritdoc />
        public virtual void WriteToXML(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MExternalTableListConnection");
            // sdstype is added only when defaultType is given and differs from the runtime type,
            // which is the case when a subclass fills this slot.
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Members are written in the same order and under the same lower-case names that both
            // readers match. Null fields are passed to the optional-string helper as they are.
            XMLTools.WriteOptionalStringInElement(Dialect, context, "dialect");
            XMLTools.WriteOptionalStringInElement(Driver, context, "driver");
            XMLTools.WriteOptionalStringInElement(Url, context, "url");
            XMLTools.WriteOptionalStringInElement(Username, context, "username");
            XMLTools.WriteOptionalStringInElement(Password, context, "password");
        }

        /// <inheritdoc />
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // Unnamed object form, for array items or values with no property name.
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc />
        public virtual void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            // Named-property form: the name is rootTagOverride or, failing that, the class name.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MExternalTableListConnection");
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Dialect, context, "dialect");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Driver, context, "driver");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Url, context, "url");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Username, context, "username");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(Password, context, "password");
        }


        /// <inheritdoc />
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Reads properties up to this object's EndObject. Each handler must finish on its
            // value's last token so the Read below reaches the next property.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // An unknown property is skipped along with its whole value, without a
                    // warning.
                    if (ReadFromJSONElem(context) == false)
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual Boolean ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token, Value holds the name, and the string helper is handed the
            // reader still on it. Matching is case-sensitive, as in the XML reader.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "dialect":
                    Dialect = JSONTools.ReadOptionalStringInElement(context);
                    return (true);
                case "driver":
                    Driver = JSONTools.ReadOptionalStringInElement(context);
                    return (true);
                case "url":
                    Url = JSONTools.ReadOptionalStringInElement(context);
                    return (true);
                case "username":
                    Username = JSONTools.ReadOptionalStringInElement(context);
                    return (true);
                case "password":
                    Password = JSONTools.ReadOptionalStringInElement(context);
                    return (true);
                default:
                    return (false);
            }
        }
    }
}
