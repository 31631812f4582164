using System;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages {
    /// <summary>
    /// Simple information about a given association between a user or a group (according to the group field) and a role. It contains simple string representations of user, group and role rather than identifiers. This makes this message more efficient when access is needed especially on a client-side.
    /// </summary>
    [Serializable]
    public class MAccessControlListRoleInstanceLogInfo:IMessage {

        /// <summary>
        /// The role of an access control list instance.
        /// </summary>
        public string Role;
        /// <summary>
        /// Readable name of the user or group holding Role, not an identifier.
        /// </summary>
        public string Assigned;
        /// <summary>
        /// Per the class summary, this tells whether Assigned names a group (true) or a user
        /// (false).
        /// </summary>
        public bool Group;
        public MAccessControlListRoleInstanceLogInfo() { InitializeSpecificFields(); }

        /// <summary>
        /// All fields are strings or bools, so plain assignment gives an independent copy.
        /// </summary>
        public MAccessControlListRoleInstanceLogInfo(MAccessControlListRoleInstanceLogInfo toCopy) {
            this.Role = toCopy.Role;
            this.Assigned = toCopy.Assigned;
            this.Group = toCopy.Group;
        }

        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        public virtual void ReadFromXML(DeserializationContext context) {
            // Depth of element beeing parsed, "+1" for its
            // parameters. We will read until end tag of the message exept
            // in some edge case ["/>"] indicating that element
            // is on the same depth.
            int rootDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag. Fields keep their prior
            // values.
            if (context.XmlTextReader.IsEmptyElement) return;
            while(true){
                context.XmlTextReader.Read();
                // Root tag closed or child of the root
                if (context.XmlTextReader.Depth == rootDepth 
                    && context.XmlTextReader.NodeType == XmlNodeType.Element){
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (! ReadFromXMLElem(context)){
                        // Unknown tags only add a warning, and reading continues with the next
                        // sibling.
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
                
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch (context.XmlTextReader.Name){
                case "role":
                    // All three values are mandatory in the format, but a missing tag is never
                    // reported here. The field simply keeps its previous value.
                    this.Role = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "assigned":
                    this.Assigned = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "group":
                    this.Group = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride!=null){
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }else{
                context.XmlTextWriter.WriteStartElement("MAccessControlListRoleInstanceLogInfo");
            }
            // The type name is written only when the runtime type is not the declared one, so a
            // reader can rebuild a subclass.
            if (defaultType!=null && !defaultType.Equals(GetType())){
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context) {
            // The mandatory writers are used for all three fields, so they are always emitted,
            // with a null Role or Assigned given straight to the writer.
            XMLTools.WriteMandatoryStringInElement(this.Role, context, "role");
            XMLTools.WriteMandatoryStringInElement(this.Assigned, context, "assigned");
            XMLTools.WriteMandatoryBoolInElement(this.Group, context, "group");
        }
        
        /// <summary>
        /// Array-item form without a property name. The overload below writes one under a named
        /// property.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType) { 
            context.JsonTextWriter.WriteStartObject();
            if (defaultType!=null && !defaultType.Equals(GetType())){
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) { 
            if (rootTagOverride!=null){
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }else{
                context.JsonTextWriter.WritePropertyName("MAccessControlListRoleInstanceLogInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if ( defaultType!=null && !defaultType.Equals(GetType())){
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context) {
            JSONTools.WriteMandatoryStringInElement(this.Role, context, "role");
            JSONTools.WriteMandatoryStringInElement(this.Assigned, context, "assigned");
            JSONTools.WriteMandatoryBoolInElement(this.Group, context, "group");
        }

        public virtual void ReadFromJSON(DeserializationContext context) { 
            // Runs until this object's EndObject. Nested values are consumed by the element
            // readers or by Skip.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject){
                if ( context.JsonTextReader.TokenType == JsonToken.PropertyName 
                      && !ReadFromJSONElem(context)) {
                    // Skip passes over the whole value of an unknown property, so nested EndObject
                    // tokens do not stop this loop.
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
            // Value is the property name, because dispatch happens only on PropertyName tokens.
            switch (context.JsonTextReader.Value.ToString()){
                case "role":
                    // Unlike the object readers, no Read is done first, so this helper is handed
                    // the reader still on the property name.
                    this.Role = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "assigned":
                    this.Assigned = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "group":
                    this.Group = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                default:
                    return false;
            }
        }
    } // MAccessControlListRoleInstanceLogInfo
} // TorroVan.Messages
