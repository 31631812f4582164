/*
 * Extends MTaskCreateData with a task's code, state, creator, parent task code and four dates, and
 * serialises them to and from XML and JSON next to the inherited fields. The read loops pass each
 * child element or property to ReadFromXMLElem or ReadFromJSONElem, which try the base class first
 * and then match one of this class's names. Unknown XML tags become warnings in the ErrorBag, and
 * unknown JSON properties are skipped. Writing opens the element or object, adds an sdstype marker
 * for a subclass, and then writes the base fields followed by this class's. The two non-nullable
 * dates go through the mandatory date helpers, and the two nullable ones through the optional
 * helpers.
 */
namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using ZalmeZa.Tools;

    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;

    using TorroVan.LowLevel;

    [Serializable]
    public class MTaskInfo: MTaskCreateData
    {
        /// <summary>
        /// Message-valued fields such as this one are cloned by the copy constructor through their
        /// runtime type, not shared.
        /// </summary>
        public MCode Code;
        public MState State;
        public MCode Creator;
        /// <summary>
        /// Non-nullable, so when no date element or property is read it stays at default(DateTime),
        /// DateTime.MinValue, because nothing in this class assigns it before reading.
        /// </summary>
        public DateTime Date;
        public DateTime BasketEntryDate;
        /// <summary>
        /// Nullable, so a missing begin date can be told apart from a real one. It stays null
        /// unless a beginDate is read or copied.
        /// </summary>
        public DateTime? BeginDate;
        public DateTime? EndDate;
        public MCode ParentTaskCode;

    	public MTaskInfo()
        {
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// The base copy constructor copies the inherited fields before this class's own fields are
        /// copied.
        /// </summary>
        public MTaskInfo(MTaskInfo toCopy) : base(toCopy)
        {
            // Clones through the runtime type's constructor that takes an instance of that type,
            // so subclasses survive the copy. The same holds for State, Creator and ParentTaskCode
            // below, and each runtime type needs that constructor or CreateInstance throws.
            this.Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
            this.State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
            this.Creator = toCopy.Creator != null ? (MCode)Activator.CreateInstance(toCopy.Creator.GetType(), toCopy.Creator) : null;
            // DateTime and DateTime? are value types, so plain assignment already gives an
            // independent copy.
            this.Date = toCopy.Date;
            this.BasketEntryDate = toCopy.BasketEntryDate;
            this.BeginDate = toCopy.BeginDate;
            this.EndDate = toCopy.EndDate;
            this.ParentTaskCode = toCopy.ParentTaskCode != null ? (MCode)Activator.CreateInstance(toCopy.ParentTaskCode.GetType(), toCopy.ParentTaskCode) : null;
        }

        /// <summary>
        /// Runs the base initialisation first, then this class's own step, which does nothing here.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Depth of the direct children. For a root at depth 0, code, state and the date
            // elements sit at 1 and are dispatched, the content inside code or state at 2 is
            // passed over, and the closing root tag at 0 ends the loop.
            int initialDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag to stop on, so every field
            // keeps its current value.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == initialDepth
                    && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Tags warnings raised while reading this child with its name; popped whether
                    // or not the tag matched.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(
                            ErrorBag.EntryType.Warning,
                            "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    // This element's end tag, or a shallower node, stops the loop with the reader
                    // left on it.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base tags are tried first, so a name handled by MTaskCreateData never reaches this
            // switch. A field added here must not reuse a base tag name.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            switch (context.XmlTextReader.Name)
            {
                case "code":
                    this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "creator":
                    this.Creator = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "date":
                    // Date and BasketEntryDate use the mandatory reader because their fields
                    // cannot hold null. beginDate and endDate use the optional reader, whose
                    // result goes into a DateTime?.
                    this.Date = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "basketEntryDate":
                    this.BasketEntryDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "beginDate":
                    this.BeginDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "endDate":
                    this.EndDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "parentTaskCode":
                    this.ParentTaskCode = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MTaskInfo");
            }

            // Adds the runtime type name only when an expected type is given and this object is of
            // another type, for example a subclass written where MTaskInfo is expected.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields are written first. ReadFromXMLElem dispatches by name, so this order is
            // not needed when the message is read back here.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            XMLTools.WriteMessageInElement(this.Creator, context, "creator", typeof(MCode));
            // The mandatory dates are always passed to the writer, so a Date that was never set
            // reaches it as default(DateTime).
            XMLTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
            XMLTools.WriteMandatoryDateTimeInElement(this.BasketEntryDate, context, "basketEntryDate");
            XMLTools.WriteOptionalDateTimeInElement(this.BeginDate, context, "beginDate");
            XMLTools.WriteOptionalDateTimeInElement(this.EndDate, context, "endDate");
            XMLTools.WriteMessageInElement(this.ParentTaskCode, context, "parentTaskCode", typeof(MCode));
        }

        /// <summary>
        /// Unnamed-object form for array items or a top-level value; the overload below writes a
        /// property name first and needs an open enclosing object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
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

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MTaskInfo");
            }

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            JSONTools.WriteMessageInElement(this.Creator, context, "creator", typeof(MCode));
            JSONTools.WriteMandatoryDateTimeInElement(this.Date, context, "date");
            JSONTools.WriteMandatoryDateTimeInElement(this.BasketEntryDate, context, "basketEntryDate");
            JSONTools.WriteOptionalDateTimeInElement(this.BeginDate, context, "beginDate");
            JSONTools.WriteOptionalDateTimeInElement(this.EndDate, context, "endDate");
            JSONTools.WriteMessageInElement(this.ParentTaskCode, context, "parentTaskCode", typeof(MCode));
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Stops at the first EndObject that becomes current, so each field reader, including
            // the base class's, must leave the reader on the last token of its value. Unknown
            // properties are skipped whole before Read advances.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!this.ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }

                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }

            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // Message-valued properties step from the name onto the value before
                    // ReadCompatibleObject. The date cases below instead pass the date helpers a
                    // reader still on the property name, so the two helper families expect
                    // different starting positions.
                    context.JsonTextReader.Read();
                    this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    context.JsonTextReader.Read();
                    this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "creator":
                    context.JsonTextReader.Read();
                    this.Creator = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "date":
                    this.Date = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "basketEntryDate":
                    this.BasketEntryDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "beginDate":
                    this.BeginDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "endDate":
                    this.EndDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "parentTaskCode":
                    context.JsonTextReader.Read();
                    this.ParentTaskCode = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }

    }
}
