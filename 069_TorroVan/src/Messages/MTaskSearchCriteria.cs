/*
 * Holds the filter and sort settings for a task search on top of the shared criteria of
 * MSearchCriteria, and converts them to and from XML and JSON. Writing follows one pattern in both
 * formats: the public WriteToXML/WriteToJSON methods open the enclosing element or object and call
 * the protected ...Elem method. That method first lets the base class write its fields, then
 * writes this class's fields in a fixed order. Reading runs the other way: the public Read method
 * walks the children or properties and hands each one to the protected ...Elem dispatcher, which
 * tries the base class before its own switch on the name, so field order in the input does not
 * matter. Unknown XML tags leave a warning in the error bag, while unknown JSON properties are
 * skipped silently.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Collections;

namespace TorroVan.Messages
{
    [Serializable]
    public class MTaskSearchCriteria: MSearchCriteria
    {
        /// <summary>
        /// Sort column values; the first four are short upper-case codes and the rest are camelCase
        /// names, so callers must use them exactly as spelled here.
        /// </summary>
        public const string SORTING_SORTCOLUMN_TYPE = "TYPE";
        public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
        public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
        public const string SORTING_SORTCOLUMN_BASKET_ENTRY_DATE = "BEDATE";
        public const string SORTING_SORTCOLUMN_PRIORITY = "priority";
        public const string SORTING_SORTCOLUMN_STATUS = "status";
        public const string SORTING_SORTCOLUMN_OPPORTUN_DATE = "opportunDate";
        public const string SORTING_SORTCOLUMN_LIMIT1_DATE = "limit1Date";
        public const string SORTING_SORTCOLUMN_LIMIT2_DATE = "limit2Date";
        public const string SORTING_SORTCOLUMN_CREATOR = "creator";
        public const string SORTING_SORTCOLUMN_OPERATOR = "operator";
        public const string SORTING_SORTCOLUMN_NUMBER = "number";
        public const string SORTING_SORTCOLUMN_OB_ID = "objectId";
        public const string SORTING_SORTCOLUMN_OB_DESCRIPTION = "objectDescription";

        /// <summary>
        /// Lists all fourteen sort column constants in declaration order; unlike the other lists
        /// this is an instance field, so each criteria object builds its own array.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = new string[]{
            SORTING_SORTCOLUMN_TYPE,
            SORTING_SORTCOLUMN_DESCRIPTION,
            SORTING_SORTCOLUMN_CREATION_DATE,
            SORTING_SORTCOLUMN_BASKET_ENTRY_DATE,
            SORTING_SORTCOLUMN_PRIORITY,
            SORTING_SORTCOLUMN_STATUS,
            SORTING_SORTCOLUMN_OPPORTUN_DATE,
            SORTING_SORTCOLUMN_LIMIT1_DATE,
            SORTING_SORTCOLUMN_LIMIT2_DATE,
            SORTING_SORTCOLUMN_CREATOR,
            SORTING_SORTCOLUMN_OPERATOR,
            SORTING_SORTCOLUMN_NUMBER,
            SORTING_SORTCOLUMN_OB_ID,
            SORTING_SORTCOLUMN_OB_DESCRIPTION
        };

        /// <summary>
        /// Single-letter codes intended for NoNotificationForType; nothing in this class checks
        /// that field against them.
        /// </summary>
        public static readonly string NONOTIFICATIONFORTYPE_INBOX = "I";
        public static readonly string NONOTIFICATIONFORTYPE_LIMIT1 = "L";
        public static readonly string NONOTIFICATIONFORTYPE_LIMIT2 = "S";
        public static readonly string NONOTIFICATIONFORTYPE_REJECT = "R";
        public static readonly string NONOTIFICATIONFORTYPE_RECALL = "A";
        public static readonly string NONOTIFICATIONFORTYPE_FINISH = "F";

        /// <summary>
        /// Gathers the six codes above so a caller can enumerate or look them up.
        /// </summary>
        public static readonly string[] ALL_NONOTIFICATIONFORTYPE = new string[]{
            NONOTIFICATIONFORTYPE_INBOX,
            NONOTIFICATIONFORTYPE_LIMIT1,
            NONOTIFICATIONFORTYPE_LIMIT2,
            NONOTIFICATIONFORTYPE_REJECT,
            NONOTIFICATIONFORTYPE_RECALL,
            NONOTIFICATIONFORTYPE_FINISH
        };

        /// <summary>
        /// Priority levels from -2 to 2 with 0 as normal; the nullable Priority field is not
        /// clamped to this range here, and null stands apart from every level, including normal.
        /// </summary>
        public static readonly int PRIORITY_VERY_LOW = -2;
        public static readonly int PRIORITY_LOW = -1;
        public static readonly int PRIORITY_NORMAL = 0;
        public static readonly int PRIORITY_HIGH = 1;
        public static readonly int PRIORITY_VERY_HIGH = 2;

        // Fields
        public MCode Type;
        /// <summary>
        /// These MCode criteria stay null until set; the copy constructor rebuilds each non-null
        /// one from its runtime type, and both writers and both readers pass typeof(MCode) as the
        /// declared type.
        /// </summary>
        public MCode CanBeDoneBy;
        public MCode CreatedBy;
        public MCode SupervisedBy;
        public MCode Operator;
        public MCode OnObject;
        /// <summary>
        /// Created empty and must stay non-null, because the copy constructor and both writers
        /// enumerate them directly; the writers emit the wrapper element or array even when a list
        /// has no items.
        /// </summary>
        public IList<MDCObjectSearchFilterOnField> ObjectFieldFilters = new List<MDCObjectSearchFilterOnField>();
        public IList<MDCObjectSortOption> ObjectSortOptions = new List<MDCObjectSortOption>();
        public MCode ParentId;
        /// <summary>
        /// Holds one of the NONOTIFICATIONFORTYPE codes or null; the copy constructor shares the
        /// reference, which is enough since strings are immutable.
        /// </summary>
        public string NoNotificationForType;
        public MCode NoNotificationForUser;
        /// <summary>
        /// Each of the four bounds is nullable on its own, so a range can have only a lower or only
        /// an upper end.
        /// </summary>
        public DateTime? MinLimit1Date;
        public DateTime? MaxLimit1Date;
        public DateTime? MinLimit2Date;
        public DateTime? MaxLimit2Date;
        public int? Priority;
        /// <summary>
        /// A plain bool, so unlike the other criteria it has no unset state; it defaults to false
        /// and is written and read as a mandatory element.
        /// </summary>
        public bool Assigned;

        /// <summary>
        /// Runs only the class-specific hook, whose body is empty, so a new object has just its
        /// field initializers: null codes and dates, empty lists, Assigned false.
        /// </summary>
        public MTaskSearchCriteria()
        {
            InitializeSpecificFields();
        }


        /// <summary>
        /// toCopy must not be null. Each non-null MCode is rebuilt with Activator.CreateInstance
        /// using its runtime type and a constructor taking the source instance, so a subclass stays
        /// a subclass, and a type without such a constructor makes this throw
        /// MissingMethodException.
        /// </summary>
        public MTaskSearchCriteria(MTaskSearchCriteria toCopy) : base(toCopy)
        {
            if (toCopy.Type != null)
                Type = (MCode) Activator.CreateInstance(toCopy.Type.GetType(), new object[] { toCopy.Type });
            if (toCopy.CanBeDoneBy != null)
                CanBeDoneBy = (MCode) Activator.CreateInstance(toCopy.CanBeDoneBy.GetType(), new object[] { toCopy.CanBeDoneBy });
            if (toCopy.CreatedBy != null)
                CreatedBy = (MCode) Activator.CreateInstance(toCopy.CreatedBy.GetType(), new object[] { toCopy.CreatedBy });
            if (toCopy.SupervisedBy != null)
                SupervisedBy = (MCode) Activator.CreateInstance(toCopy.SupervisedBy.GetType(), new object[] { toCopy.SupervisedBy });
            if (toCopy.Operator != null)
                Operator = (MCode)Activator.CreateInstance(toCopy.Operator.GetType(), new object[] { toCopy.Operator });
            if (toCopy.OnObject != null)
                OnObject = (MCode) Activator.CreateInstance(toCopy.OnObject.GetType(), new object[] { toCopy.OnObject });
            // The lists are new, but their filter and sort option items are the same objects as in
            // toCopy, so changing an item's state shows in both copies.
            ObjectFieldFilters = new List<MDCObjectSearchFilterOnField>(toCopy.ObjectFieldFilters);
            ObjectSortOptions = new List<MDCObjectSortOption>(toCopy.ObjectSortOptions);
            if (toCopy.ParentId != null)
                ParentId = (MCode) Activator.CreateInstance(toCopy.ParentId.GetType(), new object[] { toCopy.ParentId });
            NoNotificationForType = toCopy.NoNotificationForType;
            if (toCopy.NoNotificationForUser != null)
                NoNotificationForUser = (MCode)Activator.CreateInstance(toCopy.NoNotificationForUser.GetType(), new object[] { toCopy.NoNotificationForUser });
            // Nullable dates, the nullable int and the bool are value types, so plain assignment
            // copies them.
            MinLimit1Date = toCopy.MinLimit1Date;
            MaxLimit1Date = toCopy.MaxLimit1Date;
            MinLimit2Date = toCopy.MinLimit2Date;
            MaxLimit2Date = toCopy.MaxLimit2Date;
            Priority = toCopy.Priority;
            Assigned = toCopy.Assigned;
        }


        /// <summary>
        /// Resets through base.Initialize and then the empty hook; this class's own fields, list
        /// contents included, are left as they are.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();

            InitializeSpecificFields();
        }

        /// <summary>
        /// Hook for resetting this class's own fields; its body is empty, so calling it changes
        /// nothing.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Expects the reader on this object's start element. Direct children sit one level deeper,
        /// so depth is the current depth plus one; an empty element has no children and returns at
        /// once.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int depth = context.XmlTextReader.Depth + 1;                     // Depth of the searched tags
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                // Only element nodes at exactly the child depth are dispatched. After an unknown
                // tag the reader is not moved past its content, so its descendants come up in
                // later passes and are ignored for being deeper. The loop stops at the first node
                // shallower than the children, which is this element's end tag: a start tag at
                // depth 2 gives children at 3, and the end tag back at 2 ends the loop.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so any entry added while reading it is tied to that
                    // tag, and it is popped whether or not the tag was recognised.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    bool read = ReadFromXMLElem(context);
                    if (!read)
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else
                    if (context.XmlTextReader.Depth < depth)
                        break;
            }
        }


        /// <summary>
        /// Returns true when the current element was taken as a field. The base class is asked
        /// first, so a tag it knows never reaches this switch.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
                return true;

            switch(context.XmlTextReader.Name)
            {
            // Code-valued criteria are read through XMLTools.ReadCompatibleObject with MCode as
            // the expected type and cast back to MCode.
            case "type":
                Type = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            case "canBeDoneBy":
                CanBeDoneBy = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            case "createdBy":
                CreatedBy = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            case "supervisedBy":
                SupervisedBy = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            case "operator":
                Operator = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;

            case "onObject":
                OnObject = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            // The list helper is given the existing list and the same item tag, objectFieldFilter,
            // that WriteToXMLElem writes for each entry.
            case "objectFieldFilters":
                ListTools<MDCObjectSearchFilterOnField>.ReadListInElement(ObjectFieldFilters, context,
                            "objectFieldFilter", typeof(MDCObjectSearchFilterOnField));
                        return true;

            case "objectSortOptions":
                ListTools<MDCObjectSortOption>.ReadListInElement(ObjectSortOptions, context,
                            "objectSortOption", typeof(MDCObjectSortOption));
                        return true;

            case "parentId":
                ParentId = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            // The string, the four dates and the priority use the optional readers, matching the
            // optional writers in WriteToXMLElem.
            case "noNotificationForType":
                NoNotificationForType = XMLTools.ReadOptionalStringInElement(context);
                    return true;

            case "noNotificationForUser":
                NoNotificationForUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;

            case "minLimit1Date":
                MinLimit1Date = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;

            case "maxLimit1Date":
                MaxLimit1Date = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;

            case "minLimit2Date":
                MinLimit2Date = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;

            case "maxLimit2Date":
                MaxLimit2Date = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;

            case "priority":
                Priority = XMLTools.ReadOptionalIntInElement(context);
                    return true;

            // assigned uses the mandatory bool reader, paired with the mandatory writer.
            case "assigned":
                Assigned = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;

            // Returning false makes ReadFromXML add an unknown-tag warning.
            default:
                    return false;
            }
        }


        /// <summary>
        /// Writes one element named rootTagOverride or, when that is null, MTaskSearchCriteria. The
        /// sdstype attribute carries the runtime class name only when a declared type is given and
        /// differs from the runtime type; with a null defaultType it is never written.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MTaskSearchCriteria");

            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Base fields come first, then this class's fields in a fixed order; ReadFromXMLElem
        /// dispatches by name, so it does not depend on this order.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);

            XMLTools.WriteMessageInElement(Type, context, "type", typeof(MCode));
            XMLTools.WriteMessageInElement(CanBeDoneBy, context, "canBeDoneBy", typeof(MCode));
            XMLTools.WriteMessageInElement(CreatedBy, context, "createdBy", typeof(MCode));
            XMLTools.WriteMessageInElement(SupervisedBy, context, "supervisedBy", typeof(MCode));
            XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            XMLTools.WriteMessageInElement(OnObject, context, "onObject", typeof(MCode));

            // The wrapper is written even for an empty list, and each entry is written under
            // objectFieldFilter with its class as the declared type.
            context.XmlTextWriter.WriteStartElement("objectFieldFilters");
            foreach (var id in ObjectFieldFilters)
            {
                id.WriteToXML(context, "objectFieldFilter", typeof(MDCObjectSearchFilterOnField));
            }
            context.XmlTextWriter.WriteEndElement();

            context.XmlTextWriter.WriteStartElement("objectSortOptions");
            foreach (var id in ObjectSortOptions)
            {
                id.WriteToXML(context, "objectSortOption", typeof(MDCObjectSortOption));
            }
            context.XmlTextWriter.WriteEndElement();

            XMLTools.WriteMessageInElement(ParentId, context, "parentId", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(NoNotificationForType, context, "noNotificationForType");
            XMLTools.WriteMessageInElement(NoNotificationForUser, context, "noNotificationForUser", typeof(MCode));
            XMLTools.WriteOptionalDateTimeInElement(MinLimit1Date, context, "minLimit1Date");
            XMLTools.WriteOptionalDateTimeInElement(MaxLimit1Date, context, "maxLimit1Date");
            XMLTools.WriteOptionalDateTimeInElement(MinLimit2Date, context, "minLimit2Date");
            XMLTools.WriteOptionalDateTimeInElement(MaxLimit2Date, context, "maxLimit2Date");
            XMLTools.WriteOptionalIntInElement(Priority, context, "priority");
            XMLTools.WriteMandatoryBoolInElement(Assigned, context, "assigned");
        }


        /// <summary>
        /// Writes a bare object with no property name, the form used for array items such as the
        /// list entries in WriteToJSONElem; sdstype, when needed, is the object's first property.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes the object as the value of a property named rootTagOverride or
        /// MTaskSearchCriteria, so the writer must already be inside an enclosing object; otherwise
        /// this matches the two-argument overload.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if( rootTagOverride != null )
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MTaskSearchCriteria");

            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }


        /// <summary>
        /// Uses the same names and order as WriteToXMLElem; each list becomes a JSON array of bare
        /// objects through the two-argument WriteToJSON.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);

            JSONTools.WriteMessageInElement(Type, context, "type", typeof(MCode));
            JSONTools.WriteMessageInElement(CanBeDoneBy, context, "canBeDoneBy", typeof(MCode));
            JSONTools.WriteMessageInElement(CreatedBy, context, "createdBy", typeof(MCode));
            JSONTools.WriteMessageInElement(SupervisedBy, context, "supervisedBy", typeof(MCode));
            JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            JSONTools.WriteMessageInElement(OnObject, context, "onObject", typeof(MCode));

            context.JsonTextWriter.WritePropertyName("objectFieldFilters");
            context.JsonTextWriter.WriteStartArray();
            foreach (var id in ObjectFieldFilters)
            {
                id.WriteToJSON(context, typeof(MDCObjectSearchFilterOnField));
            }
            context.JsonTextWriter.WriteEndArray();

            context.JsonTextWriter.WritePropertyName("objectSortOptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (var id in ObjectSortOptions)
            {
                id.WriteToJSON(context, typeof(MDCObjectSortOption));
            }
            context.JsonTextWriter.WriteEndArray();

            JSONTools.WriteMessageInElement(ParentId, context, "parentId", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(NoNotificationForType, context, "noNotificationForType");
            JSONTools.WriteMessageInElement(NoNotificationForUser, context, "noNotificationForUser", typeof(MCode));
            JSONTools.WriteOptionalDateTimeInElement(MinLimit1Date, context, "minLimit1Date");
            JSONTools.WriteOptionalDateTimeInElement(MaxLimit1Date, context, "maxLimit1Date");
            JSONTools.WriteOptionalDateTimeInElement(MinLimit2Date, context, "minLimit2Date");
            JSONTools.WriteOptionalDateTimeInElement(MaxLimit2Date, context, "maxLimit2Date");
            JSONTools.WriteOptionalIntInElement(Priority, context, "priority");
            JSONTools.WriteMandatoryBoolInElement(Assigned, context, "assigned");
        }


        /// <summary>
        /// Walks tokens until this object's EndObject and leaves the reader on it. Each property
        /// name is dispatched, and an unknown one is skipped along with its value so that content
        /// is not taken for fields of this object. The Read at the end of each pass moves off
        /// whatever token the handler stopped on.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)           // Loop until end object
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    bool read = ReadFromJSONElem(context);
                    if (!read)
                        context.JsonTextReader.Skip();
                }

                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Called with the reader on a property name, whose Value is that name. The base class gets
        /// the first chance, as in the XML dispatcher.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;

            switch (context.JsonTextReader.Value.ToString())
            {
                // For MCode values the reader is first moved from the name to the value token
                // before ReadCompatibleObject is called; the list, string, date, int and bool
                // helpers further down are called without that step.
                case "type":
                    context.JsonTextReader.Read();
                    Type = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "canBeDoneBy":
                    context.JsonTextReader.Read();
                    CanBeDoneBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "createdBy":
                    context.JsonTextReader.Read();
                    CreatedBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "supervisedBy":
                    context.JsonTextReader.Read();
                    SupervisedBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "operator":
                    context.JsonTextReader.Read();
                    Operator = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "onObject":
                    context.JsonTextReader.Read();
                    OnObject = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                    
                case "objectFieldFilters":
                    ListTools<MDCObjectSearchFilterOnField>.ReadListInJsonElement(ObjectFieldFilters, context,
                        "objectFieldFilter", typeof(MDCObjectSearchFilterOnField));
                    return true;

                case "objectSortOptions":
                    ListTools<MDCObjectSortOption>.ReadListInJsonElement(ObjectSortOptions, context,
                        "objectSortOption", typeof(MDCObjectSortOption));
                    return true;

                case "parentId":
                    context.JsonTextReader.Read();
                    ParentId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "noNotificationForType":
                    NoNotificationForType = JSONTools.ReadOptionalStringInElement(context);
                    return true;

                case "noNotificationForUser":
                    context.JsonTextReader.Read();
                    NoNotificationForUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "minLimit1Date":
                    MinLimit1Date = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;

                case "maxLimit1Date":
                    MaxLimit1Date = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;

                case "minLimit2Date":
                    MinLimit2Date = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;

                case "maxLimit2Date":
                    MaxLimit2Date = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;

                case "priority":
                    Priority = JSONTools.ReadOptionalIntInElement(context);
                    return true;

                case "assigned":
                    Assigned = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;

                // Returning false makes ReadFromJSON skip the property and its value.
                default:
                    return false;
            }
        }
    }
}
