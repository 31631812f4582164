/*
 * Extends job data with an optional MScheduledJobDetails and reads and writes it as XML and JSON.
 * Each per-field reader and writer calls the MJobData version first and then handles only details.
 * MScheduledJobCreateData builds on this class and adds its own field the same way.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
[Serializable]
public class MScheduledJobUpdateData : MJobData {

/// <summary>
/// May be null; both readers assign a newly read object here, replacing any previous value rather
/// than merging into it.
/// </summary>
public MScheduledJobDetails Details;

public MScheduledJobUpdateData() {
InitializeSpecificFields();
}

public MScheduledJobUpdateData(MScheduledJobUpdateData toCopy) : base(toCopy) {
// Deep-copies details through the runtime type's copy constructor, so a subclass of
// MScheduledJobDetails is copied as that subclass; null stays null.
Details = toCopy.Details!=null ? (MScheduledJobDetails) Activator.CreateInstance(toCopy.Details.GetType(), toCopy.Details):null;
}

public override void Initialize() {
base.Initialize ();
InitializeSpecificFields();
}

private void InitializeSpecificFields() {
}

public override void ReadFromXML(DeserializationContext context) {
// Example: with this element at depth 1, details and inherited fields are read at depth 2, and the
// end tag at depth 1 stops the loop.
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
case "details" : {
Details = (MScheduledJobDetails) 
XMLTools.ReadCompatibleObject(context,
typeof(MScheduledJobDetails));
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
context.XmlTextWriter.WriteStartElement("MScheduledJobUpdateData");
}
// A null defaultType never produces an sdstype attribute, whatever the runtime type.
if (defaultType!=null&&!(defaultType.Equals(this.GetType())))
{
context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
}
WriteToXMLElem (context);
context.XmlTextWriter.WriteEndElement();
}

protected override void WriteToXMLElem(SerializationContext context) {
base.WriteToXMLElem(context);
// Passes MScheduledJobDetails as the expected type, the same type given to ReadCompatibleObject
// when the element is read back.
XMLTools.WriteMessageInElement(Details, context, "details", typeof(MScheduledJobDetails));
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
context.JsonTextWriter.WritePropertyName("MScheduledJobUpdateData");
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
JSONTools.WriteMessageInElement(Details, context, "details", typeof(MScheduledJobDetails));
}

public override void ReadFromJSON(DeserializationContext context) {

// Stops at this object's closing brace; properties that neither this class nor MJobData recognizes
// are skipped with their values.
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
case "details" : {
// Steps from the details name onto the start of its value before the object is read.
context.JsonTextReader.Read();

Details = (MScheduledJobDetails)
JSONTools.ReadCompatibleObject(context,
typeof(MScheduledJobDetails));
return true;
}
default:
return false;
}
}
}

}
