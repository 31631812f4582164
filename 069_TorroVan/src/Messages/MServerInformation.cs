/*
 * Describes the server to a client: application name, public and internal version strings, SaaS
 * and single sign-on flags, and a mode string. It writes these six values to XML elements or JSON
 * properties and fills them back from either form. The public write methods set up the outer
 * element or object and, for subclass instances, an sdstype marker naming the concrete class. The
 * protected virtual Elem methods then write or match the six fields. Reading goes through the same
 * Elem methods one name at a time, so fields may arrive in any order, and an unknown XML tag only
 * adds a warning.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
public class MServerInformation : IMessage
{
// Public Default Constructor
public MServerInformation()
{
    // A fresh instance has the three version and name strings and Mode null, and both flags false.
    InitializeSpecificFields();
}

 

// Public Copy Constructor
public MServerInformation(MServerInformation toCopy)
{
    // All six fields are copied; strings are shared references and the flags are copied by value,
    // so neither object can change the other's data.
    this.ApplicationName = toCopy.ApplicationName;
    this.ApplicationVersion = toCopy.ApplicationVersion;
    this.InternalVersion = toCopy.InternalVersion;
    this.Saas = toCopy.Saas;
    this.Sso = toCopy.Sso;
    this.Mode = toCopy.Mode;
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
/// ApplicationName : Nom de l'application
/// Constraint : Mandatory
/// </summary>
public string ApplicationName;
/// <summary>
/// ApplicationVersion : Version publique de l'application (Utilisateur)
/// Constraint : Mandatory
/// </summary>
public string ApplicationVersion;
/// <summary>
/// InternalVersion : Version technique de l'API
/// Constraint : Mandatory
/// </summary>
public string InternalVersion;
/// <summary>
/// Saas : Mode SaaS OUI/NON?
/// Constraint : Mandatory
/// </summary>
public bool Saas;
/// <summary>
/// Sso : Supporte le Single Sign On
/// Constraint : Mandatory
/// </summary>
public bool Sso;
/// <summary>
/// Mode : Fonctionnement Normal ou Mode Maintenance?
/// Constraint : Mandatory
/// </summary>
public string Mode;
// Deserialisation virtuelle XML ----------------------------------
public virtual void ReadFromXML(DeserializationContext context)
{
	// The six field elements are one level below the message element, so currentLevel is the depth
	// at which they are dispatched.
	int currentLevel = context.XmlTextReader.Depth + 1;
	// It was an empty element, ie single tag only
	if (context.XmlTextReader.IsEmptyElement)
		return;

	// The loop only ends when a node above currentLevel appears, normally the message's closing
	// tag.
	while (2 == 2)
	{
		context.XmlTextReader.Read();
		if (context.XmlTextReader.Depth == currentLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
		{
			// The pushed tag name frames every ErrorBag entry made while that element is handled.
			context.ErrorBag.PushContext(context.XmlTextReader.Name);
			if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
			context.ErrorBag.PopContext();
		}
		else if (context.XmlTextReader.Depth < currentLevel)
			break;
	}
}

/// <summary>
/// Dispatches on the exact camel-case tag name and stores the typed value; the two flags go through
/// the bool reader and the rest through the string reader.
/// </summary>
protected virtual bool ReadFromXMLElem(DeserializationContext context)
{
	switch(context.XmlTextReader.Name)
	{
		case "applicationName" :
			ApplicationName = XMLTools.ReadMandatoryStringInElement(context);
			return true;
		case "applicationVersion" :
			ApplicationVersion = XMLTools.ReadMandatoryStringInElement(context);
			return true;
		case "internalVersion" :
			InternalVersion = XMLTools.ReadMandatoryStringInElement(context);
			return true;
		case "saas" :
			Saas = XMLTools.ReadMandatoryBoolInElement(context);
			return true;
		case "sso" :
			Sso = XMLTools.ReadMandatoryBoolInElement(context);
			return true;
		case "mode" :
			Mode = XMLTools.ReadMandatoryStringInElement(context);
			return true;
	}
	// Reaching here means the tag matches none of the six fields; the caller logs a warning and
	// continues.
	return false;
}
// Serialisation virtuelle XML ----------------------------------
/// <summary>
/// Serialize the root element to XML.
/// </summary>
public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
{
	// MServerInformation is the element name unless rootTagOverride is non-null.
	if (null != rootTagOverride)
		context.XmlTextWriter.WriteStartElement(rootTagOverride);
	else
		context.XmlTextWriter.WriteStartElement("MServerInformation");

	// Only when defaultType is given and is not this runtime class is sdstype added. It must
	// precede the child elements, because an XmlWriter rejects attributes once element content has
	// started.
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
	// Output order is applicationName, applicationVersion, internalVersion, saas, sso, mode; the
	// reader accepts any order.
	XMLTools.WriteMandatoryStringInElement(ApplicationName, context, "applicationName");
	XMLTools.WriteMandatoryStringInElement(ApplicationVersion, context, "applicationVersion");
	XMLTools.WriteMandatoryStringInElement(InternalVersion, context, "internalVersion");
	XMLTools.WriteMandatoryBoolInElement(Saas, context, "saas");
	XMLTools.WriteMandatoryBoolInElement(Sso, context, "sso");
	XMLTools.WriteMandatoryStringInElement(Mode, context, "mode");
}
// Serialisation virtuelle JSON ---------------------------------
/// </summary>
/// Serialize to JSON.
/// </summary>
public virtual void WriteToJSON(SerializationContext context, Type defaultType)
{
	// Writes the message as an unnamed JSON object, with sdstype as the first property when it is
	// needed.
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
	// The key is written before the object opens, so this overload only works inside an enclosing
	// object.
	if (null != rootTagOverride)
		context.JsonTextWriter.WritePropertyName(rootTagOverride);
	else
		context.JsonTextWriter.WritePropertyName("MServerInformation");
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
	// The JSON property names match the XML element names, so both formats use the same field
	// vocabulary.
	JSONTools.WriteMandatoryStringInElement(ApplicationName, context, "applicationName");
	JSONTools.WriteMandatoryStringInElement(ApplicationVersion, context, "applicationVersion");
	JSONTools.WriteMandatoryStringInElement(InternalVersion, context, "internalVersion");
	JSONTools.WriteMandatoryBoolInElement(Saas, context, "saas");
	JSONTools.WriteMandatoryBoolInElement(Sso, context, "sso");
	JSONTools.WriteMandatoryStringInElement(Mode, context, "mode");
}

// Deserialisation virtuelle JSON -------------------------------
public virtual void ReadFromJSON(DeserializationContext context)
{
	// Reads until the EndObject of this message object, one token per pass.
	while(context.JsonTextReader.TokenType != JsonToken.EndObject)
	{
		if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
		{
			// Unknown properties are passed over with Skip, which also consumes nested objects or
			// arrays so their EndObject does not end the loop.
			if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
		}
		// Moves to the next token, whether or not the current property was handled.
		context.JsonTextReader.Read();
	}
}

protected virtual bool ReadFromJSONElem(DeserializationContext context)
{
	// At a PropertyName token the reader's Value is the key, so this switch matches property
	// names.
	switch(context.JsonTextReader.Value.ToString())
	{
		case "applicationName" :
			ApplicationName = JSONTools.ReadMandatoryStringInElement(context);
			return true;
		case "applicationVersion" :
			ApplicationVersion = JSONTools.ReadMandatoryStringInElement(context);
			return true;
		case "internalVersion" :
			InternalVersion = JSONTools.ReadMandatoryStringInElement(context);
			return true;
		case "saas" :
			Saas = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "sso" :
			Sso = JSONTools.ReadMandatoryBoolInElement(context);
			return true;
		case "mode" :
			Mode = JSONTools.ReadMandatoryStringInElement(context);
			return true;
	}
	// Returning false tells ReadFromJSON to skip this property's value.
	return false;
}
}
}
