/*
 * Holds an action made of two nested MActionCreateObject actions, one for a document and one for
 * an envelope, and moves them to and from XML and JSON. Copying clones each nested action through
 * the constructor of its runtime type. Reading walks the child elements or properties, and
 * ReadFromXMLElem or ReadFromJSONElem claims each one after the MAction base has had first look.
 * Writing opens the container, adds an sdstype marker when the runtime type differs from the
 * declared one, and writes base fields before the two nested actions.
 */
using System;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionCreateEnvelope : MAction {
     
        /// <summary>
        /// Either action may be null; the copy constructor keeps a null as null and the writers
        /// receive it as is.
        /// </summary>
        public MActionCreateObject DocumentCreateAction = null; // CreateDocumentAction to execute
     
        public MActionCreateObject EnvelopeCreateAction = null; // CreateEnvelopeAction to execute
     
     
        public MActionCreateEnvelope() {   
            InitializeSpecificFields(); 
        }

        public MActionCreateEnvelope(MActionCreateEnvelope toCopy) : base(toCopy) {
            // Each nested action is rebuilt through the constructor of its runtime type that takes
            // the source, so a subclass of MActionCreateObject stays that subclass, and the copy
            // gets its own new nested object instead of sharing toCopy's.
            DocumentCreateAction = toCopy.DocumentCreateAction != null ? (MActionCreateObject) Activator.CreateInstance(toCopy.DocumentCreateAction.GetType(),toCopy.DocumentCreateAction) : null;
            EnvelopeCreateAction = toCopy.EnvelopeCreateAction != null ? (MActionCreateObject) Activator.CreateInstance(toCopy.EnvelopeCreateAction.GetType(),toCopy.EnvelopeCreateAction) : null;
        } 

        public override void Initialize() {
            base.Initialize();
            InitializeSpecificFields();
        }
                    
        private void InitializeSpecificFields() { 
        } 

        public override void ReadFromXML(DeserializationContext context) {
            // Child elements sit at Depth + 1; reaching a shallower node means this element's end
            // tag has been read.
            int readDepth = context.XmlTextReader.Depth+1;
            // A self-closing element has no children or end tag, so reading on here would consume
            // the nodes after it.
            if (context.XmlTextReader.IsEmptyElement) {
                return;
            }

            while (context.XmlTextReader.Read()) {
                if (context.XmlTextReader.Depth == readDepth
                    && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element) {
                    // Entries raised while the child is read are filed under its tag name until
                    // the matching pop.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, $"Unknown tag read");
                    }
                    context.ErrorBag.PopContext();

                } else if (context.XmlTextReader.Depth < readDepth) {
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context) {
            // Base fields are claimed first; a tag that nothing matches returns false, and
            // ReadFromXML then logs a warning.
            if (base.ReadFromXMLElem(context)) {return true;}
            switch (context.XmlTextReader.Name) {
                case "documentCreateAction":
                    // The nested action is read as any object compatible with MActionCreateObject
                    // and cast back to that type.
                    DocumentCreateAction = (MActionCreateObject)XMLTools.ReadCompatibleObject(context, typeof(MActionCreateObject));
                    break;
                case "envelopeCreateAction":
                    EnvelopeCreateAction = (MActionCreateObject)XMLTools.ReadCompatibleObject(context, typeof(MActionCreateObject));
                    break;
                default:
                    return false;
         }
            return true;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride,System.Type defaultType){
            if (rootTagOverride != null)
                        context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
               context.XmlTextWriter.WriteStartElement("MActionCreateEnvelope");
            // The sdstype attribute is added only when the runtime type differs from the declared
            // default type.
            if (defaultType != null && !defaultType.Equals(GetType())) { context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);}

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // The document action is written before the envelope action, and both follow all base
            // fields.
            XMLTools.WriteMessageInElement(DocumentCreateAction, context, "documentCreateAction",typeof(MActionCreateObject));
            XMLTools.WriteMessageInElement(EnvelopeCreateAction, context, "envelopeCreateAction",typeof(MActionCreateObject));
        }
        /// <summary>
        /// Writes the object without a property name, for array items or for a value whose name the
        /// caller has already written.
        /// </summary>
        public override void WriteToJSON(SerializationContext context,Type defaultType){
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the property name first, from rootTagOverride or else the class name, and then
        /// the object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionCreateEnvelope");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(DocumentCreateAction, context, "documentCreateAction",typeof(MActionCreateObject));
            JSONTools.WriteMessageInElement(EnvelopeCreateAction, context, "envelopeCreateAction",typeof(MActionCreateObject));
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Loops until this object's EndObject; tokens that are not property names, including a
            // leading StartObject, are simply read past.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName
                    && !ReadFromJSONElem(context))
                {
                    // Skip on a property name passes over its whole value, so unknown nested
                    // content is not taken for this object's properties.
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context) {
            if (base.ReadFromJSONElem(context)) {return true;}
            // The reader sits on a PropertyName token, whose Value is the name being matched.
            switch (context.JsonTextReader.Value.ToString()) {
                case "documentCreateAction":
                    // Steps from the property name onto the nested object before handing it to the
                    // object reader; the envelope case below does the same.
                    context.JsonTextReader.Read();
                    DocumentCreateAction = (MActionCreateObject)JSONTools.ReadCompatibleObject(context, typeof(MActionCreateObject));
                    break;
                case "envelopeCreateAction":
                    context.JsonTextReader.Read();
                    EnvelopeCreateAction = (MActionCreateObject)JSONTools.ReadCompatibleObject(context, typeof(MActionCreateObject));
                    break;
                default:
                    return false;
            }
            return true;
        }
    }
}
