/*
 * Holds the two fields shared by search results, an int Size and a LimitCrossed flag, and reads
 * and writes them as XML and JSON. The virtual element methods handle only these two fields.
 * Subclasses override them, call the base first and then add their own, so these fields come first
 * in output and are matched first on input. The public methods wrap the element methods in a
 * depth-tracked XML loop or a token-driven JSON loop, adding sdstype when the runtime class
 * differs from the expected one.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MDCObjectSearchResultsBase : IMessage {
public int Size;
public bool LimitCrossed;

/// <summary>Create a default empty instance of type MDCObjectSearchResultsBase</summary>
public MDCObjectSearchResultsBase()
{
InitializeSpecificFields();
}

/// <summary>Copy constructor.</summary> 
public MDCObjectSearchResultsBase(MDCObjectSearchResultsBase toCopy) 
{
// Both fields are value types, so plain assignment gives a full copy.
Size = toCopy.Size;
LimitCrossed = toCopy.LimitCrossed;
}

/// <summary>Initialize member to their default.</summary>
public virtual void Initialize()
{
InitializeSpecificFields();
}

/// <summary>Init specific fields only.</summary>
private void InitializeSpecificFields()
{
}

/// <summary>Read message from an XMLTextReader.</summary>
public virtual void ReadFromXML(DeserializationContext context) 
{
// Children sit one level below the current element; reading stops at the first node back at this
// element's depth, its end tag.
var currentDepth = context.XmlTextReader.Depth + 1; 
// A self-closing element has no end tag, so the loop would otherwise read past it.
if (context.XmlTextReader.IsEmptyElement) return;
while (true)
{
context.XmlTextReader.Read();
if ((context.XmlTextReader.Depth == currentDepth) && ((context.XmlTextReader.NodeType == XmlNodeType.Element)))
{
context.ErrorBag.PushContext(context.XmlTextReader.Name);
if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
context.ErrorBag.PopContext();
}
else if (context.XmlTextReader.Depth < currentDepth) break;
}
}

/// <summary>
/// Returns false for any other name; ReadFromXML reports that as a warning and ReadFromJSON skips
/// the value.
/// </summary>
protected virtual bool ReadFromXMLElem(DeserializationContext context) 
{
switch(context.XmlTextReader.Name)
{
case "size":
Size = XMLTools.ReadMandatoryIntInElement(context);
return true;
case "limitCrossed":
LimitCrossed = XMLTools.ReadMandatoryBoolInElement(context);
return true;
}
return false;
}

/// <summary>Write message to an XMLTextWriter.</summary>
public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
{
if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
else context.XmlTextWriter.WriteStartElement("MDCObjectSearchResultsBase");
// sdstype is added only when the runtime class is not the type the caller expects.
if (defaultType != null && !defaultType.Equals(GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
WriteToXMLElem(context);
context.XmlTextWriter.WriteEndElement();
}

protected virtual void WriteToXMLElem(SerializationContext context)
{
XMLTools.WriteMandatoryIntInElement(Size, context, "size");
XMLTools.WriteMandatoryBoolInElement(LimitCrossed, context, "limitCrossed");
}

/// <summary>Write message to Json.</summary>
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

/// <summary>Write message to Json.</summary>
public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
{
if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride);
else context.JsonTextWriter.WritePropertyName("MDCObjectSearchResultsBase");
context.JsonTextWriter.WriteStartObject();
if (defaultType != null && !defaultType.Equals(GetType())) 
{
context.JsonTextWriter.WritePropertyName("sdstype");
context.JsonTextWriter.WriteValue(GetType().Name);
}
WriteToJSONElem(context);
context.JsonTextWriter.WriteEndObject();
}

protected virtual void WriteToJSONElem(SerializationContext context)
{
JSONTools.WriteMandatoryIntInElement(Size, context, "size");
JSONTools.WriteMandatoryBoolInElement(LimitCrossed, context, "limitCrossed");
}

/// <summary>Read message from Json.</summary>
public virtual void ReadFromJSON(DeserializationContext context) 
{
// The reader must be inside the object; each property name is dispatched and the loop steps one
// token at a time until the closing brace.
while (context.JsonTextReader.TokenType != JsonToken.EndObject) 
{
if (context.JsonTextReader.TokenType == JsonToken.PropertyName) 
{
// Skip passes over the whole value of an unknown property, including nested objects.
if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
}
context.JsonTextReader.Read();
}
}

protected virtual bool ReadFromJSONElem(DeserializationContext context) 
{
switch(context.JsonTextReader.Value.ToString())
{
case "size":
Size = JSONTools.ReadMandatoryIntInElement(context);
return true;
case "limitCrossed":
LimitCrossed = JSONTools.ReadMandatoryBoolInElement(context);
return true;
}
return false;
}
}
}
