/*
 * Carries four settings (a server string, an optional embedded-file flag, an optional log file
 * path and an optional numeric log level) and moves them to and from XML and JSON. Each format has
 * a public entry point that handles the enclosing element or object and hands the per-field work
 * to a protected virtual *Elem method. A subclass can override that method, call base first and
 * add its own fields. On reading, fields are matched by exact element or property name. Unknown
 * XML children log a warning in the context's ErrorBag, while unknown JSON properties are skipped
 * silently. Both writers add an sdstype marker when the runtime type differs from the type the
 * container expects.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MCenteraConfiguration : IMessage
    {
        //------------------------------------------------------------------
        //----- LOGLEVEL const value stubs
        //------------------------------------------------------------------
        public static readonly int LOGLEVEL_OFF = 0;
        /// <summary>
        /// Levels run from 0 (off) to 4 (debug). Nothing in this class checks that LogLevel stays
        /// within that range, so any int read from XML or JSON is kept.
        /// </summary>
        public static readonly int LOGLEVEL_ERROR = 1;
        public static readonly int LOGLEVEL_WARN = 2;
        public static readonly int LOGLEVEL_INFO = 3;
        public static readonly int LOGLEVEL_DEBUG = 4;

        //------------------------------------------------------------------
        //----- Members
        //------------------------------------------------------------------
        public string Server;
        /// <summary>
        /// Null means the flag was not given. Like LogFile and LogLevel, it goes through the
        /// Optional readers and writers, whereas Server goes through the Mandatory ones.
        /// </summary>
        public bool? EmbeddedFile;
        public string LogFile;
        public int? LogLevel;   // one of LOGLEVEL* constants


        //------------------------------------------------------------------
        //----- Constructors
        //------------------------------------------------------------------
        public MCenteraConfiguration()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Every field is a string or a nullable value type, so plain assignment gives an
        /// independent copy; strings are immutable, so sharing them is harmless.
        /// </summary>
        public MCenteraConfiguration(MCenteraConfiguration toCopy)
        {
            Server  = toCopy.Server;
            EmbeddedFile  = toCopy.EmbeddedFile;
            LogFile  = toCopy.LogFile;
            LogLevel  = toCopy.LogLevel;
        }


        //------------------------------------------------------------------
        //----- Methods
        //------------------------------------------------------------------
        virtual public void Initialize()
        {
            // InitializeSpecificFields sets nothing, so Initialize currently leaves every field as
            // it is.
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }


        /// <summary>
        /// Expects the reader on this object's start element, so mStartDepth is the depth of its
        /// direct children. For example, a start tag at depth 2 means children at depth 3, and the
        /// closing tag at depth 2 ends the loop. Deeper nodes left over after a child is read fall
        /// through both branches and are simply passed over.
        /// </summary>
        virtual public void ReadFromXML(DeserializationContext context)
        {
            //--- Setup XML reader and position it.
            System.Xml.XmlTextReader xmlReader = context.XmlTextReader;
            //--- Loop to read all child elements.  Break out when finished.
            int mStartDepth = xmlReader.Depth+1;
            // A self-closing element has no end tag, so without this return the loop would read on
            // into the following siblings.
            if (xmlReader.IsEmptyElement)
                return; // nothing to do.
            for(;;)
            {
                xmlReader.Read();
                if ((xmlReader.Depth == mStartDepth)
                 && (xmlReader.NodeType == XmlNodeType.Element))
                {
                    // Push and Pop bracket each child so that warnings are tagged with its name.
                    // Pop runs whether or not the tag was recognised, which keeps the context
                    // stack balanced.
                    context.ErrorBag.PushContext(xmlReader.Name);

                    if (! ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (xmlReader.Depth < mStartDepth)
                {
                    //--- We're done reading this object, return.
                    return;
                }
            }
        }


        /// <summary>
        /// Returns true only when it consumed the element. False makes ReadFromXML log an
        /// unknown-tag warning, and subclasses use it to try their own names after the base names.
        /// </summary>
        virtual protected bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "server":
                    Server = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "embeddedFile":
                    EmbeddedFile = XMLTools.ReadOptionalBoolInElement(context);
                    return true;
                case "logFile":
                    LogFile = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "logLevel":
                    LogLevel = XMLTools.ReadOptionalIntInElement(context);
                    return true;
            }
            return false;
        }


        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //--- Check if this (or subclass) should output its own start tag
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MCenteraConfiguration");
            }

            // Check if default type on containing element is not this.
            if ((defaultType!=null) && (! defaultType.Equals(GetType())))
            {
                // The runtime class name is written only when the container names a default type
                // and it differs. With a null defaultType, no attribute is written.
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }


        virtual protected void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(Server,context, "server");
            XMLTools.WriteOptionalBoolInElement(EmbeddedFile,context, "embeddedFile");
            XMLTools.WriteOptionalStringInElement(LogFile,context, "logFile");
            XMLTools.WriteOptionalIntInElement(LogLevel,context, "logLevel");
        }


        /// <summary>
        /// Writes an unnamed object, so the JSON writer must be at a point where a bare value is
        /// allowed.
        /// </summary>
        virtual public void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            // Check if default type on containing element is not this.
            if ((defaultType!=null) && (! defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a property name before the object, so this overload is only valid while an
        /// enclosing JSON object is open.
        /// </summary>
        virtual public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //--- Check if this (or subclass) should output its own start tag
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MCenteraConfiguration");
            }

            // Check if default type on containing element is not this.
            context.JsonTextWriter.WriteStartObject();

            if ((defaultType!=null) && (! defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }


        virtual protected void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Server,context, "server");
            JSONTools.WriteOptionalBoolInElement(EmbeddedFile,context, "embeddedFile");
            JSONTools.WriteOptionalStringInElement(LogFile,context, "logFile");
            JSONTools.WriteOptionalIntInElement(LogLevel,context, "logLevel");
        }

        /// <summary>
        /// Walks tokens until the first EndObject it meets. Any nested object must therefore be
        /// consumed entirely by ReadFromJSONElem; otherwise its EndObject would end this read
        /// early. For an unrecognised property, Skip passes over its whole value, including any
        /// nested children.
        /// </summary>
        virtual public void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (! ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
            return;
        }


        /// <summary>
        /// On a PropertyName token, Value holds the name, and matching is case-sensitive.
        /// </summary>
        virtual protected bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "server":
                    Server = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "embeddedFile":
                    EmbeddedFile = JSONTools.ReadOptionalBoolInElement(context);
                    return true;
                case "logFile":
                    LogFile = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "logLevel":
                    LogLevel = JSONTools.ReadOptionalIntInElement(context);
                    return true;
            }
            return false;
        }
    }
}
