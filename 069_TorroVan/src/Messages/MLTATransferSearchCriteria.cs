/*
 * Holds the filters for a transfer search (a transfer ID, the root LTA to search in, a date range,
 * paging and sorting) and converts them to and from XML and JSON. Each public write method opens
 * the element or object, adds an sdstype marker when needed, and defers to WriteToXMLElem or
 * WriteToJSONElem, which emit the six fields in a fixed order. The read methods scan the input and
 * dispatch each field name to ReadFromXMLElem or ReadFromJSONElem. MinDate and MaxDate are
 * nullable, so either bound can be unset.
 */
namespace TorroVan.Messages {
  using System;
  using Newtonsoft.Json;
  using ZalmeZa.Tools;
  using TorroVan.LowLevel;
  using System.Xml.Serialization;


[System.Serializable()]
public class MLTATransferSearchCriteria : IMessage {



  public MLTATransferID Transfer;
  /// <summary>
  ///  LTA Id to search into
  ///
  /// </summary>
  public MLTAID RootLTAId;
  /// <summary>
  ///  min date
  ///
  /// </summary>
  public System.Nullable<System.DateTime> MinDate;
  /// <summary>
  ///  max date
  ///
  /// </summary>
  public System.Nullable<System.DateTime> MaxDate;
  /// <summary>
  ///  paging options for list
  ///
  /// </summary>
  public MSearchPaging Paging;
  /// <summary>
  ///  sorting options for elements list
  ///
  /// </summary>
  public MSearchSorting Sorting;

  public MLTATransferSearchCriteria(){
    InitializeSpecificFields();
  }



  /// <summary>
  /// Deep-copies Transfer, RootLTAId, Paging and Sorting by creating a new instance of each one's
  /// runtime type from the original, which needs a one-argument constructor on that type; null
  /// fields stay null. The nullable dates are value types and are copied directly.
  /// </summary>
  public MLTATransferSearchCriteria(MLTATransferSearchCriteria toCopy){
    this.Transfer = toCopy.Transfer != null ? (MLTATransferID)Activator.CreateInstance(toCopy.Transfer.GetType(), toCopy.Transfer) : null;
    this.RootLTAId = toCopy.RootLTAId != null ? (MLTAID)Activator.CreateInstance(toCopy.RootLTAId.GetType(), toCopy.RootLTAId) : null;
    this.MinDate = toCopy.MinDate;
    this.MaxDate = toCopy.MaxDate;
    this.Paging = toCopy.Paging != null ? (MSearchPaging)Activator.CreateInstance(toCopy.Paging.GetType(), toCopy.Paging) : null;
    this.Sorting = toCopy.Sorting != null ? (MSearchSorting)Activator.CreateInstance(toCopy.Sorting.GetType(), toCopy.Sorting) : null;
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
        // A node shallower than the children, that is this element's end tag, ends the read.
        break;
      }
    }
  }
  protected virtual bool ReadFromXMLElem(DeserializationContext context) {
    switch(context.XmlTextReader.Name) {
      case "transfer":
        Transfer = (MLTATransferID)XMLTools.ReadCompatibleObject(context, typeof(MLTATransferID));
      return true;
      case "rootLTAId":
        RootLTAId = (MLTAID)XMLTools.ReadCompatibleObject(context, typeof(MLTAID));
      return true;
      case "minDate":
        // The optional reader yields a DateTime?, so each bound may end up null independently of
        // the other.
        MinDate = XMLTools.ReadOptionalDateTimeInElement(context);
      return true;
      case "maxDate":
        MaxDate = XMLTools.ReadOptionalDateTimeInElement(context);
      return true;
      case "paging":
        Paging = (MSearchPaging)XMLTools.ReadCompatibleObject(context, typeof(MSearchPaging));
      return true;
      case "sorting":
        Sorting = (MSearchSorting)XMLTools.ReadCompatibleObject(context, typeof(MSearchSorting));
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
      context.XmlTextWriter.WriteStartElement("MLTATransferSearchCriteria");
    }
    // sdstype is written only when the caller names an expected type and this object is of another
    // type. For example, a subclass written where MLTATransferSearchCriteria is expected records
    // the subclass name, while a null defaultType writes no marker.
    if ( defaultType!= null && !defaultType.Equals(this.GetType()) ) {
      context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
    }
    WriteToXMLElem(context);
    context.XmlTextWriter.WriteEndElement();
  }
  protected virtual void WriteToXMLElem(SerializationContext context) {
    XMLTools.WriteMessageInElement(Transfer, context, "transfer", typeof(MLTATransferID));
    XMLTools.WriteMessageInElement(RootLTAId, context, "rootLTAId", typeof(MLTAID));
    XMLTools.WriteOptionalDateTimeInElement(MinDate, context, "minDate");
    XMLTools.WriteOptionalDateTimeInElement(MaxDate, context, "maxDate");
    XMLTools.WriteMessageInElement(Paging, context, "paging", typeof(MSearchPaging));
    XMLTools.WriteMessageInElement(Sorting, context, "sorting", typeof(MSearchSorting));
  }

  /// <summary>
  /// Writes an unnamed object, for places such as array items. The overload below first writes a
  /// property name, taken from rootTagOverride or else the class name, for nesting inside another
  /// object.
  /// </summary>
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
      context.JsonTextWriter.WritePropertyName("MLTATransferSearchCriteria");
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
    JSONTools.WriteMessageInElement(Transfer, context, "transfer", typeof(MLTATransferID));
    JSONTools.WriteMessageInElement(RootLTAId, context, "rootLTAId", typeof(MLTAID));
    JSONTools.WriteOptionalDateTimeInElement(MinDate, context, "minDate");
    JSONTools.WriteOptionalDateTimeInElement(MaxDate, context, "maxDate");
    JSONTools.WriteMessageInElement(Paging, context, "paging", typeof(MSearchPaging));
    JSONTools.WriteMessageInElement(Sorting, context, "sorting", typeof(MSearchSorting));
  }
  public virtual void ReadFromJSON(DeserializationContext context) {
    // Loops until this object's EndObject. Unmatched property names are skipped with their whole
    // value, and each pass ends with a Read that moves to the next token.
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
    // Value is the property name while the token is PropertyName, the only case in which
    // ReadFromJSON calls this method.
    switch(context.JsonTextReader.Value.ToString()) {
      case "transfer":
        // Message fields first move from the property name to its value; the date cases below hand
        // the reader over still on the property name.
        context.JsonTextReader.Read();
        Transfer = (MLTATransferID)JSONTools.ReadCompatibleObject(context, typeof(MLTATransferID));
      return true;
      case "rootLTAId":
        context.JsonTextReader.Read();
        RootLTAId = (MLTAID)JSONTools.ReadCompatibleObject(context, typeof(MLTAID));
      return true;
      case "minDate":
        MinDate = JSONTools.ReadOptionalDateTimeInElement(context);
      return true;
      case "maxDate":
        MaxDate = JSONTools.ReadOptionalDateTimeInElement(context);
      return true;
      case "paging":
        context.JsonTextReader.Read();
        Paging = (MSearchPaging)JSONTools.ReadCompatibleObject(context, typeof(MSearchPaging));
      return true;
      case "sorting":
        context.JsonTextReader.Read();
        Sorting = (MSearchSorting)JSONTools.ReadCompatibleObject(context, typeof(MSearchSorting));
      return true;
      default:
      break;
    }
    return false;
  }

}

}
