/*
 * Extends MDCObjectSearchResultsBase with a list of MDCObjectFullInfo results, serialized after
 * Size and LimitCrossed. In XML the list is a results element holding one result element per item;
 * in JSON it is a results array of unnamed objects. Each reader and writer calls the base first
 * and then handles results. The copy constructor copies the base fields and builds a new list over
 * the same result objects.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MDCObjectSearchResultsFullInfo : MDCObjectSearchResultsBase {
/// <summary>
/// Starts empty rather than null, so the writers loop over it without a check and the list readers
/// get an existing instance as their target.
/// </summary>
public IList<MDCObjectFullInfo> Results = new List<MDCObjectFullInfo>();

/// <summary>Create a default empty instance of type MDCObjectSearchResultsFullInfo</summary>
public MDCObjectSearchResultsFullInfo()
{
InitializeSpecificFields();
}

/// <summary>Copy constructor.</summary> 
public MDCObjectSearchResultsFullInfo(MDCObjectSearchResultsFullInfo toCopy) : base(toCopy) 
{
// This is a new list with the same MDCObjectFullInfo references, so changing one list's membership
// leaves the other alone while the items stay shared.
Results = new List<MDCObjectFullInfo>(toCopy.Results);
}

/// <summary>Initialize member to their default.</summary>
public override void Initialize()
{
base.Initialize();
InitializeSpecificFields();
}

/// <summary>Init specific fields only.</summary>
private void InitializeSpecificFields()
{
}

/// <summary>Read message from an XMLTextReader.</summary>
public override void ReadFromXML(DeserializationContext context) 
{
// Depth of direct children; the loop ends at this element's own end tag, one level up.
var currentDepth = context.XmlTextReader.Depth + 1; 
// A self-closing element has no end tag, so returning here keeps the loop from reading into the
// parent.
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

protected override bool ReadFromXMLElem(DeserializationContext context) 
{
// Size and LimitCrossed are matched first, so only other tags reach the switch.
if (base.ReadFromXMLElem(context)) 
{
return true;
}
switch(context.XmlTextReader.Name)
{
case "results":
// Items are expected as result elements inside results, the names WriteToXMLElem writes.
ListTools<MDCObjectFullInfo>.ReadListInElement(Results, context, "result", typeof(MDCObjectFullInfo));
return true;
}
return false;
}

/// <summary>Write message to an XMLTextWriter.</summary>
public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
{
if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
else context.XmlTextWriter.WriteStartElement("MDCObjectSearchResultsFullInfo");
if (defaultType != null && !defaultType.Equals(GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
WriteToXMLElem(context);
context.XmlTextWriter.WriteEndElement();
}

protected override void WriteToXMLElem(SerializationContext context)
{
base.WriteToXMLElem(context);
// The results element is always written, empty when the list has no items.
context.XmlTextWriter.WriteStartElement("results");
foreach (var elem in Results) {
elem.WriteToXML(context, "result", typeof(MDCObjectFullInfo));
}
context.XmlTextWriter.WriteEndElement();
}

/// <summary>Write message to Json.</summary>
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

/// <summary>Write message to Json.</summary>
public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
{
if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride);
else context.JsonTextWriter.WritePropertyName("MDCObjectSearchResultsFullInfo");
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
context.JsonTextWriter.WritePropertyName("results");
context.JsonTextWriter.WriteStartArray();
foreach (var elem in Results) {
// The unnamed-object overload is used here, so each array item is a bare object and the name
// result appears only in the XML form.
elem.WriteToJSON(context, typeof(MDCObjectFullInfo));
}
context.JsonTextWriter.WriteEndArray();
}

/// <summary>Read message from Json.</summary>
public override void ReadFromJSON(DeserializationContext context) 
{
while (context.JsonTextReader.TokenType != JsonToken.EndObject) 
{
if (context.JsonTextReader.TokenType == JsonToken.PropertyName) 
{
// Unknown properties have their whole value skipped before the loop moves on.
if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
}
context.JsonTextReader.Read();
}
}

protected override bool ReadFromJSONElem(DeserializationContext context) 
{
if (base.ReadFromJSONElem(context)) 
{
return true;
}
switch(context.JsonTextReader.Value.ToString())
{
case "results":
// Results is passed as the target; the reader is still on the results property name here.
ListTools<MDCObjectFullInfo>.ReadListInJsonElement(Results, context, "result", typeof(MDCObjectFullInfo));
return true;
}
return false;
}
}
}
