/*
 * Describes a user group by a code and a list of localized labels, and converts it to and from XML
 * and JSON. The code follows the same write and read path as the other messages. The labels are
 * written as a wrapper element or JSON array with one entry per item, and are read back by handing
 * the existing Labels list to ListTools. Labels starts as an empty list, so a new instance can be
 * written without setting it.
 */
namespace TorroVan.Messages {
  using System;
  using System.Collections.Generic;
  using Newtonsoft.Json;
  using ZalmeZa.Tools;
  using TorroVan.LowLevel;
  using System.Xml.Serialization;

[System.Serializable()]
public class MLTAUserGroup : IMessage {



  /// <summary>
  ///  unique name
  ///
  /// </summary>
  public MCode Code;
  /// <summary>
  ///  Label
  ///
  /// </summary>
  public IList<MLTALocalizedString> Labels = new List<MLTALocalizedString>();

  public MLTAUserGroup(){
    InitializeSpecificFields();
  }



  /// <summary>
  /// Code is cloned through its runtime type's one-argument constructor, but Labels gets a new list
  /// holding the same MLTALocalizedString references, so label objects are shared between the copy
  /// and the original. A null toCopy.Labels makes the List constructor throw ArgumentNullException.
  /// </summary>
  public MLTAUserGroup(MLTAUserGroup toCopy){
    this.Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
    this.Labels = new List<MLTALocalizedString>((IEnumerable<MLTALocalizedString>)toCopy.Labels);
  }

  public virtual void Initialize(){
    this.InitializeSpecificFields();
  }

  private void InitializeSpecificFields(){
  }

  public virtual void ReadFromXML(DeserializationContext context) {
    var initialDepth = context.XmlTextReader.Depth+1;
    if ( context.XmlTextReader.IsEmptyElement ) {
      return;
    }
    while(true){
      context.XmlTextReader.Read();
      if ( context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element ) {
        context.ErrorBag.PushContext(context.XmlTextReader.Name);
        if ( !ReadFromXMLElem(context) ) {
          context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
        }
        context.ErrorBag.PopContext();
      }
      else if ( context.XmlTextReader.Depth < initialDepth ) {
        break;
      }
    }
  }
  protected virtual bool ReadFromXMLElem(DeserializationContext context) {
    switch(context.XmlTextReader.Name) {
      case "code":
        Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
      return true;
      case "labels":
        // The labels element is a wrapper whose children are named label; the existing Labels list
        // is passed in rather than replaced.
        ListTools<MLTALocalizedString>.ReadListInElement(Labels, context, "label", typeof(MLTALocalizedString));
      return true;
      default:
      break;
    }
    return false;
  }
  public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType) {
    if ( rootTagOverride != null ) {
      context.XmlTextWriter.WriteStartElement(rootTagOverride);
    }
    else {
      context.XmlTextWriter.WriteStartElement("MLTAUserGroup");
    }
    if ( defaultType!= null && !defaultType.Equals(this.GetType()) ) {
      context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
    }
    WriteToXMLElem(context);
    context.XmlTextWriter.WriteEndElement();
  }
  protected virtual void WriteToXMLElem(SerializationContext context) {
    XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
    // The labels wrapper is always written, so an empty list yields an empty element rather than
    // none. Each item is written under the tag label with MLTALocalizedString as the expected
    // type.
    context.XmlTextWriter.WriteStartElement("labels");
    foreach(var elem in Labels){
      elem.WriteToXML(context, "label", typeof(MLTALocalizedString));
    }
    context.XmlTextWriter.WriteEndElement();
  }

  public virtual void WriteToJSON(SerializationContext context, System.Type defaultType) {
    context.JsonTextWriter.WriteStartObject();
    if ( defaultType!= null && !defaultType.Equals(this.GetType()) ) {
      context.JsonTextWriter.WritePropertyName("sdstype");
      context.JsonTextWriter.WriteValue(this.GetType().Name);
    }
    WriteToJSONElem(context);
    context.JsonTextWriter.WriteEndObject();
  }

  public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, System.Type defaultType) {
    if ( rootTagOverride != null ) {
      context.JsonTextWriter.WritePropertyName(rootTagOverride);
    }
    else {
      context.JsonTextWriter.WritePropertyName("MLTAUserGroup");
    }
    context.JsonTextWriter.WriteStartObject();
    if ( defaultType!= null && !defaultType.Equals(this.GetType()) ) {
      context.JsonTextWriter.WritePropertyName("sdstype");
      context.JsonTextWriter.WriteValue(this.GetType().Name);
    }
    WriteToJSONElem(context);
    context.JsonTextWriter.WriteEndObject();
  }
  protected virtual void WriteToJSONElem(SerializationContext context) {
    JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
    // In JSON the labels become an array. Each item uses the unnamed-object overload, so it
    // carries an sdstype marker only when it is a subclass of MLTALocalizedString.
    context.JsonTextWriter.WritePropertyName("labels");
    context.JsonTextWriter.WriteStartArray();
    foreach(var elem in Labels){
      elem.WriteToJSON( context, typeof(MLTALocalizedString));
    }
    context.JsonTextWriter.WriteEndArray();
  }
  public virtual void ReadFromJSON(DeserializationContext context) {
    // Reading stops on this object's EndObject, leaving the caller to move past it.
    while ( context.JsonTextReader.TokenType != JsonToken.EndObject ) {
      if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
        if (!ReadFromJSONElem(context)) {
          context.JsonTextReader.Skip();
        }
      }
      context.JsonTextReader.Read();
    }
  }
  protected virtual bool ReadFromJSONElem(DeserializationContext context) {
    switch(context.JsonTextReader.Value.ToString()) {
      case "code":
        context.JsonTextReader.Read();
        Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
      return true;
      case "labels":
        // Unlike code, no Read precedes this call, so ListTools receives the reader on the labels
        // property name.
        ListTools<MLTALocalizedString>.ReadListInJsonElement(Labels, context, "label", typeof(MLTALocalizedString));
      return true;
      default:
      break;
    }
    return false;
  }

}

}
