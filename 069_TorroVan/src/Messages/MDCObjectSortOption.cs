/*
 * Describes one sort criterion: an MCode field, a mode code, and a group-by flag. The class
 * provides copying and XML and JSON reading and writing. Mode is a plain string, and the class
 * publishes MODE_ASCENDING, MODE_DESCENDING, and ALL_MODE listing both. The write path opens an
 * element or object named by the override or the class name, adds sdstype when the runtime type
 * differs from the expected one, then writes field, mode and groupBy in that order. The read path
 * passes each child name to ReadFromXMLElem or ReadFromJSONElem.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MDCObjectSortOption : IMessage {
    public MCode Field;
    /// <summary>
    /// The readers set this from the input string as it stands. The MODE_ constants below give the
    /// two codes the class defines.
    /// </summary>
    public string Mode;
    public bool GroupBy;

	/// <summary>
	/// These are static readonly rather than const, so code in other assemblies reads the value at
	/// run time instead of embedding it when compiled.
	/// </summary>
	public static readonly string MODE_ASCENDING = "A";
	public static readonly string MODE_DESCENDING = "D";
	/// <summary>
	/// Static initializers run in textual order, so both fields above are already set when this
	/// array is built. It lists ascending first, then descending.
	/// </summary>
	public static readonly string[] ALL_MODE = {
		MODE_ASCENDING,
		MODE_DESCENDING
	};

        public MDCObjectSortOption() {
            InitializeSpecificFields();
        }

        public MDCObjectSortOption(MDCObjectSortOption toCopy) {
        // Field is copied through its runtime type's copy constructor. Mode shares the source
        // string, and since strings are immutable, sharing is enough.
        Field = toCopy.Field!=null ? ((MCode)Activator.CreateInstance(toCopy.Field.GetType(), new object[] {toCopy.Field})): null;
        Mode = toCopy.Mode;
        GroupBy = toCopy.GroupBy;
        }

        public virtual void Initialize() {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        public virtual void ReadFromXML(DeserializationContext context) {
            // With the start tag at depth d, children at d+1 are dispatched and deeper nodes pass
            // through. The first node shallower than d+1, the end tag, stops the loop. A
            // self-closing tag returns at once.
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
        /// Each case returns true once it has read its element. A false return makes ReadFromXML
        /// record an "Unknown tag read" warning and carry on.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context) {
            switch (context.XmlTextReader.Name) {
            case "field": {
                Field = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            }
            case "mode": {
                Mode = XMLTools.ReadMandatoryStringInElement(context);
                return true;
            }
            case "groupBy": {
                GroupBy = XMLTools.ReadMandatoryBoolInElement(context);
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
            context.XmlTextWriter.WriteStartElement("MDCObjectSortOption");
            }
            // For example, a subclass instance written with defaultType MDCObjectSortOption
            // carries its own class name in sdstype.
            if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context) {
            XMLTools.WriteMessageInElement(Field, context, "field", typeof(MCode));
            XMLTools.WriteMandatoryStringInElement(Mode, context, "mode");
            XMLTools.WriteMandatoryBoolInElement(GroupBy, context, "groupBy");
        } 

        /// <summary>
        /// This overload writes a bare object, the form needed when sort options are written as
        /// array items.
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
            context.JsonTextWriter.WritePropertyName("MDCObjectSortOption");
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
            JSONTools.WriteMessageInElement(Field, context, "field", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(Mode, context, "mode");
            JSONTools.WriteMandatoryBoolInElement(GroupBy, context, "groupBy");
        } 

        /// <summary>
        /// Loops until this object's EndObject. Each property reader must stop on its value's last
        /// token, and unknown properties have their value passed over by Skip.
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
            // Only the field case calls Read to reach the value before the object reader. The mode
            // and groupBy cases hand the reader over on the property name, so each helper must
            // start from the position this code leaves it in.
            switch ((string)context.JsonTextReader.Value) {
            case "field": {
                context.JsonTextReader.Read();
                Field = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            }
            case "mode": {
                Mode = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            }
            case "groupBy": {
                GroupBy = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            default:
                return false;
            }
        }
    }
}
