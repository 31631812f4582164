/*
 * Names a job run search as its own message type while adding no criteria. Each read and write
 * override repeats the MJobRunSearchCriteria loop or envelope and hands every field to the base
 * class, so the serialized content is the base criteria under the tag MImportJobRunSearchCriteria.
 * A write opens the element or object, marks the runtime type with sdstype when it differs from
 * the expected type, lets WriteToXMLElem or WriteToJSONElem emit the fields, and closes it; a read
 * walks the children and asks the Elem method whether it consumed each one.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;
namespace TorroVan.Messages{
[Serializable]
public class MImportJobRunSearchCriteria:MJobRunSearchCriteria{
public MImportJobRunSearchCriteria():base(){
InitializeSpecificFields();
}
public MImportJobRunSearchCriteria(MImportJobRunSearchCriteria toCopy):base((MJobRunSearchCriteria)toCopy){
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
if(context.XmlTextReader.IsEmptyElement){
return;
}
// Loop over the children elements of the current element
while(true){
context.XmlTextReader.Read();
if(context.XmlTextReader.Depth==outerElemDepth && context.XmlTextReader.NodeType == XmlNodeType.Element){
// We have a children element
context.ErrorBag.PushContext(context.XmlTextReader.Name);
// The push above and the pop below bracket the child, so any warning added while reading it is
// filed under that child's tag name.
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
if(base.ReadFromXMLElem(context)){
return true;
}
return false;
}
public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType){
if(rootTagOverride!=null){
context.XmlTextWriter.WriteStartElement(rootTagOverride);
}
else{
context.XmlTextWriter.WriteStartElement("MImportJobRunSearchCriteria");
}
// Passing a null defaultType, or this exact type, leaves the sdstype attribute out.
if(defaultType!=null && !defaultType.Equals(GetType())){
context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
}
WriteToXMLElem(context);
context.XmlTextWriter.WriteEndElement();
}
protected override void WriteToXMLElem(SerializationContext context){
base.WriteToXMLElem(context);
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
context.JsonTextWriter.WritePropertyName("MImportJobRunSearchCriteria");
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
}
public override void ReadFromJSON(DeserializationContext context){
// Stops on the closing EndObject without reading past it, leaving that token for the caller.
while(context.JsonTextReader.TokenType != JsonToken.EndObject){
if(context.JsonTextReader.TokenType == JsonToken.PropertyName){
if(!ReadFromJSONElem(context)){
// Skip on a property name also passes over its value, including a nested object or array, so the
// following Read lands on the next property or the closing brace.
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
return false;
}
} // end of class MImportJobRunSearchCriteria
} // end of namespace
