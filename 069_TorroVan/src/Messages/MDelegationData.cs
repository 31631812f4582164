/*
 * Holds two MCode references (Operator, Substitute) and two DateTime values (StartDate, EndDate)
 * and converts them to and from XML and JSON. The write methods open a wrapper, add an sdstype
 * marker when the runtime class differs from the expected one, and delegate each field to XMLTools
 * or JSONTools through WriteToXMLElem or WriteToJSONElem. The read methods walk the wrapper's
 * children or properties and dispatch each name to ReadFromXMLElem or ReadFromJSONElem. Unknown
 * XML tags log a warning, while unknown JSON properties are skipped silently.
 */
namespace TorroVan.Messages
{
  using System;
  using System.Xml;
  using myLib = TorroVan;
  using System.Diagnostics.CodeAnalysis;
  using ZalmeZa.Tools;
  using Newtonsoft.Json;

  /// <summary>
  /// Operator and Substitute can be null. StartDate and EndDate are value types, so they hold
  /// default(DateTime), DateTime.MinValue, until they are set or read.
  /// </summary>
  [Serializable]
  public class MDelegationData: myLib.LowLevel.IMessage
  {
    public MCode Operator;
    public MCode Substitute;
    public DateTime StartDate;
    public DateTime EndDate;
  
    public MDelegationData() 
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Each non-null MCode is rebuilt through the constructor of its runtime type that accepts an
    /// instance of that type, so subclasses are kept. The DateTime fields are values and are simply
    /// assigned.
    /// </summary>
    public MDelegationData(MDelegationData toCopy) 
    {
      Operator = toCopy.Operator != null ? (MCode)Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator) : null;
      Substitute = toCopy.Substitute != null ? (MCode)Activator.CreateInstance(toCopy.Substitute.GetType(), toCopy.Substitute) : null;
      StartDate = toCopy.StartDate;
      EndDate = toCopy.EndDate;
    }

    /// <summary>
    /// InitializeSpecificFields sets nothing here, so the dates and codes keep their current
    /// values.
    /// </summary>
    public virtual void Initialize() 
    {
      InitializeSpecificFields();
    }  
  
    private void InitializeSpecificFields() 
    {
    }

    /// <summary>
    /// The reader must be on this message's start element, and startDepth is the depth of its
    /// children. An empty element returns at once because it has no end tag for the loop to stop
    /// on.
    /// </summary>
    public virtual void ReadFromXML(LowLevel.DeserializationContext context)
    {   
      int startDepth = context.XmlTextReader.Depth+1;      
      if (context.XmlTextReader.IsEmptyElement)
        return;
      while (true) {
        context.XmlTextReader.Read();
        // Only element children at startDepth are handled. The contents and end tag of an unknown
        // child are passed over because they are deeper than startDepth or are not element nodes.
        // The loop ends at the wrapper's end tag, the first node shallower than startDepth.
        if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          var b = ReadFromXMLElem(context);
          if (!b) {
            context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        } else if (context.XmlTextReader.Depth < startDepth) {
          break;
        }
      }
    }
    
    /// <summary>
    /// Returns false for any tag other than the four known ones. Both dates are read with the
    /// mandatory date helper, and if a date tag is absent the field keeps its previous value.
    /// </summary>
    protected virtual bool ReadFromXMLElem(LowLevel.DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "operator":
          Operator = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "substitute":
          Substitute = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "startDate":
          StartDate = XMLTools.ReadMandatoryDateInElement(context);
          return true;
        case "endDate":
          EndDate = XMLTools.ReadMandatoryDateInElement(context);
          return true;
        default:
          return false;
      }
    }  
    
    /// <summary>
    /// sdstype carries the runtime type's short Name. It is added only when defaultType is non-null
    /// and differs from that type.
    /// </summary>
    public virtual void WriteToXML(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MDelegationData");
      }

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Both dates are always written, whatever their value, including DateTime.MinValue. The MCode
    /// fields go through WriteMessageInElement with MCode as the default type.
    /// </summary>
    protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
    {  
      XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
      XMLTools.WriteMessageInElement(Substitute, context, "substitute", typeof(MCode));
      XMLTools.WriteMandatoryDateInElement(StartDate, context, "startDate");
      XMLTools.WriteMandatoryDateInElement(EndDate, context, "endDate");
    }

    /// <summary>
    /// Writes an unnamed object for use as an array item. The overload below writes a named
    /// property instead.
    /// </summary>
    public virtual  void WriteToJSON(LowLevel.SerializationContext context, Type defaultType) {
      context.JsonTextWriter.WriteStartObject();

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public virtual  void WriteToJSON(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MDelegationData");
      }
      context.JsonTextWriter.WriteStartObject();

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(LowLevel.SerializationContext context) {   
      JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
      JSONTools.WriteMessageInElement(Substitute, context, "substitute", typeof(MCode));
      JSONTools.WriteMandatoryDateInElement(StartDate, context, "startDate");
      JSONTools.WriteMandatoryDateInElement(EndDate, context, "endDate");
    }

    /// <summary>
    /// Runs until an EndObject token. Property names that ReadFromJSONElem does not claim are
    /// skipped together with their whole value, and the final Read moves on to the next token.
    /// </summary>
    public virtual  void ReadFromJSON(LowLevel.DeserializationContext context)	{
      while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if(!ReadFromJSONElem(context))
          {
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(LowLevel.DeserializationContext context)
    { 
      // The MCode cases call Read to move from the property name onto the value before reading it.
      // The date cases call the helper while the reader is still on the property name.
      switch (context.JsonTextReader.Value.ToString()) {
        case "operator":
          context.JsonTextReader.Read();
          Operator = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "substitute":
          context.JsonTextReader.Read();
          Substitute = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "startDate":
          StartDate = JSONTools.ReadMandatoryDateInElement(context);
          return true;
        case "endDate":
          EndDate = JSONTools.ReadMandatoryDateInElement(context);
          return true;
        default:
          return false;
      }
    }
  }
}
