/*
 * Holds two letter-coded strings and two MCode references and moves them to and from XML and JSON
 * through the context's reader or writer. ReadFromXML and ReadFromJSON walk the children and let
 * the Elem methods assign fields by name. The write methods open the element or object, tag a
 * differing runtime type with sdstype, and let the Elem methods write the fields in a fixed order.
 * The MCode fields are nested messages: they are copied through their own type's constructor, read
 * with ReadCompatibleObject and written with WriteMessageInElement, while the strings are handled
 * as plain values.
 */
#pragma warning disable 108, 114
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.NamingConventions", "RCS1036:Remove redundant empty line.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.NamingConventions", "RCS1213:Remove unused member declaration.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Minor Code Smell", "S1186:Methods should not be empty", Justification = "Generated Code")]
    [System.Serializable()]
    public class MDCObjectTypeWebDAVOptions : IMessage {
        
        /// <summary>
        /// Codes for Type, gathered in ALL_TYPE; no method in this class checks Type against them.
        /// </summary>
        public static readonly string TYPE_FILE = "F";
        
        public static readonly string TYPE_DIRECTORY = "D";
        
        public static readonly string[] ALL_TYPE = 
                new string[] {
                        TYPE_FILE,
                        TYPE_DIRECTORY};
        
        /// <summary>
        /// Codes for FileVersioningPolicy, the only string here that is read and written with the
        /// optional helpers, so it may stay null.
        /// </summary>
        public static readonly string FILEVERSIONINGPOLICY_MINOR = "I";
        
        public static readonly string FILEVERSIONINGPOLICY_MAJOR = "A";
        
        public static readonly string FILEVERSIONINGPOLICY_REPLACE = "R";
        
        public static readonly string[] ALL_FILEVERSIONINGPOLICY = 
                new string[] {
                        FILEVERSIONINGPOLICY_MINOR,
                        FILEVERSIONINGPOLICY_MAJOR,
                        FILEVERSIONINGPOLICY_REPLACE};

        /// <remarks/>
        public string Type;

        /// <remarks/>
        public string FileVersioningPolicy;

        /// <remarks/>
        public MCode SubfolderObjectType;

        /// <remarks/>
        public MCode FileObjectType;

        /// <remarks/>
        public MDCObjectTypeWebDAVOptions() {
            // The initializer is empty, so both strings and both MCode fields start null.
            InitializeSpecificFields();
        }
    
        /// <remarks/>
        public MDCObjectTypeWebDAVOptions(MDCObjectTypeWebDAVOptions toCopy) {
            this.Type = toCopy.Type;

            this.FileVersioningPolicy = toCopy.FileVersioningPolicy;

            // Each MCode is cloned through Activator.CreateInstance, which calls the constructor
            // of its runtime type that takes the original, so a subclass stays a subclass. That
            // type needs such a constructor, or CreateInstance throws MissingMethodException; a
            // null reference stays null.
            this.SubfolderObjectType = (toCopy.SubfolderObjectType != null) ? (MCode)Activator.CreateInstance(toCopy.SubfolderObjectType.GetType(), toCopy.SubfolderObjectType) : null;

            this.FileObjectType = (toCopy.FileObjectType != null) ? (MCode)Activator.CreateInstance(toCopy.FileObjectType.GetType(), toCopy.FileObjectType) : null;
        
        }
        
        /// <remarks/>
        public virtual void Initialize() {
            InitializeSpecificFields();
        }
    
        /// <remarks/>
        private void InitializeSpecificFields() {}
        
        /// <summary>
        /// Reads the object from XML with the provided <c>DeserializationContext</c>.
        /// </summary>
        /// <param name="context">context containing the xml <c>XmlReader</c>.</param>
        public virtual void ReadFromXML(DeserializationContext context) {
            // Only elements exactly one level below the current element are dispatched. The first
            // shallower node, the element's own end tag, ends the loop.
            int BeEsIn = context.XmlTextReader.Depth+1;
            // Returns at once for a self-closing element, which has no end tag for the loop to
            // stop on.
            if(context.XmlTextReader.IsEmptyElement)
                return;
            do {
                context.XmlTextReader.Read();
                if(context.XmlTextReader.Depth == BeEsIn && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag only adds a warning under the tag name pushed just before.
                    if(!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                } else if(context.XmlTextReader.Depth < BeEsIn)
                    break;
            } while(true);
        }

        /// <remarks/>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch(context.XmlTextReader.Name) {
                case "type":
                    Type = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "fileVersioningPolicy":
                    // Read with the optional helper, matching WriteOptionalStringInElement below,
                    // unlike the mandatory Type.
                    FileVersioningPolicy = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "subfolderObjectType":
                    // ReadCompatibleObject is given MCode as the expected type and its result is
                    // cast to MCode; the element name decides which field receives it.
                    SubfolderObjectType = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "fileObjectType":
                    FileObjectType = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }

        /// <remarks/>
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, System.Type defaultType) {
            if(rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MDCObjectTypeWebDAVOptions");
            }
            // Writes sdstype only when defaultType is given and differs from the runtime type, and
            // before any child element.
            if(defaultType != null && !defaultType.Equals(this.GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <remarks/>
        protected virtual void WriteToXMLElem(SerializationContext context) {
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Type, context, "type");
            ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(FileVersioningPolicy, context, "fileVersioningPolicy");
            // Both MCode fields are written as nested message elements with MCode as the declared
            // type, the same type ReadFromXMLElem passes when reading them back.
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(SubfolderObjectType, context, "subfolderObjectType", typeof(MCode));
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(FileObjectType, context, "fileObjectType", typeof(MCode));
        }

        /// <remarks/>
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType) {
            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <remarks/>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, System.Type defaultType) {
            // Writes the property name itself, so the writer must be inside an enclosing object.
            if(rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
                context.JsonTextWriter.WritePropertyName("MDCObjectTypeWebDAVOptions");
            }
            context.JsonTextWriter.WriteStartObject();
            if(defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <remarks/>
        protected virtual void WriteToJSONElem(SerializationContext context) {
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Type, context, "type");
            ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(FileVersioningPolicy, context, "fileVersioningPolicy");
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(SubfolderObjectType, context, "subfolderObjectType", typeof(MCode));
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(FileObjectType, context, "fileObjectType", typeof(MCode));
        }
        
        /// <remarks/>
        public virtual void ReadFromJSON(DeserializationContext context) {
            // Stops on the object's EndObject. The value of an unknown property, sdstype included,
            // is skipped whole, so its nested tokens are not read as this object's.
            do {
                if(context.JsonTextReader.TokenType is Newtonsoft.Json.JsonToken.EndObject)
                    break;
                if(context.JsonTextReader.TokenType is Newtonsoft.Json.JsonToken.PropertyName) {
                    if(!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            } while(true);
        }

        /// <remarks/>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
            switch (context.JsonTextReader.Value.ToString()) {
                case "type":
                    Type = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "fileVersioningPolicy":
                    FileVersioningPolicy = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "subfolderObjectType":
                    // Moves the reader off the property name onto the value before
                    // ReadCompatibleObject; the string branches make no such call here.
                    context.JsonTextReader.Read();
                    SubfolderObjectType = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "fileObjectType":
                    context.JsonTextReader.Read();
                    FileObjectType = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // False sends ReadFromJSON to Skip with no warning logged.
                default:
                    return false;
            }
        }

    }
}
#pragma warning restore 108, 114
