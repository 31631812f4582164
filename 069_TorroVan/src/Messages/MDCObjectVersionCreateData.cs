/*
 * Carries the inputs for creating a new version, on top of MDCObjectVersionData: mostly nested
 * messages plus one mandatory flag, moved to and from XML and JSON. The copy constructor clones
 * each nested message through its runtime type and copies the flag by value. The reads loop over
 * child elements or properties and pass each name to ReadFromXMLElem or ReadFromJSONElem, which
 * try the base first. The writes open an element or object and let WriteToXMLElem or
 * WriteToJSONElem emit the base fields followed by this class's seven. Anything absent in the
 * input leaves its field as it was before reading.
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
    public class MDCObjectVersionCreateData : MDCObjectVersionData
    {
        /// <summary>
        /// ParentVersion and TemplateCode share the MCode type and are told apart only by their tag
        /// or property name in the serialized form.
        /// </summary>
        public MCode                ParentVersion;              
        public bool                 GenerateBarcode;            
        public MBinaryContentCreateData Data;                       
        public MRenditionOptions    RenditionOptions;           
        public MDCObjectCutOptions  CutOptions;                 
        public MDCObjectMergeOptions MergeOptions;                
        public MCode                TemplateCode;               

        #region Construction
        public MDCObjectVersionCreateData() : base()
        {
            // Runs the same field setup that Initialize runs after resetting the base.
            InitializeSpecificFields();
        }
        public MDCObjectVersionCreateData(MDCObjectVersionCreateData toCopy) : base(toCopy)
        {
            // CreateInstance picks the one-argument constructor of the source's runtime type, so
            // an MCode subclass is copied as that subclass. Null stays null, and the other nested
            // fields follow the same pattern.
            ParentVersion = (toCopy.ParentVersion != null) ? (MCode)Activator.CreateInstance(toCopy.ParentVersion.GetType(), toCopy.ParentVersion) : null;
            // GenerateBarcode is a bool, so assignment copies the value and no null check is
            // needed.
            GenerateBarcode = toCopy.GenerateBarcode;
            Data = (toCopy.Data != null) ? (MBinaryContentCreateData)Activator.CreateInstance(toCopy.Data.GetType(), toCopy.Data) : null;
            RenditionOptions = (toCopy.RenditionOptions != null) ? (MRenditionOptions)Activator.CreateInstance(toCopy.RenditionOptions.GetType(), toCopy.RenditionOptions) : null;
            CutOptions = (toCopy.CutOptions != null) ? (MDCObjectCutOptions)Activator.CreateInstance(toCopy.CutOptions.GetType(), toCopy.CutOptions) : null;
            MergeOptions = (toCopy.MergeOptions != null) ? (MDCObjectMergeOptions)Activator.CreateInstance(toCopy.MergeOptions.GetType(), toCopy.MergeOptions) : null;
            TemplateCode = (toCopy.TemplateCode != null) ? (MCode)Activator.CreateInstance(toCopy.TemplateCode.GetType(), toCopy.TemplateCode) : null;
        }
        public override void Initialize()
        {
            // The base is reset before this class's fields, mirroring the constructor order.
            base.Initialize();
            InitializeSpecificFields();
        }
        private void InitializeSpecificFields()
        {
        }

        #endregion

        #region Xml I/O
        public override void ReadFromXML(DeserializationContext context)
        {
            // Child fields sit one level below the current start tag. A start tag at depth 1 means
            // fields at depth 2, and returning to depth 1 or less at the end tag ends the loop.
            int recurseDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag to stop on, so the loop would read into the
            // nodes after it.
            if (context.XmlTextReader.IsEmptyElement) return;

            while (true)
            {
                context.XmlTextReader.Read();
                // Only element nodes at exactly the child depth are handed on; other nodes and
                // anything deeper are passed over by reading again.
                if (context.XmlTextReader.Depth == recurseDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        // Pushing the tag name ties any entry made while this child is read,
                        // including the unknown-tag warning, to that tag. PopContext then restores
                        // the parent's context for the next sibling.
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
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Names the base claims are consumed there and never reach this switch, so a field
            // here cannot share a base tag name.
            if (base.ReadFromXMLElem(context))
                return true;

            switch (context.XmlTextReader.Name)
            {
                case "parentVersion":
                    // ReadCompatibleObject gets the declared type and the result is cast to it. It
                    // must return that type or a subclass; otherwise the cast throws
                    // InvalidCastException.
                    ParentVersion = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "generateBarcode":
                    // The flag uses the mandatory bool reader, while the nested messages go
                    // through ReadCompatibleObject.
                    GenerateBarcode = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "data":
                    Data = (MBinaryContentCreateData)XMLTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
                    return true;
                case "renditionOptions":
                    RenditionOptions = (MRenditionOptions)XMLTools.ReadCompatibleObject(context, typeof(MRenditionOptions));
                    return true;
                case "cutOptions":
                    CutOptions = (MDCObjectCutOptions)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectCutOptions));
                    return true;
                case "mergeOptions":
                    MergeOptions = (MDCObjectMergeOptions)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectMergeOptions));
                    return true;
                case "templateCode":
                    TemplateCode = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // A false result makes ReadFromXML record an unknown-tag warning and move on to
                // the next child.
                default:
                    return false;
            }
        }
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // A containing message passes rootTagOverride to name the element after its field;
            // when it is null, the class name is the tag.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDCObjectVersionCreateData");

            // sdstype appears only when the runtime type is not defaultType. For example,
            // defaultType MDCObjectVersionCreateData with a derived instance writes the derived
            // class name; a null defaultType never writes it.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected override    void WriteToXMLElem(SerializationContext context) 
        {
            // Base fields are written before this class's seven, in the fixed order below. Reading
            // matches by name, so the order is not what lets them be read back.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(ParentVersion, context, "parentVersion", typeof(MCode));
            // The flag goes through the mandatory bool writer, matching ReadMandatoryBoolInElement
            // on the read side.
            XMLTools.WriteMandatoryBoolInElement(GenerateBarcode, context, "generateBarcode");
            XMLTools.WriteMessageInElement(Data, context, "data", typeof(MBinaryContentCreateData));
            XMLTools.WriteMessageInElement(RenditionOptions, context, "renditionOptions", typeof(MRenditionOptions));
            XMLTools.WriteMessageInElement(CutOptions, context, "cutOptions", typeof(MDCObjectCutOptions));
            XMLTools.WriteMessageInElement(MergeOptions, context, "mergeOptions", typeof(MDCObjectMergeOptions));
            XMLTools.WriteMessageInElement(TemplateCode, context, "templateCode", typeof(MCode));
        }
        #endregion

        #region JSON
        /// <summary>
        /// Writes an unnamed object for a place where a bare value is expected, such as an array
        /// element.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)                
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
        /// Writes a property name and then the object, so it must be called while the writer is
        /// inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) 
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else 
                context.JsonTextWriter.WritePropertyName("MDCObjectVersionCreateData");

            context.JsonTextWriter.WriteStartObject(); 

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype"); 
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            
            context.JsonTextWriter.WriteEndObject(); 
        }
        protected override    void WriteToJSONElem(SerializationContext context) 
        { 
            base.WriteToJSONElem(context); 
            JSONTools.WriteMessageInElement(ParentVersion, context, "parentVersion", typeof(MCode));
            JSONTools.WriteMandatoryBoolInElement(GenerateBarcode, context, "generateBarcode");
            JSONTools.WriteMessageInElement(Data, context, "data", typeof(MBinaryContentCreateData));
            JSONTools.WriteMessageInElement(RenditionOptions, context, "renditionOptions", typeof(MRenditionOptions));
            JSONTools.WriteMessageInElement(CutOptions, context, "cutOptions", typeof(MDCObjectCutOptions));
            JSONTools.WriteMessageInElement(MergeOptions, context, "mergeOptions", typeof(MDCObjectMergeOptions));
            JSONTools.WriteMessageInElement(TemplateCode, context, "templateCode", typeof(MCode));
        }
        public override void ReadFromJSON(DeserializationContext context)     
        {
            // Loops until this object's EndObject. The reader may start on the opening StartObject
            // because only PropertyName tokens are acted on, so {} ends after a single Read.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Skip passes over the whole value of an unrecognised property, nested objects and
                // arrays included; unlike the XML reader, nothing is logged.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                // Reading before the next EndObject test keeps a handler that stops on the last
                // token of a nested value from ending this loop.
                context.JsonTextReader.Read();
            }
        }
        protected override bool ReadFromJSONElem(DeserializationContext context)  
        {
            if (base.ReadFromJSONElem(context))
                return true;

            // Value is the property name here, as ReadFromJSON only calls this method on a
            // PropertyName token.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "parentVersion":
                    // Read moves from the property name onto its value, where ReadCompatibleObject
                    // starts.
                    context.JsonTextReader.Read();
                    ParentVersion = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "generateBarcode":
                    // No Read precedes the bool helper, so it is handed the reader still on the
                    // property name, unlike the message fields around it.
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
                case "cutOptions":
                    context.JsonTextReader.Read();
                    CutOptions = (MDCObjectCutOptions)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectCutOptions));
                    return true;
                case "mergeOptions":
                    context.JsonTextReader.Read();
                    MergeOptions = (MDCObjectMergeOptions)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectMergeOptions));
                    return true;
                case "templateCode":
                    context.JsonTextReader.Read();
                    TemplateCode = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
        #endregion
    }
}
