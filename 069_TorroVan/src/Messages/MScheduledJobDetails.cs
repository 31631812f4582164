/*
 * Adds a list of MFormField parameters to the inherited job details and reads and writes it as XML
 * and JSON. In XML the list is wrapped in a parameters element whose items are parameter elements.
 * In JSON it becomes a parameters array of unnamed objects. Each read and write method calls the
 * base class first, so inherited fields are handled before the list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {


[Serializable]
public class MScheduledJobDetails : MJobDetails {

/// <summary>
/// Starts as an empty list, so an instance written straight away yields an empty wrapper element or
/// empty array.
/// </summary>
public IList<MFormField> Parameters = new List<MFormField>();

public MScheduledJobDetails() {
InitializeSpecificFields();
}

public MScheduledJobDetails(MScheduledJobDetails toCopy) : base(toCopy) {
// The list itself is new, so adding or removing items on the copy leaves the source unchanged, but
// each MFormField item is the same object in both.
Parameters=new List<MFormField>(toCopy.Parameters);
}

public override void Initialize() {
base.Initialize ();
InitializeSpecificFields();
}

private void InitializeSpecificFields() {
}

public override void ReadFromXML(DeserializationContext context) {
int headerDepth = context.XmlTextReader.Depth+1;

if (context.XmlTextReader.IsEmptyElement) {
return;
}

while(true) {
context.XmlTextReader.Read();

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

switch(context.XmlTextReader.Name) {
case "parameters" : {
// Hands the parameters element to the list helper, naming parameter as the item tag and MFormField
// as the item type.
ListTools<MFormField>.ReadListInElement(Parameters, 
context, "parameter", typeof(MFormField));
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
context.XmlTextWriter.WriteStartElement("MScheduledJobDetails");
}
if (defaultType!=null&&!(defaultType.Equals(this.GetType())))
{
context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
}
WriteToXMLElem (context);
context.XmlTextWriter.WriteEndElement();
}

protected override void WriteToXMLElem(SerializationContext context) {
base.WriteToXMLElem(context);
// The wrapper is written even for an empty list, and each item is written under the tag parameter
// with MFormField as its default type.
context.XmlTextWriter.WriteStartElement("parameters");
foreach(var parameters_listItem in Parameters) {
parameters_listItem.WriteToXML(context, "parameter", typeof(MFormField));
}
context.XmlTextWriter.WriteEndElement();
}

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
context.JsonTextWriter.WritePropertyName("MScheduledJobDetails");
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
context.JsonTextWriter.WritePropertyName ("parameters");
// Items use the WriteToJSON overload without a property name, since array elements carry none.
context.JsonTextWriter.WriteStartArray();
foreach(var parameters_listItem in Parameters) {
parameters_listItem.WriteToJSON(context, typeof(MFormField));
}
context.JsonTextWriter.WriteEndArray();
}

public override void ReadFromJSON(DeserializationContext context) {

// Properties that neither this class nor its base recognizes are skipped with their values before
// the reader moves on.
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

switch(context.JsonTextReader.Value.ToString()) {
case "parameters" : {
ListTools<MFormField>.ReadListInJsonElement(Parameters, 
context, "parameter", typeof(MFormField));
return true;
}
default:
return false;
}
}
}

}
