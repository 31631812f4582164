/*
 * Carries the inputs for replacing an existing version and moves them to and from XML and JSON,
 * implementing IMessage directly with no base class. The copy constructor clones nested messages
 * through their runtime types and copies the two flags by value. The readers loop over child
 * elements or properties and pass each name to ReadFromXMLElem or ReadFromJSONElem, whose switch
 * is the only matcher. The writers open an element or object and let WriteToXMLElem or
 * WriteToJSONElem write the five fields. All these methods are virtual, so subclasses can override
 * them and call these versions for the shared fields.
 */
using System;
using System.Linq;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable()]
    public class MDCObjectVersionReplaceData : TorroVan.LowLevel.IMessage
    {
        public MCode                VersionToReplace;           
        /// <summary>
        /// Null stands for no value. This field goes through the optional bool helpers, while
        /// GenerateBarcode, a plain bool, uses the mandatory ones.
        /// </summary>
        public Nullable<bool>       WorkInProgress;             
        public bool                 GenerateBarcode;            
        public MBinaryContentCreateData Data;                       
        public MRenditionOptions    RenditionOptions;           

        #region Construction
        public MDCObjectVersionReplaceData()
        {
            // With no base class there is no base constructor or Initialize to run first, so this
            // call is the whole setup.
            InitializeSpecificFields();
        }
        public MDCObjectVersionReplaceData(MDCObjectVersionReplaceData toCopy)
        {
            // CreateInstance calls the one-argument constructor of the source's runtime type, so a
            // subclass is copied as that subclass; null stays null.
            VersionToReplace = (toCopy.VersionToReplace != null) ? (MCode)Activator.CreateInstance(toCopy.VersionToReplace.GetType(), toCopy.VersionToReplace) : null;
            // Nullable<bool> and bool are value types, so both flags are copied by plain
            // assignment, null included.
            WorkInProgress = toCopy.WorkInProgress;
            GenerateBarcode = toCopy.GenerateBarcode;
            Data = (toCopy.Data != null) ? (MBinaryContentCreateData)Activator.CreateInstance(toCopy.Data.GetType(), toCopy.Data) : null;
            RenditionOptions = (toCopy.RenditionOptions != null) ? (MRenditionOptions)Activator.CreateInstance(toCopy.RenditionOptions.GetType(), toCopy.RenditionOptions) : null;
        }
        /// <summary>
        /// Virtual so a derived message can reset its own fields after calling this one.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        private void InitializeSpecificFields()
        {
        }

        #endregion

        #region Xml I/O
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Field elements sit one level below the current start tag, and the end tag, back at
            // the start depth or less, ends the loop. For example, a start tag at depth 0 has
            // fields at depth 1 and its end tag at depth 0.
            int recurseDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag, so the loop would run on into the next
            // sibling's nodes.
            if (context.XmlTextReader.IsEmptyElement) return;

            while (true)
            {
                context.XmlTextReader.Read();
                // Only element nodes at the child depth are dispatched; deeper and non-element
                // nodes are read past.
                if (context.XmlTextReader.Depth == recurseDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        // Warnings raised while reading the child, the unknown-tag one included,
                        // are filed under this tag name until PopContext restores the parent
                        // context.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (!ReadFromXMLElem(context))
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        context.ErrorBag.PopContext();
                    }
                }
                else if (context.XmlTextReader.Depth < recurseDepth)
                    break;
            }
        }
        /// <summary>
        /// With no base to try first, this switch is the only matcher. A derived class following
        /// the pattern of the other messages would call it first and handle only the names for
        /// which it returns false.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "versionToReplace":
                    VersionToReplace = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "workInProgress":
                    // The optional reader fills a Nullable<bool>, while the mandatory one below
                    // fills a plain bool.
                    WorkInProgress = XMLTools.ReadOptionalBoolInElement(context);
                    return true;
                case "generateBarcode":
                    GenerateBarcode = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "data":
                    Data = (MBinaryContentCreateData)XMLTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
                    return true;
                case "renditionOptions":
                    RenditionOptions = (MRenditionOptions)XMLTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
                    return true;
                // False makes ReadFromXML log an unknown-tag warning and continue.
                default:
                    return false;
            }
        }
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDCObjectVersionReplaceData");

            // sdstype is written only when the runtime type is not defaultType, such as a derived
            // class stored where MDCObjectVersionReplaceData is expected; a null defaultType never
            // writes it.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected virtual    void WriteToXMLElem(SerializationContext context) 
        { 
            // No base fields exist, so only these five are written, in this order. The readers
            // match by name and do not depend on it.
            XMLTools.WriteMessageInElement(VersionToReplace, context, "versionToReplace", typeof(MCode));
            XMLTools.WriteOptionalBoolInElement(WorkInProgress, context, "workInProgress");
            XMLTools.WriteMandatoryBoolInElement(GenerateBarcode, context, "generateBarcode");
            XMLTools.WriteMessageInElement(Data, context, "data", typeof(MBinaryContentCreateData));
            XMLTools.WriteMessageInElement(RenditionOptions, context, "renditionOptions", typeof(MRenditionOptions));
        }
        #endregion

        #region JSON
        /// <summary>
        /// Writes an unnamed object for a place where a bare value is expected.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)                
        { 
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype"); 
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            
            context.JsonTextWriter.WriteEndObject(); 
        }
        /// <summary>
        /// Writes the property name first, so the writer must already be inside an enclosing
        /// object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) 
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else 
                context.JsonTextWriter.WritePropertyName("MDCObjectVersionReplaceData");

            context.JsonTextWriter.WriteStartObject(); 

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype"); 
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            
            context.JsonTextWriter.WriteEndObject(); 
        }
        protected virtual    void WriteToJSONElem(SerializationContext context) 
        { 
            JSONTools.WriteMessageInElement(VersionToReplace, context, "versionToReplace", typeof(MCode));
            JSONTools.WriteOptionalBoolInElement(WorkInProgress, context, "workInProgress");
            JSONTools.WriteMandatoryBoolInElement(GenerateBarcode, context, "generateBarcode");
            JSONTools.WriteMessageInElement(Data, context, "data", typeof(MBinaryContentCreateData));
            JSONTools.WriteMessageInElement(RenditionOptions, context, "renditionOptions", typeof(MRenditionOptions));
        }
        public virtual void ReadFromJSON(DeserializationContext context)     
        {
            // Runs until this object's EndObject. The reader may start on StartObject, since only
            // PropertyName tokens are acted on.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Unknown properties are skipped with their whole value and nothing is logged,
                // unlike the XML path.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                // Reading before the EndObject test keeps a handler that ends on a nested value's
                // last token from closing this loop.
                context.JsonTextReader.Read();
            }
        }
        protected virtual bool ReadFromJSONElem(DeserializationContext context)  
        {
            // Value is the property name, since ReadFromJSON only calls this on a PropertyName
            // token.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "versionToReplace":
                    // Read moves onto the value before ReadCompatibleObject; the two bool cases
                    // below get no such Read.
                    context.JsonTextReader.Read();
                    VersionToReplace = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "workInProgress":
                    WorkInProgress = JSONTools.ReadOptionalBoolInElement(context);
                    return true;
                case "generateBarcode":
                    GenerateBarcode = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "data":
                    context.JsonTextReader.Read();
                    Data = (MBinaryContentCreateData)JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
                    return true;
                case "renditionOptions":
                    context.JsonTextReader.Read();
                    RenditionOptions = (MRenditionOptions)JSONTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
                    return true;
                default:
                    return false;
            }
        }
        #endregion
    }
}
