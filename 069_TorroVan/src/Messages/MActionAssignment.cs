/*
 * Converts an assignment message, a variable name paired with a value expression, to and from XML
 * and JSON through shared serialization contexts. The public Read and Write methods handle the
 * enclosing element or object and pass each child tag or property to the protected Elem methods.
 * Those methods are virtual, so a derived message can add fields by calling the base version
 * first. XML reading logs unrecognised tags as warnings in the context's error bag, while JSON
 * reading skips unrecognised properties without a record.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionAssignment : IMessage
    {
        public string VariableName;
        public string ValueExpression;

        /// <summary>
        /// InitializeSpecificFields sets nothing, so a new instance keeps both strings null.
        /// </summary>
        public MActionAssignment()
        {
            InitializeSpecificFields();
        }

        public MActionAssignment(MActionAssignment toCopy)
        {
            VariableName = toCopy.VariableName;
            ValueExpression = toCopy.ValueExpression;
        }

        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Expects the reader on this message's start element. Example: with that element at depth
        /// 2, only elements at depth 3 are read as fields, and the loop ends at the first node back
        /// at depth 2, its end tag.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            Int32 readUntilDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so reading further would
            // consume nodes that belong to the parent.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                // Children of an unknown tag sit deeper than readUntilDepth, so they fail this
                // test and are passed over, as is text at field depth.
                if (context.XmlTextReader.Depth == readUntilDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name labels any entry raised while this field is read; every push
                    // here is matched by the pop below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    
                    if (!ReadFromXMLElem(context))
                    {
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

        /// <summary>
        /// Returns true only for tag names handled here, which lets the caller tell known fields
        /// from unknown ones.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "variableName":
                    VariableName = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "valueExpression":
                    ValueExpression = XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }

        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionAssignment");

            // sdstype is written only when a default type is given and differs from the runtime
            // type, for example a derived instance written where this class is expected.
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(VariableName, context, "variableName");
            XMLTools.WriteOptionalStringInElement(ValueExpression, context, "valueExpression");
        }

        /// <summary>
        /// Writes a nameless object, for a value position such as an array item; the overload below
        /// writes a property name first and so needs an open enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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

        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionAssignment");

            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(VariableName, context, "variableName");
            JSONTools.WriteOptionalStringInElement(ValueExpression, context, "valueExpression");
        }

        /// <summary>
        /// Runs until the first EndObject token, so the reader must already be inside this object
        /// or on its StartObject.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                    
                context.JsonTextReader.Read();
            }
        }

        protected virtual Boolean ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "variableName":
                    VariableName = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "valueExpression":
                    ValueExpression = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
