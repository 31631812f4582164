/*
 * Carries one transfer record (an identifier, the updated root LTA identifier and a date) and
 * converts it to and from XML and JSON through the serialization contexts. Writes go from
 * WriteToXML or WriteToJSON to a protected *Elem method that emits the three fields in order.
 * Reads walk the reader in ReadFromXML or ReadFromJSON and hand each child name to ReadFromXMLElem
 * or ReadFromJSONElem. Those virtual *Elem methods are where a derived message adds its own
 * fields.
 */
namespace TorroVan.Messages {
  using System;
  using Newtonsoft.Json;
  using ZalmeZa.Tools;
  using TorroVan.LowLevel;
  using System.Xml.Serialization;


[System.Serializable()]
public class MLTATransferInfo : IMessage {



  /// <summary>
  ///  info id
  ///
  /// </summary>
  public MLTATransferID Id;
  /// <summary>
  ///  updated ID of the LTA
  ///
  /// </summary>
  public MLTAID RootId;
  /// <summary>
  ///  transfer date
  ///
  /// </summary>
  public System.DateTime Date;

  public MLTATransferInfo(){
    InitializeSpecificFields();
  }



  /// <summary>
  /// Clones each reference field by creating an object of its runtime type with the original as the
  /// only constructor argument, so every ID type stored here needs such a constructor. Null stays
  /// null, and Date, a value type, is copied as is. Unlike the default constructor, this path does
  /// not run InitializeSpecificFields.
  /// </summary>
  public MLTATransferInfo(MLTATransferInfo toCopy){
    this.Id = toCopy.Id != null ? (MLTATransferID)Activator.CreateInstance(toCopy.Id.GetType(), toCopy.Id) : null;
    this.RootId = toCopy.RootId != null ? (MLTAID)Activator.CreateInstance(toCopy.RootId.GetType(), toCopy.RootId) : null;
    this.Date = toCopy.Date;
  }

  public virtual void Initialize(){
    this.InitializeSpecificFields();
  }

  private void InitializeSpecificFields(){
  }

  public virtual void ReadFromXML(DeserializationContext context) {
    // Fields live one level below the current element. With the reader on this element at depth 2,
    // children are read at depth 3, and the closing tag at depth 2 ends the loop, leaving the
    // reader on that end tag.
    var initialDepth = context.XmlTextReader.Depth+1;
    // A self-closing element has no children and no end tag, so reading on would walk into
    // whatever follows it.
    if ( context.XmlTextReader.IsEmptyElement ) {
      return;
    }
    while(true){
      context.XmlTextReader.Read();
      // Nodes deeper than initialDepth, such as the content of an unknown tag, match neither
      // branch and are passed over one Read at a time.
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
  /// <summary>
  /// Returns true when the current element name is a field of this class; false makes ReadFromXML
  /// log an unknown-tag warning and carry on.
  /// </summary>
  protected virtual bool ReadFromXMLElem(DeserializationContext context) {
    switch(context.XmlTextReader.Name) {
      case "id":
        Id = (MLTATransferID)XMLTools.ReadCompatibleObject(context, typeof(MLTATransferID));
      return true;
      case "rootId":
        RootId = (MLTAID)XMLTools.ReadCompatibleObject(context, typeof(MLTAID));
      return true;
      case "date":
        Date = XMLTools.ReadMandatoryDateTimeInElement(context);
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
      context.XmlTextWriter.WriteStartElement("MLTATransferInfo");
    }
    if ( defaultType!= null && !defaultType.Equals(this.GetType()) ) {
      context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
    }
    WriteToXMLElem(context);
    context.XmlTextWriter.WriteEndElement();
  }
  protected virtual void WriteToXMLElem(SerializationContext context) {
    XMLTools.WriteMessageInElement(Id, context, "id", typeof(MLTATransferID));
    XMLTools.WriteMessageInElement(RootId, context, "rootId", typeof(MLTAID));
    XMLTools.WriteMandatoryDateTimeInElement(Date, context, "date");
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
      context.JsonTextWriter.WritePropertyName("MLTATransferInfo");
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
    JSONTools.WriteMessageInElement(Id, context, "id", typeof(MLTATransferID));
    JSONTools.WriteMessageInElement(RootId, context, "rootId", typeof(MLTAID));
    JSONTools.WriteMandatoryDateTimeInElement(Date, context, "date");
  }
  /// <summary>
  /// Expects the reader inside this object and stops on its EndObject. A property without a
  /// matching case is skipped together with its value, so an unknown nested object cannot end the
  /// loop early.
  /// </summary>
  public virtual void ReadFromJSON(DeserializationContext context) {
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
      case "id":
        context.JsonTextReader.Read();
        Id = (MLTATransferID)JSONTools.ReadCompatibleObject(context, typeof(MLTATransferID));
      return true;
      case "rootId":
        context.JsonTextReader.Read();
        RootId = (MLTAID)JSONTools.ReadCompatibleObject(context, typeof(MLTAID));
      return true;
      case "date":
        Date = JSONTools.ReadMandatoryDateTimeInElement(context);
      return true;
      default:
      break;
    }
    return false;
  }

}

}
