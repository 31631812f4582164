/*
 * Extends the scheduled job update message with a JobType code and reads and writes it as XML and
 * JSON. Every step defers to MScheduledJobUpdateData first, so details and inherited job data are
 * handled there. Only the jobType element or property is handled here.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
[Serializable]
public class MScheduledJobCreateData : MScheduledJobUpdateData {

public MCode JobType;

public MScheduledJobCreateData() {
InitializeSpecificFields();
}

public MScheduledJobCreateData(MScheduledJobCreateData toCopy) : base(toCopy) {
// Builds a new JobType of the source's runtime type by calling that type's constructor that takes
// an instance; if an MCode subclass lacks such a constructor, Activator throws
// MissingMethodException. A null JobType stays null.
JobType = toCopy.JobType!=null ? (MCode) Activator.CreateInstance(toCopy.JobType.GetType(), toCopy.JobType):null;
}

public override void Initialize() {
base.Initialize ();
InitializeSpecificFields();
}

private void InitializeSpecificFields() {
}

public override void ReadFromXML(DeserializationContext context) {
// Same depth walk as the base: only elements one level below this one are dispatched, and the loop
// ends at this element's end tag.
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

// Only jobType is known here; any other name returns false, so the caller logs a warning for XML
// or skips the value for JSON.
switch(context.XmlTextReader.Name) {
case "jobType" : {
JobType = (MCode) 
XMLTools.ReadCompatibleObject(context,
typeof(MCode));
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
context.XmlTextWriter.WriteStartElement("MScheduledJobCreateData");
}
// Example: written where an MScheduledJobUpdateData is expected, this element carries
// sdstype="MScheduledJobCreateData".
if (defaultType!=null&&!(defaultType.Equals(this.GetType())))
{
context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
}
WriteToXMLElem (context);
context.XmlTextWriter.WriteEndElement();
}

protected override void WriteToXMLElem(SerializationContext context) {
base.WriteToXMLElem(context);
XMLTools.WriteMessageInElement(JobType, context, "jobType", typeof(MCode));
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
context.JsonTextWriter.WritePropertyName("MScheduledJobCreateData");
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
JSONTools.WriteMessageInElement(JobType, context, "jobType", typeof(MCode));
}

public override void ReadFromJSON(DeserializationContext context) {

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
case "jobType" : {
// Advances from the property name to the first token of its value before ReadCompatibleObject is
// called.
context.JsonTextReader.Read();

JobType = (MCode)
JSONTools.ReadCompatibleObject(context,
typeof(MCode));
return true;
}
default:
return false;
}
}
}

}
