using TorroVan.LowLevel;
using TorroVan.Messages;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Xml;

namespace TorroVan.Messages

{

/// <summary>
/// Class MDatabaseCreateData.
/// Implements the <see cref="TorroVan.LowLevel.IMessage" />
/// </summary>
/// <seealso cref="TorroVan.LowLevel.IMessage" />
[Serializable]
public class MDatabaseCreateData : IMessage
{

    /// <summary>
    /// The dialect MSSQL
    /// </summary>
    public static readonly string DIALECT_MSSQL = "mssql";
    /// <summary>
    /// The dialect DB2
    /// </summary>
    public static readonly string DIALECT_DB2 = "db2";
    /// <summary>
    /// The dialect postgresql
    /// </summary>
    public static readonly string DIALECT_POSTGRESQL = "postgresql";
    /// <summary>
    /// The dialect oracle
    /// </summary>
    public static readonly string DIALECT_ORACLE = "oracle";
    /// <summary>
    /// The dialect derby
    /// </summary>
    public static readonly string DIALECT_DERBY = "derby";
    /// <summary>
    /// The all dialect values
    /// </summary>
    public static readonly string[] ALL_DIALECT = new string[] { DIALECT_MSSQL, DIALECT_DB2, DIALECT_POSTGRESQL, DIALECT_ORACLE, DIALECT_DERBY };

    /// <summary>
    /// The connection pool handler torrovan
    /// </summary>
    public static readonly string CONNECTIONPOOLHANDLER_TORROVAN = "torrovan";
    /// <summary>
    /// The connection pool handler j2eeserver
    /// </summary>
    public static readonly string CONNECTIONPOOLHANDLER_J2EESERVER = "j2eeserver";
    /// <summary>
    /// The all connection pool handler values
    /// </summary>
    public static readonly string[] ALL_CONNECTIONPOOLHANDLER = new string[] { CONNECTIONPOOLHANDLER_TORROVAN, CONNECTIONPOOLHANDLER_J2EESERVER };

        /// <summary>
        /// UID.
        /// </summary>
        public MCode Code;
        /// <summary>
        /// SQL dialect.
        /// </summary>
        public string Dialect;
        /// <summary>
        /// Connection pool handler to use.
        /// </summary>
        public string ConnectionPoolHandler;
        /// <summary>
        /// Database connection url.
        /// </summary>
        public string ConnectionUrl;
        /// <summary>
        /// Database jndi name.
        /// </summary>
        public string JndiName;
        /// <summary>
        /// Database driver name.
        /// </summary>
        public string DriverName;
        /// <summary>
        /// Database username.
        /// </summary>
        public string Username;
        /// <summary>
        /// Database password.
        /// </summary>
        public string Password;
        /// <summary>
        /// LocalizedInfos.
        /// </summary>
        public IList<MDatabaseLocalizedInfo> LocalizedInfos = new List<MDatabaseLocalizedInfo>();

        /// <summary>
        /// Initializes a new instance of the <see cref="MDatabaseCreateData"/> class.
        /// </summary>
        public MDatabaseCreateData()
        {
            InitializeSpecificFields();
        }  
       
        /// <summary>
        /// Initializes a new instance of the <see cref="MDatabaseCreateData"/> class.
        /// </summary>
        /// <param name="toCopy">To copy.</param>
        public MDatabaseCreateData(MDatabaseCreateData toCopy)
        {
            // Builds a new instance of the runtime type of Code, passing the original to it, so a
            // subclass of MCode stays a subclass in the copy. That type must have a public
            // constructor taking the instance to copy, or Activator throws. A null Code stays
            // null.
            Code = toCopy.Code == null ? null : (MCode)Activator.CreateInstance(toCopy.Code.GetType(),toCopy.Code);
            Dialect = toCopy.Dialect;
            ConnectionPoolHandler = toCopy.ConnectionPoolHandler;
            ConnectionUrl = toCopy.ConnectionUrl;
            JndiName = toCopy.JndiName;
            DriverName = toCopy.DriverName;
            Username = toCopy.Username;
            Password = toCopy.Password;    
            // A new list holding the same element references. Adding to or removing from the copy
            // leaves the source list alone, but the MDatabaseLocalizedInfo objects themselves are
            // shared between both messages.
            LocalizedInfos = new List<MDatabaseLocalizedInfo>(toCopy.LocalizedInfos);
        }   
       

        /// <summary>
        /// Setup default values for the message.
        /// </summary>
        public virtual void Initialize()
        {            
            InitializeSpecificFields();
        }

        /// <summary>
        /// Initializes the specific fields.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Reads from XML.
        /// </summary>
        /// <param name="context">The context.</param>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Children of this element sit one level deeper than the start tag the reader is on
            // now. For example, if the start tag is at depth 2, the fields are read at depth 3.
            int baseDepth = context.XmlTextReader.Depth + 1;
            // A self-closing tag has no children and no end tag. Reading on from here would run
            // into the parent's content, so the message keeps its current field values.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while(true)
            {
                // Nodes deeper than baseDepth, and non-element nodes at baseDepth, fall through
                // both branches. This lets text, whitespace and the insides of nested values pass
                // without being treated as fields.
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == baseDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) 
                {
                    // Every field is read inside its own error context named after the tag, so
                    // warnings and errors raised while reading it can be traced to that field. The
                    // push and pop must stay paired.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) 
                    {
                        // An unrecognised child only adds a warning. The read goes on with the
                        // next node and does not fail.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();   
                }
                else if (context.XmlTextReader.Depth < baseDepth)
                {
                    // Depth dropping below baseDepth means the reader has reached this element's
                    // end tag, so the parent resumes right after it.
                    break;
                }
            }   
        }

        /// <summary>
        /// Read from XML the element.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns><c>true</c> if a sub-element has been successfully read,<c>false</c> otherwise.</returns>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) 
        {
            switch(context.XmlTextReader.Name)
            {
                case "code":
                    // The object read may be of a subclass of MCode, chosen from the element's
                    // content.
                    Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "dialect":
                    // Dialect and ConnectionPoolHandler are read as mandatory. ConnectionUrl and
                    // the remaining strings are optional. These read calls and the matching write
                    // calls must use the same tool kind for each field.
                    Dialect = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "connectionPoolHandler":
                    ConnectionPoolHandler = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "connectionUrl":
                    ConnectionUrl = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "jndiName":
                    JndiName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "driverName":
                    DriverName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "username":
                    Username = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "password":
                    Password = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "localizedInfos":
                    // Items are added to the existing LocalizedInfos list and it is not cleared
                    // first. Reading into a message that already holds entries keeps those
                    // entries.
                    ListTools<MDatabaseLocalizedInfo>.ReadListInElement(LocalizedInfos, context, "localizedInfo", typeof(MDatabaseLocalizedInfo));
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Write to XML.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="rootTagOverride">Overrides the root tag name.</param>
        /// <param name="defaultType">The type for which this object is used as a base type (sdstype attribute would be omitted in this case). Can be null.</param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDatabaseCreateData");
            }
            // The sdstype attribute is written only when the runtime type differs from the type
            // the reader expects. For example, an MDatabaseFullInfo written where
            // MDatabaseCreateData is expected carries sdstype="MDatabaseFullInfo", so the reader
            // can build the subclass.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            // The element name is chosen by the caller or defaults to the class name. The children
            // are always written by the virtual WriteToXMLElem, so subclasses add their fields
            // here.
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();   
        }

        /// <summary>
        /// Write listed elements to XML.
        /// </summary>
        /// <param name="context">The context.</param>
        protected virtual void WriteToXMLElem(SerializationContext context) 
        {
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            XMLTools.WriteMandatoryStringInElement(Dialect , context, "dialect");
            XMLTools.WriteMandatoryStringInElement(ConnectionPoolHandler , context, "connectionPoolHandler");
            XMLTools.WriteOptionalStringInElement(ConnectionUrl , context, "connectionUrl");
            XMLTools.WriteOptionalStringInElement(JndiName , context, "jndiName");
            XMLTools.WriteOptionalStringInElement(DriverName , context, "driverName");
            XMLTools.WriteOptionalStringInElement(Username , context, "username");
            XMLTools.WriteOptionalStringInElement(Password , context, "password");
            // The localizedInfos wrapper is always written, even when the list is empty. Each
            // entry is tagged "localizedInfo", the same name ReadListInElement looks for.
            context.XmlTextWriter.WriteStartElement("localizedInfos");
            foreach(MDatabaseLocalizedInfo tempMessage in LocalizedInfos)
            {
                tempMessage.WriteToXML(context,"localizedInfo", typeof(MDatabaseLocalizedInfo));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Write listed elements to JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="defaultType">The type for which this object is used as a base type (sdstype attribute would be omitted in this case). Can be null.</param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes an anonymous object, as needed for an array item. The other
            // overload first writes a property name for use inside an enclosing object.
            context.JsonTextWriter.WriteStartObject();
            // The sdstype rule is the same as for XML: it is written only when the runtime type
            // differs from defaultType, and it is placed before all the field properties.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write to JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="rootTagOverride">Overrides the root tag name.</param>
        /// <param name="defaultType">The type for which this object is used as a base type (sdstype attribute would be omitted in this case). Can be null.</param>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDatabaseCreateData"); 
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) 
            {
               context.JsonTextWriter.WritePropertyName("sdstype");
               context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();   
            
        }
        /// <summary>
        /// Write listed elements to JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        protected virtual void WriteToJSONElem(SerializationContext context) 
        {
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(Dialect , context, "dialect");
            JSONTools.WriteMandatoryStringInElement(ConnectionPoolHandler , context, "connectionPoolHandler");
            JSONTools.WriteOptionalStringInElement(ConnectionUrl , context, "connectionUrl");
            JSONTools.WriteOptionalStringInElement(JndiName , context, "jndiName");
            JSONTools.WriteOptionalStringInElement(DriverName , context, "driverName");
            JSONTools.WriteOptionalStringInElement(Username , context, "username");
            JSONTools.WriteOptionalStringInElement(Password , context, "password");
            // The localizedInfos array is always written, even when it is empty. Each item's
            // defaultType is MDatabaseLocalizedInfo, so only subclass items carry sdstype.
            context.JsonTextWriter.WritePropertyName("localizedInfos");
            context.JsonTextWriter.WriteStartArray();
            foreach(MDatabaseLocalizedInfo tempMessage in LocalizedInfos)
            {
                tempMessage.WriteToJSON(context,typeof(MDatabaseLocalizedInfo));
            }
             context.JsonTextWriter.WriteEndArray();
        }
        /// <summary>
        /// Reads from JSON.
        /// </summary>
        /// <param name="context">The context.</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {    
            // The reader must already be inside this message's object. Field handlers consume
            // nested objects and arrays whole, so the first EndObject seen here closes this
            // message. The reader is left on that token.
            while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if(!ReadFromJSONElem(context))
                    {
                        // Skip on an unknown property name passes over its whole value, including
                        // nested objects and arrays. Without it, the loop would treat that value's
                        // EndObject as its own.
                        context.JsonTextReader.Skip();
                    }
                }
                // This also moves the reader off a value a handler just read.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Read from JSON the element.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns><c>true</c> if a sub-element has been successfully read,<c>false</c> otherwise.</returns>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) 
        {
            // The reader is on a PropertyName token, so Value holds the property name.
            switch(context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // Unlike the string fields, the object reader has to be moved from the
                    // property name onto the value's start token before reading.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "dialect":
                    Dialect = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "connectionPoolHandler":
                    ConnectionPoolHandler = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "connectionUrl":
                    ConnectionUrl = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "jndiName":
                    JndiName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "driverName":
                    DriverName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "username":
                    Username = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "password":
                    Password = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "localizedInfos":
                    // As with XML, items are appended to the existing list.
                    ListTools<MDatabaseLocalizedInfo>.ReadListInJsonElement(LocalizedInfos, context, "localizedInfo", typeof(MDatabaseLocalizedInfo));
                    return true;
                default:
                    return false;
            }
        } 
    }
}
