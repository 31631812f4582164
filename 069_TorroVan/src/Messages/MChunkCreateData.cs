/*
 * Describes how a chunk is created: the inherited filter, verification and transfer parts plus
 * optional code references, a URL, single-letter import source and retention mode codes, size
 * figures and an encryption mode. It serializes to XML and JSON by extending each base *Elem
 * method. Each override calls base first, so base fields are read and written before this class's
 * own fields. Reading dispatches by element or property name, and nested MCode values are read
 * through the tools' compatible-object readers. The copy constructor makes deep copies of nested
 * messages and shallow copies of everything else.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MChunkCreateData : MChunkData
    {
        //------------------------------------------------------------------
        //----- IMPORTSOURCE const value stubs
        //------------------------------------------------------------------
        public static readonly string IMPORTSOURCE_DIRECT = "D";
        public static readonly string IMPORTSOURCE_TRANSFER = "T";
        public static readonly string IMPORTSOURCE_NONE = "N";
        /// <summary>
        /// The ALL_ arrays list the allowed codes in declared order. Nothing in this class checks
        /// ImportSource, RetentionMode or EncryptionMode against them.
        /// </summary>
        public static readonly string[] ALL_IMPORTSOURCE =  new string[]{IMPORTSOURCE_DIRECT, IMPORTSOURCE_TRANSFER, IMPORTSOURCE_NONE};
        //------------------------------------------------------------------
        //----- RETENTIONMODE const value stubs
        //------------------------------------------------------------------
        public static readonly string RETENTIONMODE_NONE = "N";
        /// <summary>
        /// RETENTIONMODE_NONE and IMPORTSOURCE_NONE are both "N", so a raw value only has meaning
        /// together with the field it came from.
        /// </summary>
        public static readonly string RETENTIONMODE_ANY = "A";
        public static readonly string RETENTIONMODE_FIXED = "F";
        public static readonly string[] ALL_RETENTIONMODE =  new string[]{RETENTIONMODE_NONE, RETENTIONMODE_ANY, RETENTIONMODE_FIXED};
        //------------------------------------------------------------------
        //----- ENCRYPTIONMODE const value stubs
        //------------------------------------------------------------------
        public static readonly string ENCRYPTIONMODE_NONE = "NONE";
        public static readonly string ENCRYPTIONMODE_AES_CBC = "AES_CBC";
        public static readonly string[] ALL_ENCRYPTIONMODE =  new string[]{ENCRYPTIONMODE_NONE, ENCRYPTIONMODE_AES_CBC};

        //------------------------------------------------------------------
        //----- Members
        //------------------------------------------------------------------
        public MCode Code;   // optional user defined; may be null
        public MCode Engine;   // optional user defined; may be null
        public string Url;    // optional url
        public string ImportSource;   // one of IMPORTSOURCE const values
        public string RetentionMode;  // one of RETENTIONMODE consts
        public MCode AllowedRetention;   // optional user defined; may be null
        public long? Block;
        /// <summary>
        /// Limit is not nullable and is always written. If a read leaves it out, it keeps its prior
        /// value, which is 0 on a newly built instance, while Block and Warn stay null.
        /// </summary>
        public long Limit;
        public long? Warn;
        public string EncryptionMode;  // one of ENCRYPTIONMODE consts


        //------------------------------------------------------------------
        //----- Constructors
        //------------------------------------------------------------------
        public MChunkCreateData()
        {
            InitializeSpecificFields();
        }

        public MChunkCreateData(MChunkCreateData toCopy) : base(toCopy)
        {
            // Each nested MCode is cloned by calling a constructor on its runtime type with the
            // original as the only argument. Every MCode subclass therefore needs a public
            // constructor that accepts one such argument; otherwise Activator.CreateInstance
            // throws. Null stays null.
            Code  = (toCopy.Code == null) ? null : (MCode) Activator.CreateInstance(toCopy.Code.GetType(), new object[]{toCopy.Code});
            Engine  = (toCopy.Engine == null) ? null : (MCode) Activator.CreateInstance(toCopy.Engine.GetType(), new object[]{toCopy.Engine});
            Url  = toCopy.Url;
            ImportSource  = toCopy.ImportSource;
            RetentionMode  = toCopy.RetentionMode;
            AllowedRetention  = (toCopy.AllowedRetention == null) ? null : (MCode) Activator.CreateInstance(toCopy.AllowedRetention.GetType(), new object[]{toCopy.AllowedRetention});
            Block  = toCopy.Block;
            Limit  = toCopy.Limit;
            Warn  = toCopy.Warn;
            EncryptionMode  = toCopy.EncryptionMode;
        }


        //------------------------------------------------------------------
        //----- Methods
        //------------------------------------------------------------------
        override public void Initialize()
        {
            // Call Initialize on parent class
            base.Initialize();
            // Runs after base.Initialize, so the parent's fields are set before this class's own.
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }
        

        /// <summary>
        /// Uses the same depth-driven loop as the base. ReadFromXMLElem is virtual, so each
        /// recognised child goes through this class's override, which consults the base names
        /// first.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            //--- Setup XML reader and position it.
            System.Xml.XmlTextReader xmlReader = context.XmlTextReader;
            //--- Loop to read all child elements.  Break out when finished.
            int mStartDepth = xmlReader.Depth+1;
            if (xmlReader.IsEmptyElement)
                return; // nothing to do.
            for(;;)
            {
                xmlReader.Read();
                if ((xmlReader.Depth == mStartDepth)
                 && (xmlReader.NodeType == XmlNodeType.Element))
                {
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


        override protected bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base names (filter, verification, transfer) are checked first. An element with
            // one of those names is always taken by the base and never reaches the switch below.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    // The cast throws InvalidCastException if the object returned for this element
                    // is not an MCode.
                    Code = (MCode) XMLTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "engine":
                    Engine = (MCode) XMLTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "url":
                    Url = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "importSource":
                    ImportSource = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "retentionMode":
                    RetentionMode = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "allowedRetention":
                    AllowedRetention = (MCode) XMLTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "block":
                    Block = XMLTools.ReadOptionalLongInElement(context);
                    return true;
                case "limit":
                    Limit = XMLTools.ReadMandatoryLongInElement(context);
                    return true;
                case "warn":
                    Warn = XMLTools.ReadOptionalLongInElement(context);
                    return true;
                case "encryptionMode":
                    EncryptionMode = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }


        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //--- Check if this (or subclass) should output its own start tag
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MChunkCreateData");
            }

            // Check if default type on containing element is not this.
            if ((defaultType!=null) && (! defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }


        override protected void WriteToXMLElem(SerializationContext context)
        {
            // The base fields come first, so the XML children appear as filter, verification,
            // transfer, then code through encryptionMode in the order below.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(Code,context, "code", typeof(MCode));
            XMLTools.WriteMessageInElement(Engine,context, "engine", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(Url,context, "url");
            XMLTools.WriteMandatoryStringInElement(ImportSource,context, "importSource");
            XMLTools.WriteMandatoryStringInElement(RetentionMode,context, "retentionMode");
            XMLTools.WriteMessageInElement(AllowedRetention,context, "allowedRetention", typeof(MCode));
            XMLTools.WriteOptionalLongInElement(Block,context, "block");
            XMLTools.WriteMandatoryLongInElement(Limit,context, "limit");
            XMLTools.WriteOptionalLongInElement(Warn,context, "warn");
            XMLTools.WriteMandatoryStringInElement(EncryptionMode,context, "encryptionMode");
        }


        /// <summary>
        /// Same shape as the base overload. WriteToJSONElem is virtual, so the base part and this
        /// class's fields end up in one JSON object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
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
        /// Writes the property name, then opens the object. An enclosing object must already be
        /// open on the writer.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //--- Check if this (or subclass) should output its own start tag
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MChunkCreateData");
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


        override protected void WriteToJSONElem(SerializationContext context)
        {
            // The JSON property order matches the XML writer: base fields first, then this class's
            // fields.
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(Code,context, "code", typeof(MCode));
            JSONTools.WriteMessageInElement(Engine,context, "engine", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(Url,context, "url");
            JSONTools.WriteMandatoryStringInElement(ImportSource,context, "importSource");
            JSONTools.WriteMandatoryStringInElement(RetentionMode,context, "retentionMode");
            JSONTools.WriteMessageInElement(AllowedRetention,context, "allowedRetention", typeof(MCode));
            JSONTools.WriteOptionalLongInElement(Block,context, "block");
            JSONTools.WriteMandatoryLongInElement(Limit,context, "limit");
            JSONTools.WriteOptionalLongInElement(Warn,context, "warn");
            JSONTools.WriteMandatoryStringInElement(EncryptionMode,context, "encryptionMode");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Stops at the first EndObject token. ReadFromJSONElem must therefore consume nested
            // objects such as code or engine completely before returning.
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


        override protected bool ReadFromJSONElem(DeserializationContext context)
        {
            // The base is tried first, as in the XML path, so a base property name is never
            // matched again here.
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // For nested messages, the reader is moved from the property name onto its
                    // value before ReadCompatibleObject is called. Scalar fields below are read
                    // while still on the property name, so this extra Read must stay with the
                    // object cases only.
                    context.JsonTextReader.Read();
                    Code = (MCode) JSONTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "engine":
                    context.JsonTextReader.Read();
                    Engine = (MCode) JSONTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "url":
                    // Each case returns true, so ReadFromJSON does not Skip a property that was
                    // handled.
                    Url = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "importSource":
                    ImportSource = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "retentionMode":
                    RetentionMode = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "allowedRetention":
                    context.JsonTextReader.Read();
                    AllowedRetention = (MCode) JSONTools.ReadCompatibleObject(context,typeof(MCode));
                    return true;
                case "block":
                    Block = JSONTools.ReadOptionalLongInElement(context);
                    return true;
                case "limit":
                    Limit = JSONTools.ReadMandatoryLongInElement(context);
                    return true;
                case "warn":
                    Warn = JSONTools.ReadOptionalLongInElement(context);
                    return true;
                case "encryptionMode":
                    EncryptionMode = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
