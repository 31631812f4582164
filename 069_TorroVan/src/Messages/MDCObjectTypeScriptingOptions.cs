/*
 * Holds a relative script path and eighteen boolean flags, and converts them to and from XML and
 * JSON through the reader and writer carried by a serialization or deserialization context.
 * Writing starts at a public method (WriteToXML or either WriteToJSON) that opens an element or
 * object, may add an "sdstype" marker naming the runtime type, calls a protected method that emits
 * every field in a fixed order, and then closes. Reading runs a loop over child elements or
 * properties and hands each name to a protected switch, which stores the value and returns true,
 * or returns false for a name it does not know. The per-field methods are protected and virtual,
 * so a subclass can override them to add fields and still reuse the outer loops. Each field uses
 * the same lowercase-initial name in both formats, such as "beforeCreate" for BeforeCreate.
 */
using TorroVan.LowLevel;
using System;
using System.Xml.Serialization;
using System.Xml;
using TorroVan.Messages;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// The fields are public and mutable, and nothing validates them. After the parameterless
    /// constructor, RelativeScriptPath is null and every flag is false, because
    /// InitializeSpecificFields assigns nothing.
    /// </summary>
    [System.Serializable]
    public class MDCObjectTypeScriptingOptions : IMessage
    {
        /// <summary>
        /// The only non-boolean field, written and read as a string element or property named
        /// "relativeScriptPath".
        /// </summary>
        public string RelativeScriptPath;
        public bool PrepareCreate;
        public bool BeforeCreate;
        public bool AfterCreate;
        public bool BeforeUpdate;
        public bool AfterUpdate;
        public bool BeforeMove;
        public bool AfterMove;
        public bool BeforeDelete;
        public bool AfterDelete;
        public bool BeforeLogicalDelete;
        public bool AfterLogicalDelete;
        public bool BeforeLogicalUndelete;
        public bool AfterLogicalUndelete;
        public bool OnAskLTATransfer;
        public bool OnAskLTARestore;
        public bool ComputeRetentionDefinition;
        public bool ComputeParent;
        public bool DisplayInViewer;

        #region Copy constructor
        /// <summary>
        /// Copies every field one by one and does not call InitializeSpecificFields. A field added
        /// to the class must also be added here, or copies will hold its default value. A null
        /// toCopy throws at the first assignment.
        /// </summary>
        public MDCObjectTypeScriptingOptions(MDCObjectTypeScriptingOptions toCopy)
        {
            RelativeScriptPath = toCopy.RelativeScriptPath;
            PrepareCreate = toCopy.PrepareCreate;
            BeforeCreate = toCopy.BeforeCreate;
            AfterCreate = toCopy.AfterCreate;
            BeforeUpdate = toCopy.BeforeUpdate;
            AfterUpdate = toCopy.AfterUpdate;
            BeforeMove = toCopy.BeforeMove;
            AfterMove = toCopy.AfterMove;
            BeforeDelete = toCopy.BeforeDelete;
            AfterDelete = toCopy.AfterDelete;
            BeforeLogicalDelete = toCopy.BeforeLogicalDelete;
            AfterLogicalDelete = toCopy.AfterLogicalDelete;
            BeforeLogicalUndelete = toCopy.BeforeLogicalUndelete;
            AfterLogicalUndelete = toCopy.AfterLogicalUndelete;
            OnAskLTATransfer = toCopy.OnAskLTATransfer;
            OnAskLTARestore = toCopy.OnAskLTARestore;
            ComputeRetentionDefinition = toCopy.ComputeRetentionDefinition;
            ComputeParent = toCopy.ComputeParent;
            DisplayInViewer = toCopy.DisplayInViewer;
        }
        #endregion

        #region Initialization

        /// <summary>
        /// Fields keep their language defaults, because the shared initializer below is empty.
        /// </summary>
        public MDCObjectTypeScriptingOptions()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Re-runs the same initializer. It assigns nothing, so calling this leaves the values
        /// already set as they are.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Private and non-virtual, so both the constructor and Initialize run exactly this code
        /// and an override cannot change it.
        /// </summary>
        private void InitializeSpecificFields()
        {




        }
        #endregion

        /// <summary>Reads message data from an XmlInput object</summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // The reader is expected to sit on this object's start tag, so direct children are one
            // level deeper. For example, a start tag at depth 2 has children at depth 3.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing tag has no children and no separate end tag, so reading on would
            // consume sibling nodes that belong to the caller. Returning here leaves every field
            // unchanged.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                // Advances one node at a time. Whitespace, text, comments and anything nested
                // below a child fall through both checks and are passed over.
                context.XmlTextReader.Read();
                // Only element start tags at exactly the child depth are dispatched, so tags
                // nested inside an unknown child are not mistaken for fields.
                if (context.XmlTextReader.Depth == depth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the tag name labels any entries added while the element is read. The
                    // matching PopContext after each element keeps the error context stack
                    // balanced.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unknown tag only produces a warning and reading continues. Its inner
                        // nodes are deeper than the child level, so the loop passes over them.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                    continue;
                }
                // A depth below the child level means the reader has reached the parent's end tag,
                // one level up. At end of input XmlReader reports depth 0, which also ends the
                // loop.
                if (context.XmlTextReader.Depth < depth)
                {
                    break;
                }
            }
        }

        /// <summary>Reads the specific fields of the message from an XmlInput object</summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // Matching is exact and case-sensitive, so "RelativeScriptPath" would fall to the
            // default case and raise the unknown-tag warning.
            switch (context.XmlTextReader.Name)
            {
                case "relativeScriptPath":
                    // Each case stores the parsed value and returns true, so ReadFromXML adds no
                    // warning. A repeated tag overwrites the earlier value.
                    RelativeScriptPath = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "prepareCreate":
                    PrepareCreate = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeCreate":
                    BeforeCreate = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterCreate":
                    AfterCreate = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeUpdate":
                    BeforeUpdate = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterUpdate":
                    AfterUpdate = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeMove":
                    BeforeMove = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterMove":
                    AfterMove = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeDelete":
                    BeforeDelete = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterDelete":
                    AfterDelete = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeLogicalDelete":
                    BeforeLogicalDelete = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterLogicalDelete":
                    AfterLogicalDelete = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeLogicalUndelete":
                    BeforeLogicalUndelete = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterLogicalUndelete":
                    AfterLogicalUndelete = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onAskLTATransfer":
                    OnAskLTATransfer = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onAskLTARestore":
                    OnAskLTARestore = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "computeRetentionDefinition":
                    ComputeRetentionDefinition = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "computeParent":
                    ComputeParent = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "displayInViewer":
                    DisplayInViewer = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                default:

                    // False tells ReadFromXML to record an unknown-tag warning. An override can
                    // call this base method first and handle only the names it rejects.
                    return false;
            }
        }

        /// <summary>
        /// rootTagOverride lets the same fields be nested under another element name. defaultType
        /// is the type a reader would assume, and it decides whether a type marker is needed.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDCObjectTypeScriptingOptions");
            }

            // The marker is written only when defaultType is non-null and differs from the runtime
            // type, for example a subclass written where the base type is expected. It uses the
            // short type name, not the namespace-qualified one.
            if (defaultType is { } && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }






            // XML attributes must come before any child element, so the sdstype attribute has to
            // be written before this call.
            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Every field is written on each call, including flags that are false, so the output
        /// always lists all nineteen names in this order.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(RelativeScriptPath, context, "relativeScriptPath");
            XMLTools.WriteMandatoryBoolInElement(PrepareCreate, context, "prepareCreate");
            XMLTools.WriteMandatoryBoolInElement(BeforeCreate, context, "beforeCreate");
            XMLTools.WriteMandatoryBoolInElement(AfterCreate, context, "afterCreate");
            XMLTools.WriteMandatoryBoolInElement(BeforeUpdate, context, "beforeUpdate");
            XMLTools.WriteMandatoryBoolInElement(AfterUpdate, context, "afterUpdate");
            XMLTools.WriteMandatoryBoolInElement(BeforeMove, context, "beforeMove");
            XMLTools.WriteMandatoryBoolInElement(AfterMove, context, "afterMove");
            XMLTools.WriteMandatoryBoolInElement(BeforeDelete, context, "beforeDelete");
            XMLTools.WriteMandatoryBoolInElement(AfterDelete, context, "afterDelete");
            XMLTools.WriteMandatoryBoolInElement(BeforeLogicalDelete, context, "beforeLogicalDelete");
            XMLTools.WriteMandatoryBoolInElement(AfterLogicalDelete, context, "afterLogicalDelete");
            XMLTools.WriteMandatoryBoolInElement(BeforeLogicalUndelete, context, "beforeLogicalUndelete");
            XMLTools.WriteMandatoryBoolInElement(AfterLogicalUndelete, context, "afterLogicalUndelete");
            XMLTools.WriteMandatoryBoolInElement(OnAskLTATransfer, context, "onAskLTATransfer");
            XMLTools.WriteMandatoryBoolInElement(OnAskLTARestore, context, "onAskLTARestore");
            XMLTools.WriteMandatoryBoolInElement(ComputeRetentionDefinition, context, "computeRetentionDefinition");
            XMLTools.WriteMandatoryBoolInElement(ComputeParent, context, "computeParent");
            XMLTools.WriteMandatoryBoolInElement(DisplayInViewer, context, "displayInViewer");
        }
        //--- Serialize to JSON

        /// <summary>Writes message data to a Newtonsoft.Json.JsonWriter object</summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Writes an unnamed object, for use where the caller has already written a property
            // name or is writing an array element.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType is { } && !defaultType.Equals(GetType()))
            {
                // sdstype becomes the first property, ahead of the fields. ReadFromJSONElem has no
                // case for it, so on reading it is skipped like any unknown name.
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }





            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>Writes message data to a Newtonsoft.Json.JsonWriter object</summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Writes the property name and then the object, so the caller's writer must already be
            // inside an open JSON object.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDCObjectTypeScriptingOptions");
            }

            context.JsonTextWriter.WriteStartObject();

            if (defaultType is { } && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }






            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>Writes the specific fields of the message to a Newtonsoft.Json.JsonWriter object</summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            // Uses the same names and order as WriteToXMLElem, so the XML and JSON forms carry
            // identical keys.
            JSONTools.WriteMandatoryStringInElement(RelativeScriptPath, context, "relativeScriptPath");
            JSONTools.WriteMandatoryBoolInElement(PrepareCreate, context, "prepareCreate");
            JSONTools.WriteMandatoryBoolInElement(BeforeCreate, context, "beforeCreate");
            JSONTools.WriteMandatoryBoolInElement(AfterCreate, context, "afterCreate");
            JSONTools.WriteMandatoryBoolInElement(BeforeUpdate, context, "beforeUpdate");
            JSONTools.WriteMandatoryBoolInElement(AfterUpdate, context, "afterUpdate");
            JSONTools.WriteMandatoryBoolInElement(BeforeMove, context, "beforeMove");
            JSONTools.WriteMandatoryBoolInElement(AfterMove, context, "afterMove");
            JSONTools.WriteMandatoryBoolInElement(BeforeDelete, context, "beforeDelete");
            JSONTools.WriteMandatoryBoolInElement(AfterDelete, context, "afterDelete");
            JSONTools.WriteMandatoryBoolInElement(BeforeLogicalDelete, context, "beforeLogicalDelete");
            JSONTools.WriteMandatoryBoolInElement(AfterLogicalDelete, context, "afterLogicalDelete");
            JSONTools.WriteMandatoryBoolInElement(BeforeLogicalUndelete, context, "beforeLogicalUndelete");
            JSONTools.WriteMandatoryBoolInElement(AfterLogicalUndelete, context, "afterLogicalUndelete");
            JSONTools.WriteMandatoryBoolInElement(OnAskLTATransfer, context, "onAskLTATransfer");
            JSONTools.WriteMandatoryBoolInElement(OnAskLTARestore, context, "onAskLTARestore");
            JSONTools.WriteMandatoryBoolInElement(ComputeRetentionDefinition, context, "computeRetentionDefinition");
            JSONTools.WriteMandatoryBoolInElement(ComputeParent, context, "computeParent");
            JSONTools.WriteMandatoryBoolInElement(DisplayInViewer, context, "displayInViewer");
        }

        //--- Deserialize from JSON
        /// <summary>Reads message data from a Newtonsoft.Json.JsonReader object</summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Reading stops at the first EndObject token reached at this level. It depends on each
            // property's value being fully consumed, either by a field reader or by Skip, so that
            // a nested object's end cannot stop the loop early. If the reader starts on
            // StartObject, the first pass simply moves past it.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // For a property name, JsonReader.Skip moves onto the value and, if it is
                        // an object or array, past its matching end, so nested content of unknown
                        // properties is discarded whole.
                        context.JsonTextReader.Skip();
                    }
                }
                // Moves to the next property name or to the closing EndObject that ends the loop.
                context.JsonTextReader.Read();
            }
        }
        /// <summary>Reads the specific fields from a Newtonsoft.Json.JsonReader object</summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // For a PropertyName token, Value holds the name. Matching is exact and
            // case-sensitive.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "relativeScriptPath":
                    RelativeScriptPath = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "prepareCreate":
                    PrepareCreate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeCreate":
                    BeforeCreate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterCreate":
                    AfterCreate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeUpdate":
                    BeforeUpdate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterUpdate":
                    AfterUpdate = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeMove":
                    BeforeMove = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterMove":
                    AfterMove = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeDelete":
                    BeforeDelete = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterDelete":
                    AfterDelete = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeLogicalDelete":
                    BeforeLogicalDelete = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterLogicalDelete":
                    AfterLogicalDelete = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "beforeLogicalUndelete":
                    BeforeLogicalUndelete = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "afterLogicalUndelete":
                    AfterLogicalUndelete = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onAskLTATransfer":
                    OnAskLTATransfer = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onAskLTARestore":
                    OnAskLTARestore = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "computeRetentionDefinition":
                    ComputeRetentionDefinition = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "computeParent":
                    ComputeParent = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "displayInViewer":
                    DisplayInViewer = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                default:

                    // False makes ReadFromJSON skip the property's value. This covers the sdstype
                    // marker and any name added by a newer writer.
                    return false;
            }
        }
    }
}
