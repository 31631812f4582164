/*
 * Serializes an action carrying an object expression string, an index model, a fail-on-mismatch
 * flag and an index card expression, to and from XML and JSON, and deep-copies it. Writers emit
 * the wrapper (a tag or property name and an optional sdstype type marker), then WriteToXMLElem or
 * WriteToJSONElem writes the base fields followed by these four. Readers walk the children of the
 * current element or object and pass each name to the matching Elem method, which defers to the
 * base class before its own switch. The reader or writer held in the context is the only state
 * passed between these calls.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
namespace TorroVan.Messages
{
    [Serializable] public class MActionUpdateIndexCard : MAction
    {

        /// <summary>
        /// The copy constructor assigns this by reference, because .NET strings cannot be changed
        /// in place; the two message fields get new instances.
        /// </summary>
        public string ObjectExpression;
        public MCode IndexModel;
        public bool FailOnIndexModelMismatch;
        public MIndexCard IndexCardExpression;



        public MActionUpdateIndexCard() : base()
        {
            InitializeSpecificFields();
        }
        public MActionUpdateIndexCard(MActionUpdateIndexCard toCopy) : base(toCopy)
        {

            ObjectExpression = toCopy.ObjectExpression;
            // The clone is built from the source's own runtime type, not the declared MCode,
            // through a constructor that takes that instance; null is kept as null.
            IndexModel = toCopy.IndexModel != null ? (MCode)Activator.CreateInstance(toCopy.IndexModel.GetType(), toCopy.IndexModel) : null;
            FailOnIndexModelMismatch = toCopy.FailOnIndexModelMismatch;
            IndexCardExpression = toCopy.IndexCardExpression != null ? (MIndexCard)Activator.CreateInstance(toCopy.IndexCardExpression.GetType(), toCopy.IndexCardExpression) : null;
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
            // rootElemId is the depth of the direct children, one more than the element the reader
            // is currently on.
            int rootElemId = context.XmlTextReader.Depth + 1;
            // Returns at once for a self-closing tag, which has no children to read and no end tag
            // to stop the loop.
            if (context.XmlTextReader.IsEmptyElement) return;
            while (true)
            {
                // Read moves one node at a time, so after a field reader returns, the loop
                // continues from wherever that reader left the cursor.
                context.XmlTextReader.Read();
                // A node above the child depth, such as this element's own end tag, ends the loop;
                // non-element nodes at the child depth and any deeper nodes are passed over.
                if (context.XmlTextReader.Depth == rootElemId && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the tag name gives every entry logged during this field, including
                    // the unknown-tag warning, the field's name as context.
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
            // Inherited fields are matched first; only names the base rejects reach the switch
            // below.
            if (base.ReadFromXMLElem(context)) return true;
            switch (context.XmlTextReader.Name)
            {
                case "objectExpression":
                    // The names in this switch must match the tag names written in WriteToXMLElem
                    // for a write-then-read round trip to restore each field.
                    this.ObjectExpression = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "indexModel":
                    this.IndexModel = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "failOnIndexModelMismatch":
                    this.FailOnIndexModelMismatch = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "indexCardExpression":
                    this.IndexCardExpression = (MIndexCard)XMLTools.ReadCompatibleObject(context, typeof(MIndexCard));
                    return true;
            }
            return false;
        }



        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
                else context.XmlTextWriter.WriteStartElement("MActionUpdateIndexCard");
                // sdstype carries the runtime class name only when the caller's declared type
                // differs from it; a null defaultType suppresses it.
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
            XMLTools.WriteMandatoryStringInElement(this.ObjectExpression, context, "objectExpression");
            XMLTools.WriteMessageInElement(this.IndexModel, context, "indexModel", typeof(MCode));
            XMLTools.WriteMandatoryBoolInElement(this.FailOnIndexModelMismatch, context, "failOnIndexModelMismatch");
            XMLTools.WriteMessageInElement(this.IndexCardExpression, context, "indexCardExpression", typeof(MIndexCard));
        }


        /// <summary>
        /// This overload writes the bare object; the one below first writes a property name, either
        /// the override or the class name.
        /// </summary>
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
        /// Because a property name is written first, this form fits only where the JSON writer
        /// expects a name, inside an enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null)
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                else context.JsonTextWriter.WritePropertyName("MActionUpdateIndexCard");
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
            JSONTools.WriteMandatoryStringInElement(this.ObjectExpression, context, "objectExpression");
            JSONTools.WriteMessageInElement(this.IndexModel, context, "indexModel", typeof(MCode));
            JSONTools.WriteMandatoryBoolInElement(this.FailOnIndexModelMismatch, context, "failOnIndexModelMismatch");
            JSONTools.WriteMessageInElement(this.IndexCardExpression, context, "indexCardExpression", typeof(MIndexCard));
        }


        public override void ReadFromJSON(DeserializationContext context)
        {
            JsonTextReader re = context.JsonTextReader;
            // The loop ends on the first EndObject it reaches, which is this object's end only if
            // each field reader consumed its nested value up to that value's last token.
            while (re.TokenType != JsonToken.EndObject)
            {
                if (re.TokenType == JsonToken.PropertyName)
                {
                    // An unrecognised property has its entire value skipped, so reading resumes at
                    // the next property of this object.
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
            // On a PropertyName token, Value is the name string being matched.
            switch (re.Value.ToString())
            {
                case "objectExpression":
                    // There is no Read here: the string and bool helpers receive the reader still
                    // on the property name, while the message cases below first advance to the
                    // value.
                    this.ObjectExpression = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "indexModel":
                    re.Read();
                    this.IndexModel = (MCode)(JSONTools.ReadCompatibleObject(context, typeof(MCode)));
                    return true;
                case "failOnIndexModelMismatch":
                    this.FailOnIndexModelMismatch = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "indexCardExpression":
                    re.Read();
                    this.IndexCardExpression = (MIndexCard)(JSONTools.ReadCompatibleObject(context, typeof(MIndexCard)));
                    return true;
            }
            return false;
        }

    }
}
