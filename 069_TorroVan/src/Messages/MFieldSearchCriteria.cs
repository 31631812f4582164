using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using Newtonsoft.Json.Bson;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Schema;
using Newtonsoft.Json.Serialization;

namespace TorroVan.Messages
{
    /// <summary>
    /// A search criteria for a terminology field.
    /// </summary>
    [System.SerializableAttribute()]
    public class MFieldSearchCriteria : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// The operator, one of the OPERATOR_ values.
        /// </summary>
        public string Operator;
        /// <summary>
        /// The values the operator applies to.
        /// </summary>
        public IList<string> Values = new List<string>();

        /// <summary>
        /// Default constructor.
        /// </summary>
        public MFieldSearchCriteria()
        {
            // The operator starts out null and the values list empty; nothing here sets a default
            // operator.
            InitializeSpecificFields();
        }
        /// <summary>
        /// Copy constructor.
        /// </summary>
        public MFieldSearchCriteria(MFieldSearchCriteria toCopy)
        {
            Operator = toCopy.Operator;
            // A new list is built so that editing the copy's values never changes the source's
            // list; the strings themselves are shared, which is harmless since strings are
            // immutable.
            Values = new List<string>(toCopy.Values);
        }
        /// <summary>
        /// Method you will have to call to re-initialize an object previously used.
        /// <para>It will set every fields to their default value</para>
        /// </summary>
        public virtual void Initialize()
        {
            // Operator and Values go back to their defaults, so a reused object keeps no old
            // operator and no values already in the list.
            Operator = null;
            Values = new List<string>();
            InitializeSpecificFields();
        }
        /// <summary>
        /// Initializes the specific fields.
        /// </summary>
        void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Reads the content of the current element from XML.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Children of the current element sit exactly one level deeper; for a root at depth 0,
            // fields are read at depth 1.
            int childDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag, so reading past it would consume the next
            // sibling's content.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                // Each pass advances one node; the element handlers are expected to leave the
                // reader inside or at the end of the child they consumed.
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that any warning or error raised while reading
                    // this child is reported under its path.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // Unknown tags only produce a warning, so messages from a newer peer with
                    // extra fields still load.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    // Push and pop must stay balanced, otherwise later error entries are reported
                    // under the wrong path.
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < childDepth)
                {
                    // Rising above the child depth means the end tag of this message has been
                    // reached.
                    break;
                }
            }
        }
        /// <summary>
        /// Reads one child element from XML. Returns false if the tag is unknown.
        /// </summary>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "operator":
                    Operator = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "values":
                    // Items are appended to the existing list, so reading into a reused object
                    // adds to any values it already holds.
                    XMLTools.ReadStringListInElement(Values, context, "value");
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Writes this message as an XML element.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            context.XmlTextWriter.WriteStartElement(rootTagOverride ?? "MFieldSearchCriteria");
            // The concrete type name is written only when it differs from the declared type,
            // letting a reader build the right subclass; an exact match keeps the output shorter.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes the child elements to XML.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryStringInElement(Operator, context, "operator");
            context.XmlTextWriter.WriteStartElement("values");
            // Each value is written as a mandatory string, so a null entry in the list is handled
            // by the helper rather than skipped as it is for JSON.
            foreach (string value in Values)
                XMLTools.WriteMandatoryStringInElement(value, context, "value");
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes this message as a JSON object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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
        /// Writes this message as a named JSON property.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // This overload writes a property name first, so it must be called while the writer is
            // inside an enclosing object.
            context.JsonTextWriter.WritePropertyName(rootTagOverride ?? "MFieldSearchCriteria");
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
        /// Writes the properties to JSON.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Operator, context, "operator");
            context.JsonTextWriter.WritePropertyName("values");
            context.JsonTextWriter.WriteStartArray();
            foreach (string value in Values)
            {
                // Null entries are dropped from the JSON array, so a list such as ["a", null, "b"]
                // is sent as ["a","b"].
                if (value != null)
                    context.JsonTextWriter.WriteValue(value);
            }
            context.JsonTextWriter.WriteEndArray();
        }
        /// <summary>
        /// Reads the properties of the current JSON object.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The loop ends at the first EndObject it sees, so each property handler must consume
            // its whole value, including nested objects, before returning.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Unknown properties are skipped with their whole value, so nested content in them
                // cannot be mistaken for this object's end.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }
        /// <summary>
        /// Reads one property from JSON. Returns false if the property is unknown.
        /// </summary>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Property names compare case-sensitively and must match the names written by
            // WriteToJSONElem.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "operator":
                    Operator = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "values":
                    // As with XML, items are appended to the current list rather than replacing
                    // it.
                    JSONTools.ReadStringListInElement(Values, context, "value");
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Possible value for operator. None.
        /// </summary>
        public static readonly string OPERATOR_NONE = "xx";
        /// <summary>
        /// Possible value for operator. Equals.
        /// </summary>
        public static readonly string OPERATOR_EQUALS = "eq";
        /// <summary>
        /// Possible value for operator. Not equals.
        /// </summary>
        public static readonly string OPERATOR_NOT_EQUALS = "ne";
        /// <summary>
        /// Possible value for operator. Is specified.
        /// </summary>
        public static readonly string OPERATOR_IS_SPECIFIED = "sp";
        /// <summary>
        /// Possible value for operator. Is undefined.
        /// </summary>
        public static readonly string OPERATOR_IS_UNDEFINED = "un";
        /// <summary>
        /// Possible value for operator. Lower than.
        /// </summary>
        public static readonly string OPERATOR_LOWER_THAN = "lt";
        /// <summary>
        /// Possible value for operator. Lower than or equals.
        /// </summary>
        public static readonly string OPERATOR_LOWER_OR_EQUALS = "le";
        /// <summary>
        /// Possible value for operator. Greater than.
        /// </summary>
        public static readonly string OPERATOR_GREATER_THAN = "gt";
        /// <summary>
        /// Possible value for operator. Greater or equals.
        /// </summary>
        public static readonly string OPERATOR_GREATER_OR_EQUALS = "ge";
        /// <summary>
        /// Possible value for operator. Equals or narrower.
        /// </summary>
        public static readonly string OPERATOR_EQUALS_OR_NARROWER = "en";
        /// <summary>
        /// Possible value for operator. Equals or broader.
        /// </summary>
        public static readonly string OPERATOR_EQUALS_OR_BROADER = "eb";
        /// <summary>
        /// Possible value for operator. Begins with.
        /// </summary>
        public static readonly string OPERATOR_BEGINS_WITH = "bw";
        /// <summary>
        /// Possible value for operator. Ends with.
        /// </summary>
        public static readonly string OPERATOR_ENDS_WITH = "ew";
        /// <summary>
        /// Possible value for operator. Contains.
        /// </summary>
        public static readonly string OPERATOR_CONTAINS = "co";
        /// <summary>
        /// Possible value for operator. Inside range.
        /// </summary>
        public static readonly string OPERATOR_INSIDE_RANGE = "ir";
        /// <summary>
        /// Possible value for operator. Outside range.
        /// </summary>
        public static readonly string OPERATOR_OUTSIDE_RANGE = "or";
        /// <summary>
        /// Possible value for operator. In list.
        /// </summary>
        public static readonly string OPERATOR_IN_LIST = "il";
        /// <summary>
        /// Possible value for operator. Not in list.
        /// </summary>
        public static readonly string OPERATOR_NOT_IN_LIST = "ol";
        /// <summary>
        /// Possible value for operator. At least one in list.
        /// </summary>
        public static readonly string OPERATOR_AT_LEAST_ONE_IN_LIST = "al";
        /// <summary>
        /// Possible value for operator. Every in list.
        /// </summary>
        public static readonly string OPERATOR_EVERY_IN_LIST = "el";
        /// <summary>
        /// List of every possible value for operator
        /// </summary>
        public static readonly string[] ALL_OPERATOR = new string[] {
                OPERATOR_NONE,
                OPERATOR_EQUALS,
                OPERATOR_NOT_EQUALS,
                OPERATOR_IS_SPECIFIED,
                OPERATOR_IS_UNDEFINED,
                OPERATOR_LOWER_THAN,
                OPERATOR_LOWER_OR_EQUALS,
                OPERATOR_GREATER_THAN,
                OPERATOR_GREATER_OR_EQUALS,
                OPERATOR_EQUALS_OR_NARROWER,
                OPERATOR_EQUALS_OR_BROADER,
                OPERATOR_BEGINS_WITH,
                OPERATOR_ENDS_WITH,
                OPERATOR_CONTAINS,
                OPERATOR_INSIDE_RANGE,
                OPERATOR_OUTSIDE_RANGE,
                OPERATOR_IN_LIST,
                OPERATOR_NOT_IN_LIST,
                OPERATOR_AT_LEAST_ONE_IN_LIST,
                OPERATOR_EVERY_IN_LIST,
        };
    }
}
