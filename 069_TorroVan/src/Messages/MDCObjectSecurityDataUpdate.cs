/*
 * Adds two flags, Recursive and Strict, to MDCObjectSecurityData and carries them through copying,
 * XML and JSON. Each *Elem override runs the base version first. The writers emit aclInstance and
 * aclInstanceData before recursive and strict, and the readers try the base names before their
 * own. The public read and write overrides repeat the base logic with this class's own default tag
 * name, so the element is named MDCObjectSecurityDataUpdate even when called through a base
 * reference.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
    [Serializable]
    public class MDCObjectSecurityDataUpdate : MDCObjectSecurityData {
    public bool Recursive;
    public bool Strict;

        public MDCObjectSecurityDataUpdate() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// base(toCopy) deep-copies the two inherited message fields, while the flags are plain
        /// values copied directly.
        /// </summary>
        public MDCObjectSecurityDataUpdate(MDCObjectSecurityDataUpdate toCopy) : base(toCopy) {
        Recursive = toCopy.Recursive;
        Strict = toCopy.Strict;
        }

        /// <summary>
        /// Runs the base initialization before this class's own empty one, so Initialize leaves
        /// every field as it was.
        /// </summary>
        public override void Initialize() {
            base.Initialize();
        InitializeSpecificFields();
    }

    private void InitializeSpecificFields() {
    }

        /// <summary>
        /// Same depth walk as in MDCObjectSecurityData. Because ReadFromXMLElem is virtual, each
        /// child reaches the override below, which covers both the base and the subclass tags.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context) {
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

        protected override bool ReadFromXMLElem(DeserializationContext context) {
            // Base names are tried first, and on a match the inherited field is set and this
            // returns. Only otherwise are recursive and strict tested, so a tag name present at
            // both levels would always go to the base.
            if (base.ReadFromXMLElem(context)) {
                return true;
            }
            switch (context.XmlTextReader.Name) {
            case "recursive": {
                // If the tag never appears, the flag keeps its default false.
                Recursive = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            case "strict": {
                Strict = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            default:
                return false;
            }
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
            context.XmlTextWriter.WriteStartElement("MDCObjectSecurityDataUpdate");
            }
            // With defaultType MDCObjectSecurityData, an instance of this class gets sdstype
            // "MDCObjectSecurityDataUpdate", the value of GetType().Name.
            if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context) {
            // Calling the base first places the inherited elements before the two flags, mirroring
            // the JSON writer below.
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryBoolInElement(Recursive, context, "recursive");
            XMLTools.WriteMandatoryBoolInElement(Strict, context, "strict");
        } 
        public override void WriteToJSON(SerializationContext context, Type defaultType) {
        context.JsonTextWriter.WriteStartObject();
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(GetType().Name);
        }
        WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
            context.JsonTextWriter.WritePropertyName("MDCObjectSecurityDataUpdate");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context) {
            base.WriteToJSONElem(context);
            // Both flags are always written, including when false.
            JSONTools.WriteMandatoryBoolInElement(Recursive, context, "recursive");
            JSONTools.WriteMandatoryBoolInElement(Strict, context, "strict");
        } 

        public override void ReadFromJSON(DeserializationContext context) {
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

        protected override bool ReadFromJSONElem(DeserializationContext context) {
            // On a base match, the base case has already consumed the value. The bool cases here
            // hand over the reader still on the property name, unlike the base object cases, which
            // call Read first.
            if (base.ReadFromJSONElem(context))
                return true;
            switch ((string)context.JsonTextReader.Value) {
            case "recursive": {
                Recursive = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            case "strict": {
                Strict = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            default:
                return false;
            }
        }
    }
}
