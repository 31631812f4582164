/*
 * Holds the criteria for a unified object search: an optional filter, lists of fields to display,
 * popup fields and sort options, and codes for which deleted, replaced and LTA objects to include.
 * Every read and write step first calls MSearchCriteria's version, so inherited fields travel in
 * the same element or object. XML reading walks the direct children of the current element and
 * hands each tag to ReadFromXMLElem. JSON reading loops over property names until the object ends,
 * and skips unknown ones. Writing emits the inherited fields first, then this class's fields in a
 * fixed order, and adds an "sdstype" marker when the runtime type differs from the caller's
 * expected type.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
[Serializable]
public class MDCObjectUnifiedSearchCriteria : MSearchCriteria
{
	/// <summary>
	/// May be null. The copy constructor keeps null as null and otherwise clones the filter through
	/// its runtime type.
	/// </summary>
	public MDCObjectSearchFilterBase Filter;
	/// <summary>
	/// Starts as an empty list. The readers pass this existing list to ListTools and never assign a
	/// new one, so the instance must stay non-null.
	/// </summary>
	public IList<MCode> FieldsToDisplay = new List<MCode> ();
	public IList<MCode> PopupFields = new List<MCode> ();
	public IList<MDCObjectSortOption> SortOptions = new List<MDCObjectSortOption> ();
	public bool FilterVersionsAndRenditions;
	/// <summary>
	/// Holds one of the DELETEDOBJECTS_* codes 0, 1 or 2. The int default 0 equals
	/// DELETEDOBJECTS_NOT_LOGICALLY_DELETED_ONLY, and nothing here rejects other numbers.
	/// </summary>
	public int DeletedObjects;
	/// <summary>
	/// Holds one of the REPLACEDOBJECTS_* codes, or null when never set. No read or write path
	/// checks the value.
	/// </summary>
	public String ReplacedObjects;
	public String LtaObjects;
	public bool PrepareDatabaseStatement;
	public bool ShowDefaultCriteria;


		#region Non Bean fields

		#endregion


		#region CONSTANTS

	public static readonly int DELETEDOBJECTS_NOT_LOGICALLY_DELETED_ONLY = 0;
	public static readonly int DELETEDOBJECTS_LOGICALLY_DELETED_ONLY = 1;
	public static readonly int DELETEDOBJECTS_ALL = 2;

	/// <summary>
	/// The codes "A" and "N" are also used by the LTAOBJECTS_* constants, so a bare code cannot
	/// show which of the two fields it came from.
	/// </summary>
	public static readonly String REPLACEDOBJECTS_ALL = "A";
	public static readonly String REPLACEDOBJECTS_REPLACED_ONLY = "R";
	public static readonly String REPLACEDOBJECTS_NON_REPLACED_ONLY = "N";
	/// <summary>
	/// The three replaced-object codes in the order all, replaced only, non-replaced only.
	/// </summary>
	public static readonly String[] ALL_REPLACEDOBJECTS = new String[] {REPLACEDOBJECTS_ALL, REPLACEDOBJECTS_REPLACED_ONLY, REPLACEDOBJECTS_NON_REPLACED_ONLY};
	public static readonly String LTAOBJECTS_ALL = "A";
	public static readonly String LTAOBJECTS_LTA_ONLY = "L";
	public static readonly String LTAOBJECTS_NON_LTA_ONLY = "N";
	public static readonly String[] ALL_LTAOBJECTS = new String[] {LTAOBJECTS_ALL, LTAOBJECTS_LTA_ONLY, LTAOBJECTS_NON_LTA_ONLY};
		#endregion


		#region Constructor, initializers

	//constructor
public MDCObjectUnifiedSearchCriteria () : base()
{
	// InitializeSpecificFields is empty. The three lists already exist through their field
	// initializers.
	InitializeSpecificFields ();
}

	//copy constructor
public MDCObjectUnifiedSearchCriteria (MDCObjectUnifiedSearchCriteria toCopy) : base (toCopy)
{
	// Activator.CreateInstance calls the constructor of the filter's runtime type that accepts one
	// instance. If that type has no such public constructor, it throws MissingMethodException.
	this.Filter = toCopy.Filter != null ? (MDCObjectSearchFilterBase) Activator.CreateInstance (toCopy.Filter.GetType (), new Object[]{ toCopy.Filter }) : null;
	// The new list holds the same MCode references, so the list itself is separate but its items
	// are shared with toCopy. A null list in toCopy makes this constructor throw
	// ArgumentNullException.
	this.FieldsToDisplay = new List<MCode> (toCopy.FieldsToDisplay);
	this.PopupFields = new List<MCode> (toCopy.PopupFields);
	this.SortOptions = new List<MDCObjectSortOption> (toCopy.SortOptions);
	this.FilterVersionsAndRenditions = toCopy.FilterVersionsAndRenditions;
	this.DeletedObjects = toCopy.DeletedObjects;
	this.ReplacedObjects = toCopy.ReplacedObjects;
	this.LtaObjects = toCopy.LtaObjects;
	this.PrepareDatabaseStatement = toCopy.PrepareDatabaseStatement;
	this.ShowDefaultCriteria = toCopy.ShowDefaultCriteria;
}

	#region IMessage
/// <summary>
/// Resets the inherited state first, then calls the empty InitializeSpecificFields. The lists and
/// other fields of this class keep their current values.
/// </summary>
public override void Initialize ()
	{
		base.Initialize ();
		InitializeSpecificFields ();
	}

void InitializeSpecificFields ()
	{

	}
	#endregion

		#endregion



		#region XML serialization

public override void ReadFromXML (DeserializationContext context)
	{
		// Direct children sit one level deeper than the current element. For example, if the
		// element is at depth 2, its fields are read at depth 3.
		int startDepth = context.XmlTextReader.Depth + 1;

		// A self-closing element has no children and no end tag, so a read loop here would run
		// past it into following nodes.
		if (context.XmlTextReader.IsEmptyElement) {
			return;
		}

		while (true) {
			context.XmlTextReader.Read ();
			// Only elements exactly at child depth are dispatched. Text, end tags and anything
			// nested deeper match neither branch and are read past.
			if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
				context.ErrorBag.PushContext (context.XmlTextReader.Name);

				bool foundTag = ReadFromXMLElem (context);
				if (!foundTag) {
					// An unknown tag only adds a warning to the error bag. Reading continues with
					// the next child.
					context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
				}
				// Pops the context pushed above so the error bag's context stays balanced for
				// later entries.
				context.ErrorBag.PopContext ();
			} else if (context.XmlTextReader.Depth < startDepth) {
				break;
			}
		}
	}

protected override bool ReadFromXMLElem (DeserializationContext context)
	{
		// The base class gets each tag first. A tag name known to both classes is always handled
		// by MSearchCriteria.
		if (base.ReadFromXMLElem (context)) {
			return true;
		}

		switch (context.XmlTextReader.Name) {
		default:
			return false;
		case "filter":
			// The cast throws InvalidCastException if the returned object is not an
			// MDCObjectSearchFilterBase.
			Filter = (MDCObjectSearchFilterBase) XMLTools.ReadCompatibleObject (context, typeof(MDCObjectSearchFilterBase));
			return true;
		case "fieldsToDisplay":
			// The item tag "fieldToDisplay" matches the tag that WriteToXMLElem uses for each list
			// entry.
			ListTools <MCode>.ReadListInElement (FieldsToDisplay, context, "fieldToDisplay", typeof(MCode));
			return true;
		case "popupFields":
			ListTools <MCode>.ReadListInElement (PopupFields, context, "popupField", typeof(MCode));
			return true;
		case "sortOptions":
			ListTools <MDCObjectSortOption>.ReadListInElement (SortOptions, context, "sortOption", typeof(MDCObjectSortOption));
			return true;
		case "filterVersionsAndRenditions":
			FilterVersionsAndRenditions = XMLTools.ReadMandatoryBoolInElement (context);
			return true;
		case "deletedObjects":
			// The number is stored as read. It is not checked against the DELETEDOBJECTS_*
			// constants.
			DeletedObjects = XMLTools.ReadMandatoryIntInElement (context);
			return true;
		case "replacedObjects":
			ReplacedObjects = XMLTools.ReadMandatoryStringInElement (context);
			return true;
		case "ltaObjects":
			LtaObjects = XMLTools.ReadMandatoryStringInElement (context);
			return true;
		case "prepareDatabaseStatement":
			PrepareDatabaseStatement = XMLTools.ReadMandatoryBoolInElement (context);
			return true;
		case "showDefaultCriteria":
			ShowDefaultCriteria = XMLTools.ReadMandatoryBoolInElement (context);
			return true;
		}
	}

public override void WriteToXML (SerializationContext context, String rootTagOverride, Type defaultType)
	{

		if (rootTagOverride != null) {
			context.XmlTextWriter.WriteStartElement (rootTagOverride);
		} else {
			context.XmlTextWriter.WriteStartElement ("MDCObjectUnifiedSearchCriteria");
		}

		// The "sdstype" attribute records this object's runtime type name when the caller expected
		// another type. A null defaultType never adds it.
		if (defaultType != null && !defaultType.Equals (this.GetType ())) {
			context.XmlTextWriter.WriteAttributeString ("sdstype", this.GetType ().Name);
		}



		// Runs between the start and end tags so every field becomes a child element of this one
		// root element.
		WriteToXMLElem (context);
		context.XmlTextWriter.WriteEndElement ();
	}

protected override void WriteToXMLElem (SerializationContext context)
	{
		// Inherited fields come before this class's own. The reader dispatches by tag name, so it
		// does not depend on this order.
		base.WriteToXMLElem (context);
		XMLTools.WriteMessageInElement (Filter, context, "filter", typeof(MDCObjectSearchFilterBase));
		// The wrapper element is written even when the list is empty, so an empty list still
		// round-trips as an empty element.
		context.XmlTextWriter.WriteStartElement ("fieldsToDisplay");
		foreach (MCode listValue_FieldsToDisplay in FieldsToDisplay) {
			listValue_FieldsToDisplay.WriteToXML (context, "fieldToDisplay", typeof(MCode));
		}
		context.XmlTextWriter.WriteEndElement ();
		context.XmlTextWriter.WriteStartElement ("popupFields");
		foreach (MCode listValue_PopupFields in PopupFields) {
			listValue_PopupFields.WriteToXML (context, "popupField", typeof(MCode));
		}
		context.XmlTextWriter.WriteEndElement ();
		context.XmlTextWriter.WriteStartElement ("sortOptions");
		foreach (MDCObjectSortOption listValue_SortOptions in SortOptions) {
			listValue_SortOptions.WriteToXML (context, "sortOption", typeof(MDCObjectSortOption));
		}
		context.XmlTextWriter.WriteEndElement ();
		XMLTools.WriteMandatoryBoolInElement (FilterVersionsAndRenditions, context, "filterVersionsAndRenditions");
		XMLTools.WriteMandatoryIntInElement (DeletedObjects, context, "deletedObjects");
		XMLTools.WriteMandatoryStringInElement (ReplacedObjects, context, "replacedObjects");
		XMLTools.WriteMandatoryStringInElement (LtaObjects, context, "ltaObjects");
		XMLTools.WriteMandatoryBoolInElement (PrepareDatabaseStatement, context, "prepareDatabaseStatement");
		XMLTools.WriteMandatoryBoolInElement (ShowDefaultCriteria, context, "showDefaultCriteria");
	}

	#endregion


		#region JSON serialization

/// <summary>
/// Writes an unnamed object, as an array item needs. The overload below writes a named property
/// instead.
/// </summary>
public override void WriteToJSON (SerializationContext context, Type defaultType)
	{
		context.JsonTextWriter.WriteStartObject ();

		if (defaultType != null && !defaultType.Equals (this.GetType ())) {
			context.JsonTextWriter.WritePropertyName ("sdstype");
			context.JsonTextWriter.WriteValue (this.GetType ().Name);
		}


		WriteToJSONElem (context);
		context.JsonTextWriter.WriteEndObject ();
	}

/// <summary>
/// Writes a property name first, so the caller must already have a JSON object open.
/// </summary>
public override void WriteToJSON (SerializationContext context, String rootTagOverride, Type defaultType)
	{

		if (rootTagOverride != null) {
			context.JsonTextWriter.WritePropertyName (rootTagOverride);
		} else {
			context.JsonTextWriter.WritePropertyName ("MDCObjectUnifiedSearchCriteria");
		}

		context.JsonTextWriter.WriteStartObject ();

		if (defaultType != null && !defaultType.Equals (this.GetType ())) {
			context.JsonTextWriter.WritePropertyName ("sdstype");
			context.JsonTextWriter.WriteValue (this.GetType ().Name);
		}

		WriteToJSONElem (context);
		context.JsonTextWriter.WriteEndObject ();
	}

protected override void WriteToJSONElem (SerializationContext context)
	{
		base.WriteToJSONElem (context);
		JSONTools.WriteMessageInElement (Filter, context, "filter", typeof(MDCObjectSearchFilterBase));
		// Arrays are always written, as [] when empty. Each item uses the unnamed WriteToJSON
		// overload, as JSON array elements need.
		context.JsonTextWriter.WritePropertyName ("fieldsToDisplay");
		context.JsonTextWriter.WriteStartArray ();
		foreach (MCode listValue_FieldsToDisplay in FieldsToDisplay) {
			listValue_FieldsToDisplay.WriteToJSON (context, typeof(MCode));
		}
		context.JsonTextWriter.WriteEndArray ();
		context.JsonTextWriter.WritePropertyName ("popupFields");
		context.JsonTextWriter.WriteStartArray ();
		foreach (MCode listValue_PopupFields in PopupFields) {
			listValue_PopupFields.WriteToJSON (context, typeof(MCode));
		}
		context.JsonTextWriter.WriteEndArray ();
		context.JsonTextWriter.WritePropertyName ("sortOptions");
		context.JsonTextWriter.WriteStartArray ();
		foreach (MDCObjectSortOption listValue_SortOptions in SortOptions) {
			listValue_SortOptions.WriteToJSON (context, typeof(MDCObjectSortOption));
		}
		context.JsonTextWriter.WriteEndArray ();
		JSONTools.WriteMandatoryBoolInElement (FilterVersionsAndRenditions, context, "filterVersionsAndRenditions");
		JSONTools.WriteMandatoryIntInElement (DeletedObjects, context, "deletedObjects");
		JSONTools.WriteMandatoryStringInElement (ReplacedObjects, context, "replacedObjects");
		JSONTools.WriteMandatoryStringInElement (LtaObjects, context, "ltaObjects");
		JSONTools.WriteMandatoryBoolInElement (PrepareDatabaseStatement, context, "prepareDatabaseStatement");
		JSONTools.WriteMandatoryBoolInElement (ShowDefaultCriteria, context, "showDefaultCriteria");
	}

public override void ReadFromJSON (DeserializationContext context)
	{

		// Loops until the closing brace of this object. Tokens other than property names, such as
		// the opening StartObject, are only stepped over.
		while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
			if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
				bool foundElem = ReadFromJSONElem (context);
				if (!foundElem) {
					// Json.NET's Skip on a property name moves past that property's whole value.
					// The Read below then moves on to the next property.
					context.JsonTextReader.Skip ();
				}
			}
			context.JsonTextReader.Read ();
		}
	}
protected override bool ReadFromJSONElem (DeserializationContext context)
	{

		if (base.ReadFromJSONElem (context)) {
			return true;
		}

		// On a PropertyName token, Value holds the property's name as a string.
		switch (context.JsonTextReader.Value.ToString ()) {
		default:
			return false;
		case "filter":
			// Only the filter case advances here, so ReadCompatibleObject starts on the value
			// token. The list and scalar helpers below are called with the reader still on the
			// property name.
			context.JsonTextReader.Read ();
			Filter = (MDCObjectSearchFilterBase) JSONTools.ReadCompatibleObject (context, typeof(MDCObjectSearchFilterBase));
			return true;
		case "fieldsToDisplay":
			ListTools <MCode>.ReadListInJsonElement (FieldsToDisplay, context, "fieldToDisplay", typeof(MCode));
			return true;
		case "popupFields":
			ListTools <MCode>.ReadListInJsonElement (PopupFields, context, "popupField", typeof(MCode));
			return true;
		case "sortOptions":
			ListTools <MDCObjectSortOption>.ReadListInJsonElement (SortOptions, context, "sortOption", typeof(MDCObjectSortOption));
			return true;
		case "filterVersionsAndRenditions":
			FilterVersionsAndRenditions = JSONTools.ReadMandatoryBoolInElement (context);
			return true;
		case "deletedObjects":
			DeletedObjects = JSONTools.ReadMandatoryIntInElement (context);
			return true;
		case "replacedObjects":
			ReplacedObjects = JSONTools.ReadMandatoryStringInElement (context);
			return true;
		case "ltaObjects":
			LtaObjects = JSONTools.ReadMandatoryStringInElement (context);
			return true;
		case "prepareDatabaseStatement":
			PrepareDatabaseStatement = JSONTools.ReadMandatoryBoolInElement (context);
			return true;
		case "showDefaultCriteria":
			ShowDefaultCriteria = JSONTools.ReadMandatoryBoolInElement (context);
			return true;
		}
	}
	#endregion

}


}
