/*
 * Defines a search filter that tests one field against an operator code and a list of string
 * values, and moves it to and from XML and JSON. ReadFromXML and ReadFromJSON walk the child
 * elements or properties and pass each one to a ...Elem method. That method first offers the name
 * to the base class and then matches this class's own names. Writing mirrors this: base content
 * first, then this class's fields in declaration order. computeSimplifiedCopy builds a reduced
 * filter that keeps only the field, the operator and the non-blank values, or returns null when
 * the filter cannot apply.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {

	[Serializable]
	public class MDCObjectSearchFilterOnField: MDCObjectSearchFilterBase {
		/// <summary>
		/// Two-letter operator codes stored in Operator and written as they are to XML and JSON;
		/// computeSimplifiedCopy treats sp and un as needing no values, ir and or as needing two,
		/// and every other code as needing one.
		/// </summary>
		public static readonly String OPERATOR_EQUALS = "eq";
		public static readonly String OPERATOR_NOT_EQUALS = "ne";
		public static readonly String OPERATOR_IS_SPECIFIED = "sp";
		public static readonly String OPERATOR_IS_UNDEFINED = "un";
		public static readonly String OPERATOR_LOWER_THAN = "lt";
		public static readonly String OPERATOR_LOWER_OR_EQUALS = "le";
		public static readonly String OPERATOR_GREATER_THAN = "gt";
		public static readonly String OPERATOR_GREATER_OR_EQUALS = "ge";
		public static readonly String OPERATOR_EQUALS_OR_NARROWER = "en";
		public static readonly String OPERATOR_EQUALS_OR_BROADER = "eb";
		public static readonly String OPERATOR_BEGINS_WITH = "bw";
		public static readonly String OPERATOR_ENDS_WITH = "ew";
		public static readonly String OPERATOR_CONTAINS = "co";
		public static readonly String OPERATOR_INSIDE_RANGE = "ir";
		public static readonly String OPERATOR_OUTSIDE_RANGE = "or";
		public static readonly String OPERATOR_IN_LIST = "il";
		public static readonly String OPERATOR_NOT_IN_LIST = "ol";
		public static readonly String OPERATOR_AT_LEAST_ONE_IN_LIST = "al";
		public static readonly String OPERATOR_EVERY_IN_LIST = "el";
		/// <summary>
		/// Holds all nineteen operator codes above, in declaration order.
		/// </summary>
		public static readonly String[] ALL_OPERATOR = new String[] { OPERATOR_EQUALS, OPERATOR_NOT_EQUALS, OPERATOR_IS_SPECIFIED, OPERATOR_IS_UNDEFINED, OPERATOR_LOWER_THAN, OPERATOR_LOWER_OR_EQUALS, OPERATOR_GREATER_THAN, OPERATOR_GREATER_OR_EQUALS, OPERATOR_EQUALS_OR_NARROWER, OPERATOR_EQUALS_OR_BROADER, OPERATOR_BEGINS_WITH, OPERATOR_ENDS_WITH, OPERATOR_CONTAINS, OPERATOR_INSIDE_RANGE, OPERATOR_OUTSIDE_RANGE, OPERATOR_IN_LIST, OPERATOR_NOT_IN_LIST, OPERATOR_AT_LEAST_ONE_IN_LIST, OPERATOR_EVERY_IN_LIST };

		/// <summary>
		/// One-letter codes for EditMode; the same letters also appear among the DEFAULTVALUEMODE
		/// codes, so a letter only has meaning in the field that holds it.
		/// </summary>
		public static readonly String EDITMODE_OPEN = "O";
		public static readonly String EDITMODE_VARIABLE = "V";
		public static readonly String EDITMODE_MANDATORY = "M";
		public static readonly String EDITMODE_CLOSED = "C";
		public static readonly String[] ALL_EDITMODE = new String[] { EDITMODE_OPEN, EDITMODE_VARIABLE, EDITMODE_MANDATORY, EDITMODE_CLOSED };

		public static readonly String DEFAULTVALUEMODE_VALUE = "V";
		public static readonly String DEFAULTVALUEMODE_EXPRESSION = "E";
		public static readonly String[] ALL_DEFAULTVALUEMODE = new String[] { DEFAULTVALUEMODE_VALUE, DEFAULTVALUEMODE_EXPRESSION };

		/// <summary>
		/// Field and Operator may be null: the copy constructor keeps a null Field as null, and
		/// computeSimplifiedCopy returns null when Operator is null.
		/// </summary>
		public MCode Field;
		public String Operator;
		/// <summary>
		/// Both lists start empty, so the writer loops and computeSimplifiedCopy can run on a fresh
		/// instance; the copy constructor throws if a source list is null, because new List cannot
		/// take null.
		/// </summary>
		public System.Collections.Generic.IList<System.String> Values = new System.Collections.Generic.List<System.String>();
		public String EditMode;
		public System.Collections.Generic.IList<System.String> DefaultValuesExpressions = new System.Collections.Generic.List<System.String>();
		public String DefaultValueMode;
		public Boolean ShowField;

		public MDCObjectSearchFilterOnField() {
			InitializeSpecificFields();
		}

		public MDCObjectSearchFilterOnField(MDCObjectSearchFilterOnField toCopy) : base(toCopy) {
			// Copies Field by finding, through reflection, a constructor on Field's runtime type
			// that takes that same type, so MCode subclasses stay their own type; if no such
			// constructor exists, GetConstructor returns null and Invoke throws.
			Field = (toCopy.Field != null) ? ((MCode) toCopy.Field.GetType().GetConstructor(new System.Type[] { toCopy.Field.GetType() }).Invoke(new object[] { toCopy.Field })) : null;
			Operator = toCopy.Operator;
			// New lists keep later edits to the copy out of the source's lists, while the
			// immutable strings themselves are shared.
			Values = new List<System.String>(toCopy.Values);
			EditMode = toCopy.EditMode;
			DefaultValuesExpressions = new List<System.String>(toCopy.DefaultValuesExpressions);
			DefaultValueMode = toCopy.DefaultValueMode;
			ShowField = toCopy.ShowField;
		}

		/// <summary>
		/// Resets the base state first, then this class's own fields, which need nothing here.
		/// </summary>
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
			// Nothing special to do
		}

		public override void ReadFromXML(DeserializationContext context) {
			// Child elements sit one level below the element the reader is on, so depth marks
			// where this filter's own properties are.
			int depth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag, and reading on would consume
			// the next sibling, so return at once.
			if(context.XmlTextReader.IsEmptyElement) return;
			while(context.XmlTextReader.Read()) {
				// Only elements at child depth are dispatched; deeper nodes lie inside a child
				// element, and text or end tags at this depth are passed over.
				if(context.XmlTextReader.Depth == depth) {
					if(context.XmlTextReader.NodeType == XmlNodeType.Element) {
						// The tag name is pushed so a warning or error logged while reading it
						// carries that name, and it is popped whether or not the tag was
						// recognised.
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						if(!ReadFromXMLElem(context))
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						context.ErrorBag.PopContext();
					}
				} else if(context.XmlTextReader.Depth < depth) {
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// Base class tags are tried first, so a name the base handles is never matched here.
			if(base.ReadFromXMLElem(context)) return true;
			if(context.XmlTextReader.Name == "field") {
				Field = (MCode) XMLTools.ReadCompatibleObject(context, typeof( MCode ));
				return true;
			}
			if(context.XmlTextReader.Name == "operator") {
				Operator = XMLTools.ReadOptionalStringInElement(context);
				return true;
			}
			if(context.XmlTextReader.Name == "values") {
				// values and defaultValuesExpressions are wrapper elements that hold repeated
				// value and defaultValueExpression children, the same layout WriteToXMLElem
				// produces.
				XMLTools.ReadStringListInElement(Values, context, "value");
				return true;
			}
			if(context.XmlTextReader.Name == "editMode") {
				EditMode = XMLTools.ReadMandatoryStringInElement(context);
				return true;
			}
			if(context.XmlTextReader.Name == "defaultValuesExpressions") {
				XMLTools.ReadStringListInElement(DefaultValuesExpressions, context, "defaultValueExpression");
				return true;
			}
			if(context.XmlTextReader.Name == "defaultValueMode") {
				DefaultValueMode = XMLTools.ReadMandatoryStringInElement(context);
				return true;
			}
			if(context.XmlTextReader.Name == "showField") {
				ShowField = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			}
			return false;
		}

		public override void WriteToXML(SerializationContext context, String rootTagOverride, System.Type defaultType) {
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnField");
			// sdstype is written only when the caller names an expected type and this object is of
			// another type; it records the short class name, without the namespace.
			if(defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(Field, context, "field", typeof( MCode ));
			XMLTools.WriteOptionalStringInElement(Operator, context, "operator");
			// The wrapper element is written even when the list is empty, giving an empty values
			// element.
			context.XmlTextWriter.WriteStartElement("values");
			foreach(var v0 in Values) {
				XMLTools.WriteMandatoryStringInElement(v0, context, "value");
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryStringInElement(EditMode, context, "editMode");
			context.XmlTextWriter.WriteStartElement("defaultValuesExpressions");
			foreach(var v0 in DefaultValuesExpressions) {
				XMLTools.WriteMandatoryStringInElement(v0, context, "defaultValueExpression");
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryStringInElement(DefaultValueMode, context, "defaultValueMode");
			XMLTools.WriteMandatoryBoolInElement(ShowField, context, "showField");
		}

		/// <summary>
		/// Writes a bare object with no property name, for a position where a value stands alone,
		/// such as an array element; the overload below writes a property name first.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, System.Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if( defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, System.Type defaultType) {
			if( rootTagOverride != null ) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnField");
			}
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(Field, context, "field", typeof( MCode ));
			JSONTools.WriteOptionalStringInElement(Operator, context, "operator");
			context.JsonTextWriter.WritePropertyName("values");
			context.JsonTextWriter.WriteStartArray();
			foreach(var v0 in Values) {
				// Null entries are left out of the JSON array, so the list ["a", null] is written
				// as ["a"], while the XML writer passes every entry to the mandatory string
				// writer.
				if(v0 != null)
					context.JsonTextWriter.WriteValue(v0);
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryStringInElement(EditMode, context, "editMode");
			context.JsonTextWriter.WritePropertyName("defaultValuesExpressions");
			context.JsonTextWriter.WriteStartArray();
			foreach(var v0 in DefaultValuesExpressions) {
				if(v0 != null)
					context.JsonTextWriter.WriteValue(v0);
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryStringInElement(DefaultValueMode, context, "defaultValueMode");
			JSONTools.WriteMandatoryBoolInElement(ShowField, context, "showField");
		}

		public override void ReadFromJSON(DeserializationContext context) {
			// Expects the reader already inside this object; the loop stops on the object's
			// EndObject token and leaves the reader there.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if(!ReadFromJSONElem(context)) {
						// Skip passes over the whole value of an unknown property, including
						// nested objects and arrays, so the next Read reaches the following
						// property; unlike XML reading, no warning is logged.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if(base.ReadFromJSONElem(context)) return true;
			if(context.JsonTextReader.Value.ToString() == "field") {
				// Only the field case moves the reader from the property name onto its value
				// before calling the helper; the other helpers are called with the reader still on
				// the name.
				context.JsonTextReader.Read();
				Field = (MCode) JSONTools.ReadCompatibleObject(context, typeof( MCode ));
				return true;
			}
			if(context.JsonTextReader.Value.ToString() == "operator") {
				Operator = JSONTools.ReadOptionalStringInElement(context);
				return true;
			}
			if(context.JsonTextReader.Value.ToString() == "values") {
				JSONTools.ReadStringListInElement(Values, context, "value");
				return true;
			}
			if(context.JsonTextReader.Value.ToString() == "editMode") {
				EditMode = JSONTools.ReadMandatoryStringInElement(context);
				return true;
			}
			if(context.JsonTextReader.Value.ToString() == "defaultValuesExpressions") {
				JSONTools.ReadStringListInElement(DefaultValuesExpressions, context, "defaultValueExpression");
				return true;
			}
			if(context.JsonTextReader.Value.ToString() == "defaultValueMode") {
				DefaultValueMode = JSONTools.ReadMandatoryStringInElement(context);
				return true;
			}
			if(context.JsonTextReader.Value.ToString() == "showField") {
				ShowField = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			}
			return false;
		}

		public override MDCObjectSearchFilterBase computeSimplifiedCopy() {
			// A filter with no operator simplifies to null, and the linked-object filter's
			// simplification then leaves it out.
			if( Operator == null) return null;
			var nf = new MDCObjectSearchFilterOnField();
			// Field is shared with the original rather than copied, and EditMode,
			// DefaultValuesExpressions, DefaultValueMode and ShowField keep a new instance's
			// defaults: null, an empty list, null and false.
			nf.Field = Field;
			nf.Operator = Operator;
			// manage special operators OPERATOR_IS_SPECIFIED, OPERATOR_IS_UNDEFINED, for which we ignore the values
			if( OPERATOR_IS_SPECIFIED.Equals(Operator) || OPERATOR_IS_UNDEFINED.Equals(Operator)) {
				return nf;
			}
			foreach( String value in Values) {
				// Blank and whitespace-only values are dropped, but kept values are not trimmed:
				// Values [" 5", "  ", null, "10"] gives the copy [" 5", "10"].
				if( value != null && value.Trim().Length > 0) {
					nf.Values.Add(value);
				}
			}
			// Continuing the example, ir keeps [" 5", "10"] and the copy is returned; ir with only
			// ["5", ""] keeps one value and yields null, and so does eq with no non-blank value.
			if( OPERATOR_INSIDE_RANGE.Equals(Operator) || OPERATOR_OUTSIDE_RANGE.Equals(Operator)) {
				if( nf.Values.Count < 2) return null;
			} else {
				if( nf.Values.Count < 1) return null;
			}
			return nf;
		}
	}

} // TorroVan.Messages
