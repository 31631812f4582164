/*
 * Carries the data for creating an object type (two MCode values, a list of binary-content
 * template entries and the base MDCObjectTypeData fields) and converts it to and from XML and
 * JSON. Each format has an outer method that opens or closes the element or object, and an inner
 * Elem method that handles the fields. Every inner method calls the base class first, so base
 * fields are written before this class's own and base tag names are matched ahead of them when
 * reading. The readers pass each child tag or property to ReadFromXMLElem or ReadFromJSONElem, one
 * per call, and warn about or skip names that nothing claims. The copy constructor rebuilds each
 * MCode through its runtime type but shares the template items with the source.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Xml;

namespace TorroVan.Messages
{
    //---------------------------------------------------------------------
    /// <summary>
    /// MDCObjectTypeCreateData message description.
    /// </summary>
    /// <version>1.0.x</version>
    //---------------------------------------------------------------------

    [Serializable]
    public class MDCObjectTypeCreateData : MDCObjectTypeData
    {
        /// <summary>
        /// Serialized under the name code. It stays null until set or read, because
        /// InitializeSpecificFields assigns nothing.
        /// </summary>
        public MCode                               Code;
        public MCode                               ObjectClass;
        /// <summary>
        /// Created empty at construction. The XML and JSON readers hand this same list instance to
        /// ListTools, and both writers emit it even when it has no items.
        /// </summary>
        public IList<MDCObjectTypeBCTemplateCreateData> BinaryContentTemplates = new List<MDCObjectTypeBCTemplateCreateData>();

        /// <summary>
        /// Only the empty hook runs, so a new instance starts with null codes and an empty template
        /// list, plus whatever the base constructor sets.
        /// </summary>
        public MDCObjectTypeCreateData()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Base fields are copied by the base copy constructor first. toCopy must not be null, and
        /// its BinaryContentTemplates must not be null either, because the List constructor throws
        /// ArgumentNullException on a null source.
        /// </summary>
        public MDCObjectTypeCreateData(MDCObjectTypeCreateData toCopy)
            : base(toCopy)
        {
            // Activator.CreateInstance picks a constructor of the value's runtime type that
            // accepts the value itself, so a subclass of MCode is copied as that subclass. A type
            // with no such constructor makes it throw MissingMethodException, and a null source
            // value stays null.
            this.Code = toCopy.Code == null ? null : (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code);
            this.ObjectClass = toCopy.ObjectClass == null ? null : (MCode)Activator.CreateInstance(toCopy.ObjectClass.GetType(), toCopy.ObjectClass);
            // Only the list is new. It holds the same item references as the source, so editing an
            // item shows in both objects, while adding or removing items affects just one.
            this.BinaryContentTemplates = new List<MDCObjectTypeBCTemplateCreateData>(toCopy.BinaryContentTemplates);
        }

        // ----
        public override void Initialize()
        {
            // Base fields are reset before this class's own. InitializeSpecificFields does
            // nothing, so only the base reset has an effect.
            base.Initialize();
            InitializeSpecificFields();
        }

        //--------------------------------------------------------------

        private void InitializeSpecificFields()
        {
            // Do Nothing
        }

        //---------
        // Read XML
        //---------

        /// <summary>
        /// Read the message from XML.
        /// </summary>
        /// <param name="context">Deserialization Context</param>
        //---------------------------------------------------------------------
        public override void ReadFromXML(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            // A common deep for all tags of this Element
            int depth = context.XmlTextReader.Depth + 1;

            // If Empty -> not much beauty to do
            if (context.XmlTextReader.IsEmptyElement)
            {
                // An empty element has no end tag to wait for, so reading on would move the reader
                // onto whatever follows this message.
                return;
            }

            // Manage the XML
            while (true)
            {
                // The reader starts on this message's start tag, and each pass moves it one node
                // forward.
                context.XmlTextReader.Read();

                // Only direct element children are dispatched. Example: with the start tag at
                // depth 2, depth is 3, so a code child at depth 3 is handled, nodes at depth 4 or
                // more are passed over by this loop, and text at depth 3 is ignored because it is
                // not an element.
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    // Call the overridden Method
                    if (!ReadFromXMLElem(context))
                    {
                        // An unrecognised child is only recorded as a warning under the tag name
                        // pushed just above, and its content is stepped over by later passes.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // The closing tag of this message sits one level above the children, so
                    // reaching it ends the loop with the reader on that end tag.
                    break;
                }
            }
        }

        /// <summary>
        /// Read an XML element into the message.
        /// </summary>
        /// <param name="context">Deserialization Context</param>
        //---------------------------------------------------------------------
        protected override bool ReadFromXMLElem(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            // Names are matched exactly and case-sensitively.
            switch (context.XmlTextReader.Name)
            {
                // MCode
                case "code":
                    Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // MCode
                case "objectClass":
                    ObjectClass = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // MDCObjectTypeBCTemplateCreateData
                case "binaryContentTemplates":
                    // The binaryContentTemplates wrapper holds one binaryContentTemplate child per
                    // item. The helper is given the list this object already owns rather than
                    // returning a new one.
                    ListTools<MDCObjectTypeBCTemplateCreateData>.ReadListInElement(BinaryContentTemplates, context, "binaryContentTemplate", typeof(MDCObjectTypeBCTemplateCreateData));
                    return true;
            }

            return false;
        }

        //-------------
        // Write XML
        //-------------

        /// <summary>
        /// Serialize the message into an XML Stream
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        public override void WriteToXML(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType)
        //---------------------------------------------------------------------
        {
            // rootTagOverride lets an enclosing message name this element after its field, as the
            // template loop below does with binaryContentTemplate. Otherwise the class name is the
            // tag.
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDCObjectTypeCreateData");
            }

            // Example: written with defaultType typeof(MDCObjectTypeCreateData), an instance of
            // exactly that class gets no sdstype attribute, while a subclass instance gets its own
            // class name. A null defaultType never adds the attribute.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            // The sdstype attribute must come before this call, because an XmlWriter accepts
            // attributes only until the first child content.
            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Serialize the message's element into an XML Stream
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        protected override void WriteToXMLElem(
            SerializationContext context)
        //---------------------------------------------------------------------
        {
            base.WriteToXMLElem(context);
            // MCode
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            // MCode
            XMLTools.WriteMessageInElement(this.ObjectClass, context, "objectClass", typeof(MCode));
            // MDCObjectTypeBCTemplateCreateData
            context.XmlTextWriter.WriteStartElement("binaryContentTemplates");
            // The wrapper is always written, so an empty list gives an empty
            // binaryContentTemplates element. Each item is written with its declared type, so
            // subclass items carry sdstype.
            foreach (MDCObjectTypeBCTemplateCreateData item in this.BinaryContentTemplates)
            {
                item.WriteToXML(context, "binaryContentTemplate", typeof(MDCObjectTypeBCTemplateCreateData));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        //-------------
        // Write Json
        //-------------

        /// <summary>
        /// Serialize the message into Json
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        public override void WriteToJSON(
            SerializationContext context, Type defaultType)
        //---------------------------------------------------------------------
        {
            // Writes a bare object with no property name, which is the form an array entry needs.
            // The template loop in WriteToJSONElem calls this two-argument overload on each item.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        //---------------------------------------------------------------------
        public override void WriteToJSON(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType)
        //---------------------------------------------------------------------
        {
            // The property name is written before the object is opened, so this overload can only
            // be used while an enclosing JSON object is open. Json.NET rejects a property name
            // inside an array or at the top level.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDCObjectTypeCreateData");
            }

            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        //---------------------------------------------------------------------
        protected override void WriteToJSONElem(
            SerializationContext context)
        //---------------------------------------------------------------------
        {
            // Base properties go first, mirroring WriteToXMLElem, so the property order matches
            // the XML element order.
            base.WriteToJSONElem(context);
            // MCode
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            // MCode
            JSONTools.WriteMessageInElement(this.ObjectClass, context, "objectClass", typeof(MCode));
            // MDCObjectTypeBCTemplateCreateData
            context.JsonTextWriter.WritePropertyName("binaryContentTemplates");
            // Written as an array even when the list is empty, giving "binaryContentTemplates":
            // []. Entries are unnamed objects, whereas XML wraps each one in a
            // binaryContentTemplate tag.
            context.JsonTextWriter.WriteStartArray();
            foreach (MDCObjectTypeBCTemplateCreateData item in this.BinaryContentTemplates)
            {
                item.WriteToJSON(context, typeof(MDCObjectTypeBCTemplateCreateData));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        //----------
        // Read Json
        //----------

        /// <summary>
        /// Read the message from Json.
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        public override void ReadFromJSON(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            // The loop stops at the first EndObject it meets. Each handler must therefore leave
            // the reader on the last token of the value it consumed, or a nested object's closing
            // brace would end this message early.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip on a property name moves past its whole value. Example: for
                        // {"x":{"a":1},"code":...} it lands on the inner closing brace, and the
                        // Read below moves on to "code".
                        context.JsonTextReader.Skip();
                    }
                }
                // Advances past the token just handled; without this step the loop would see the
                // same property name again.
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Read the message from Json.
        /// </summary>
        /// <param name="context">Serializationcontext</param>
        //---------------------------------------------------------------------
        protected override bool ReadFromJSONElem(
            DeserializationContext context)
        //---------------------------------------------------------------------
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }

            // Value is the property name here, because ReadFromJSON calls this method only on a
            // PropertyName token.
            switch (context.JsonTextReader.Value.ToString())
            {
                // MCode
                case "code":
                    // The MCode reader is handed the value token, so the reader first steps off
                    // the property name.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // MCode
                case "objectClass":
                    context.JsonTextReader.Read();
                    ObjectClass = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // MDCObjectTypeBCTemplateCreateData
                case "binaryContentTemplates":
                    // Unlike the cases above, there is no Read first: the list helper receives the
                    // reader still on the property name.
                    ListTools<MDCObjectTypeBCTemplateCreateData>.ReadListInJsonElement(BinaryContentTemplates, context, "binaryContentTemplate", typeof(MDCObjectTypeBCTemplateCreateData));
                    return true;
            }

            // Returning false makes ReadFromJSON skip the property together with its value.
            return false;
        }
    }
}
