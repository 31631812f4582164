/*
 * Carries one change-log record for an object's security settings. The record holds two nested
 * MValueChangeInfo messages and two lists of role assignment entries, one for created assignments
 * and one for deleted ones. The copy constructor deep-copies the nested messages, and the class
 * reads and writes itself as XML and JSON. The public write methods open the element or object,
 * add an sdstype marker when needed, and hand over to the protected *Elem writers, which emit the
 * fields in a fixed order. The read methods walk the input and pass each child name to the
 * matching *Elem reader.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MDCObjectSecurityChangeLogInfo : IMessage {
    public MValueChangeInfo Recursive;
    public MValueChangeInfo Acl;
    /// <summary>
    /// Both lists start empty rather than null, so the write loops can iterate them on a freshly
    /// built instance.
    /// </summary>
    public IList<MAccessControlListRoleInstanceLogInfo> CreatedRoleAssignements = new List<MAccessControlListRoleInstanceLogInfo>();
    public IList<MAccessControlListRoleInstanceLogInfo> DeletedRoleAssignements = new List<MAccessControlListRoleInstanceLogInfo>();

        public MDCObjectSecurityChangeLogInfo() {
            InitializeSpecificFields();
        }

        public MDCObjectSecurityChangeLogInfo(MDCObjectSecurityChangeLogInfo toCopy) {
        // The copy is built through the runtime type of the source, so a subclass instance stays a
        // subclass. That type needs a public constructor taking one instance, or CreateInstance
        // throws. A null source field stays null.
        Recursive = toCopy.Recursive!=null ? ((MValueChangeInfo)Activator.CreateInstance(toCopy.Recursive.GetType(), new object[] {toCopy.Recursive})): null;
        Acl = toCopy.Acl!=null ? ((MValueChangeInfo)Activator.CreateInstance(toCopy.Acl.GetType(), new object[] {toCopy.Acl})): null;
        // The new list holds the same element references as the source. The two instances share
        // their entries, but adding or removing items in one list leaves the other unchanged.
        CreatedRoleAssignements = new List<MAccessControlListRoleInstanceLogInfo>(toCopy.CreatedRoleAssignements);
        DeletedRoleAssignements = new List<MAccessControlListRoleInstanceLogInfo>(toCopy.DeletedRoleAssignements);
        }

        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Holds no statements, so Initialize changes no field, and a new instance keeps null
        /// nested messages and empty lists.
        /// </summary>
        private void InitializeSpecificFields() {
        }

        public virtual void ReadFromXML(DeserializationContext context) {
            // Expects the reader on this message's start tag. For example, a start tag at depth 2
            // gives elemDepth 3: children at depth 3 are dispatched, deeper nodes such as the
            // inside of an unknown tag pass through untouched, and the end tag at depth 2 ends the
            // loop.
            int elemDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no end tag, so without this return the loop would read on
            // into the content that follows.
            if (context.XmlTextReader.IsEmptyElement) {
                return;
            }

            while (true) {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == elemDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    // The tag name is pushed so that entries recorded while reading this child
                    // carry it, and every push is matched by the pop below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    bool foundName = ReadFromXMLElem(context);
                    if (!foundName) {
                        // An unknown tag only adds a warning, and the depth test above skips its
                        // content, so reading continues.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < elemDepth) {
                    break;
                }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch (context.XmlTextReader.Name) {
            case "recursive": {
                Recursive = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                return true;
            }
            case "acl": {
                Acl = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
                return true;
            }
            case "createdRoleAssignements": {
                // This item tag must match the one WriteToXMLElem uses for the same list, or
                // written entries will not be found when read back.
                ListTools<MAccessControlListRoleInstanceLogInfo>.ReadListInElement(CreatedRoleAssignements, context, "createRoleAssignement", typeof(MAccessControlListRoleInstanceLogInfo));
                return true;
            }
            case "deletedRoleAssignements": {
                ListTools<MAccessControlListRoleInstanceLogInfo>.ReadListInElement(DeletedRoleAssignements, context, "deletedRoleAssignement", typeof(MAccessControlListRoleInstanceLogInfo));
                return true;
            }
            default:
                return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
            context.XmlTextWriter.WriteStartElement("MDCObjectSecurityChangeLogInfo");
            }
            // The runtime class name is written only when it differs from the type the reader will
            // expect, such as a subclass written where defaultType is this class. When defaultType
            // is null, no marker is written.
            if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMessageInElement(Recursive, context, "recursive", typeof(MValueChangeInfo));
            XMLTools.WriteMessageInElement(Acl, context, "acl", typeof(MValueChangeInfo));
            // Each list container is written even when empty, holding one child element per entry.
            context.XmlTextWriter.WriteStartElement("createdRoleAssignements");
        foreach (MAccessControlListRoleInstanceLogInfo i1 in CreatedRoleAssignements) {
            i1.WriteToXML(context, "createRoleAssignement", typeof(MAccessControlListRoleInstanceLogInfo));
        }
        context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("deletedRoleAssignements");
        foreach (MAccessControlListRoleInstanceLogInfo i1 in DeletedRoleAssignements) {
            i1.WriteToXML(context, "deletedRoleAssignement", typeof(MAccessControlListRoleInstanceLogInfo));
        }
        context.XmlTextWriter.WriteEndElement();
        } 

        /// <summary>
        /// This overload writes a bare object with no property name, the form used for array items
        /// like the role assignment entries. The other overload writes a property name first, for
        /// use inside an enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
        context.JsonTextWriter.WriteStartObject();
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
        WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
            context.JsonTextWriter.WritePropertyName("MDCObjectSecurityChangeLogInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context) {
            JSONTools.WriteMessageInElement(Recursive, context, "recursive", typeof(MValueChangeInfo));
            JSONTools.WriteMessageInElement(Acl, context, "acl", typeof(MValueChangeInfo));
            context.JsonTextWriter.WritePropertyName("createdRoleAssignements");
            context.JsonTextWriter.WriteStartArray();
        foreach (MAccessControlListRoleInstanceLogInfo i1 in CreatedRoleAssignements) {
            i1.WriteToJSON(context, typeof(MAccessControlListRoleInstanceLogInfo));
        }
        context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("deletedRoleAssignements");
            context.JsonTextWriter.WriteStartArray();
        foreach (MAccessControlListRoleInstanceLogInfo i1 in DeletedRoleAssignements) {
            i1.WriteToJSON(context, typeof(MAccessControlListRoleInstanceLogInfo));
        }
        context.JsonTextWriter.WriteEndArray();
        } 

        public virtual void ReadFromJSON(DeserializationContext context) {
            // Loops until this object's closing brace. Every property reader must leave the reader
            // on the last token of its value, because an unconsumed nested EndObject would end the
            // loop early. For an unknown name, Skip moves over that property's value.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                    bool foundName = ReadFromJSONElem(context);
                    if (!foundName) {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context) {
        // The reader is still on the property name here. The object cases step onto the value
        // before reading it, while the list cases hand the reader over unmoved.
        switch ((string)context.JsonTextReader.Value) {
        case "recursive": {
            context.JsonTextReader.Read();
            Recursive = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
            return true;
        }
        case "acl": {
            context.JsonTextReader.Read();
            Acl = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context, typeof(MValueChangeInfo));
            return true;
        }
        case "createdRoleAssignements": {
            ListTools<MAccessControlListRoleInstanceLogInfo>.ReadListInJsonElement(CreatedRoleAssignements, context, "createRoleAssignement", typeof(MAccessControlListRoleInstanceLogInfo));
            return true;
        }
        case "deletedRoleAssignements": {
            ListTools<MAccessControlListRoleInstanceLogInfo>.ReadListInJsonElement(DeletedRoleAssignements, context, "deletedRoleAssignement", typeof(MAccessControlListRoleInstanceLogInfo));
            return true;
        }
        default:
            return false;
        }
        }
    }
}
