/*
 * Holds logging search filters on top of the MSearchCriteria fields and converts them to and from
 * XML and JSON. The copy constructor, Initialize and both Elem writers handle the base part first
 * and then the user, forUser, serviceName, methodName, minDate, maxDate, onObject and types
 * fields. The Elem readers offer each tag to the base before trying their own names. ReadFromXML
 * and ReadFromJSON drive the loops over children and dispatch each one through these virtual Elem
 * methods. The ID and DATE constants are collected in ALL_SORTING_SORTCOLUMN.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;

namespace TorroVan.Messages {
    /// <summary>
    /// The search criteria used to read Loggings.
    /// </summary>
    [Serializable]
    public class MLoggingSearchCriteria : MSearchCriteria {

        /// <summary>
        /// Existing Sorting SortColumn type. 
        /// </summary>
        public const string SORTING_SORTCOLUMN_ID = "ID";

        /// <summary>
        /// Existing Sorting SortColumn type. 
        /// </summary>
        public const string SORTING_SORTCOLUMN_DATE = "DATE";

        /// <summary>
        /// Existing Sorting SortColumn types.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = new string[] {
            SORTING_SORTCOLUMN_ID,
            SORTING_SORTCOLUMN_DATE
        };

        /// <summary>
        /// User
        /// </summary>
        public MCode User;

        /// <summary>
        /// For user
        /// </summary>
        public MCode ForUser;

        /// <summary>
        /// Service name
        /// </summary>
        public String ServiceName;

        /// <summary>
        /// Method name
        /// </summary>
        public String MethodName;

        /// <summary>
        /// Selects only logging with a date &gt;= minDate
        /// </summary>
        public DateTime? MinDate;

        /// <summary>
        /// Selects only logging with a date &lt;= maxDate.
        /// </summary>
        public DateTime? MaxDate;

        /// <summary>
        /// Only selects Logging targetting a specific object
        /// </summary>
        public MCode OnObject;

        /// <summary>
        /// Only select loggings having a Logging Type in this list.
        /// </summary>
        public IList<string> Types = new List<string>();

        /// <summary>
        /// Default constructor of MLoggingSearchCriteria.
        /// </summary>
        public MLoggingSearchCriteria() {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Value copy constructor of MLoggingSearchCriteria.
        /// </summary>
        /// <param name="toCopy"> object to be copied </param>
        public MLoggingSearchCriteria(MLoggingSearchCriteria toCopy) : base(toCopy) {
            // Each MCode is copied through its runtime type's one-argument constructor, which
            // keeps subclasses intact. Null fields stay null.
            User = (toCopy.User != null) ? (MCode) Activator.CreateInstance(toCopy.User.GetType(), toCopy.User) : null;
            ForUser = (toCopy.ForUser != null) ? (MCode) Activator.CreateInstance(toCopy.ForUser.GetType(), toCopy.ForUser) : null;
            // Strings are immutable and DateTime? is a value type, so these plain assignments
            // already leave the copy independent of toCopy.
            ServiceName = toCopy.ServiceName;
            MethodName = toCopy.MethodName;
            MinDate = toCopy.MinDate;
            MaxDate = toCopy.MaxDate;
            OnObject = (toCopy.OnObject != null) ? (MCode) Activator.CreateInstance(toCopy.OnObject.GetType(), toCopy.OnObject) : null;
            // A new list with the same strings, so later additions to either object's Types do not
            // appear in the other.
            Types = new List<string>(toCopy.Types);
        }

        /// <inheritdoc/>
        public override void Initialize() {
            // Base setup runs before this class's own, the same order in which the base
            // constructor runs before this constructor's body.
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields() {
        }

        /// <inheritdoc/>
        public override void ReadFromXML(DeserializationContext context) {
            // Child elements are one level deeper than the current element. For a root at depth 0,
            // tags at depth 1 are dispatched and anything deeper is passed over here.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag to stop the loop, so reading on would consume
            // the node after it.
            if (context.XmlTextReader.IsEmptyElement) {

                return;
            }

            while (true) {
                context.XmlTextReader.Read();
                // Each child gets its own error context so a warning names its tag. The context is
                // popped whether or not the tag was known.
                if (context.XmlTextReader.Depth==depth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                } else if (context.XmlTextReader.Depth<depth) {
                    // The first node shallower than the children, normally this element's end tag,
                    // ends the read with the reader left on it.
                    break;
                }
            }
        }

        /// <inheritdoc/>
        protected override bool ReadFromXMLElem(DeserializationContext context) {

            // Base tags are tried first. If MSearchCriteria handles a tag with one of the names
            // below, the base wins and the matching field here is not set from the input.
            if (base.ReadFromXMLElem(context)) return true;
            switch (context.XmlTextReader.Name) {
                case "user":
                    User = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "forUser":
                    ForUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "serviceName":
                    ServiceName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "methodName":
                    MethodName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "minDate":
                    // If minDate or maxDate never appears in the input, the field keeps its
                    // current value, which is null for a new object.
                    MinDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "maxDate":
                    MaxDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "onObject":
                    OnObject = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "types":
                    // The existing Types list is passed in along with the item tag "type",
                    // matching the layout WriteToXMLElem produces.
                    XMLTools.ReadStringListInElement(Types, context, "type");
                    return true;
            }

            return false; // Tag not Found
        }

        /// <inheritdoc/>
        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            } else {
                context.XmlTextWriter.WriteStartElement("MLoggingSearchCriteria"); // Default tag name
            }

            // Adds "sdstype" with the runtime type name only when defaultType is non-null and
            // differs. For example, a subclass written with typeof(MLoggingSearchCriteria) gets
            // the attribute.
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <inheritdoc/>
        protected override void WriteToXMLElem(SerializationContext context) {
            // Base elements come first, so the XML child order is base fields, then these. The
            // reader accepts any order, since it dispatches by tag name.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(User, context, "user", typeof(MCode));
            XMLTools.WriteMessageInElement(ForUser, context, "forUser", typeof(MCode));
            XMLTools.WriteOptionalStringInElement(ServiceName, context, "serviceName");
            XMLTools.WriteOptionalStringInElement(MethodName, context, "methodName");
            XMLTools.WriteOptionalDateTimeInElement(MinDate, context, "minDate");
            XMLTools.WriteOptionalDateTimeInElement(MaxDate, context, "maxDate");
            XMLTools.WriteMessageInElement(OnObject, context, "onObject", typeof(MCode));
            // The types wrapper is written even when the list is empty, with one "type" element
            // per entry.
            context.XmlTextWriter.WriteStartElement("types");
            foreach (String elem in Types) {
                XMLTools.WriteMandatoryStringInElement(elem, context, "type");
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <inheritdoc/>
        public override void WriteToJSON(SerializationContext context, Type defaultType) {
            // Writes the criteria as an unnamed object. The overload with rootTagOverride precedes
            // the object with a property name.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc/>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
            if (rootTagOverride != null) {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            } else {
                context.JsonTextWriter.WritePropertyName("MLoggingSearchCriteria"); // Default tag name
            }

            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType())) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc/>
        protected override void WriteToJSONElem(SerializationContext context) {
            // Base properties are written before this class's own, as in the XML writer.
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(User, context, "user", typeof(MCode));
            JSONTools.WriteMessageInElement(ForUser, context, "forUser", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(ServiceName, context, "serviceName");
            JSONTools.WriteOptionalStringInElement(MethodName, context, "methodName");
            JSONTools.WriteOptionalDateTimeInElement(MinDate, context, "minDate");
            JSONTools.WriteOptionalDateTimeInElement(MaxDate, context, "maxDate");
            JSONTools.WriteMessageInElement(OnObject, context, "onObject", typeof(MCode));
            // The types array is written even when empty.
            context.JsonTextWriter.WritePropertyName("types");
            context.JsonTextWriter.WriteStartArray();
            foreach (String elem in Types) {
                // Null entries are left out of the JSON array, so a list holding "A", null and "B"
                // is written as ["A","B"].
                if (elem != null) {
                    context.JsonTextWriter.WriteValue(elem);
                }
            }
            context.JsonTextWriter.WriteEndArray();
        }

        /// <inheritdoc/>
        public override void ReadFromJSON(DeserializationContext context) {
            // Runs until this object's closing brace. Non-property tokens are only stepped past.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
                    if (!ReadFromJSONElem(context)) {
                        // Skip moves past the unknown property's entire value, so the Read below
                        // goes to the next property or the end.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <inheritdoc/>
        protected override bool ReadFromJSONElem(DeserializationContext context) {
            // The base class gets the property name first. Only names it does not handle reach the
            // switch below.
            if (base.ReadFromJSONElem(context)) return true;

            switch (context.JsonTextReader.Value.ToString()) {
                case "user":
                    // Moves from the property name onto its value before the object reader is
                    // called. The same step is done for forUser and onObject.
                    context.JsonTextReader.Read();
                    User = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "forUser":
                    context.JsonTextReader.Read();
                    ForUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "serviceName":
                    // The string, date and types cases hand the reader to their helpers while it
                    // is still on the property name.
                    ServiceName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "methodName":
                    MethodName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "minDate":
                    MinDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "maxDate":
                    MaxDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "onObject":
                    context.JsonTextReader.Read();
                    OnObject = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "types":
                    JSONTools.ReadStringListInElement(Types, context, "type");
                    return true;
            }

            return false;
        }
    }
}
