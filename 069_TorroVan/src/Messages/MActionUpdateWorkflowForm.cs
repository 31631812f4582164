/*
 * Serializes an action whose only own field is a nested workflow form message, to and from XML and
 * JSON, and can copy itself. On writing, WriteToXML or WriteToJSON opens the wrapper and may add
 * an sdstype marker, then the Elem writer puts the base fields before workflowFormExpression. On
 * reading, the loop in ReadFromXML or ReadFromJSON finds each child name, and the Elem reader
 * tries the base class and then its single case.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
namespace TorroVan.Messages
{
    [Serializable] public class MActionUpdateWorkflowForm : MAction
    {

        /// <summary>
        /// Null after default construction; it also stays null in a copy of an instance where it is
        /// null.
        /// </summary>
        public MWFForm WorkflowFormExpression;



        public MActionUpdateWorkflowForm() : base()
        {
            InitializeSpecificFields();
        }
        public MActionUpdateWorkflowForm(MActionUpdateWorkflowForm toCopy) : base(toCopy)
        {

            // The form is copied as a new object of its runtime type through a constructor taking
            // the source form.
            WorkflowFormExpression = toCopy.WorkflowFormExpression != null ? (MWFForm)Activator.CreateInstance(toCopy.WorkflowFormExpression.GetType(), toCopy.WorkflowFormExpression) : null;
        }
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Children are one level deeper than this element; e.g. an element at depth 1 has
            // fields at depth 2, and its end tag at depth 1 breaks the loop.
            int rootElemId = context.XmlTextReader.Depth + 1;
            // Without this return, a self-closing tag would let the loop read into whatever
            // follows the element.
            if (context.XmlTextReader.IsEmptyElement) return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == rootElemId && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The push and pop bracket each child, so error entries from nested reads
                    // carry the child's tag name.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();


                }
                else if (context.XmlTextReader.Depth < rootElemId) { break; }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base fields are tried before workflowFormExpression.
            if (base.ReadFromXMLElem(context)) return true;
            switch (context.XmlTextReader.Name)
            {
                case "workflowFormExpression":
                    this.WorkflowFormExpression = (MWFForm)XMLTools.ReadCompatibleObject(context, typeof(MWFForm));
                    return true;
            }
            // Unmatched names end up as a warning in XML and are skipped silently in JSON.
            return false;
        }



        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
                else context.XmlTextWriter.WriteStartElement("MActionUpdateWorkflowForm");
                // The type marker is written only when a declared type is given and this object's
                // class differs from it.
                if (defaultType != null && !defaultType.Equals(this.GetType()))
                    context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
                this.WriteToXMLElem(context);
                {
                    context.XmlTextWriter.WriteEndElement();
                }
            }

        }
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(this.WorkflowFormExpression, context, "workflowFormExpression", typeof(MWFForm));
        }


        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            {
                context.JsonTextWriter.WriteStartObject();
                if (defaultType != null && !defaultType.Equals(this.GetType()))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }

        }
        /// <summary>
        /// Writes the override or the class name as a property name before the object, so it must
        /// be called inside an enclosing JSON object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null)
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                else context.JsonTextWriter.WritePropertyName("MActionUpdateWorkflowForm");
                context.JsonTextWriter.WriteStartObject();
                if (defaultType != null && !defaultType.Equals(this.GetType()))
                {
                    context.JsonTextWriter.WritePropertyName("sdstype");
                    context.JsonTextWriter.WriteValue(this.GetType().Name);
                }
                this.WriteToJSONElem(context);
                context.JsonTextWriter.WriteEndObject();
            }

        }
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(this.WorkflowFormExpression, context, "workflowFormExpression", typeof(MWFForm));
        }


        public override void ReadFromJSON(DeserializationContext context)
        {
            JsonTextReader re = context.JsonTextReader;
            // Each pass either dispatches a property or steps over a token; the first EndObject
            // reached ends the object.
            while (re.TokenType != JsonToken.EndObject)
            {
                if (re.TokenType == JsonToken.PropertyName)
                {
                    // Skipping from a property name consumes its whole value, so unknown nested
                    // objects cannot end this loop early.
                    if (!ReadFromJSONElem(context))
                        re.Skip();
                }
                re.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) return true;

            JsonTextReader re = context.JsonTextReader;
            switch (re.Value.ToString())
            {
                case "workflowFormExpression":
                    // Advances from the property name to the value's first token, where the
                    // compatible-object reader expects to start.
                    re.Read();
                    this.WorkflowFormExpression = (MWFForm)(JSONTools.ReadCompatibleObject(context, typeof(MWFForm)));
                    return true;
            }
            return false;
        }

    }
}
