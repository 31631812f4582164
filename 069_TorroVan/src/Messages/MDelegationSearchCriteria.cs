/*
 * Holds the filters for a delegation search and converts them to and from XML and JSON. On top of
 * MSearchCriteria it adds an operator code or a list of operator codes, substitute and supervisor
 * codes, a start and end date, and a creation-date window. Each public Read or Write method
 * handles the enclosing element or object and calls a protected *Elem method. That method first
 * lets the base class handle or write its own members, then deals with this class's members by
 * name. Names no reader matches are passed back to the loop, which logs a warning for XML and
 * skips the value for JSON.
 */
namespace TorroVan.Messages
{
    using TorroVan.LowLevel;
    using Newtonsoft.Json;
    using ZalmeZa.Tools;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Xml;
    using System.Linq;
    using System.Web;

    [System.Serializable]
    public class MDelegationSearchCriteria : MSearchCriteria
    {
        /// <summary>
        /// Sort-column values. Each one also appears in ALL_SORTING_SORTCOLUMN, so a new constant
        /// has to be added there as well.
        /// </summary>
        public const System.String SORTING_SORTCOLUMN_OPERATOR = "OPERATOR";
        public const System.String SORTING_SORTCOLUMN_SUBSTITUTE = "SUBSTITUTE";
        public const System.String SORTING_SORTCOLUMN_STARTDATE = "STARTDATE";
        public const System.String SORTING_SORTCOLUMN_ENDDATE = "ENDDATE";
        public const System.String SORTING_SORTCOLUMN_SUPERVISOR = "SUPERVISOR";
        public const System.String SORTING_SORTCOLUMN_CREATIONDATE = "CREATIONDATE";

        //Public fields associated with the deserialization
        /// <summary>
        /// Operator delegation code
        /// </summary>
        public MCode Operator;

        /// <summary>
        /// Operators delegation codes
        /// </summary>
        public IList<MCode> Operators = new List<MCode>();

        /// <summary>
        /// Substitute code
        /// </summary>
        public MCode Substitute;

        /// <summary>
        /// Supervisor code
        /// </summary>
        public MCode Supervisor;

        /// <summary>
        /// StartDate
        /// </summary>
        public System.Nullable<System.DateTime> StartDate;

        /// <summary>
        /// EndDate
        /// </summary>
        public System.Nullable<System.DateTime> EndDate;

        /// <summary>
        /// CreationDateMin
        /// </summary>
        public System.Nullable<System.DateTime> CreationDateMin;

        /// <summary>
        /// CreationDateMax
        /// </summary>
        public System.Nullable<System.DateTime> CreationDateMax;


        /// <summary>
        /// All six sort-column values, in declaration order. This is an instance field, so each
        /// object gets its own array when it is constructed.
        /// </summary>
        public String[] ALL_SORTING_SORTCOLUMN =
													{
														SORTING_SORTCOLUMN_OPERATOR,
														SORTING_SORTCOLUMN_SUBSTITUTE,
														SORTING_SORTCOLUMN_STARTDATE,
														SORTING_SORTCOLUMN_ENDDATE,
														SORTING_SORTCOLUMN_SUPERVISOR,
														SORTING_SORTCOLUMN_CREATIONDATE
													};


        /// <summary>
        /// Runs the base constructor, then this class's field hook. Operators is already an empty
        /// list from its initializer, the three codes are null and the four dates have no value.
        /// </summary>
        public MDelegationSearchCriteria()
            : base()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copy constructor: MSearchCriteria's copy constructor copies the base members, then this
        /// class's members are copied one by one.
        /// </summary>
        public MDelegationSearchCriteria(MDelegationSearchCriteria toCopy)
            : base(toCopy)
        {
            // A null code stays null. Otherwise Activator.CreateInstance calls the constructor of
            // the code's runtime type that accepts the source object, so a subclass of MCode is
            // copied as that subclass, not cut down to MCode. That runtime type must have such a
            // constructor, or CreateInstance throws.
            Operator = toCopy.Operator == null ? null : (MCode)System.Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator);
            // A new list is built, so adding or removing items on the copy leaves the source list
            // unchanged. The MCode items in it are the same instances as in the source, unlike
            // Operator, Substitute and Supervisor above, which are rebuilt.
            Operators = new List<MCode>(toCopy.Operators);
            Substitute = toCopy.Substitute == null ? null : (MCode)System.Activator.CreateInstance(toCopy.Substitute.GetType(), toCopy.Substitute);
            Supervisor = toCopy.Supervisor == null ? null : (MCode)System.Activator.CreateInstance(toCopy.Supervisor.GetType(), toCopy.Supervisor);
            // Nullable DateTime values are structs, so plain assignment gives the copy values of
            // its own.
            StartDate = toCopy.StartDate;
            EndDate = toCopy.EndDate;
            CreationDateMin = toCopy.CreationDateMin;
            CreationDateMax = toCopy.CreationDateMax;
        }


        /// <inheritdoc />
        public override void Initialize()
        {
            // Base members are reset first, then this class's hook runs. Because the hook is
            // empty, this class's own fields keep whatever values they already had.
            base.Initialize();
            InitializeSpecificFields();
        }


        /// <summary>
        /// Hook for defaults of this class's own fields, shared by the default constructor and
        /// Initialize. It currently sets nothing.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }


        /// <inheritdoc />
        public override void ReadFromXML(DeserializationContext context)
        {
            // Expects the reader on this object's start tag, with direct children one level
            // deeper. For example, with the start tag at depth 2, child elements are at depth 3
            // and the matching end tag is back at depth 2.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing tag has no children and no separate end tag. Reading on would move
            // past this element into whatever follows it.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            // The loop ends only when the reader reaches a node shallower than the children, which
            // in well-formed input is this element's end tag.
            do
            {
                // Advances one node per pass. Deeper nodes, and text or end tags at child depth,
                // fail both tests below and are passed over.
                context.XmlTextReader.Read();
                // Only element starts at exactly child depth are dispatched. The child's name is
                // pushed onto the error context so any entry reported while reading it carries
                // that name, and it is popped afterwards.
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unmatched name only produces a warning. Reading continues with the next
                    // node, and the depth checks pass over the unknown element's content.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
            while (true);
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base-class names are tried first, so a tag the base class accepts never reaches the
            // cases below.
            if (base.ReadFromXMLElem(context))
                return (true);
            // Matching is case-sensitive on the element name as the reader reports it. Returning
            // false hands the tag back to ReadFromXML, which logs the warning.
            switch (context.XmlTextReader.Name)
            {
                case "operator":
                    Operator = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return (true);
                case "operators":
                    // The operators element wraps repeated operator children, the same shape
                    // WriteToXMLElem produces. The helper is handed the existing Operators list
                    // rather than assigning a new one.
                    ListTools<MCode>.ReadListInElement(this.Operators, context, "operator", typeof(MCode));
                    return (true);
                case "substitute":
                    Substitute = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return (true);
                case "supervisor":
                    Supervisor = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return (true);
                case "startDate":
                    // StartDate and EndDate use the date helpers, while the creation bounds use
                    // the date-time helpers. The write methods pair them the same way, so a change
                    // on one side has to be mirrored on the other.
                    StartDate = XMLTools.ReadOptionalDateInElement(context);
                    return (true);
                case "endDate":
                    EndDate = XMLTools.ReadOptionalDateInElement(context);
                    return (true);
                case "creationDateMin":
                    CreationDateMin = XMLTools.ReadOptionalDateTimeInElement(context);
                    return (true);
                case "creationDateMax":
                    CreationDateMax = XMLTools.ReadOptionalDateTimeInElement(context);
                    return (true);
    			default:
                    return (false);
            }
        }

        /// <inheritdoc />
        public override void WriteToXML(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            // The element is named rootTagOverride when one is given, so an enclosing object can
            // write this one under its own member tag. Otherwise the class name is used.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDelegationSearchCriteria");
            // sdstype is written only when a declared type is given and the runtime type differs
            // from it, which is the case when a subclass fills a defaultType slot. Only the short
            // class name is recorded, without its namespace.
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base members are written before this class's, inside the same element, matching the
            // base-first order of ReadFromXMLElem.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            // The operators wrapper is written even when the list is empty, giving an element with
            // no children. Operators and every item in it must be non-null, because the loop calls
            // WriteToXML on each item.
            context.XmlTextWriter.WriteStartElement("operators");
            foreach (MCode listOperatorsItem in this.Operators)
                listOperatorsItem.WriteToXML(context, "operator", typeof(MCode));

            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMessageInElement(Substitute, context, "substitute", typeof(MCode));
            XMLTools.WriteMessageInElement(Supervisor, context, "supervisor", typeof(MCode));
            XMLTools.WriteOptionalDateInElement(StartDate, context, "startDate");
            XMLTools.WriteOptionalDateInElement(EndDate, context, "endDate");
            XMLTools.WriteOptionalDateTimeInElement(CreationDateMin, context, "creationDateMin");
            XMLTools.WriteOptionalDateTimeInElement(CreationDateMax, context, "creationDateMax");
        }

        /// <inheritdoc />
        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // Writes the object without a property name, the form used for array items such as
            // each entry of Operators. When sdstype is needed, it is the first property.
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc />
        public override void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            // Writes the object as a named property of an enclosing object, named rootTagOverride
            // or, failing that, the class name.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDelegationSearchCriteria");
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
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
            // Same member order as the XML writer: base members, operator, the operators array,
            // the two remaining codes, then the four dates.
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("operators");
            // Each list item uses the unnamed WriteToJSON overload, since array items have no
            // property name. MCode is passed as the declared type, so a subclass item gets its
            // sdstype.
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode listoperatorsItem in this.Operators)
                listoperatorsItem.WriteToJSON(context, typeof(MCode));
            context.JsonTextWriter.WriteEndArray();
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Substitute, context, "substitute", typeof(MCode));
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Supervisor, context, "supervisor", typeof(MCode));
            ZalmeZa.Tools.JSONTools.WriteOptionalDateInElement(StartDate, context, "startDate");
            ZalmeZa.Tools.JSONTools.WriteOptionalDateInElement(EndDate, context, "endDate");
            ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(CreationDateMin, context, "creationDateMin");
            ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(CreationDateMax, context, "creationDateMax");
        }


        /// <inheritdoc />
        public override void ReadFromJSON(DeserializationContext context)
        {
            // Reads properties until this object's EndObject, so the reader must start at or
            // inside the object. Each handler must leave the reader on the last token of its
            // value, so that the Read at the bottom of the loop lands on the next property or on
            // this object's EndObject.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // For an unmatched name, Skip moves past the whole value, nested objects and
                    // arrays included, so their tokens are not taken for this object's properties.
                    // No warning is recorded here.
                    if (ReadFromJSONElem(context) == false)
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override Boolean ReadFromJSONElem(DeserializationContext context)
        {
            // Base-class properties are tried first, as in ReadFromXMLElem. On a PropertyName
            // token, Value holds the property name.
            if (base.ReadFromJSONElem(context))
                return (true);
            switch (context.JsonTextReader.Value.ToString())
            {
                case "operator":
                    // The three code cases step from the property name to its value before calling
                    // ReadCompatibleObject. The list and date helpers below are called while the
                    // reader is still on the property name and do their own advancing.
                    context.JsonTextReader.Read();
                    Operator = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return (true);
                case "operators":
                    ListTools<MCode>.ReadListInJsonElement(this.Operators, context, "operator", typeof(MCode));
                    return (true);
                case "substitute":
                    context.JsonTextReader.Read();
                    Substitute = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return (true);
                case "supervisor":
                    context.JsonTextReader.Read();
                    Supervisor = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return (true);
                case "startDate":
                    StartDate = JSONTools.ReadOptionalDateInElement(context);
                    return (true);
                case "endDate":
                    EndDate = JSONTools.ReadOptionalDateInElement(context);
                    return (true);
                case "creationDateMin":
                    CreationDateMin = JSONTools.ReadOptionalDateTimeInElement(context);
                    return (true);
                case "creationDateMax":
                    CreationDateMax = JSONTools.ReadOptionalDateTimeInElement(context);
                    return (true);
                default:
                    return (false);
            }
        }
    }
}
