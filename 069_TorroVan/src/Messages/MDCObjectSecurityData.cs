/*
 * Holds the security data of one object: an MCode in AclInstance and an
 * MAccessControlListInstanceData in AclInstanceData. The class copies itself and converts to and
 * from XML and JSON. WriteToXML and both WriteToJSON overloads open the element or object, add an
 * sdstype marker when the runtime type differs from the expected one, and delegate field output to
 * the protected *Elem writers. The read methods dispatch each child name to the *Elem readers,
 * which return false for names they do not know. MDCObjectSecurityDataUpdate derives from this
 * class and builds on those virtual methods, so tag names here shape its format too.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MDCObjectSecurityData : IMessage {
    public MCode AclInstance;
    public MAccessControlListInstanceData AclInstanceData;

        public MDCObjectSecurityData() {
            InitializeSpecificFields();
        }

        public MDCObjectSecurityData(MDCObjectSecurityData toCopy) {
        // Each nested message is copied through a constructor of its own runtime type that takes
        // the source, which keeps subclasses intact. A null field stays null.
        AclInstance = toCopy.AclInstance!=null ? ((MCode)Activator.CreateInstance(toCopy.AclInstance.GetType(), new object[] {toCopy.AclInstance})): null;
        AclInstanceData = toCopy.AclInstanceData!=null ? ((MAccessControlListInstanceData)Activator.CreateInstance(toCopy.AclInstanceData.GetType(), new object[] {toCopy.AclInstanceData})): null;
        }

        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Holds no statements, so Initialize leaves both fields as they are.
        /// </summary>
        private void InitializeSpecificFields() {
        }

        public virtual void ReadFromXML(DeserializationContext context) {
            // With the start tag at depth d, only elements at depth d+1 reach ReadFromXMLElem.
            // Because that call is virtual, a subclass instance dispatches to its override. The
            // loop stops at the first node shallower than d+1, which is the matching end tag.
            int elemDepth = context.XmlTextReader.Depth + 1;

            if (context.XmlTextReader.IsEmptyElement) {
                return;
            }

            while (true) {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == elemDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    bool foundName = ReadFromXMLElem(context);
                    if (!foundName) {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < elemDepth) {
                    break;
                }
            }
        }

        /// <summary>
        /// Returns true only for names it consumed. A subclass override calls this first and tries
        /// its own names when it gets false, so a false result here is not yet an unknown tag.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch (context.XmlTextReader.Name) {
            case "aclInstance": {
                AclInstance = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            }
            case "aclInstanceData": {
                AclInstanceData = (MAccessControlListInstanceData)XMLTools.ReadCompatibleObject(context, typeof(MAccessControlListInstanceData));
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
            context.XmlTextWriter.WriteStartElement("MDCObjectSecurityData");
            }
            // For example, a MDCObjectSecurityDataUpdate written with defaultType
            // MDCObjectSecurityData gets sdstype "MDCObjectSecurityDataUpdate".
            if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Subclass writers call this before writing their own fields, so these two elements always
        /// come first.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMessageInElement(AclInstance, context, "aclInstance", typeof(MCode));
            XMLTools.WriteMessageInElement(AclInstanceData, context, "aclInstanceData", typeof(MAccessControlListInstanceData));
        } 
        /// <summary>
        /// Writes a bare object without a property name, as needed when the message sits in an
        /// array or is the root value.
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
            context.JsonTextWriter.WritePropertyName("MDCObjectSecurityData");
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
            JSONTools.WriteMessageInElement(AclInstance, context, "aclInstance", typeof(MCode));
            JSONTools.WriteMessageInElement(AclInstanceData, context, "aclInstanceData", typeof(MAccessControlListInstanceData));
        } 

        /// <summary>
        /// Each known property's reader must stop on the last token of its value, or an inner
        /// EndObject would end this loop early. An unknown property's value is passed over by Skip.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context) {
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
            // Both cases step from the property name onto its value before the object reader runs.
            switch ((string)context.JsonTextReader.Value) {
            case "aclInstance": {
                context.JsonTextReader.Read();
                AclInstance = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            }
            case "aclInstanceData": {
                context.JsonTextReader.Read();
                AclInstanceData = (MAccessControlListInstanceData)JSONTools.ReadCompatibleObject(context, typeof(MAccessControlListInstanceData));
                return true;
            }
            default:
                return false;
            }
        }
    }
}
