/*
 * Holds search criteria for job runs on top of the MSearchCriteria base: an optional job code, Min
 * and Max values for begin and end times, and a success filter, plus the sort column names BEGIN
 * and END. Reads and writes are split the same way as in MJobRunInfo. The public methods handle
 * the XML element or JSON object envelope and the loop over children. The protected Elem methods
 * call the base class first and then map tag or property names to fields. A subclass that adds no
 * fields, such as MImportJobRunSearchCriteria, reuses this content under its own tag.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;
namespace TorroVan.Messages{
[Serializable]
public class MJobRunSearchCriteria:MSearchCriteria{
public const string SORTING_SORTCOLUMN_BEGIN = "BEGIN";
public const string SORTING_SORTCOLUMN_END = "END";
/// <summary>
/// Repeats the two constant values as an instance array, so each object gets its own array and a
/// change to one copy does not reach other instances or the constants.
/// </summary>
public string[] ALL_SORTING_SORTCOLUMN = new string[] { "BEGIN", "END" };

public MCode Job;
/// <summary>
/// Each of these is nullable and is read and written with the Optional helpers, so it can be
/// absent.
/// </summary>
public Nullable<System.DateTime> MinBeginDate;
public Nullable<System.DateTime> MaxBeginDate;
public Nullable<System.DateTime> MinEndDate;
public Nullable<System.DateTime> MaxEndDate;
public Nullable<bool> Success;
public MJobRunSearchCriteria():base(){
InitializeSpecificFields();
}
public MJobRunSearchCriteria(MJobRunSearchCriteria toCopy):base((MSearchCriteria)toCopy){
// The base constructor copies the inherited criteria first; Job is then rebuilt through its
// runtime type's constructor that takes the source MCode, as in MJobRunInfo.
Job = toCopy.Job!=null?(MCode)System.Activator.CreateInstance(toCopy.Job.GetType(), new object[] { toCopy.Job }):null;
MinBeginDate = toCopy.MinBeginDate;
MaxBeginDate = toCopy.MaxBeginDate;
MinEndDate = toCopy.MinEndDate;
MaxEndDate = toCopy.MaxEndDate;
Success = toCopy.Success;
}
public override void Initialize(){
base.Initialize();
InitializeSpecificFields();
}
private void InitializeSpecificFields(){
}
public override void ReadFromXML(DeserializationContext context){
int outerElemDepth;
outerElemDepth = context.XmlTextReader.Depth+1;
// This is the same child loop as in MJobRunInfo: children sit at the current depth plus one, and
// the loop ends at the first node shallower than that, which is the parent's end tag.
if(context.XmlTextReader.IsEmptyElement){
return;
}
// Loop over the children elements of the current element
while(true){
context.XmlTextReader.Read();
if(context.XmlTextReader.Depth==outerElemDepth && context.XmlTextReader.NodeType == XmlNodeType.Element){
// We have a children element
context.ErrorBag.PushContext(context.XmlTextReader.Name);
if(!ReadFromXMLElem(context)){
context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
}
context.ErrorBag.PopContext();
continue;
}
if(context.XmlTextReader.Depth<outerElemDepth){
// We finished reading the element
break;
}
}
}
protected override bool ReadFromXMLElem(DeserializationContext context){
// The base class gets each tag first, so a name it recognizes never reaches the switch below, and
// tag names added here must not clash with the base class's names.
if(base.ReadFromXMLElem(context)){
return true;
}
string localName;
localName = context.XmlTextReader.Name;
switch(localName){
case "job":
	Job = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
	return true;
case "minBeginDate":
	MinBeginDate = XMLTools.ReadOptionalDateTimeInElement(context);
	return true;
case "maxBeginDate":
	MaxBeginDate = XMLTools.ReadOptionalDateTimeInElement(context);
	return true;
case "minEndDate":
	MinEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
	return true;
case "maxEndDate":
	MaxEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
	return true;
case "success":
	Success = XMLTools.ReadOptionalBoolInElement(context);
	return true;
}
return false;
}
public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType){
if(rootTagOverride!=null){
context.XmlTextWriter.WriteStartElement(rootTagOverride);
}
else{
context.XmlTextWriter.WriteStartElement("MJobRunSearchCriteria");
}
if(defaultType!=null && !defaultType.Equals(GetType())){
context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
}
WriteToXMLElem(context);
context.XmlTextWriter.WriteEndElement();
}
protected override void WriteToXMLElem(SerializationContext context){
// Inherited criteria are written before this class's fields; reading matches by name, so the order
// affects only the output layout.
base.WriteToXMLElem(context);
XMLTools.WriteMessageInElement(Job, context, "job", typeof(MCode));
XMLTools.WriteOptionalDateTimeInElement(MinBeginDate, context, "minBeginDate");
XMLTools.WriteOptionalDateTimeInElement(MaxBeginDate, context, "maxBeginDate");
XMLTools.WriteOptionalDateTimeInElement(MinEndDate, context, "minEndDate");
XMLTools.WriteOptionalDateTimeInElement(MaxEndDate, context, "maxEndDate");
XMLTools.WriteOptionalBoolInElement(Success, context, "success");
}
public override void WriteToJSON(SerializationContext context, System.Type defaultType){
context.JsonTextWriter.WriteStartObject();
if(defaultType!=null && !defaultType.Equals(GetType())){
context.JsonTextWriter.WritePropertyName("sdstype");
context.JsonTextWriter.WriteValue(GetType().Name);
}
WriteToJSONElem(context);
context.JsonTextWriter.WriteEndObject();
}
public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType){
if(rootTagOverride!=null){
context.JsonTextWriter.WritePropertyName(rootTagOverride);
}
else{
context.JsonTextWriter.WritePropertyName("MJobRunSearchCriteria");
}
context.JsonTextWriter.WriteStartObject();
if(defaultType!=null && !defaultType.Equals(GetType())){
context.JsonTextWriter.WritePropertyName("sdstype");
context.JsonTextWriter.WriteValue(GetType().Name);
}
WriteToJSONElem(context);
context.JsonTextWriter.WriteEndObject();
}
protected override void WriteToJSONElem(SerializationContext context){
base.WriteToJSONElem(context);
JSONTools.WriteMessageInElement(Job, context, "job", typeof(MCode));
JSONTools.WriteOptionalDateTimeInElement(MinBeginDate, context, "minBeginDate");
JSONTools.WriteOptionalDateTimeInElement(MaxBeginDate, context, "maxBeginDate");
JSONTools.WriteOptionalDateTimeInElement(MinEndDate, context, "minEndDate");
JSONTools.WriteOptionalDateTimeInElement(MaxEndDate, context, "maxEndDate");
JSONTools.WriteOptionalBoolInElement(Success, context, "success");
}
public override void ReadFromJSON(DeserializationContext context){
// Leaves the reader on the object's EndObject; Skip passes over an unknown property's whole value,
// then Read moves to the next token.
while(context.JsonTextReader.TokenType != JsonToken.EndObject){
if(context.JsonTextReader.TokenType == JsonToken.PropertyName){
if(!ReadFromJSONElem(context)){
context.JsonTextReader.Skip();
}
}
context.JsonTextReader.Read();
}
}
protected override bool ReadFromJSONElem(DeserializationContext context){
if(base.ReadFromJSONElem(context)){
return true;
}
switch(context.JsonTextReader.Value.ToString()){
case "job":
// Only job moves to the value before its helper is called; the date and bool cases leave the
// reader on the property name.
context.JsonTextReader.Read();
Job = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "minBeginDate":
MinBeginDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxBeginDate":
MaxBeginDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "minEndDate":
MinEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxEndDate":
MaxEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "success":
Success = JSONTools.ReadOptionalBoolInElement(context);
return true;
}
// A false return lets ReadFromJSON skip the value of a property that neither this class nor the
// base class recognized.
return false;
}
} // end of class MJobRunSearchCriteria
} // end of namespace
