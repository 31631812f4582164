/*
 * Holds one job run record: two MCode references, a mandatory begin time, an optional end time, a
 * success flag and result text, and converts it to and from XML and JSON. The public ReadFromXML
 * and ReadFromJSON loops walk the children of the current element or object and pass each one to
 * the protected Elem method, whose switch maps a tag or property name to a field. The subclass
 * shown overrides the Elem methods, calls this version first and handles only its own names.
 * Writes follow the same split: the public method emits the envelope and the Elem method writes
 * the six fields in a fixed order.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;
namespace TorroVan.Messages{
[Serializable]
public class MJobRunInfo:IMessage{
public MCode Code;
public MCode Job;
public System.DateTime BeginDate;
/// <summary>
/// EndDate and Success are nullable and go through the Optional helpers, while BeginDate is a plain
/// DateTime handled by the Mandatory ones.
/// </summary>
public Nullable<System.DateTime> EndDate;
public Nullable<bool> Success;
public string Result;
public MJobRunInfo(){
InitializeSpecificFields();
}
public MJobRunInfo(MJobRunInfo toCopy){
// Each MCode is copied by building a new object of the same runtime type from the source, so every
// MCode type used here needs a constructor that takes that instance, or Activator throws
// MissingMethodException. Dates and flags are value types and the string is immutable, so they are
// assigned directly.
Code = toCopy.Code!=null?(MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }):null;
Job = toCopy.Job!=null?(MCode)System.Activator.CreateInstance(toCopy.Job.GetType(), new object[] { toCopy.Job }):null;
BeginDate = toCopy.BeginDate;
EndDate = toCopy.EndDate;
Success = toCopy.Success;
Result = toCopy.Result;
}
public virtual void Initialize(){
InitializeSpecificFields();
}
private void InitializeSpecificFields(){
}
public virtual void ReadFromXML(DeserializationContext context){
int outerElemDepth;
outerElemDepth = context.XmlTextReader.Depth+1;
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
protected virtual bool ReadFromXMLElem(DeserializationContext context){
string localName;
localName = context.XmlTextReader.Name;
// Matching uses the element name exactly as written, including any prefix, and is case-sensitive;
// a false return makes ReadFromXML log an unknown-tag warning.
switch(localName){
case "code":
	Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
	return true;
case "job":
	Job = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
	return true;
case "beginDate":
	BeginDate = XMLTools.ReadMandatoryDateTimeInElement(context);
	return true;
case "endDate":
	EndDate = XMLTools.ReadOptionalDateTimeInElement(context);
	return true;
case "success":
	Success = XMLTools.ReadOptionalBoolInElement(context);
	return true;
case "result":
	Result = XMLTools.ReadOptionalStringInElement(context);
	return true;
}
return false;
}
public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType){
if(rootTagOverride!=null){
context.XmlTextWriter.WriteStartElement(rootTagOverride);
}
else{
context.XmlTextWriter.WriteStartElement("MJobRunInfo");
}
if(defaultType!=null && !defaultType.Equals(GetType())){
context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
}
WriteToXMLElem(context);
context.XmlTextWriter.WriteEndElement();
}
protected virtual void WriteToXMLElem(SerializationContext context){
// The element order here affects only the output; reads match by name, so the order of elements in
// the input does not matter.
XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
XMLTools.WriteMessageInElement(Job, context, "job", typeof(MCode));
XMLTools.WriteMandatoryDateTimeInElement(BeginDate, context, "beginDate");
XMLTools.WriteOptionalDateTimeInElement(EndDate, context, "endDate");
XMLTools.WriteOptionalBoolInElement(Success, context, "success");
XMLTools.WriteOptionalStringInElement(Result, context, "result");
}
public virtual void WriteToJSON(SerializationContext context, System.Type defaultType){
context.JsonTextWriter.WriteStartObject();
if(defaultType!=null && !defaultType.Equals(GetType())){
context.JsonTextWriter.WritePropertyName("sdstype");
context.JsonTextWriter.WriteValue(GetType().Name);
}
WriteToJSONElem(context);
context.JsonTextWriter.WriteEndObject();
}
public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType){
if(rootTagOverride!=null){
context.JsonTextWriter.WritePropertyName(rootTagOverride);
}
else{
context.JsonTextWriter.WritePropertyName("MJobRunInfo");
}
context.JsonTextWriter.WriteStartObject();
if(defaultType!=null && !defaultType.Equals(GetType())){
context.JsonTextWriter.WritePropertyName("sdstype");
context.JsonTextWriter.WriteValue(GetType().Name);
}
WriteToJSONElem(context);
context.JsonTextWriter.WriteEndObject();
}
protected virtual void WriteToJSONElem(SerializationContext context){
JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
JSONTools.WriteMessageInElement(Job, context, "job", typeof(MCode));
JSONTools.WriteMandatoryDateTimeInElement(BeginDate, context, "beginDate");
JSONTools.WriteOptionalDateTimeInElement(EndDate, context, "endDate");
JSONTools.WriteOptionalBoolInElement(Success, context, "success");
JSONTools.WriteOptionalStringInElement(Result, context, "result");
}
public virtual void ReadFromJSON(DeserializationContext context){
while(context.JsonTextReader.TokenType != JsonToken.EndObject){
if(context.JsonTextReader.TokenType == JsonToken.PropertyName){
if(!ReadFromJSONElem(context)){
context.JsonTextReader.Skip();
}
}
context.JsonTextReader.Read();
}
}
protected virtual bool ReadFromJSONElem(DeserializationContext context){
// This method is called only when the reader is on a property name, so Value holds that name.
switch(context.JsonTextReader.Value.ToString()){
case "code":
// The MCode cases move onto the value before calling ReadCompatibleObject, while the date, bool
// and string cases hand over the reader still on the property name.
context.JsonTextReader.Read();
Code = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "job":
context.JsonTextReader.Read();
Job = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "beginDate":
BeginDate = JSONTools.ReadMandatoryDateTimeInElement(context);
return true;
case "endDate":
EndDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "success":
Success = JSONTools.ReadOptionalBoolInElement(context);
return true;
case "result":
Result = JSONTools.ReadOptionalStringInElement(context);
return true;
}
// An unmatched name makes ReadFromJSON skip the property's value.
return false;
}
} // end of class MJobRunInfo
} // end of namespace
