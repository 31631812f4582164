/*
 * Holds the filters for an index-model search (three substring filters, two MCode references and a
 * category code) and moves them to and from XML and JSON on top of MSearchCriteria. Every read and
 * write method calls the base version first, so inherited fields are written before this class's
 * fields, and the base class gets first claim on each incoming tag or property. The public read
 * loops walk the children of one object and pass each one by name to the protected per-element
 * reader. The public write methods open the element or object and leave its body to the
 * per-element writer.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	[ Serializable ]
	public class MIndexModelSearchCriteria : MSearchCriteria
	{
		public static readonly string OFCATEGORY_USER = "USR";
		public static readonly string OFCATEGORY_OBJECT = "OBJ";
		public static readonly string OFCATEGORY_OBJECT_TYPE = "OTY";
		/// <summary>
		/// Lists the three category codes in the order user, object, object type; OfCategory is
		/// read and written as a plain string, and nothing here checks it against this array.
		/// </summary>
		public static readonly string[] ALL_OFCATEGORY = { OFCATEGORY_USER, OFCATEGORY_OBJECT, OFCATEGORY_OBJECT_TYPE };
		public const string SORTING_SORTCOLUMN_CODE = "CODE";
		public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
		public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
		public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
		public string CodeContaining;
		public string LabelContaining;
		public string DescriptionContaining;
		public MCode DefiningGroup;
		public MCode DefiningField;
		public string OfCategory;
		/// <summary>
		/// Instance array with the same four literals as the SORTING_SORTCOLUMN constants; no
		/// serializer below writes it and the copy constructor does not set it, so every instance
		/// gets its own array from this initializer.
		/// </summary>
		public string[] ALL_SORTING_SORTCOLUMN = { "CODE", "LABEL", "DESCRIPTION", "CRDATE" };
		/* Constructors */
		public MIndexModelSearchCriteria() : base()
		{
			InitializeSpecificFields();
		}

		/* Copy constructor */
		public MIndexModelSearchCriteria(MIndexModelSearchCriteria toCopy) : base(toCopy)
		{
			CodeContaining = toCopy.CodeContaining;
			LabelContaining = toCopy.LabelContaining;
			DescriptionContaining = toCopy.DescriptionContaining;
			// Activator.CreateInstance calls the runtime type's constructor with the original as
			// its one argument, so a subclass of MCode is copied as that subclass; a null source
			// stays null.
			DefiningGroup = toCopy.DefiningGroup != null ? (MCode)Activator.CreateInstance(toCopy.DefiningGroup.GetType(), toCopy.DefiningGroup) : null;
			DefiningField = toCopy.DefiningField != null ? (MCode)Activator.CreateInstance(toCopy.DefiningField.GetType(), toCopy.DefiningField) : null;
			OfCategory = toCopy.OfCategory;
		}
		/* Initialize the content of the object (important with regards to sub-objects) */
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		/* Initialize fields of this class */
		private void InitializeSpecificFields()
		{
		}
		/* Reads all fields in this object from XML */
		public override void ReadFromXML(DeserializationContext context)
		{
			// Children sit one level deeper: with the reader on the opening tag at depth 0,
			// curDepth is 1, so <codeContaining> at depth 1 is dispatched, its text at depth 2 is
			// ignored, and the closing tag at depth 0 ends the loop.
			int curDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no end tag to stop at, so the loop must not start; all
			// fields keep their current values.
			if (context.XmlTextReader.IsEmptyElement)
				return; /* No attributes to read */
			while (true) {
				context.XmlTextReader.Read();
				// Only elements at exactly child depth are dispatched, so the content of an
				// unrecognised element is passed over as deeper nodes.
				if (context.XmlTextReader.Depth == curDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < curDepth) {
					break;
				}
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// A tag that the base class recognises never reaches the switch below.
			if (base.ReadFromXMLElem(context)) {
				return true;
			}
			string currElemName = context.XmlTextReader.Name;
			switch(currElemName) {
			case "codeContaining":
				this.CodeContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "labelContaining":
				this.LabelContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "descriptionContaining":
				this.DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "definingGroup":
				this.DefiningGroup = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "definingField":
				this.DefiningField = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "ofCategory":
				this.OfCategory = XMLTools.ReadOptionalStringInElement(context);
				return true;
			default:
				return false;
			}
		}
		/* Writing in XML function */
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MIndexModelSearchCriteria");
			}
			// The sdstype attribute holds the runtime class name and is written only when
			// defaultType is given and differs from it.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/* Write all internal values of the object as XML elements */
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// The readers match fields by name, so this fixed write order does not affect reading.
			base.WriteToXMLElem(context);
			XMLTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
			XMLTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");
			XMLTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");
			XMLTools.WriteMessageInElement(this.DefiningGroup, context, "definingGroup", typeof(MCode));
			XMLTools.WriteMessageInElement(this.DefiningField, context, "definingField", typeof(MCode));
			XMLTools.WriteOptionalStringInElement(this.OfCategory, context, "ofCategory");
		}
		/* Writing in JSON function */
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// Writes an unnamed object, as needed for an array element; the overload below writes
			// a property name first.
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MIndexModelSearchCriteria");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/* Write all internal values of the object as JSON properties */
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteOptionalStringInElement(this.CodeContaining, context, "codeContaining");
			JSONTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");
			JSONTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");
			JSONTools.WriteMessageInElement(this.DefiningGroup, context, "definingGroup", typeof(MCode));
			JSONTools.WriteMessageInElement(this.DefiningField, context, "definingField", typeof(MCode));
			JSONTools.WriteOptionalStringInElement(this.OfCategory, context, "ofCategory");
		}
		/* Reads from JSON function */
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					// An unhandled property is skipped together with its value, so the EndObject
					// of an unknown nested object cannot end this loop early.
					if (!this.ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				// Each handler must leave the reader on the last token of its value; this Read
				// then moves to the next property or to the closing EndObject.
				context.JsonTextReader.Read();
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) {
				return true;
			}
			string currElemName = context.JsonTextReader.Value.ToString();
			switch(currElemName) {
			case "codeContaining":
				this.CodeContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "labelContaining":
				this.LabelContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "descriptionContaining":
				this.DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "definingGroup":
				// Object values move from the property name onto their start token before
				// ReadCompatibleObject runs; the string cases pass the reader while it is still on
				// the name.
				context.JsonTextReader.Read();
				this.DefiningGroup = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "definingField":
				context.JsonTextReader.Read();
				this.DefiningField = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "ofCategory":
				this.OfCategory = JSONTools.ReadOptionalStringInElement(context);
				return true;
			default:
				return false;
			}
		}
	}
}
