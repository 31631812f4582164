/*
 * Records one workflow history entry, holding an object code, a user code, a timestamp, a state
 * and two action texts, and converts it to and from XML and JSON. Reading moves the reader forward
 * and hands each direct child element or property to a name switch that sets the matching field,
 * in whatever order they arrive. Writing emits the six fields in a fixed order inside an element
 * or object named by the caller or after the class. The public methods open and close that wrapper
 * and the protected Elem methods handle only the fields, so a subclass can override the content.
 */
namespace TorroVan.Messages
{
  using TorroVan.LowLevel;
  using Newtonsoft.Json;
  using Newtonsoft.Json.Linq;
  using TorroVan.Messages;
  using Newtonsoft.Json.Serialization;
  using TorroVan.Types;
  using ZalmeZa.Tools;
  using System;
  using System.Xml;
  #pragma warning disable 108
  #pragma warning disable 618

  /// <summary>
  /// *** MHistoricEntry ***
  /// 
  ///  Description: Message MHistoricEntry defines a single entry of a transition in the server Workflow.&#x000D;
  /// </summary>
  [Serializable]
  public class MHistoricEntry : TorroVan.LowLevel.IMessage
  {

    /// <summary>
    /// Field ObjectCode of message MHistoricEntry
    /// </summary>
    public MCode ObjectCode;

    /// <summary>
    /// Field User of message MHistoricEntry
    /// </summary>
    public MCode User;

    /// <summary>
    /// Field Date of message MHistoricEntry
    /// </summary>
    public DateTime Date;

    /// <summary>
    /// Field State of message MHistoricEntry
    /// </summary>
    public MState State;

    /// <summary>
    /// Field PreviousAction of message MHistoricEntry
    /// </summary>
    public String PreviousAction;

    /// <summary>
    /// Field DetailAction of message MHistoricEntry
    /// </summary>
    public String DetailAction;

    public MHistoricEntry() : base()
    {
      InitializeSpecificFields();
    }

    public MHistoricEntry(MHistoricEntry toCopy) : base()
    {
      // Each object field is rebuilt by reflection: the constructor of the runtime type that takes
      // the source object is called, so a subclass keeps its type and null stays null.
      ObjectCode = (toCopy.ObjectCode != null) ? (MCode) Activator.CreateInstance(toCopy.ObjectCode.GetType(), toCopy.ObjectCode) : null;
      User = (toCopy.User != null) ? (MCode) Activator.CreateInstance(toCopy.User.GetType(), toCopy.User) : null;
      // DateTime is a struct and is copied by value; the strings below are immutable, so sharing
      // them cannot let one entry change the other.
      Date = toCopy.Date;
      State = (toCopy.State != null) ? (MState) Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
      PreviousAction = toCopy.PreviousAction;
      DetailAction = toCopy.DetailAction;
    }

    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    public virtual void ReadFromXML(DeserializationContext context)
    {
      // initialDepth is the depth of this entry's direct children, one more than its start tag;
      // the read stops at the first node shallower than that, which is this entry's end tag.
      int initialDepth = context.XmlTextReader.Depth + 1;

      // A self-closing entry has no children and no end tag to read, so all fields keep their
      // current values.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return; 
      }
      while (true)
      {
        context.XmlTextReader.Read();
        if ((context.XmlTextReader.Depth == initialDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // An unrecognised tag gives a warning but doesn't stop the read; its content lies deeper
          // than child depth and is stepped over by the following Reads.
          if (!ReadFromXMLElem(context))
          {
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }

          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < initialDepth)
        {
          break;
        }
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "objectCode":
          ObjectCode = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "user":
          User = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "date":
          // If no "date" element arrives, Date keeps default(DateTime), because a DateTime field
          // can't hold null.
          Date = XMLTools.ReadMandatoryDateTimeInElement(context);
          return true;
        case "state":
          State = (MState) XMLTools.ReadCompatibleObject(context, typeof (MState));
          return true;
        case "previousAction":
          PreviousAction = XMLTools.ReadMandatoryStringInElement(context);
          return true;
        case "detailAction":
          DetailAction = XMLTools.ReadMandatoryStringInElement(context);
          return true;
      }

      return false;
    }

    public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MHistoricEntry");
      }

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        // The subtype name is written only when the caller states an expected type and the runtime
        // type differs, e.g. a subclass written where MHistoricEntry is expected.
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }

      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement(); 
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      // Fields are written in this fixed order, but both readers dispatch by name and so accept
      // them in any order.
      XMLTools.WriteMessageInElement(ObjectCode, context, "objectCode", typeof (MCode));
      XMLTools.WriteMessageInElement(User, context, "user", typeof (MCode));
      XMLTools.WriteMandatoryDateTimeInElement(Date, context, "date");
      XMLTools.WriteMessageInElement(State, context, "state", typeof (MState));
      XMLTools.WriteMandatoryStringInElement(PreviousAction, context, "previousAction");
      XMLTools.WriteMandatoryStringInElement(DetailAction, context, "detailAction");
    }

    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MHistoricEntry");
      }
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMessageInElement(ObjectCode, context, "objectCode", typeof (MCode));
      JSONTools.WriteMessageInElement(User, context, "user", typeof (MCode));
      JSONTools.WriteMandatoryDateTimeInElement(Date, context, "date");
      JSONTools.WriteMessageInElement(State, context, "state", typeof (MState));
      JSONTools.WriteMandatoryStringInElement(PreviousAction, context, "previousAction");
      JSONTools.WriteMandatoryStringInElement(DetailAction, context, "detailAction");
    }

    public virtual void ReadFromJSON(DeserializationContext context)
    {
      // The loop stops at the first EndObject it meets, so every handler has to consume its whole
      // value, including nested objects, or that nested end would cut this object short.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // For an unknown property, Json.NET's Skip moves past its value, including any nested
            // object or array; the Read below then steps to the next token.
            context.JsonTextReader.Skip();
          }
        }

        // Tokens that are not property names, such as a leading StartObject, are passed over by
        // this Read.
        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      switch (context.JsonTextReader.Value.ToString())
        {
        case "objectCode":
          // Object-typed fields first Read to move from the property name onto the value token,
          // while the date and string helpers are handed the reader still on the property name.
          context.JsonTextReader.Read();
          ObjectCode = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "user":
          context.JsonTextReader.Read();
          User = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
          return true;
        case "date":
          Date = JSONTools.ReadMandatoryDateTimeInElement(context);
          return true;
        case "state":
          context.JsonTextReader.Read();
          State = (MState) JSONTools.ReadCompatibleObject(context, typeof (MState));
          return true;
        case "previousAction":
          PreviousAction = JSONTools.ReadMandatoryStringInElement(context);
          return true;
        case "detailAction":
          DetailAction = JSONTools.ReadMandatoryStringInElement(context);
          return true;
      }

      return false;
    }
  }

}
