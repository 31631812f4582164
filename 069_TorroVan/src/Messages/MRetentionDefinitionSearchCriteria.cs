/*
 * Holds the filters for a retention definition search: three text filters, an action string and
 * four nullable duration bounds, added to the inherited MSearchCriteria fields. It reads and
 * writes them as XML and JSON. Each format has a public entry point that walks the element or
 * object. A protected per-field method first defers to the base class and then switches on the tag
 * or property name. When writing, base fields come before the fields declared here.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
[Serializable]
public class MRetentionDefinitionSearchCriteria : MSearchCriteria {

/// <summary>
/// Each instance gets a new array holding the three sort column names below; it can refer to
/// constants declared after it because constants are fixed at compile time.
/// </summary>
public string[] ALL_SORTING_SORTCOLUMN = new string[] {
SORTING_SORTCOLUMN_CODE, 
SORTING_SORTCOLUMN_LABEL, 
SORTING_SORTCOLUMN_DESCRIPTION
};

public const string SORTING_SORTCOLUMN_CODE = "CODE";
public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";

public string CodeContaining;
public string LabelContaining;
public string DescriptionContaining;
public string Action;
/// <summary>
/// Nullable, so a bound that was never set stays null rather than 0; the same holds for the three
/// duration fields after it.
/// </summary>
public long? RetMinMinDuration;
public long? RetMinMaxDuration;
public long? RetVerMinDuration;
public long? RetVerMaxDuration;

public MRetentionDefinitionSearchCriteria() {
InitializeSpecificFields();
}

/// <summary>
/// The base constructor copies the inherited fields first; the fields here are strings and nullable
/// longs, so the copy shares nothing mutable with the source.
/// </summary>
public MRetentionDefinitionSearchCriteria(MRetentionDefinitionSearchCriteria toCopy) : base(toCopy) {
CodeContaining=toCopy.CodeContaining;
LabelContaining=toCopy.LabelContaining;
DescriptionContaining=toCopy.DescriptionContaining;
Action=toCopy.Action;
RetMinMinDuration=toCopy.RetMinMinDuration;
RetMinMaxDuration=toCopy.RetMinMaxDuration;
RetVerMinDuration=toCopy.RetVerMinDuration;
RetVerMaxDuration=toCopy.RetVerMaxDuration;
}

public override void Initialize() {
base.Initialize ();
InitializeSpecificFields();
}

/// <summary>
/// Sets no values, so fields declared here start null; any default added here is applied by both
/// the constructor and Initialize.
/// </summary>
private void InitializeSpecificFields() {
}

public override void ReadFromXML(DeserializationContext context) {
// Children sit one level below this element; e.g. with this element at depth 2, fields are read at
// depth 3, and returning to depth 2 at the end tag ends the loop.
int headerDepth = context.XmlTextReader.Depth+1;

// A self-closing element has no end tag, so the loop would read on into following nodes; returning
// leaves every field as it is.
if (context.XmlTextReader.IsEmptyElement) {
return;
}

while(true) {
context.XmlTextReader.Read();

// Only direct child elements are dispatched; text, end tags and deeper descendants match neither
// branch and are read over. Pushing the child's name before the call and popping it after ties any
// warning to that tag.
if (context.XmlTextReader.Depth == headerDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
context.ErrorBag.PushContext(context.XmlTextReader.Name);
if (!ReadFromXMLElem(context)) {
context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
}
context.ErrorBag.PopContext();
}
else if (context.XmlTextReader.Depth < headerDepth) {
break;
}
}
}

protected override bool ReadFromXMLElem(DeserializationContext context) {

if (base.ReadFromXMLElem(context)) {
return true;
}

// Reached only when the base class did not claim the tag; matching is case-sensitive, so
// "CodeContaining" falls to default and is reported as unknown.
switch(context.XmlTextReader.Name) {
case "codeContaining" : {
CodeContaining = (string) 
XMLTools.ReadOptionalStringInElement (context);
return true;
}
case "labelContaining" : {
LabelContaining = (string) 
XMLTools.ReadOptionalStringInElement (context);
return true;
}
case "descriptionContaining" : {
DescriptionContaining = (string) 
XMLTools.ReadOptionalStringInElement (context);
return true;
}
case "action" : {
Action = (string) 
XMLTools.ReadOptionalStringInElement (context);
return true;
}
case "retMinMinDuration" : {
RetMinMinDuration = (long?) 
XMLTools.ReadOptionalLongInElement (context);
return true;
}
case "retMinMaxDuration" : {
RetMinMaxDuration = (long?) 
XMLTools.ReadOptionalLongInElement (context);
return true;
}
case "retVerMinDuration" : {
RetVerMinDuration = (long?) 
XMLTools.ReadOptionalLongInElement (context);
return true;
}
case "retVerMaxDuration" : {
RetVerMaxDuration = (long?) 
XMLTools.ReadOptionalLongInElement (context);
return true;
}
default:
return false;
}
}

public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
if (rootTagOverride!=null) {
context.XmlTextWriter.WriteStartElement(rootTagOverride);
}else{
context.XmlTextWriter.WriteStartElement("MRetentionDefinitionSearchCriteria");
}
// The runtime type name is written as sdstype only when a default type is given and differs from
// it; with defaultType null or equal, the element has no attribute.
if (defaultType!=null&&!(defaultType.Equals(this.GetType())))
{
context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
}
WriteToXMLElem (context);
context.XmlTextWriter.WriteEndElement();
}

protected override void WriteToXMLElem(SerializationContext context) {
base.WriteToXMLElem(context);
XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining" );
XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining" );
XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining" );
XMLTools.WriteOptionalStringInElement(Action, context, "action" );
XMLTools.WriteOptionalLongInElement(RetMinMinDuration, context, "retMinMinDuration" );
XMLTools.WriteOptionalLongInElement(RetMinMaxDuration, context, "retMinMaxDuration" );
XMLTools.WriteOptionalLongInElement(RetVerMinDuration, context, "retVerMinDuration" );
XMLTools.WriteOptionalLongInElement(RetVerMaxDuration, context, "retVerMaxDuration" );
}

/// <summary>
/// Writes an unnamed object, as used for array items; the overload below writes a property name
/// first and then the same object body.
/// </summary>
public override void WriteToJSON(SerializationContext context, Type defaultType) {
context.JsonTextWriter.WriteStartObject();

if (defaultType!=null&&!(defaultType.Equals(this.GetType())))
{
context.JsonTextWriter.WritePropertyName ("sdstype");
context.JsonTextWriter.WriteValue (this.GetType().Name);
}

WriteToJSONElem (context);
context.JsonTextWriter.WriteEndObject();
}

public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
if (rootTagOverride!=null) {
context.JsonTextWriter.WritePropertyName(rootTagOverride);
}
else {
context.JsonTextWriter.WritePropertyName("MRetentionDefinitionSearchCriteria");
}
context.JsonTextWriter.WriteStartObject();

if (defaultType!=null&&!(defaultType.Equals(this.GetType())))
{
context.JsonTextWriter.WritePropertyName ("sdstype");
context.JsonTextWriter.WriteValue (this.GetType().Name);
}

WriteToJSONElem (context);
context.JsonTextWriter.WriteEndObject();
}

protected override void WriteToJSONElem(SerializationContext context) {
base.WriteToJSONElem(context);
JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining" );
JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining" );
JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining" );
JSONTools.WriteOptionalStringInElement(Action, context, "action" );
JSONTools.WriteOptionalLongInElement(RetMinMinDuration, context, "retMinMinDuration" );
JSONTools.WriteOptionalLongInElement(RetMinMaxDuration, context, "retMinMaxDuration" );
JSONTools.WriteOptionalLongInElement(RetVerMinDuration, context, "retVerMinDuration" );
JSONTools.WriteOptionalLongInElement(RetVerMaxDuration, context, "retVerMaxDuration" );
}

public override void ReadFromJSON(DeserializationContext context) {

// Loops until this object's closing brace; an unrecognized property is skipped together with its
// value, so nested content is not read as fields of this object.
while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
if (!ReadFromJSONElem(context)) {
context.JsonTextReader.Skip();
}
}
context.JsonTextReader.Read();
}
}

protected override bool ReadFromJSONElem(DeserializationContext context) {
if (base.ReadFromJSONElem(context)) {
return true;
}

// On a PropertyName token the reader's Value is the property name; as with XML, the base class is
// tried first.
switch(context.JsonTextReader.Value.ToString()) {

case "codeContaining" : {
CodeContaining = (string)
JSONTools.ReadOptionalStringInElement
(context);
return true;
}
case "labelContaining" : {
LabelContaining = (string)
JSONTools.ReadOptionalStringInElement
(context);
return true;
}
case "descriptionContaining" : {
DescriptionContaining = (string)
JSONTools.ReadOptionalStringInElement
(context);
return true;
}
case "action" : {
Action = (string)
JSONTools.ReadOptionalStringInElement
(context);
return true;
}
case "retMinMinDuration" : {
RetMinMinDuration = (long?)
JSONTools.ReadOptionalLongInElement
(context);
return true;
}
case "retMinMaxDuration" : {
RetMinMaxDuration = (long?)
JSONTools.ReadOptionalLongInElement
(context);
return true;
}
case "retVerMinDuration" : {
RetVerMinDuration = (long?)
JSONTools.ReadOptionalLongInElement
(context);
return true;
}
case "retVerMaxDuration" : {
RetVerMaxDuration = (long?)
JSONTools.ReadOptionalLongInElement
(context);
return true;
}
default:
return false;
}
}
}

}
