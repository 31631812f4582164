/*
 * Specialises the generic search criteria for access control lists with three optional text
 * filters, on code, label and description, plus the column names offered for sorting. Every read
 * and write hook calls the MSearchCriteria version first, so inherited fields are handled before
 * the three filters and appear first in the output. The XML and JSON entry points repeat the base
 * framing. Because the element handlers are virtual, each child is routed through this class's
 * handlers, which fall back from the inherited names to the three filter names.
 */
using System;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages {
    [Serializable]
    public class MAccessControlListSearchCriteria:MSearchCriteria {

        /// <summary>
        /// Instance array of the three sort column constants in the order code, label, description.
        /// Constants are compile-time values, so the array can name them even though they are
        /// declared after it.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = new string[]{SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_LABEL, SORTING_SORTCOLUMN_DESCRIPTION};
	    public const string SORTING_SORTCOLUMN_CODE = "CODE";
        public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
        public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
        /// <summary>
        /// These filters are read and written with the optional-string helpers, unlike the
        /// mandatory helpers used for required strings in other messages.
        /// </summary>
        public string CodeContaining;
        public string LabelContaining;
        public string DescriptionContaining;
        public MAccessControlListSearchCriteria() { InitializeSpecificFields(); }

        /// <summary>
        /// base(toCopy) copies the inherited criteria first. The three strings are then shared by
        /// reference, which is enough because strings are immutable.
        /// </summary>
        public MAccessControlListSearchCriteria(MAccessControlListSearchCriteria toCopy):base(toCopy) {
            this.CodeContaining = toCopy.CodeContaining;
            this.LabelContaining = toCopy.LabelContaining;
            this.DescriptionContaining = toCopy.DescriptionContaining;
        }

        /// <summary>
        /// Base initialisation runs before this class's own, matching the base-first order used by
        /// every reader and writer here.
        /// </summary>
        public override void Initialize() {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        /// <summary>
        /// Uses the same framing loop as MSearchCriteria.ReadFromXML. Each child element at
        /// rootDepth goes to this class's ReadFromXMLElem, and an empty root returns with nothing
        /// read.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context) {
            // Depth of element beeing parsed, "+1" for its
            // parameters. We will read until end tag of the message exept
            // in some edge case ["/>"] indicating that element
            // is on the same depth.
            int rootDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement) return;
            while(true){
                context.XmlTextReader.Read();
                // Root tag closed or child of the root
                if (context.XmlTextReader.Depth == rootDepth 
                    && context.XmlTextReader.NodeType == XmlNodeType.Element){
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (! ReadFromXMLElem(context)){
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }else if (context.XmlTextReader.Depth < rootDepth){
                    // Exit the function returning the position in
                    // the reader at end tag. Since the actual end 
                    // tag can be on the parent it's the reader who pass
                    // control on with its read function
                    break;
                }
            }
        }
                
        protected override bool ReadFromXMLElem(DeserializationContext context) {
            // Base names are tried first, so tags such as id, states or paging fill inherited
            // fields. A tag name shared with the base would never reach this switch. When both
            // return false the tag is unknown and the caller logs a warning.
            if (base.ReadFromXMLElem(context)) return true;
            switch (context.XmlTextReader.Name){
                case "codeContaining":
                    this.CodeContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "labelContaining":
                    this.LabelContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "descriptionContaining":
                    this.DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// The default element name is this class's name. When the method is called with
        /// defaultType MSearchCriteria, the sdstype attribute carries
        /// MAccessControlListSearchCriteria, so the output records the subclass.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride!=null){
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }else{
                context.XmlTextWriter.WriteStartElement("MAccessControlListSearchCriteria");
            }
            if (defaultType!=null && !defaultType.Equals(GetType())){
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context) {
            // Inherited fields are written first, then the three filters. Reading matches by name,
            // so reading back does not depend on this order.
            base.WriteToXMLElem(context);
            XMLTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
            XMLTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");
            XMLTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");
        }
        
        /// <summary>
        /// Unnamed-object form, for callers that have already written the name or are writing an
        /// array item.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType) { 
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())){
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) { 
            if (rootTagOverride!=null){
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }else{
                context.JsonTextWriter.WritePropertyName("MAccessControlListSearchCriteria");
            }
            context.JsonTextWriter.WriteStartObject();
            if ( defaultType!=null && !defaultType.Equals(GetType())){
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context) {
            base.WriteToJSONElem(context);
            JSONTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
            JSONTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");
            JSONTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");
        }

        /// <summary>
        /// Loops until this object's EndObject. Properties that neither this class nor the base
        /// recognise have their values skipped.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context) { 
            while (context.JsonTextReader.TokenType != JsonToken.EndObject){
                if ( context.JsonTextReader.TokenType == JsonToken.PropertyName 
                      && !ReadFromJSONElem(context)) {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
            // Both the base and this switch take the name from Value, so the reader must still be
            // on the PropertyName token whenever the base returns false.
            if (base.ReadFromJSONElem(context)) return true;
            switch (context.JsonTextReader.Value.ToString()){
                case "codeContaining":
                    // No Read is issued before these string helpers, unlike the object fields in
                    // the base, so they receive the reader on the property name token.
                    this.CodeContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "labelContaining":
                    this.LabelContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "descriptionContaining":
                    this.DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
    } // MAccessControlListSearchCriteria
} // TorroVan.Messages
