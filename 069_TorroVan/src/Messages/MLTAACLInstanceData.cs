/*
 * Holds one ACL instance (a code, the ACL it refers to and a list of role entries) and converts it
 * to and from XML and JSON. WriteToXML opens the element and WriteToXMLElem emits the "code",
 * "acl" and "roles" children. ReadFromXML walks the direct children and hands each tag name to
 * ReadFromXMLElem. The JSON methods mirror this with property names. The Elem methods are virtual,
 * so a derived type can override them to handle extra tags, and each role entry serializes itself
 * through its own WriteToXML or WriteToJSON call.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;

namespace TorroVan.Messages {
    /// <summary>
    /// An instance of ACL 
    /// </summary>
    [Serializable]
    public class MLTAACLInstanceData : IMessage {


        /// <summary>
        /// ACL code
        /// </summary>
        public MCode Code;

        /// <summary>
        /// ACL
        /// </summary>
        public MCode Acl;

        /// <summary>
        /// For each role, the list
        /// of users owning this role
        /// </summary>
        public IList<MLTAACLRoleInstanceData> Roles = new List<MLTAACLRoleInstanceData>();

        /// <summary>
        /// Default constructor of MLTAACLInstanceData.
        /// </summary>
        public MLTAACLInstanceData() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Value copy constructor of MLTAACLInstanceData.
        /// </summary>
        /// <param name="toCopy"> object to be copied </param>
        public MLTAACLInstanceData(MLTAACLInstanceData toCopy) {
            // Activator.CreateInstance with the runtime type and the source object invokes that
            // type's one-argument constructor, so a Code held as an MCode subclass is copied as
            // that subclass. A type without such a constructor makes this throw
            // MissingMethodException. Null stays null.
            Code = (toCopy.Code != null) ? (MCode) Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
            Acl = (toCopy.Acl != null) ? (MCode) Activator.CreateInstance(toCopy.Acl.GetType(), toCopy.Acl) : null;
            // A new list holding the same role objects: adding or removing roles on the copy
            // leaves toCopy's list alone, but the role entries themselves are shared between both.
            Roles = new List<MLTAACLRoleInstanceData>(toCopy.Roles);
        }

        /// <summary>
        /// Method Initialize
        /// </summary>
        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Shared by the default constructor and Initialize. It has no statements, so neither one
        /// changes any field beyond the declared initializers.
        /// </summary>
        private void InitializeSpecificFields() {
        }

        /// <inheritdoc/>
        public virtual void ReadFromXML(DeserializationContext context) {
            // Direct children sit one level below the current element. For a root at depth 0, only
            // elements at depth 1 are dispatched, and deeper nodes are passed over by this loop.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so reading on would move the
            // reader onto whatever node follows it.
            if (context.XmlTextReader.IsEmptyElement) {

                return;
            }

            while (true) {
                context.XmlTextReader.Read();
                // Each child tag gets its own error context, so a warning names the tag it came
                // from. An unknown tag only adds a warning and reading continues.
                if (context.XmlTextReader.Depth==depth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth<depth) {
                    // A node shallower than the children, such as this element's end tag, means
                    // every child has been seen. The reader is left on that node.
                    break;
                }
            }
        }

        /// <inheritdoc/>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {

            // The switch matches tag names case-sensitively, so "Code" would not match and falls
            // through to false.
            switch (context.XmlTextReader.Name) {
                case "code":
                    Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "acl":
                    Acl = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "roles":
                    // The existing Roles list is passed in rather than reassigned, with "role" as
                    // the tag expected for each item inside "roles".
                    ListTools<MLTAACLRoleInstanceData>.ReadListInElement(Roles, context, "role", typeof(MLTAACLRoleInstanceData));
                    return true;
            }

            return false; // Tag not Found
        }

        /// <inheritdoc/>
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MLTAACLInstanceData"); // Default tag name
            }

            // The runtime type name goes into an "sdstype" attribute only when the caller expected
            // a different type. A subclass written with defaultType typeof(MLTAACLInstanceData)
            // gets the attribute, while a null defaultType never adds it.
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <inheritdoc/>
        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            XMLTools.WriteMessageInElement(Acl, context, "acl", typeof(MCode));
            // The roles wrapper is written even for an empty list, giving an empty "roles"
            // element. Each entry is written under "role" with its own sdstype check against
            // MLTAACLRoleInstanceData.
            context.XmlTextWriter.WriteStartElement("roles");
            foreach (MLTAACLRoleInstanceData elem in Roles) {
                elem.WriteToXML(context, "role", typeof(MLTAACLRoleInstanceData));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <inheritdoc/>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
            // Writes an unnamed object, the form used for array items such as the roles below. The
            // overload taking rootTagOverride writes the object as a named property instead.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc/>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
                context.JsonTextWriter.WritePropertyName("MLTAACLInstanceData"); // Default tag name
            }

            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc/>
        protected virtual void WriteToJSONElem(SerializationContext context) {
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            JSONTools.WriteMessageInElement(Acl, context, "acl", typeof(MCode));
            // The roles array is present even when empty, and each role is written as an unnamed
            // object.
            context.JsonTextWriter.WritePropertyName("roles");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLTAACLRoleInstanceData elem in Roles) {
                elem.WriteToJSON(context, typeof(MLTAACLRoleInstanceData));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        /// <inheritdoc/>
        public virtual void ReadFromJSON(DeserializationContext context) {
            // Runs until the closing brace of this object. Tokens other than property names are
            // only stepped over.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                    if (!ReadFromJSONElem(context)) {
                        // For an unrecognized property, Skip moves past its whole value, including
                        // nested objects or arrays, so the Read below lands on the next property
                        // or the end.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <inheritdoc/>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {

            // While the reader sits on a PropertyName token, Value holds the property name.
            switch (context.JsonTextReader.Value.ToString()) {
                case "code":
                    // The reader is moved from the property name onto its value before the object
                    // reader runs.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "acl":
                    context.JsonTextReader.Read();
                    Acl = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "roles":
                    // Unlike the code and acl cases, no Read is done here before the reader is
                    // handed to the list helper.
                    ListTools<MLTAACLRoleInstanceData>.ReadListInJsonElement(Roles, context, "role", typeof(MLTAACLRoleInstanceData));
                    return true;
            }

            return false;
        }
    }
}
