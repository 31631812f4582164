/*
 * Describes how search results are ordered: the column to sort on and whether the order is
 * ascending. It writes these two values as sortColumn and sortAscending in either XML or JSON and
 * reads them back from either form. Outer methods set up the enclosing element or object and the
 * optional sdstype type marker. Protected virtual Elem methods carry the per-field work, which
 * lets a subclass add fields while reusing the framing.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
public class MSearchSorting : IMessage
{
// Public Default Constructor
public MSearchSorting()
{
    // A new instance has SortColumn null and SortAscending false until values are read or
    // assigned.
    InitializeSpecificFields();
}

 

// Public Copy Constructor
public MSearchSorting(MSearchSorting toCopy)
{
    // The copy shares the SortColumn string reference, which is harmless because strings are
    // immutable; the bool is copied by value.
    this.SortColumn = toCopy.SortColumn;
    this.SortAscending = toCopy.SortAscending;
}

// Public Method
public virtual void Initialize()
{
    InitializeSpecificFields();
}

// Private Method
private void InitializeSpecificFields()
{

}

/// <summary>
/// SortColumn : Nom de la colonne sur laquelle s'applique le tri
/// </summary>
public string SortColumn;
/// <summary>
/// SortAscending : Sens du tri
/// </summary>
public bool SortAscending;
// Deserialisation virtuelle XML ----------------------------------
public virtual void ReadFromXML(DeserializationContext context)
{
	// For a message at depth 1, sortColumn and sortAscending are at depth 2. The closing tag at
	// depth 1 is the first node below currentLevel and ends the read.
	int currentLevel = context.XmlTextReader.Depth + 1;
	// It was an empty element, ie single tag only
	if (context.XmlTextReader.IsEmptyElement)
		return;

	// Whitespace, comments and nodes deeper than currentLevel fall through both branches and are
	// simply read past.
	while (2 == 2)
	{
		context.XmlTextReader.Read();
		if (context.XmlTextReader.Depth == currentLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
		{
			// Context push and pop around each tag attribute any parse warning to that tag's name.
			context.ErrorBag.PushContext(context.XmlTextReader.Name);
			if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
			context.ErrorBag.PopContext();
		}
		else if (context.XmlTextReader.Depth < currentLevel)
			break;
	}
}

/// <summary>
/// Names are matched exactly; any other tag returns false and becomes a warning without stopping
/// the read.
/// </summary>
protected virtual bool ReadFromXMLElem(DeserializationContext context)
{
	switch(context.XmlTextReader.Name)
	{
		case "sortColumn" :
			SortColumn = XMLTools.ReadMandatoryStringInElement(context);
			return true;
		case "sortAscending" :
			SortAscending = XMLTools.ReadMandatoryBoolInElement(context);
			return true;
	}
	return false;
}
// Serialisation virtuelle XML ----------------------------------
/// <summary>
/// Serialize the root element to XML.
/// </summary>
public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
{
	// A caller-supplied tag replaces the default MSearchSorting element name.
	if (null != rootTagOverride)
		context.XmlTextWriter.WriteStartElement(rootTagOverride);
	else
		context.XmlTextWriter.WriteStartElement("MSearchSorting");

	// When the instance is a subclass of the expected type, sdstype records its class name. It is
	// written before the child elements because attributes cannot follow element content.
	if (null != defaultType && !defaultType.Equals(GetType()))
		context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

	WriteToXMLElem(context);	
	context.XmlTextWriter.WriteEndElement();
}

/// <summary>
/// Serialize non-common elements to XML.
/// </summary>
protected virtual void WriteToXMLElem(SerializationContext context)
{
	// The column name goes first, then the direction flag.
	XMLTools.WriteMandatoryStringInElement(SortColumn, context, "sortColumn");
	XMLTools.WriteMandatoryBoolInElement(SortAscending, context, "sortAscending");
}
// Serialisation virtuelle JSON ---------------------------------
/// </summary>
/// Serialize to JSON.
/// </summary>
public virtual void WriteToJSON(SerializationContext context, Type defaultType)
{
	// Unnamed object variant, for values that need no key such as array items.
	context.JsonTextWriter.WriteStartObject();
	if (null != defaultType && !defaultType.Equals(GetType()))
	{
		context.JsonTextWriter.WritePropertyName("sdstype");
		context.JsonTextWriter.WriteValue(GetType().Name);
	}

	WriteToJSONElem(context);	
	context.JsonTextWriter.WriteEndObject();
}

/// </summary>
/// Serialize to JSON with an overriden tag.
/// </summary>
public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
{
	// Emits the key before opening the object, so the caller must already be inside a JSON object.
	if (null != rootTagOverride)
		context.JsonTextWriter.WritePropertyName(rootTagOverride);
	else
		context.JsonTextWriter.WritePropertyName("MSearchSorting");
	context.JsonTextWriter.WriteStartObject();
	if (null != defaultType && !defaultType.Equals(GetType()))
	{
		context.JsonTextWriter.WritePropertyName("sdstype");
		context.JsonTextWriter.WriteValue(GetType().Name);
	}

	WriteToJSONElem(context);	
	context.JsonTextWriter.WriteEndObject();
}

protected virtual void WriteToJSONElem(SerializationContext context)
{
	JSONTools.WriteMandatoryStringInElement(SortColumn, context, "sortColumn");
	JSONTools.WriteMandatoryBoolInElement(SortAscending, context, "sortAscending");
}

// Deserialisation virtuelle JSON -------------------------------
public virtual void ReadFromJSON(DeserializationContext context)
{
	// Loops until the EndObject of this message, handling one token per pass.
	while(context.JsonTextReader.TokenType != JsonToken.EndObject)
	{
		if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
		{
			// Unrecognised properties are skipped together with their value so nested structures
			// are not misread as fields.
			if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
		}
		context.JsonTextReader.Read();
	}
}

protected virtual bool ReadFromJSONElem(DeserializationContext context)
{
	// At a PropertyName token the reader's Value is the key string, so the switch dispatches on
	// property names.
	switch(context.JsonTextReader.Value.ToString())
	{
		case "sortColumn" :
			SortColumn = JSONTools.ReadMandatoryStringInElement(context);
			return true;
		case "sortAscending" :
			SortAscending = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
	}
	return false;
}
}
}
