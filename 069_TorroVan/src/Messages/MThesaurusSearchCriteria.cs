/*
 * Holds thesaurus search filters (label and description substrings) and sort-column codes on top
 * of the inherited MSearchCriteria fields, and moves them to and from XML and JSON. Each public
 * write method opens the element or object, adds an sdstype type marker when needed, and calls a
 * protected ...Elem method. Every ...Elem method calls its base version first and then handles the
 * two filter strings, so inherited fields are written before labelContaining and
 * descriptionContaining. Reading walks the children of the current node and hands each one to
 * ReadFromXMLElem or ReadFromJSONElem. Those try the base class first and return false for names
 * they do not know.
 */
using ZalmeZa.Tools;
using System;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
[Serializable]
public class MThesaurusSearchCriteria: MSearchCriteria
{

	//Sorting on "fields"
	public const string	SORTING_SORTCOLUMN_CODE = "CODE";
	public const string	SORTING_SORTCOLUMN_LABEL = "LABEL";
	public const string	SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
	public const string	SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
	public const string	SORTING_SORTCOLUMN_UPDATE_DATE = "UPDATE";

        /// <summary>
        /// Lists the five sort-column codes above in declaration order; it is an instance field, so
        /// each criteria object carries its own array.
        /// </summary>
        public string [] ALL_SORTING_SORTCOLUMN = { SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_LABEL,
                                                   SORTING_SORTCOLUMN_DESCRIPTION,
                                                   SORTING_SORTCOLUMN_CREATION_DATE, SORTING_SORTCOLUMN_UPDATE_DATE};
	//Standard parameters filtering FIELDS
	public string LabelContaining;
	public string DescriptionContaining;

	// constructors
	public MThesaurusSearchCriteria()
	{
		InitializeSpecificFields();
	}
	/// <summary>
	/// Copies the base fields through the base copy constructor, then the two filter strings;
	/// strings are immutable, so sharing the references with toCopy lets no change on one side
	/// reach the other.
	/// </summary>
	public MThesaurusSearchCriteria(MThesaurusSearchCriteria toCopy) 
		: base (toCopy)
	{
		LabelContaining = toCopy.LabelContaining;
		DescriptionContaining = toCopy.DescriptionContaining;
	}
	public override void Initialize()
	{
		base.Initialize();
		InitializeSpecificFields();
	}

	private void InitializeSpecificFields()
	{
	}

	public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
		// Direct children sit one level below the current element. If the reader is on the
		// criteria element at depth 2, myDepth is 3, grandchildren at depth 4 are passed over, and
		// the closing tag back at depth 2 ends the loop.
		int myDepth = context.XmlTextReader.Depth+1;

		// A self-closing element has no children and no end tag; without this return the loop
		// would read on into the following node before noticing the depth drop.
		if (context.XmlTextReader.IsEmptyElement)
			return;

		while(true) {
			context.XmlTextReader.Read();

			if (context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
				// The child's tag name is pushed on the error context so a warning raised while
				// reading it is tagged with that name, and it is popped once the child is handled.
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (false == ReadFromXMLElem(context)) {
					// An unrecognized child only adds a warning; reading goes on with the next
					// node.
					context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				context.ErrorBag.PopContext();
			} else if (context.XmlTextReader.Depth < myDepth)
				break;
		}
	}

	protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
		// Inherited elements are matched first. Only names the base does not claim reach the
		// switch below, and false makes ReadFromXML log a warning.
		if (base.ReadFromXMLElem(context))
			return true;


		switch(context.XmlTextReader.Name) {
			case "labelContaining":
				this.LabelContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;

			case "descriptionContaining":
				this.DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;

		}

		return false;
	}

	public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType){
		if (rootTagOverride != null)
			context.XmlTextWriter.WriteStartElement(rootTagOverride);
		else
			context.XmlTextWriter.WriteStartElement("MThesaurusSearchCriteria");

		// sdstype is written only when defaultType is given and differs from the runtime type. For
		// defaultType MSearchCriteria on this instance the attribute holds
		// "MThesaurusSearchCriteria"; with null or an equal type nothing is written.
		if (defaultType != null && false == defaultType.Equals(this.GetType()))
			context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

		WriteToXMLElem(context);

		context.XmlTextWriter.WriteEndElement();
	}

	protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context){
		base.WriteToXMLElem(context);

		XMLTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");

		XMLTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");

	}
	

	/// <summary>
	/// Writes the object as a bare value with no property name, for positions where the JSON writer
	/// expects a value, such as an array entry; the overload below writes a property name first,
	/// either rootTagOverride or the class name.
	/// </summary>
	public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType) {
		context.JsonTextWriter.WriteStartObject();

		if (defaultType != null && false == defaultType.Equals(this.GetType())) {
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(this.GetType().Name);
		}
			
		WriteToJSONElem(context);

		context.JsonTextWriter.WriteEndObject();
	}

	public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType) {
		if (rootTagOverride != null)
			context.JsonTextWriter.WritePropertyName(rootTagOverride);
		else
			context.JsonTextWriter.WritePropertyName("MThesaurusSearchCriteria");

		context.JsonTextWriter.WriteStartObject();

		if (defaultType != null && false == defaultType.Equals(this.GetType())) {
			context.JsonTextWriter.WritePropertyName("sdstype");
			context.JsonTextWriter.WriteValue(this.GetType().Name);
		}

		WriteToJSONElem(context);

		context.JsonTextWriter.WriteEndObject();
	}

	protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context){
		base.WriteToJSONElem(context);

		JSONTools.WriteOptionalStringInElement(this.LabelContaining, context, "labelContaining");

		JSONTools.WriteOptionalStringInElement(this.DescriptionContaining, context, "descriptionContaining");
	}

	public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
		// Loops until this object's EndObject token. Tokens other than property names, such as the
		// opening StartObject, are only stepped over by the Read at the bottom of the loop.
		while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
				if (!ReadFromJSONElem(context)) {
					// An unknown property is skipped with its whole value, nested objects or
					// arrays included, and no warning is logged, unlike the XML path.
					context.JsonTextReader.Skip();
				}
			}
			context.JsonTextReader.Read();
		}
	}

	protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
		if (base.ReadFromJSONElem(context))
			return true;

		// On a PropertyName token, Value holds the property's name.
		switch(context.JsonTextReader.Value.ToString()) {

			case "labelContaining":
				this.LabelContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;

			case "descriptionContaining":
				this.DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;

		}

		return false;
	}


}
}
