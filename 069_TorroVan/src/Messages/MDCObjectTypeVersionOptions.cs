/*
 * Holds a set of version options as public fields: five letter-coded strings, an encryption code
 * and six flags. It converts them to and from XML and JSON through a DeserializationContext or
 * SerializationContext. Static readonly strings list the codes for each coded field, and each
 * group is gathered into an ALL_ array. ReadFromXML and ReadFromJSON walk the reader and pass each
 * child name to ReadFromXMLElem or ReadFromJSONElem, which assign the matching field. WriteToXML
 * and the WriteToJSON overloads open the element or object, tag a differing runtime type, and let
 * the Elem methods write every field in a fixed order.
 */
#pragma warning disable 108, 114
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
    /// <summary>
    /// The analyzer attributes only silence warnings. Serializable marks the type for runtime
    /// serialization, and no field below is excluded from it.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.NamingConventions", "RCS1036:Remove redundant empty line.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.NamingConventions", "RCS1213:Remove unused member declaration.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Minor Code Smell", "S1186:Methods should not be empty", Justification = "Generated Code")]
    [System.Serializable()]
    public class MDCObjectTypeVersionOptions : IMessage {
        
        /// <summary>
        /// Codes for NumberEvolution. The same letter recurs across groups under different names:
        /// "N" is NUMBEREVOLUTION_NONE, REPLACEMENT_NONE, TRANSLATIONEVOLUTION_NONE and
        /// ENCRYPTION_FORBIDDEN, so a code only has meaning next to the field it belongs to.
        /// </summary>
        public static readonly string NUMBEREVOLUTION_NONE = "N";
        
        public static readonly string NUMBEREVOLUTION_LINE = "L";
        
        public static readonly string NUMBEREVOLUTION_TREE = "T";
        
        /// <summary>
        /// Gathers the three NumberEvolution codes in one array; readonly fixes only the array
        /// reference, not its elements.
        /// </summary>
        public static readonly string[] ALL_NUMBEREVOLUTION = 
                new string[] {
                        NUMBEREVOLUTION_NONE,
                        NUMBEREVOLUTION_LINE,
                        NUMBEREVOLUTION_TREE};
        
        /// <summary>
        /// Codes for Replacement; "A" here (REPLACEMENT_ALL) is the same string as
        /// REPLACEMENTMODE_AUTOMATIC.
        /// </summary>
        public static readonly string REPLACEMENT_NONE = "N";
        
        public static readonly string REPLACEMENT_WORKING = "W";
        
        public static readonly string REPLACEMENT_ALL = "A";
        
        public static readonly string[] ALL_REPLACEMENT = 
                new string[] {
                        REPLACEMENT_NONE,
                        REPLACEMENT_WORKING,
                        REPLACEMENT_ALL};
        
        /// <summary>
        /// Codes for ReplacementMode; only two exist, so ALL_REPLACEMENTMODE has two entries.
        /// </summary>
        public static readonly string REPLACEMENTMODE_AUTOMATIC = "A";
        
        public static readonly string REPLACEMENTMODE_MANUAL = "M";
        
        public static readonly string[] ALL_REPLACEMENTMODE = 
                new string[] {
                        REPLACEMENTMODE_AUTOMATIC,
                        REPLACEMENTMODE_MANUAL};
        
        /// <summary>
        /// Codes for LanguageMode; "M" here is also the string of REPLACEMENTMODE_MANUAL.
        /// </summary>
        public static readonly string LANGUAGEMODE_OPTIONAL = "O";
        
        public static readonly string LANGUAGEMODE_REQUIRED = "R";
        
        public static readonly string LANGUAGEMODE_MULTIPLE = "M";
        
        public static readonly string[] ALL_LANGUAGEMODE = 
                new string[] {
                        LANGUAGEMODE_OPTIONAL,
                        LANGUAGEMODE_REQUIRED,
                        LANGUAGEMODE_MULTIPLE};
        
        /// <summary>
        /// Codes for TranslationEvolution, reusing two of the NumberEvolution letters ("N" and
        /// "L").
        /// </summary>
        public static readonly string TRANSLATIONEVOLUTION_NONE = "N";
        
        public static readonly string TRANSLATIONEVOLUTION_LINE = "L";
        
        public static readonly string[] ALL_TRANSLATIONEVOLUTION = 
                new string[] {
                        TRANSLATIONEVOLUTION_NONE,
                        TRANSLATIONEVOLUTION_LINE};
        
        /// <summary>
        /// Codes for Encryption; unlike the other groups, two of its four codes are the symbols "+"
        /// and "-" rather than letters.
        /// </summary>
        public static readonly string ENCRYPTION_MANDATORY = "Y";
        
        public static readonly string ENCRYPTION_DEFAULT_YES = "+";
        
        public static readonly string ENCRYPTION_DEFAULT_NO = "-";
        
        public static readonly string ENCRYPTION_FORBIDDEN = "N";
        
        public static readonly string[] ALL_ENCRYPTION = 
                new string[] {
                        ENCRYPTION_MANDATORY,
                        ENCRYPTION_DEFAULT_YES,
                        ENCRYPTION_DEFAULT_NO,
                        ENCRYPTION_FORBIDDEN};
        
        /// <summary>
        /// Holds one of the NUMBEREVOLUTION_ codes as read from input; no method in this class
        /// compares the stored value with ALL_NUMBEREVOLUTION, so whatever string is read is kept.
        /// </summary>
        public string NumberEvolution;
        
        public string Replacement;

        public string ReplacementMode;

        public string LanguageMode;

        public string TranslationEvolution;

        /// <summary>
        /// A plain flag rather than a code; a fresh instance starts false, and as a value type it
        /// is always written by both writers.
        /// </summary>
        public bool Mandatory;

        /// <summary>
        /// Holds an ENCRYPTION_ code; stays null until assigned or read.
        /// </summary>
        public string Encryption;

        /// <summary>
        /// Storage and linking flags. Each is read from and written to its own element or property,
        /// named in camel case, e.g. allowsInternalStorage.
        /// </summary>
        public bool AllowsInternalStorage;

        public bool AllowsDocumentTrackingBarcodes;

        public bool AllowsExternalStorage;
        
        public bool AllowsHyperlink;

        public bool AllowsTemplate;
    
        /// <summary>
        /// Leaves every field at its language default, strings null and bools false, because
        /// InitializeSpecificFields has an empty body.
        /// </summary>
        public MDCObjectTypeVersionOptions() {
            InitializeSpecificFields();
        }
    
        /// <summary>
        /// Copies field by field. Strings are shared by reference, which is harmless since they are
        /// immutable, and bools are copied by value. A null toCopy throws NullReferenceException on
        /// the first access.
        /// </summary>
        public MDCObjectTypeVersionOptions(MDCObjectTypeVersionOptions toCopy) {
            this.NumberEvolution = toCopy.NumberEvolution;

            this.Replacement = toCopy.Replacement;

            this.ReplacementMode = toCopy.ReplacementMode;

            this.LanguageMode = toCopy.LanguageMode;

            this.TranslationEvolution = toCopy.TranslationEvolution;

            this.Mandatory = toCopy.Mandatory;

            this.Encryption = toCopy.Encryption;

            this.AllowsInternalStorage = toCopy.AllowsInternalStorage;
        
            this.AllowsDocumentTrackingBarcodes = toCopy.AllowsDocumentTrackingBarcodes;
        
            this.AllowsExternalStorage = toCopy.AllowsExternalStorage;
        
            this.AllowsHyperlink = toCopy.AllowsHyperlink;
        
            this.AllowsTemplate = toCopy.AllowsTemplate;
        
        }
        
        /// <summary>
        /// Virtual so subclasses can add set-up. Here it only calls the empty
        /// InitializeSpecificFields, so calling it on a filled instance changes nothing.
        /// </summary>
        public virtual void Initialize() {
            InitializeSpecificFields();
        }
    
        private void InitializeSpecificFields() {}
        
        /// <summary>
        /// Reads the object from XML with the provided <c>DeserializationContext</c>.
        /// </summary>
        /// <param name="context">context containing the xml <c>XmlReader</c>.</param>
        public virtual void ReadFromXML(DeserializationContext context) {
            // BeEsIn is the depth of the direct children. For an element at depth 2 it is 3, and
            // only element nodes at exactly depth 3 are dispatched; text, whitespace and deeper
            // nodes are passed over.
            int BeEsIn = context.XmlTextReader.Depth+1;
            // A self-closing element has no children and no end tag, so reading on would run into
            // the parent's following content.
            if(context.XmlTextReader.IsEmptyElement)
                return;
            // Ends when a node shallower than the children appears, such as the element's own end
            // tag at depth 2 in the example above, and leaves the reader on it.
            do {
                context.XmlTextReader.Read();
                if(context.XmlTextReader.Depth == BeEsIn && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    // Pushes the child's tag name so any entry logged while reading it is
                    // attributed to that tag; the pop after it restores the context for the next
                    // sibling.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unrecognised tag is not fatal: it only adds a warning, and the loop
                    // continues with the next node.
                    if(!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                } else if(context.XmlTextReader.Depth < BeEsIn)
                    break;
            } while(true);
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            // Matches the tag name exactly and case-sensitively. A tag that appears twice
            // overwrites the earlier value, and a tag absent from the input leaves its field
            // unchanged.
            switch(context.XmlTextReader.Name) {
                case "numberEvolution":
                    NumberEvolution = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "replacement":
                    Replacement = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "replacementMode":
                    ReplacementMode = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "languageMode":
                    LanguageMode = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "translationEvolution":
                    TranslationEvolution = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                // Boolean tags go through the bool helper, while the coded fields use the string
                // helper; each tag feeds the field of the same name.
                case "mandatory":
                    Mandatory = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "encryption":
                    Encryption = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "allowsInternalStorage":
                    AllowsInternalStorage = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsDocumentTrackingBarcodes":
                    AllowsDocumentTrackingBarcodes = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsExternalStorage":
                    AllowsExternalStorage = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsHyperlink":
                    AllowsHyperlink = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsTemplate":
                    AllowsTemplate = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                // Returning false makes ReadFromXML log the unknown-tag warning.
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, System.Type defaultType) {
            // A caller can nest this object under its own element name; without an override the
            // class name is used as the tag.
            if(rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MDCObjectTypeVersionOptions");
            }
            // Writes the sdstype attribute with the runtime type's short Name only when a
            // defaultType is given and differs, e.g. a subclass written where this class is
            // expected. It must come straight after WriteStartElement, before any child content.
            if(defaultType != null && !defaultType.Equals(this.GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes all twelve fields in a fixed order. The readers accept them in any order because
        /// they dispatch by name.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context) {
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(NumberEvolution, context, "numberEvolution");
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Replacement, context, "replacement");
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(ReplacementMode, context, "replacementMode");
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(LanguageMode, context, "languageMode");
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(TranslationEvolution, context, "translationEvolution");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(Mandatory, context, "mandatory");
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Encryption, context, "encryption");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AllowsInternalStorage, context, "allowsInternalStorage");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AllowsDocumentTrackingBarcodes, context, "allowsDocumentTrackingBarcodes");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AllowsExternalStorage, context, "allowsExternalStorage");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AllowsHyperlink, context, "allowsHyperlink");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AllowsTemplate, context, "allowsTemplate");
        }

        /// <summary>
        /// Writes an unnamed object, for use where the caller has already written a property name
        /// or is inside an array.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType) {
            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>
        /// Writes the property name itself, so it must be called while the writer is inside an
        /// enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, System.Type defaultType) {
            if(rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
                context.JsonTextWriter.WritePropertyName("MDCObjectTypeVersionOptions");
            }
            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Uses the same twelve names as the XML form, so the two formats share their keys.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context) {
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(NumberEvolution, context, "numberEvolution");
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Replacement, context, "replacement");
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(ReplacementMode, context, "replacementMode");
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(LanguageMode, context, "languageMode");
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(TranslationEvolution, context, "translationEvolution");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(Mandatory, context, "mandatory");
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Encryption, context, "encryption");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AllowsInternalStorage, context, "allowsInternalStorage");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AllowsDocumentTrackingBarcodes, context, "allowsDocumentTrackingBarcodes");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AllowsExternalStorage, context, "allowsExternalStorage");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AllowsHyperlink, context, "allowsHyperlink");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AllowsTemplate, context, "allowsTemplate");
        }
        
        public virtual void ReadFromJSON(DeserializationContext context) {
            // Stops when it reaches the object's EndObject and does not read past it, so the
            // caller is left on that token.
            do {
                if(context.JsonTextReader.TokenType is Newtonsoft.Json.JsonToken.EndObject)
                    break;
                // Tokens other than property names, such as an opening StartObject, are only
                // stepped over by the Read below.
                if(context.JsonTextReader.TokenType is Newtonsoft.Json.JsonToken.PropertyName) {
                    // For an unknown name, such as the sdstype that WriteToJSON may write, Skip
                    // passes over the whole value, including any nested object or array. Its inner
                    // tokens are therefore never taken for this object's properties or its
                    // EndObject.
                    if(!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            } while(true);
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
            // Value holds the property name here because ReadFromJSON calls this only on a
            // PropertyName token.
            switch (context.JsonTextReader.Value.ToString()) {
                case "numberEvolution":
                    NumberEvolution = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "replacement":
                    Replacement = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "replacementMode":
                    ReplacementMode = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "languageMode":
                    LanguageMode = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "translationEvolution":
                    TranslationEvolution = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "mandatory":
                    Mandatory = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "encryption":
                    Encryption = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "allowsInternalStorage":
                    AllowsInternalStorage = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsDocumentTrackingBarcodes":
                    AllowsDocumentTrackingBarcodes = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsExternalStorage":
                    AllowsExternalStorage = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsHyperlink":
                    AllowsHyperlink = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowsTemplate":
                    AllowsTemplate = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                // False sends ReadFromJSON down the Skip path with no ErrorBag entry, unlike the
                // XML reader, which logs a warning.
                default:
                    return false;
            }
        }

    }
}
#pragma warning restore 108, 114
