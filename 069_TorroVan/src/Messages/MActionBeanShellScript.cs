/*
 * Adds a script file and an optional result variable name to the MAction fields and converts them
 * to and from XML and JSON. The script file goes through the mandatory string helpers and the
 * result variable name through the optional ones, in both formats. Each Elem method defers to its
 * base version first, so base fields come first on output and claim any tag or property name they
 * recognise. XML reading logs unknown tags as warnings, and JSON reading skips unknown properties.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionBeanShellScript : MAction
    {
        public String ScriptFile;
        public String ResultVariableName;

        /// <summary>
        /// InitializeSpecificFields sets nothing, so both strings start null.
        /// </summary>
        public MActionBeanShellScript()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Strings are immutable, so copying the references yields an independent copy.
        /// </summary>
        public MActionBeanShellScript(MActionBeanShellScript toCopy) :
             base(toCopy)
        {
            ScriptFile = toCopy.ScriptFile;
            ResultVariableName = toCopy.ResultVariableName;
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Expects the reader on this action's start element and leaves it on the matching end tag;
        /// only elements one level deeper are treated as fields.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            Int32 readUntilDepth = context.XmlTextReader.Depth + 1;
            // Self-closing elements have no children or end tag, so the method returns before
            // reading anything.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == readUntilDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Errors or warnings raised while this field is read carry the tag name; the
                    // pop below restores the previous context.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    
                    if (!ReadFromXMLElem(context))
                    {
                        // The unknown tag is only logged; its nested nodes are deeper than
                        // readUntilDepth and are passed over by the loop.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else
                {
                    if (context.XmlTextReader.Depth < readUntilDepth)
                        break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Names known to MAction are consumed there first and never reach the switch below.
            if (base.ReadFromXMLElem(context))
                return true;
            
            switch (context.XmlTextReader.Name)
            {
                case "scriptFile":
                    ScriptFile = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionBeanShellScript");

            // sdstype holds the runtime class name, written only when a default type is supplied
            // and differs from it.
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryStringInElement(ScriptFile, context, "scriptFile");
            XMLTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
        }

        /// <summary>
        /// Nameless object for a value position; the overload below writes a property name first
        /// and must be called inside an open object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionBeanShellScript");

            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMandatoryStringInElement(ScriptFile, context, "scriptFile");
            JSONTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Loops until this object's EndObject, so the reader must start inside it or on its
            // StartObject.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                    
                context.JsonTextReader.Read();
            }
        }

        protected override Boolean ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context) == true)
                return true;

            // On a PropertyName token, Value holds the property name; both string helpers receive
            // the reader still positioned on it.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "scriptFile":
                    ScriptFile = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
