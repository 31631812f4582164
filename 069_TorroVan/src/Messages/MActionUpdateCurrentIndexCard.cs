/*
 * Holds an action with an index model, a fail-on-mismatch flag and an index card expression,
 * converts it to and from XML and JSON, and can copy it. For each format, a public method writes
 * the wrapper (the tag or property name and an optional sdstype marker). It then calls a protected
 * Elem writer, which writes the base fields first and then these three. The readers walk the
 * children of the current element or object and pass each name to ReadFromXMLElem or
 * ReadFromJSONElem, which return false for names they do not know. The copy constructor gives the
 * nested messages new instances of their runtime types.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
namespace TorroVan.Messages
{
    [Serializable] public class MActionUpdateCurrentIndexCard : MAction
    {

        /// <summary>
        /// Null until a reader or the copy constructor sets it; the default constructor leaves all
        /// three fields at null or false.
        /// </summary>
        public MCode IndexModel;
        public bool FailOnIndexModelMismatch;
        public MIndexCard IndexCardExpression;



        public MActionUpdateCurrentIndexCard() : base()
        {
            InitializeSpecificFields();
        }
        public MActionUpdateCurrentIndexCard(MActionUpdateCurrentIndexCard toCopy) : base(toCopy)
        {

            // Activator.CreateInstance picks the constructor that takes the source object, so the
            // copy has the same runtime subclass and that subclass needs such a constructor; a
            // null source field stays null.
            IndexModel = toCopy.IndexModel != null ? (MCode)Activator.CreateInstance(toCopy.IndexModel.GetType(), toCopy.IndexModel) : null;
            FailOnIndexModelMismatch = toCopy.FailOnIndexModelMismatch;
            IndexCardExpression = toCopy.IndexCardExpression != null ? (MIndexCard)Activator.CreateInstance(toCopy.IndexCardExpression.GetType(), toCopy.IndexCardExpression) : null;
        }
        public override void Initialize()
        {
            // The base reset runs before the subclass hook, so anything the hook sets is not
            // overwritten by the base.
            base.Initialize();
            InitializeSpecificFields();
        }
        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields sit one level below the element the reader is on: with this element at depth
            // 2, fields are at depth 3, and the closing tag at depth 2 ends the loop.
            int rootElemId = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so reading further would run
            // into the nodes that follow it.
            if (context.XmlTextReader.IsEmptyElement) return;
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched; text, whitespace and deeper nodes
                // that a field reader left unread pass through the loop unchanged.
                if (context.XmlTextReader.Depth == rootElemId && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that any warning logged while reading this field
                    // names it; the pop keeps the context stack balanced for the next child.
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
            // Inherited names are tried first, so a base field with the same tag name would take
            // the value instead of a field here.
            if (base.ReadFromXMLElem(context)) return true;
            switch (context.XmlTextReader.Name)
            {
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
            // False makes ReadFromXML log an unknown-tag warning rather than fail.
            return false;
        }



        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
                else context.XmlTextWriter.WriteStartElement("MActionUpdateCurrentIndexCard");
                // The concrete class name goes into sdstype only when a declared type is given and
                // differs from this object's type; with defaultType null, no attribute is written.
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
            XMLTools.WriteMessageInElement(this.IndexModel, context, "indexModel", typeof(MCode));
            XMLTools.WriteMandatoryBoolInElement(this.FailOnIndexModelMismatch, context, "failOnIndexModelMismatch");
            XMLTools.WriteMessageInElement(this.IndexCardExpression, context, "indexCardExpression", typeof(MIndexCard));
        }


        /// <summary>
        /// Writes only the object with no property name in front, leaving any name to the caller;
        /// the overload below writes the name as well.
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
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            {
                if (rootTagOverride != null)
                    context.JsonTextWriter.WritePropertyName(rootTagOverride);
                else context.JsonTextWriter.WritePropertyName("MActionUpdateCurrentIndexCard");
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
            JSONTools.WriteMessageInElement(this.IndexModel, context, "indexModel", typeof(MCode));
            JSONTools.WriteMandatoryBoolInElement(this.FailOnIndexModelMismatch, context, "failOnIndexModelMismatch");
            JSONTools.WriteMessageInElement(this.IndexCardExpression, context, "indexCardExpression", typeof(MIndexCard));
        }


        public override void ReadFromJSON(DeserializationContext context)
        {
            JsonTextReader re = context.JsonTextReader;
            // Stops at the first EndObject the loop lands on, so a field reader must consume its
            // nested value up to that value's last token; the Read below then steps past it.
            while (re.TokenType != JsonToken.EndObject)
            {
                if (re.TokenType == JsonToken.PropertyName)
                {
                    // On a property-name token, Skip moves past that property's whole value,
                    // nested objects included, so unknown JSON properties are dropped without the
                    // warning the XML reader logs.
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
            // While the reader is on a PropertyName token, Value holds the property name.
            switch (re.Value.ToString())
            {
                case "indexModel":
                    // Message fields step from the name to the value's first token before the
                    // nested read; the bool helper is called while still on the name.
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
