/*
 * Carries an extension's settings on top of the inherited extension configuration: eight required
 * Allow flags, two optional flags, five optional strings and one required quota flag, moved to and
 * from XML and JSON. Each reader walks the child elements or properties of its object and hands
 * every name to a switch that first lets the base class claim it. Each writer emits the base
 * fields and then these sixteen in a fixed order. A field whose tag is absent keeps the value it
 * already had, so on a new instance it stays false or null. The copy constructor assigns all
 * sixteen fields directly.
 */
namespace TorroVan.Messages {
    using TorroVan.LowLevel;
    using Newtonsoft.Json;
    using System;
    using System.Xml;
    
    
    [System.SerializableAttribute()]
    public class MOCRExtensionConfiguration : MExtensionConfiguration {
        
        /// <summary>
        /// The Allow flags are plain bools read and written through the mandatory-bool helpers;
        /// each is always written, and a missing tag on read leaves the flag unchanged.
        /// </summary>
        public bool AllowSharepoint;
        
        public bool AllowDropBox;
        
        public bool AllowThereforeOnline;
        
        public bool AllowGoogleDrive;
        
        public bool AllowOneDrive;
        
        public bool AllowEvernote;
        
        public bool AllowBox;
        
        public bool AllowMail;
        
        /// <summary>
        /// Nullable, so null can mean the setting was not given; both this and StoreOnMEAP go
        /// through the optional-bool helpers in each format.
        /// </summary>
        public Nullable<bool> StoreCredentials;
        
        public Nullable<bool> StoreOnMEAP;
        
        /// <summary>
        /// The five string settings may be null and use the optional-string helpers on read and
        /// write.
        /// </summary>
        public string SharepointServer;
        
        public string SharepointDatabase;
        
        public string ThereforeServer;
        
        public string ThereforeTenant;
        
        public string IcwrapperPath;
        
        /// <summary>
        /// A plain bool handled like the Allow flags, but placed after the string settings in both
        /// writers' output, making it the last field written.
        /// </summary>
        public bool UnlimitedCompanyQuota;

        public MOCRExtensionConfiguration() : 
                base() {
            this.InitializeSpecificFields();
        }

        public MOCRExtensionConfiguration(MOCRExtensionConfiguration toCopy) : 
                base(toCopy) {
            // Every field is a value type or a string, so direct assignment yields an independent
            // copy: .NET strings cannot be changed in place, and the nullable flags carry over
            // their null or value as is.
            this.AllowSharepoint = toCopy.AllowSharepoint;
            this.AllowDropBox = toCopy.AllowDropBox;
            this.AllowThereforeOnline = toCopy.AllowThereforeOnline;
            this.AllowGoogleDrive = toCopy.AllowGoogleDrive;
            this.AllowOneDrive = toCopy.AllowOneDrive;
            this.AllowEvernote = toCopy.AllowEvernote;
            this.AllowBox = toCopy.AllowBox;
            this.AllowMail = toCopy.AllowMail;
            this.StoreCredentials = toCopy.StoreCredentials;
            this.StoreOnMEAP = toCopy.StoreOnMEAP;
            this.SharepointServer = toCopy.SharepointServer;
            this.SharepointDatabase = toCopy.SharepointDatabase;
            this.ThereforeServer = toCopy.ThereforeServer;
            this.ThereforeTenant = toCopy.ThereforeTenant;
            this.IcwrapperPath = toCopy.IcwrapperPath;
            this.UnlimitedCompanyQuota = toCopy.UnlimitedCompanyQuota;
        }

        public override void Initialize() {
            base.Initialize();
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        public override void ReadFromXML(DeserializationContext context) {
            // rootDepth is the depth of this element's direct children: a configuration element at
            // depth 1 gives 2, its field tags are read at depth 2, and the first node back at
            // depth 1, its end tag, stops the loop.
            int rootDepth = (context.XmlTextReader.Depth + 1);
            // A self-closing element has no children and no end tag, so returning here leaves the
            // reader on it instead of letting the first Read step onto the following node.
            if (context.XmlTextReader.IsEmptyElement) {
                return;
            }
            for (
            ; (true); 
            ) {
                context.XmlTextReader.Read();
                // Only element nodes at child depth reach the dispatcher; text, comments and
                // nested content a field reader did not consume are passed over.
                if ((context.XmlTextReader.Depth == rootDepth)) {
                    if ((context.XmlTextReader.NodeType == XmlNodeType.Element)) {
                        // The pushed name labels any entry added to the error bag while this field
                        // is read, including the unknown-tag warning below; popping afterwards
                        // restores the parent context.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        bool handled = this.ReadFromXMLElem(context);
                        if ((handled == false)) {
                            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                        }
                        context.ErrorBag.PopContext();
                    }
                }
                else {
                    // A depth above the children can only be this element's end tag, so the loop
                    // stops with the reader on it.
                    if ((context.XmlTextReader.Depth < rootDepth)) {
                        break;
                    }
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context) {
            // Tags handled by the base configuration are claimed first and never reach this
            // switch, even if a name below matches.
            if (base.ReadFromXMLElem(context)) {
                return true;
            }
            // Names match exactly and case-sensitively; a tag spelled "AllowBox" instead of
            // "allowBox" falls to default and is reported as unknown.
            switch (context.XmlTextReader.Name) {
                case "allowSharepoint":
                    // Mandatory-bool reads return a plain bool, while the optional reads further
                    // down return a nullable bool or a string that may be null.
                    this.AllowSharepoint = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowDropBox":
                    this.AllowDropBox = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowThereforeOnline":
                    this.AllowThereforeOnline = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowGoogleDrive":
                    this.AllowGoogleDrive = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowOneDrive":
                    this.AllowOneDrive = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowEvernote":
                    this.AllowEvernote = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowBox":
                    this.AllowBox = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowMail":
                    this.AllowMail = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "storeCredentials":
                    this.StoreCredentials = ZalmeZa.Tools.XMLTools.ReadOptionalBoolInElement(context);
                    return true;
                case "storeOnMEAP":
                    this.StoreOnMEAP = ZalmeZa.Tools.XMLTools.ReadOptionalBoolInElement(context);
                    return true;
                case "sharepointServer":
                    this.SharepointServer = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "sharepointDatabase":
                    this.SharepointDatabase = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "thereforeServer":
                    this.ThereforeServer = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "thereforeTenant":
                    this.ThereforeTenant = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "icwrapperPath":
                    this.IcwrapperPath = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "unlimitedCompanyQuota":
                    this.UnlimitedCompanyQuota = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                // Returning false makes ReadFromXML log a warning for the tag; the element's
                // content is then passed over by the depth check.
                default:
                    return false;
            }
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if ((rootTagOverride != null)) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MOCRExtensionConfiguration");
            }
            // The type attribute is added only when a default type was supplied and the runtime
            // type differs, e.g. a subclass written with defaultType MOCRExtensionConfiguration;
            // it must precede WriteToXMLElem, since attributes cannot follow child elements.
            if (((defaultType != null) 
                        && (defaultType.Equals(this.GetType()) == false))) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context) {
            // Base fields are written first and then the sixteen fields in the order below; the
            // reader matches by name, so documents listing the tags in another order read the
            // same.
            base.WriteToXMLElem(context);
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowSharepoint, context, "allowSharepoint");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowDropBox, context, "allowDropBox");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowThereforeOnline, context, "allowThereforeOnline");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowGoogleDrive, context, "allowGoogleDrive");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowOneDrive, context, "allowOneDrive");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowEvernote, context, "allowEvernote");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowBox, context, "allowBox");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.AllowMail, context, "allowMail");
            // The optional helpers receive the nullable or string value as is, including null.
            ZalmeZa.Tools.XMLTools.WriteOptionalBoolInElement(this.StoreCredentials, context, "storeCredentials");
            ZalmeZa.Tools.XMLTools.WriteOptionalBoolInElement(this.StoreOnMEAP, context, "storeOnMEAP");
            ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.SharepointServer, context, "sharepointServer");
            ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.SharepointDatabase, context, "sharepointDatabase");
            ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.ThereforeServer, context, "thereforeServer");
            ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.ThereforeTenant, context, "thereforeTenant");
            ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.IcwrapperPath, context, "icwrapperPath");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(this.UnlimitedCompanyQuota, context, "unlimitedCompanyQuota");
        }

        /// <summary>
        /// Writes an unnamed object, for places where a bare value is expected, such as an entry in
        /// a JSON array; the sdstype rule matches the XML writer.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType) {
            context.JsonTextWriter.WriteStartObject();
            if (((defaultType != null) 
                        && (defaultType.Equals(this.GetType()) == false))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a property name before the object, so the caller must already be inside an open
        /// JSON object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if ((rootTagOverride != null)) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MOCRExtensionConfiguration");
            }
            context.JsonTextWriter.WriteStartObject();
            if (((defaultType != null) 
                        && (defaultType.Equals(this.GetType()) == false))) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context) {
            // Uses the same field order and property names as the XML writer, so both formats
            // carry identical keys.
            base.WriteToJSONElem(context);
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowSharepoint, context, "allowSharepoint");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowDropBox, context, "allowDropBox");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowThereforeOnline, context, "allowThereforeOnline");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowGoogleDrive, context, "allowGoogleDrive");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowOneDrive, context, "allowOneDrive");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowEvernote, context, "allowEvernote");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowBox, context, "allowBox");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.AllowMail, context, "allowMail");
            ZalmeZa.Tools.JSONTools.WriteOptionalBoolInElement(this.StoreCredentials, context, "storeCredentials");
            ZalmeZa.Tools.JSONTools.WriteOptionalBoolInElement(this.StoreOnMEAP, context, "storeOnMEAP");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.SharepointServer, context, "sharepointServer");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.SharepointDatabase, context, "sharepointDatabase");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.ThereforeServer, context, "thereforeServer");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.ThereforeTenant, context, "thereforeTenant");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.IcwrapperPath, context, "icwrapperPath");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(this.UnlimitedCompanyQuota, context, "unlimitedCompanyQuota");
        }

        public override void ReadFromJSON(DeserializationContext context) {
            // Runs until the reader lands on an EndObject at the top of the loop and leaves it
            // there; any field reader that stops partway through a nested object would hand this
            // loop that inner EndObject and end reading early.
            while ((context.JsonTextReader.TokenType != JsonToken.EndObject)) {
                if ((context.JsonTextReader.TokenType == JsonToken.PropertyName)) {
                    bool handled = this.ReadFromJSONElem(context);
                    if ((handled == false)) {
                        // Skip on a property name advances over its whole value, so an unknown
                        // property holding an object or array does not stop the loop.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context) {
            if (base.ReadFromJSONElem(context)) {
                return true;
            }
            // On a PropertyName token the reader's Value is the property name itself.
            switch (context.JsonTextReader.Value.ToString()) {
                case "allowSharepoint":
                    // Each helper here is given the reader while it still sits on the property
                    // name, not on the value.
                    this.AllowSharepoint = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowDropBox":
                    this.AllowDropBox = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowThereforeOnline":
                    this.AllowThereforeOnline = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowGoogleDrive":
                    this.AllowGoogleDrive = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowOneDrive":
                    this.AllowOneDrive = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowEvernote":
                    this.AllowEvernote = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowBox":
                    this.AllowBox = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "allowMail":
                    this.AllowMail = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "storeCredentials":
                    this.StoreCredentials = ZalmeZa.Tools.JSONTools.ReadOptionalBoolInElement(context);
                    return true;
                case "storeOnMEAP":
                    this.StoreOnMEAP = ZalmeZa.Tools.JSONTools.ReadOptionalBoolInElement(context);
                    return true;
                case "sharepointServer":
                    this.SharepointServer = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "sharepointDatabase":
                    this.SharepointDatabase = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "thereforeServer":
                    this.ThereforeServer = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "thereforeTenant":
                    this.ThereforeTenant = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "icwrapperPath":
                    this.IcwrapperPath = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "unlimitedCompanyQuota":
                    this.UnlimitedCompanyQuota = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                // Returning false sends ReadFromJSON to skip the property and its value instead of
                // failing.
                default:
                    return false;
            }
        }
    }
}
