/*
 * Carries one role assignment as three codes (role, user and group) and moves them to and from XML
 * and JSON through XMLTools and JSONTools. The readers walk the children of the current element or
 * object and pass each one by name to a switch that fills one field. Names the switch does not
 * know produce a warning in XML and are skipped in JSON. The writers open a root element or object
 * and add an sdstype marker when the runtime type differs from the expected one. They then emit
 * role, user and group in that order.
 */
using System;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages {
    [Serializable]
    public class MAccessControlListRoleInstance:IMessage {

        public MCode Role;
        public MCode User;
        public MCode Group;
        /// <summary>
        /// The initializer does nothing, so a new instance starts with all three codes null.
        /// </summary>
        public MAccessControlListRoleInstance() { InitializeSpecificFields(); }

        /// <summary>
        /// Each non-null code is rebuilt by asking Activator for an instance of its runtime type,
        /// with the source passed as the only constructor argument. That type therefore needs a
        /// constructor accepting an instance of itself. A null code stays null, and a subclass of
        /// MCode keeps its subclass type in the copy.
        /// </summary>
        public MAccessControlListRoleInstance(MAccessControlListRoleInstance toCopy) {
            this.Role = (toCopy.Role!=null)?(MCode)Activator.CreateInstance(toCopy.Role.GetType(),toCopy.Role):null;
            this.User = (toCopy.User!=null)?(MCode)Activator.CreateInstance(toCopy.User.GetType(),toCopy.User):null;
            this.Group = (toCopy.Group!=null)?(MCode)Activator.CreateInstance(toCopy.Group.GetType(),toCopy.Group):null;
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
            // A self-closing root such as <x/> has no children and no end tag, so returning here
            // leaves the reader on that element and every field unchanged.
            if (context.XmlTextReader.IsEmptyElement) return;
            // With the root at depth 2, rootDepth is 3. A <role> at depth 3 is dispatched, nodes
            // at depth 4 or deeper fall through both branches and are passed over, and the root's
            // end tag at depth 2 ends the loop.
            while(true){
                context.XmlTextReader.Read();
                // Root tag closed or child of the root
                if (context.XmlTextReader.Depth == rootDepth 
                    && context.XmlTextReader.NodeType == XmlNodeType.Element){
                    // The element name is pushed before dispatch and popped after, so anything
                    // recorded while reading this child, including the unknown-tag warning,
                    // carries its name. The push and pop must stay paired.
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
                
        /// <summary>
        /// Returns true when the current element name matched a field and was read into it. A
        /// repeated tag overwrites the earlier value. Returning false lets the caller record a
        /// warning without stopping the read.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch (context.XmlTextReader.Name){
                case "role":
                    this.Role = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));                    
                    return true;
                case "user":
                    this.User = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));                    
                    return true;
                case "group":
                    this.Group = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));                    
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// rootTagOverride lets a containing message name the element after its own field; without
        /// it the class name is used.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride!=null){
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }else{
                context.XmlTextWriter.WriteStartElement("MAccessControlListRoleInstance");
            }
            // The attribute is written only when a declared type is given and differs from the
            // runtime type. For example, a subclass written where MAccessControlListRoleInstance
            // is declared gets sdstype set to its own class name. A null defaultType never writes
            // it.
            if (defaultType!=null && !defaultType.Equals(GetType())){
                context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Fields are written as role, user, group, while ReadFromXMLElem matches by name and
        /// accepts them in any order.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMessageInElement(this.Role, context, "role", typeof(MCode));
            XMLTools.WriteMessageInElement(this.User, context, "user", typeof(MCode));
            XMLTools.WriteMessageInElement(this.Group, context, "group", typeof(MCode));
        }
        
        /// <summary>
        /// Writes an unnamed object, for callers that have already written the property name or are
        /// inside an array. The overload below writes the name itself.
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
                context.JsonTextWriter.WritePropertyName("MAccessControlListRoleInstance");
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
            JSONTools.WriteMessageInElement(this.Role, context, "role", typeof(MCode));
            JSONTools.WriteMessageInElement(this.User, context, "user", typeof(MCode));
            JSONTools.WriteMessageInElement(this.Group, context, "group", typeof(MCode));
        }

        /// <summary>
        /// Stops on this object's EndObject and leaves the reader there for the caller. For a
        /// property whose name is not recognised, Skip passes over its value so that value tokens
        /// are not taken for property names.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context) { 
            while (context.JsonTextReader.TokenType != JsonToken.EndObject){
                if ( context.JsonTextReader.TokenType == JsonToken.PropertyName 
                      && !ReadFromJSONElem(context)) {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
            switch (context.JsonTextReader.Value.ToString()){
                case "role":
                    // The reader is on the property name; this Read moves it to the value token
                    // that ReadCompatibleObject starts from.
                    context.JsonTextReader.Read();
                    this.Role = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "user":
                    context.JsonTextReader.Read();
                    this.User = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "group":
                    context.JsonTextReader.Read();
                    this.Group = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }
    } // MAccessControlListRoleInstance
} // TorroVan.Messages
