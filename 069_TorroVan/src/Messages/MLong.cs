/*
 * Wraps a single 64-bit integer so it can travel as a message and be written to or read from XML
 * and JSON under the name "value". The public write methods open the element or object, mark a
 * differing runtime type with sdstype, and leave the field to WriteToXMLElem or WriteToJSONElem.
 * ReadFromXML and ReadFromJSON walk the children and hand each name to the Elem readers, which
 * recognize only "value".
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;

namespace TorroVan.Messages {
    /// <summary>
    /// A long
    /// </summary>
    [Serializable]
    public class MLong : IMessage {


        /// <summary>
        /// value
        /// </summary>
        public Int64 Value;

        /// <summary>
        /// Default constructor of MLong.
        /// </summary>
        public MLong() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Value copy constructor of MLong.
        /// </summary>
        /// <param name="toCopy"> object to be copied </param>
        public MLong(MLong toCopy) {
            // A plain value copy, since Int64 carries no shared state.
            Value = toCopy.Value;
        }

        /// <summary>
        /// Method Initialize
        /// </summary>
        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        /// <inheritdoc/>
        public virtual void ReadFromXML(DeserializationContext context) {
            // Only elements one level below the current one are dispatched. For a root at depth 0,
            // that is depth 1.
            int depth = context.XmlTextReader.Depth + 1;
            // An empty element such as <MLong/> leaves Value unchanged, 0 for a new object, and
            // returning here keeps the reader off the next node.
            if (context.XmlTextReader.IsEmptyElement) {

                return;
            }

            while (true) {
                context.XmlTextReader.Read();
                // Each child gets its own error context, so a warning is recorded under that
                // child's tag name.
                if (context.XmlTextReader.Depth==depth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth<depth) {
                    // The first node shallower than the children, normally this element's end tag,
                    // ends the read.
                    break;
                }
            }
        }

        /// <inheritdoc/>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {

            // Only "value" is recognized. Any other child produces the unknown-tag warning in
            // ReadFromXML and is otherwise ignored.
            switch (context.XmlTextReader.Name) {
                case "value":
                    // If the input has no value element, Value keeps its current value, 0 for a
                    // new object.
                    Value = XMLTools.ReadMandatoryLongInElement(context);
                    return true;
            }

            return false; // Tag not Found
        }

        /// <inheritdoc/>
        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MLong"); // Default tag name
            }

            // The runtime type name is written only when a non-null defaultType differs from it.
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <inheritdoc/>
        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMandatoryLongInElement(Value, context, "value");
        }

        /// <inheritdoc/>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
            // Writes an unnamed object. The overload with rootTagOverride first writes the
            // property name, "MLong" by default.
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
                context.JsonTextWriter.WritePropertyName("MLong"); // Default tag name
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
            JSONTools.WriteMandatoryLongInElement(Value, context, "value");
        }

        /// <inheritdoc/>
        public virtual void ReadFromJSON(DeserializationContext context) {
            // Runs until this object's closing brace, stepping over tokens that are not property
            // names.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                    if (!ReadFromJSONElem(context)) {
                        // Skip moves past an unknown property's whole value, so the Read below
                        // lands on the next property or the end.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <inheritdoc/>
        protected virtual bool ReadFromJSONElem(DeserializationContext context) {

            switch (context.JsonTextReader.Value.ToString()) {
                case "value":
                    // The long helper is called while the reader is still on the "value" property
                    // name.
                    Value = JSONTools.ReadMandatoryLongInElement(context);
                    return true;
            }

            return false;
        }
    }
}
