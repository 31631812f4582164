/*
 * Carries an object type's details (the base MDCObjectTypeData fields plus two MCode values, an
 * MState, a last-update timestamp and a list of binary-content template entries) and converts them
 * to and from XML and JSON. Every Elem method calls its base first, so base fields lead in the
 * output and base tag names win when reading. The outer XML reader passes each direct child to
 * ReadFromXMLElem and warns about names that nothing claims. The JSON reader does the same for
 * each property and skips unknown ones. The copy constructor rebuilds the code and state objects
 * through their runtime types but shares the template items with the source.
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
    /// MDCObjectTypeInfo message description.
    /// </summary>
    /// <version>1.0.x</version>
    //---------------------------------------------------------------------

    [Serializable]
    public class MDCObjectTypeInfo : MDCObjectTypeData
    {
        /// <summary>
        /// Serialized as code; null until it is set or read.
        /// </summary>
        public MCode                               Code;
        public MCode                               ObjectClass;
        /// <summary>
        /// Serialized as state. Like the codes, it stays null until set or read.
        /// </summary>
        public MState                              State;
        /// <summary>
        /// A value type, so it can never be null. A new instance holds default(DateTime), and the
        /// field is always written through the mandatory date helpers.
        /// </summary>
        public DateTime                            LastUpdateDate;
        /// <summary>
        /// The items are base-info templates. The list starts empty, and both readers hand this
        /// same instance to ListTools.
        /// </summary>
        public IList<MDCObjectTypeBCTemplateBaseInfo> BinaryContentTemplates = new List<MDCObjectTypeBCTemplateBaseInfo>();

        /// <summary>
        /// Only the empty hook runs, so the codes and state start null, LastUpdateDate starts at
        /// default(DateTime), and the template list is empty.
        /// </summary>
        public MDCObjectTypeInfo()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Base fields are copied by the base copy constructor first. toCopy and its
        /// BinaryContentTemplates must be non-null.
        /// </summary>
        public MDCObjectTypeInfo(MDCObjectTypeInfo toCopy)
            : base(toCopy)
        {
            this.Code = toCopy.Code == null ? null : (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code);
            this.ObjectClass = toCopy.ObjectClass == null ? null : (MCode)Activator.CreateInstance(toCopy.ObjectClass.GetType(), toCopy.ObjectClass);
            // Each reference-type field is rebuilt by a constructor of its runtime type that
            // accepts the source value, so subclasses keep their type. A type without such a
            // constructor makes Activator throw MissingMethodException.
            this.State = toCopy.State == null ? null : (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State);
            // DateTime is a struct, so assignment copies it.
            this.LastUpdateDate = toCopy.LastUpdateDate;
            // A shallow copy: the list is new, but the template objects are shared with the
            // source.
            this.BinaryContentTemplates = new List<MDCObjectTypeBCTemplateBaseInfo>(toCopy.BinaryContentTemplates);
        }

        // ----
        public override void Initialize()
        {
            // The base reset runs first; the hook for this class's own fields is empty.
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
                // With no end tag to reach, continuing would carry the reader past this element
                // onto the next node.
                return;
            }

            // Manage the XML
            while (true)
            {
                // Each pass moves one node past the start tag, or past wherever the last field
                // reader stopped.
                context.XmlTextReader.Read();

                // Example: a start tag at depth 1 gives depth 2, so a state element at depth 2 is
                // dispatched, while nodes at depth 3 are not dispatched by this loop.
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    // Call the overridden Method
                    if (!ReadFromXMLElem(context))
                    {
                        // Unclaimed children produce a warning under their pushed tag name, and
                        // their content is then stepped over.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // The end tag of this message is the first shallower node, so the loop stops
                    // there.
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
            // Base-class tags are tried first, so a name the base recognises never reaches the
            // switch.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            // Tag names are compared exactly and case-sensitively.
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
                // MState
                case "state":
                    // State uses the same compatible-object reader as the codes, with the result
                    // cast to MState.
                    State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                // DateTime
                case "lastUpdateDate":
                    // The field has no null state, so if the tag is absent, this case never runs
                    // and the previous value stays.
                    LastUpdateDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                // MDCObjectTypeBCTemplateBaseInfo
                case "binaryContentTemplates":
                    // The binaryContentTemplates wrapper holds binaryContentTemplate children,
                    // which are read into the existing list.
                    ListTools<MDCObjectTypeBCTemplateBaseInfo>.ReadListInElement(BinaryContentTemplates, context, "binaryContentTemplate", typeof(MDCObjectTypeBCTemplateBaseInfo));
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
            // rootTagOverride replaces the class name as the element tag when this message is
            // nested under a field name.
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDCObjectTypeInfo");
            }

            // Example: with defaultType typeof(MDCObjectTypeInfo), a subclass instance gets
            // sdstype set to its class name, while an exact instance or a null defaultType gets
            // none.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            // Called after the attribute, because an XmlWriter accepts attributes only until the
            // first child content.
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
            // Order on the wire: base fields, then code, objectClass, state, lastUpdateDate, and
            // finally the template wrapper.
            base.WriteToXMLElem(context);
            // MCode
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            // MCode
            XMLTools.WriteMessageInElement(this.ObjectClass, context, "objectClass", typeof(MCode));
            // MState
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            // DateTime
            XMLTools.WriteMandatoryDateTimeInElement(this.LastUpdateDate, context, "lastUpdateDate");
            // MDCObjectTypeBCTemplateBaseInfo
            context.XmlTextWriter.WriteStartElement("binaryContentTemplates");
            // The wrapper is written even when the list is empty. Each item is declared as
            // MDCObjectTypeBCTemplateBaseInfo, so subclass items carry sdstype.
            foreach (MDCObjectTypeBCTemplateBaseInfo item in this.BinaryContentTemplates)
            {
                item.WriteToXML(context, "binaryContentTemplate", typeof(MDCObjectTypeBCTemplateBaseInfo));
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
            // Writes a bare object, the form used for array entries, as in the template loop of
            // WriteToJSONElem.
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
            // The property name precedes the object, so the caller must have an enclosing JSON
            // object open.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDCObjectTypeInfo");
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
            // Base properties come first, mirroring the XML element order.
            base.WriteToJSONElem(context);
            // MCode
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            // MCode
            JSONTools.WriteMessageInElement(this.ObjectClass, context, "objectClass", typeof(MCode));
            // MState
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            // DateTime
            JSONTools.WriteMandatoryDateTimeInElement(this.LastUpdateDate, context, "lastUpdateDate");
            // MDCObjectTypeBCTemplateBaseInfo
            context.JsonTextWriter.WritePropertyName("binaryContentTemplates");
            // Written as an array even when the list is empty.
            context.JsonTextWriter.WriteStartArray();
            foreach (MDCObjectTypeBCTemplateBaseInfo item in this.BinaryContentTemplates)
            {
                item.WriteToJSON(context, typeof(MDCObjectTypeBCTemplateBaseInfo));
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
            // Stops at the first EndObject, so every field reader must end on the last token of
            // its value, or an inner closing brace would end this object early.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip moves past an unknown property's whole value, and the Read below
                        // then reaches the next token.
                        context.JsonTextReader.Skip();
                    }
                }
                // Advances past the handled token so that the same property is not seen twice.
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
            // Properties known to the base class are consumed there first.
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }

            // Called only on a PropertyName token, so Value is the property's name.
            switch (context.JsonTextReader.Value.ToString())
            {
                // MCode
                case "code":
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // MCode
                case "objectClass":
                    context.JsonTextReader.Read();
                    ObjectClass = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                // MState
                case "state":
                    // Like the codes, the state reader expects the value token, so the reader
                    // first steps off the property name.
                    context.JsonTextReader.Read();
                    State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                // DateTime
                case "lastUpdateDate":
                    // The date helper is called with the reader still on the property name; unlike
                    // the object cases, no Read precedes it.
                    LastUpdateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                // MDCObjectTypeBCTemplateBaseInfo
                case "binaryContentTemplates":
                    // The list helper also starts on the property name and is given the list this
                    // object already owns.
                    ListTools<MDCObjectTypeBCTemplateBaseInfo>.ReadListInJsonElement(BinaryContentTemplates, context, "binaryContentTemplate", typeof(MDCObjectTypeBCTemplateBaseInfo));
                    return true;
            }

            // Returning false makes ReadFromJSON skip the property and its value.
            return false;
        }
    }
}
