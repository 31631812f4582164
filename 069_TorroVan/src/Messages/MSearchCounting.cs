/*
 * Holds the counting options of a search request (a count mode code, a count limit and a count
 * hint) and converts them to and from XML and JSON. Each writer opens an element or object and
 * adds an sdstype marker when the runtime class differs from the expected type. It then hands
 * field output to a protected Elem method. Each reader walks the child elements or properties and
 * passes each name to the matching Elem method, which returns false for names it does not know.
 * The Elem methods are virtual, so an override can handle extra names and still defer to these
 * three.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
public class MSearchCounting : IMessage
{
/// <summary>
/// Mode codes as they appear in the countMode element or property; N, L and E match the allowed
/// values documented on CountMode.
/// </summary>
public static readonly string COUNTMODE_NONE = "N";
public static readonly string COUNTMODE_LIMITED = "L";
public static readonly string COUNTMODE_EXACT = "E";
/// <summary>
/// The three codes in the order none, limited, exact, for code that has to enumerate or test the
/// allowed values.
/// </summary>
public static readonly String[] ALL_COUNTMODE = new String[] {COUNTMODE_NONE, COUNTMODE_LIMITED, COUNTMODE_EXACT};
// Public Default Constructor
public MSearchCounting()
{
    // A default-constructed instance keeps the field defaults, so CountMode is null and CountLimit
    // and CountHint are 0 until they are read or set.
    InitializeSpecificFields();
}

 

// Public Copy Constructor
public MSearchCounting(MSearchCounting toCopy)
{
    // Copies field by field; CountMode is an immutable string, so sharing the reference cannot let
    // a change to one object reach the other.
    this.CountMode = toCopy.CountMode;
    this.CountLimit = toCopy.CountLimit;
    this.CountHint = toCopy.CountHint;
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
/// CountMode : Valeurs possibles du mode de comptage
/// Constraint : Valeurs autorisees : N=Comptage non demande, L=Comptage limite, E=Comptage exhaustif
/// </summary>
public string CountMode;
/// <summary>
/// CountLimit : Limite du comptage
/// Constraint : Mandatory
/// </summary>
public int CountLimit;
/// <summary>
/// CountHint : Seuil en dessous duquel on peut comter de maniere exhaustive
/// </summary>
public int CountHint;
// Deserialisation virtual XML ----------------------------------
public virtual void ReadFromXML(DeserializationContext context)
{
	// Fields sit one level below the message element. With the message at depth 2, its fields are
	// at depth 3, and its end tag, back at depth 2, ends the loop.
	int currentLevel = context.XmlTextReader.Depth + 1;
	// It was an empty element, ie single tag only
	if (context.XmlTextReader.IsEmptyElement)
		return;

	// Each pass reads one node. Only elements exactly at the child depth are dispatched, so text,
	// whitespace and deeper nodes are passed over until a node above the child level appears.
	while (2 == 2)
	{
		context.XmlTextReader.Read();
		if (context.XmlTextReader.Depth == currentLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
		{
			// The tag name is pushed before dispatch and popped after, so any entry recorded while
			// handling the tag, including the unknown-tag warning, is tied to that tag.
			context.ErrorBag.PushContext(context.XmlTextReader.Name);
			if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
			context.ErrorBag.PopContext();
		}
		else if (context.XmlTextReader.Depth < currentLevel)
			break;
	}
}

/// <summary>
/// Returns true once a known tag has been stored. Matching is exact and case-sensitive, so a tag
/// spelled CountMode counts as unknown.
/// </summary>
protected virtual bool ReadFromXMLElem(DeserializationContext context)
{
	switch(context.XmlTextReader.Name)
	{
		case "countMode" :
			CountMode = XMLTools.ReadMandatoryStringInElement(context);
			return true;
		case "countLimit" :
			CountLimit = XMLTools.ReadMandatoryIntInElement(context);
			return true;
		case "countHint" :
			CountHint = XMLTools.ReadMandatoryIntInElement(context);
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
	// With a null override the class name is the root tag; an override lets the same fields appear
	// under another element name.
	if (null != rootTagOverride)
		context.XmlTextWriter.WriteStartElement(rootTagOverride);
	else
		context.XmlTextWriter.WriteStartElement("MSearchCounting");

	// sdstype names the concrete class only when an expected type is given and differs from it. It
	// must come before the child elements, because an XmlWriter cannot add attributes after
	// element content.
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
	XMLTools.WriteMandatoryStringInElement(CountMode, context, "countMode");
	XMLTools.WriteMandatoryIntInElement(CountLimit, context, "countLimit");
	XMLTools.WriteMandatoryIntInElement(CountHint, context, "countHint");
}
// Serialisation virtuelle JSON ---------------------------------
/// </summary>
/// Serialize to JSON.
/// </summary>
public virtual void WriteToJSON(SerializationContext context, Type defaultType)
{
	// Writes an unnamed object, usable as an array item or a top-level value.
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
	// The property name is written first, so this overload needs an already open JSON object
	// around it.
	if (null != rootTagOverride)
		context.JsonTextWriter.WritePropertyName(rootTagOverride);
	else
		context.JsonTextWriter.WritePropertyName("MSearchCounting");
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
	JSONTools.WriteMandatoryStringInElement(CountMode, context, "countMode");
	JSONTools.WriteMandatoryIntInElement(CountLimit, context, "countLimit");
	JSONTools.WriteMandatoryIntInElement(CountHint, context, "countHint");
}

// Deserialisation virtuelle JSON -------------------------------
public virtual void ReadFromJSON(DeserializationContext context)
{
	// Advances token by token until an EndObject closes the message; a reader starting on the
	// StartObject moves inside on the first Read.
	while(context.JsonTextReader.TokenType != JsonToken.EndObject)
	{
		if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
		{
			// For an unknown property, Skip moves past its value, including any nested object or
			// array, so an inner EndObject cannot end the loop early.
			if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
		}
		context.JsonTextReader.Read();
	}
}

protected virtual bool ReadFromJSONElem(DeserializationContext context)
{
	// On a PropertyName token the reader's Value holds the property name, so the switch compares
	// names, not values.
	switch(context.JsonTextReader.Value.ToString())
	{
		case "countMode" :
			CountMode = JSONTools.ReadMandatoryStringInElement(context);
			return true;
		case "countLimit" :
			CountLimit = JSONTools.ReadMandatoryIntInElement(context);
			return true;
		case "countHint" :
			CountHint = JSONTools.ReadMandatoryIntInElement(context);
			return true;
	}
	return false;
}
}
}
