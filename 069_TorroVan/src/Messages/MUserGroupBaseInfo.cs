/*
 * Carries a code, a state and a creation date, and converts them to and from XML and JSON. Each
 * format has a public driver that handles the enclosing element or object and a protected virtual
 * hook (the …Elem methods) that handles the named fields. The drivers call the hooks virtually, so
 * a derived type's override is the one that runs. The copy constructor deep-copies the
 * message-typed fields, and Initialize re-runs the per-class setup.
 */
namespace TorroVan.Messages
{
    using System;
    using System.Xml;

    using TorroVan.LowLevel;

    using Newtonsoft.Json;

    using ZalmeZa.Tools;
//<HeaderAndNameSpace>

using System;

//</HeaderAndNameSpace>
//<UsingsNameSpaces>

//</UsingsNameSpaces>

    [Serializable]
    public class MUserGroupBaseInfo : IMessage
    {
        /// <summary>
        /// Null is allowed; copying keeps null, and on write the value goes as it is to the
        /// XMLTools/JSONTools helpers under the name "code".
        /// </summary>
        public MCode Code;
        /// <summary>
        /// Null is allowed, as with Code; serialized under the name "state".
        /// </summary>
        public MState State;
        /// <summary>
        /// This is a value type, so it is copied directly and is never null; it is written as the
        /// mandatory field "creationDate".
        /// </summary>
        public DateTime CreationDate;
        //<AttributesOrDeclarations>
//</AttributesOrDeclarations>

        #region Initialization
        public MUserGroupBaseInfo()
        {
            //<ConstructorCustom>
//</ConstructorCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// Code and State are deep-copied by looking up, on each value's runtime type, a
        /// constructor that takes that same type, and invoking it. An MCode subclass held in Code
        /// is therefore copied as that subclass. Null fields stay null. This constructor does not
        /// call InitializeSpecificFields.
        /// </summary>
        public MUserGroupBaseInfo(MUserGroupBaseInfo toCopy)
        {
            //<CopyCustom0>
//</CopyCustom0>
            Code = (toCopy.Code != null)?((MCode)toCopy.Code.GetType().GetConstructor(new Type[] { toCopy.Code.GetType() }).Invoke(new object[] { toCopy.Code })):null;
            State = (toCopy.State != null)?((MState)toCopy.State.GetType().GetConstructor(new Type[] { toCopy.State.GetType() }).Invoke(new object[] { toCopy.State })):null;
            CreationDate = toCopy.CreationDate;
            //<CopyCustom99>
//</CopyCustom99>
        }
        
        /// <summary>
        /// Reruns the per-class setup on an existing instance. Overrides call base.Initialize()
        /// first, so setup runs from the base class down to the derived class.
        /// </summary>
        public virtual void Initialize()
        {
            //<InitializeCustom>
//</InitializeCustom>
            InitializeSpecificFields();
        }

        /// <summary>
        /// This method is private, so each class in the hierarchy has its own version, which no
        /// subclass overrides. The default constructor and Initialize both call it.
        /// </summary>
        private void InitializeSpecificFields()
        {
            //<InitializeSpecificFieldsCustom>
//</InitializeSpecificFieldsCustom>
        }
        #endregion Initialization

        #region Xml Serialization
        /// <summary>
        /// Expects the reader on this object's start tag. depth is the depth of its direct
        /// children; for a root at depth 0 the children are at 1. Only elements at exactly that
        /// depth are dispatched, so any nested content a hook leaves unread goes through the loop
        /// unhandled. The loop stops on the first node shallower than the children, which is this
        /// element's end tag.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            //<ReadFromXMLCustom_Begin>
//</ReadFromXMLCustom_Begin>
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no separate end tag. Reading further
            // would move past it into the parent's content.
            if (context.XmlTextReader.IsEmptyElement)
            {
                //<ReadFromXMLCustomIsEmptyElement>
//</ReadFromXMLCustomIsEmptyElement>
                return;
            }
            //<ReadFromXMLCustomAfterIsEmptyElement>
//</ReadFromXMLCustomAfterIsEmptyElement>
            while (context.XmlTextReader.Read())
            {
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    // Puts the child's name into the error bag's context, so entries logged while
                    // reading it carry that name. It must be paired with the PopContext below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    //<ReadFromXMLCustomInLoop>
//</ReadFromXMLCustomInLoop>
                    if (!ReadFromXMLElem(context))
                    {
                        // An unrecognised child only raises a warning. Its contents are deeper
                        // than depth, so the loop passes over them.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    // Runs whether or not the tag was known, which keeps the context stack
                    // balanced.
                    context.ErrorBag.PopContext();
                    continue;
                }
                // This is this element's end tag or the end of input. The reader is left there for
                // the caller.
                if (context.XmlTextReader.Depth < depth)
                {
                    //<ReadFromXMLCustomAfterInLoop>
//</ReadFromXMLCustomAfterInLoop>
                    break;
                }
            }
            //<ReadFromXMLCustom_End>
//</ReadFromXMLCustom_End>
        }

        /// <summary>
        /// Handles the child element the reader is on, chosen by its name. Returns true if the name
        /// was recognised; false makes the caller log a warning. If a tag appears twice, the later
        /// value overwrites the earlier one.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            //<ReadFromXMLCustomElem_Begin>
//</ReadFromXMLCustomElem_Begin>
            switch (context.XmlTextReader.Name)
            {
            case "code":
                Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                //<ReadXMLAttributeCustom_code>
//</ReadXMLAttributeCustom_code>
                return true;
            case "state":
                State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                //<ReadXMLAttributeCustom_state>
//</ReadXMLAttributeCustom_state>
                return true;
            case "creationDate":
                // A mandatory field; the XMLTools helper parses the element's content as a
                // DateTime.
                CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                //<ReadXMLAttributeCustom_creationDate>
//</ReadXMLAttributeCustom_creationDate>
                return true;
            //<ReadFromXMLCustomAdditional>
//</ReadFromXMLCustomAdditional>
            }
            //<ReadFromXMLCustomElem_AfterCaseStatement>
//</ReadFromXMLCustomElem_AfterCaseStatement>
            return false;
        }

        /// <summary>
        /// Opens one element, named rootTagOverride or the class name when that is null. The fields
        /// are written by the runtime type's WriteToXMLElem, then the element is closed.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //<WriteToXMLCustom_Begin>
//</WriteToXMLCustom_Begin>
            if (rootTagOverride != null)
            {
                // override forced
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MUserGroupBaseInfo");
            }
            // Example: with defaultType MUserGroupBaseInfo and an MUserGroupInfo instance, the
            // element gets sdstype="MUserGroupInfo". A null defaultType never writes the
            // attribute. Only the short type name is stored, without a namespace.
            if ((defaultType != null) && !defaultType.Equals(this.GetType()))
            {
                // type is not guessed and need to be clarified since it is not the default one
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            //<WriteToXMLCustomAfterOpenStart>
//</WriteToXMLCustomAfterOpenStart>
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
            //<WriteToXMLCustom_End>
//</WriteToXMLCustom_End>
        }

        /// <summary>
        /// Writes in the order code, state, creationDate. Overrides write the base fields first and
        /// add their own after them.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            //<WriteToXMLCustomElem_Begin>
//</WriteToXMLCustomElem_Begin>
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            //<WriteXMLAttributeCustom_code>
//</WriteXMLAttributeCustom_code>
            XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
            //<WriteXMLAttributeCustom_state>
//</WriteXMLAttributeCustom_state>
            XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
            //<WriteXMLAttributeCustom_creationDate>
//</WriteXMLAttributeCustom_creationDate>
            //<WriteToXMLCustomElem_End>
//</WriteToXMLCustomElem_End>
        }
        #endregion Xml Serialization

        #region Json Serialization
        /// <summary>
        /// Writes a bare object with no property name, for places where no name is allowed or one
        /// is already written, such as array items.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            //<WriteToJSONCustom_Begin>
//</WriteToJSONCustom_Begin>
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && !defaultType.Equals(this.GetType()))
            {
                // type is not guessed and need to be clarified since it is not the default one
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            //<WriteToJSONCustomAfterOpenStart>
//</WriteToJSONCustomAfterOpenStart>
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
            //<WriteToJSONCustom_End>
//</WriteToJSONCustom_End>
        }

        /// <summary>
        /// Writes a property name (rootTagOverride or the class name) and then the object, so the
        /// writer must already be inside an enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            //<WriteToJSONCustom_Begin>
//</WriteToJSONCustom_Begin>
            if (rootTagOverride != null)
            {
                // override forced
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MUserGroupBaseInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            // sdstype is written before any field, which makes it the object's first property.
            if ((defaultType != null) && !defaultType.Equals(this.GetType()))
            {
                // type is not guessed and need to be clarified since it is not the default one
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            //<WriteToJSONCustomAfterOpenStart>
//</WriteToJSONCustomAfterOpenStart>
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
            //<WriteToJSONCustom_End>
//</WriteToJSONCustom_End>
        }

        /// <summary>
        /// Same field order as the XML form: code, state, creationDate.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            //<WriteToJSONCustomElem_Begin>
//</WriteToJSONCustomElem_Begin>
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            //<WriteJSONAttributeCustom_code>
//</WriteJSONAttributeCustom_code>
            JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
            //<WriteJSONAttributeCustom_state>
//</WriteJSONAttributeCustom_state>
            JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
            //<WriteJSONAttributeCustom_creationDate>
//</WriteJSONAttributeCustom_creationDate>
            //<WriteToJSONCustomElem_End>
//</WriteToJSONCustomElem_End>
        }

        /// <summary>
        /// Walks the tokens of the current object until an EndObject token. Each property value
        /// must be fully consumed by the hook or by Skip, because an unread nested EndObject would
        /// end this loop early. Tokens other than property names, such as a leading StartObject,
        /// are stepped over.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            //<ReadFromJSONCustom_Begin>
//</ReadFromJSONCustom_Begin>
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // An unknown property is not reported. Skip moves past its whole value,
                    // including any nested objects or arrays.
                    if (!ReadFromJSONElem(context))
                    {
                        //<ReadFromJSONCustomError>
//</ReadFromJSONCustomError>
                        context.JsonTextReader.Skip();
                    }
                }
                // Leaves the loop at the end of input, where no EndObject can follow.
                if (!context.JsonTextReader.Read())
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Dispatches on the property name held in the reader's Value. Returns true when it
        /// consumed the property. On false the reader must still be on the name, so the caller's
        /// Skip can drop the value.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            //<ReadFromJSONCustomElem_Begin>
//</ReadFromJSONCustomElem_Begin>
            switch (context.JsonTextReader.Value.ToString())
            {
            case "code":
                // Moves from the property name onto its value, which ReadCompatibleObject then
                // reads.
                context.JsonTextReader.Read();
                Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                //<ReadJSONAttributeCustom_code>
//</ReadJSONAttributeCustom_code>
                return true;
            case "state":
                context.JsonTextReader.Read();
                State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                //<ReadJSONAttributeCustom_state>
//</ReadJSONAttributeCustom_state>
                return true;
            case "creationDate":
                // Unlike code and state, no Read is done first, so the helper is called with the
                // reader still on the property name.
                CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                //<ReadJSONAttributeCustom_creationDate>
//</ReadJSONAttributeCustom_creationDate>
                return true;
            //<ReadFromJSONCustomAdditional>
//</ReadFromJSONCustomAdditional>
                //<ReadJSONAttributeCustomLast>
//</ReadJSONAttributeCustomLast>
            }
            //<ReadFromJSONCustomElem_AfterCaseStatement>
//</ReadFromJSONCustomElem_AfterCaseStatement>
            return false;
        }
        //<AdditionalCode>
//</AdditionalCode>

        #endregion Json Serialization

    }
}
