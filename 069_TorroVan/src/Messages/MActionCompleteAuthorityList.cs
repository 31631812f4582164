/*
 * Holds the settings of an action that completes an authority list and moves them to and from XML
 * and JSON. The settings are a prepared MCode list, a code expression, label and description
 * expressions, a match mode and a result variable name. The copy constructor clones all of them
 * from another instance. ReadFromXML and ReadFromJSON walk the child elements or properties of the
 * current node and pass each one to ReadFromXMLElem or ReadFromJSONElem, which let the MAction
 * base claim it first. Writing mirrors this: WriteToXML and the two WriteToJSON overloads open the
 * container, add an sdstype marker when needed, and call the Elem writer, which emits base fields
 * before this class's own.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// A "CompleteAuthorityList" is an action which is used in relation to an authority-based field (state AuthorityBasedField).
    /// It contains, either :
    ///   - an initialized AuthorityList message which is used as a completion value.
    ///   - an algorithm which can create this initialized AuthorityList message, by expression dependant on the
    ///   AuthorityBasedField content (see AuthorityBasedField.getCode).
    ///
    /// In the second case, the <code>codeExpression</code> returns the <code>code</code> of the <code>AbstractAuthority</code>.
    /// </summary>
    [Serializable]
    public class MActionCompleteAuthorityList : MAction
    {
        public MCode AuthorityList = null; // an Initialized AuthorityList

        /// <summary>
        /// Holds one of the mode values declared below; unlike the expressions, it goes through the
        /// mandatory-string read and write helpers.
        /// </summary>
        public String MatchMode = null;

        public static readonly string MATCHMODE_CODE = "C";
        public static readonly string MATCHMODE_LABELS = "L";
        public static readonly string MATCHMODE_CODE_MULTIPLE = "D";
        public static readonly string MATCHMODE_LABELS_MULTIPLE = "M";

        /// <summary>
        /// Collects the four match mode values in one array, in the order code, labels, code
        /// multiple, labels multiple.
        /// </summary>
        public static readonly string[] ALL_MATCHMODE = { MATCHMODE_CODE, MATCHMODE_LABELS, MATCHMODE_CODE_MULTIPLE, MATCHMODE_LABELS_MULTIPLE };

        public String CodeExpression = null; // an expression computing a code

        /// <summary>
        /// Starts as an empty list rather than null because the readers fill this existing instance
        /// through the list helper and the writers iterate it with no null check; an empty list
        /// still produces an empty labelsExpression element or array.
        /// </summary>
        public IList<MLocalizedString> LabelsExpression = new List<MLocalizedString>(); // an expression computing a label

        /// <summary>
        /// Same rule as LabelsExpression: it must stay non-null, since both readers and both
        /// writers use it directly.
        /// </summary>
        public IList<MLocalizedString> DescriptionsExpression = new List<MLocalizedString>(); // an expression computing a description

        public String ResultVariableName = null;

        public MActionCompleteAuthorityList()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Unlike the parameterless constructor, this one does not run InitializeSpecificFields;
        /// every field is taken from toCopy instead.
        /// </summary>
        public MActionCompleteAuthorityList(MActionCompleteAuthorityList toCopy) : base(toCopy)
        {

            // Activator.CreateInstance calls the constructor of the source's runtime type that
            // accepts the source object, so a subclass of MCode is copied as that subclass, and a
            // null list stays null.
            AuthorityList = toCopy.AuthorityList != null ? (MCode)Activator.CreateInstance(toCopy.AuthorityList.GetType(), toCopy.AuthorityList) : null;
            MatchMode = toCopy.MatchMode;
            CodeExpression = toCopy.CodeExpression;
            // The lists are new List instances, so adding or removing entries in the copy leaves
            // the source untouched, but this code does not clone the MLocalizedString entries
            // themselves.
            LabelsExpression = new List<MLocalizedString>((IEnumerable<MLocalizedString>)toCopy.LabelsExpression);
            DescriptionsExpression = new List<MLocalizedString>((IEnumerable<MLocalizedString>)toCopy.DescriptionsExpression);
            ResultVariableName = toCopy.ResultVariableName;
        }

        /// <summary>
        /// Runs the base reset first and then the same hook the parameterless constructor uses, so
        /// both paths share one place for this class's own defaults.
        /// </summary>
        public override void Initialize() {
            base.Initialize();
            InitializeSpecificFields();
        }
                    
        private void InitializeSpecificFields() { 
        } 

        public override void ReadFromXML(DeserializationContext context)
        {
            // Direct children sit one level below the current element: for an element at depth 2,
            // its child tags are at depth 3, and its own end tag comes back at depth 2, which ends
            // the loop below.
            int readDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, so reading on would consume
            // the nodes that follow it.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (context.XmlTextReader.Read())
            {
                // Only elements exactly one level down are dispatched; text and more deeply nested
                // nodes fall through both branches and are passed over by the next Read.
                if (context.XmlTextReader.Depth == readDepth
                    && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The tag name is pushed onto the error bag's context while the element is
                    // read, so any entry raised inside is filed under that tag; the pop follows on
                    // both the success and the warning path.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, $"Unknown tag read");
                    }
                    context.ErrorBag.PopContext();

                }
                else if (context.XmlTextReader.Depth < readDepth)
                {
                    // A node above the child level means this element's end tag has been read, so
                    // the reader stops positioned on it.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The MAction base gets the first look at each tag, so a base field with the same name
            // wins and never reaches this switch.
            if (base.ReadFromXMLElem(context)) { return true; }
            switch (context.XmlTextReader.Name)
            {
                case "authorityList":
                    AuthorityList = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    break;
                case "matchMode":
                    MatchMode = XMLTools.ReadMandatoryStringInElement(context);
                    break;
                case "codeExpression":
                    CodeExpression = XMLTools.ReadOptionalStringInElement(context);
                    break;
                case "labelsExpression":
                    // Items inside labelsExpression are named expr, which matches the item tag
                    // used by WriteToXMLElem.
                    ListTools<MLocalizedString>.ReadListInElement(LabelsExpression, context, "expr", typeof(MLocalizedString));
                    break;
                case "descriptionsExpression":
                    ListTools<MLocalizedString>.ReadListInElement(DescriptionsExpression, context, "expr", typeof(MLocalizedString));
                    break;
                case "resultVariableName":
                    ResultVariableName = XMLTools.ReadOptionalStringInElement(context);
                    break;
                default:
                    // Returning false makes ReadFromXML log an "Unknown tag read" warning rather
                    // than stop.
                    return false;
            }
            return true;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionCompleteAuthorityList");
            // The sdstype attribute carries the runtime class name only when it differs from the
            // type the caller declared, so an instance written where this exact type is expected
            // gets no attribute.
            if (defaultType != null && !defaultType.Equals(GetType())) { context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name); }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields go out first, then this class's fields in a fixed order; the readers
            // dispatch by tag name, so they accept these fields in any order.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(AuthorityList, context, "authorityList", typeof(MCode));
            XMLTools.WriteMandatoryStringInElement(MatchMode, context, "matchMode");
            XMLTools.WriteOptionalStringInElement(CodeExpression, context, "codeExpression");
            // Each list is wrapped in its own element with one expr child per entry, and the
            // wrapper is written even when the list is empty.
            context.XmlTextWriter.WriteStartElement("labelsExpression");
            foreach (MLocalizedString currentValue in LabelsExpression)
            {
                currentValue.WriteToXML(context, "expr", typeof(MLocalizedString));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("descriptionsExpression");
            foreach (MLocalizedString currentValue in DescriptionsExpression)
            {
                currentValue.WriteToXML(context, "expr", typeof(MLocalizedString));
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
        }

        /// <summary>
        /// This overload writes a bare object with no property name, the form used for array items
        /// such as the expression entries below.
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
        /// This overload names the object itself, using rootTagOverride or else the class name,
        /// before opening it.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionCompleteAuthorityList");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(AuthorityList, context, "authorityList", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(MatchMode, context, "matchMode");
            JSONTools.WriteOptionalStringInElement(CodeExpression, context, "codeExpression");
            // Lists become JSON arrays of bare objects; unlike the XML form, no expr item name
            // appears.
            context.JsonTextWriter.WritePropertyName("labelsExpression");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedString currentValue in LabelsExpression)
            {
                currentValue.WriteToJSON(context, typeof(MLocalizedString));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptionsExpression");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedString currentValue in DescriptionsExpression)
            {
                currentValue.WriteToJSON(context, typeof(MLocalizedString));
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Reads properties until this object's EndObject; a leading StartObject token, or any
            // other token that is not a property name, is simply read past.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName
                    && !ReadFromJSONElem(context))
                {
                    // Skip on a property name passes over that property's whole value, so an
                    // unknown nested object or array is not mistaken for this object's own
                    // properties.
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) { return true; }
            // The reader is on a PropertyName token here, so Value holds the name being matched.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "authorityList":
                    // Moves from the property name onto the value before the object reader starts;
                    // the string and list cases pass the reader to their helpers while it still
                    // sits on the name.
                    context.JsonTextReader.Read();
                    AuthorityList = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    break;
                case "matchMode":
                    MatchMode =  JSONTools.ReadMandatoryStringInElement(context);
                    break;
                case "codeExpression":
                    CodeExpression =  JSONTools.ReadOptionalStringInElement(context);
                    break;
                case "labelsExpression":
                    ListTools<MLocalizedString>.ReadListInJsonElement(LabelsExpression, context, "expr", typeof(MLocalizedString));
                    break;
                case "descriptionsExpression":
                    ListTools<MLocalizedString>.ReadListInJsonElement(DescriptionsExpression, context, "expr", typeof(MLocalizedString));
                    break;
                case "resultVariableName":
                    ResultVariableName =  JSONTools.ReadOptionalStringInElement(context);
                    break;
                default:
                    return false;
            }
            return true;
        }
    }
}
