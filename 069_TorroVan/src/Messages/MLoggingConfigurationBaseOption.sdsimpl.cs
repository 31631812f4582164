/*
 * Holds five on/off switches, one each for create, read, search, update and delete, and converts
 * them to and from XML and JSON. Tags and property names map one-to-one onto the fields through
 * the protected dispatchers; names those dispatchers do not know return false, which gives a
 * warning in XML and a skip in JSON. MLoggingConfigurationObjectOption reuses these dispatchers
 * and writers by calling them first and then handling its own four names. All flags start false,
 * and a flag whose tag is missing from the input keeps its current value.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Logging option for services.
  ///   <para>This message controls logging behaviour for services as part of the logging configuration. For each service call (TS* messages) to read/write methods (TS_MRead, TS_MWrite), logging can be defined on a per method basis for base options (applicable for TSTemplate and all its derivations) and object options (applicable for TSBaseObject and all its derivations). Logging config applies to the root log level. Additional logging definitions may apply to plugin log levels and must also be enabled.</para>
  /// </summary>
  [Serializable]
  public partial class MLoggingConfigurationBaseOption : IMessage
  {
    //Fields
    /// <summary>
    /// Defines whether to log Create()
    /// </summary>
    public System.Boolean LogCreate;
    /// <summary>
    /// Defines whether to log Read()
    /// </summary>
    public System.Boolean LogRead;
    /// <summary>
    /// Defines whether to log Search()
    /// </summary>
    public System.Boolean LogSearch;
    /// <summary>
    /// Defines whether to log Update()
    /// </summary>
    public System.Boolean LogUpdate;
    /// <summary>
    /// Defines whether to log Delete()
    /// </summary>
    public System.Boolean LogDelete;

    //Constructor
    public MLoggingConfigurationBaseOption()
    {
      // The constructor sets no flag, so every switch is false until it is read or assigned.
      InitializeSpecificFields();
    }

    //Copy constructor
    public MLoggingConfigurationBaseOption(MLoggingConfigurationBaseOption toCopy)
    {
      // The flags are plain bools and are copied by value; no chaining is needed because the class
      // derives from no other message.
      LogCreate = toCopy.LogCreate;
      LogRead = toCopy.LogRead;
      LogSearch = toCopy.LogSearch;
      LogUpdate = toCopy.LogUpdate;
      LogDelete = toCopy.LogDelete;
    }

    //Methods
    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Empty, so the flags keep the bool default of false; the derived class declares its own
    /// private method of this name, and neither one hides the other.
    /// </summary>
    private void InitializeSpecificFields()
    {
    }

    //XML
    public virtual void ReadFromXML(DeserializationContext context)
    {
      // The flag elements are direct children, so they are read at one level below the start tag.
      int tagDepth = context.XmlTextReader.Depth + 1;
      // A self-closing tag carries no flags, so all five keep their values.
      if (context.XmlTextReader.IsEmptyElement)
        return;
      while (true)
      {
        context.XmlTextReader.Read();
        // Only direct child elements reach the dispatcher; text and deeper nodes are passed over.
        if (context.XmlTextReader.Depth==tagDepth && context.XmlTextReader.NodeType==XmlNodeType.Element)
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // The call is virtual, so on an object option it reaches the override and its four extra
          // names are not reported as unknown.
          if (!ReadFromXMLElem(context))
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth<tagDepth)
          break;
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      // Returns false for any name outside these five, which lets an override go on to test its
      // own names, as the object option does.
      switch(context.XmlTextReader.Name)
      {
        case "logCreate":
        {
          LogCreate = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logRead":
        {
          LogRead = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logSearch":
        {
          LogSearch = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logUpdate":
        {
          LogUpdate = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logDelete":
        {
          LogDelete = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// The override in the derived class writes its own class name as the default tag instead of
    /// this one.
    /// </summary>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MLoggingConfigurationBaseOption");
      // Example: an object option written where the expected type is this class gets
      // sdstype="MLoggingConfigurationObjectOption".
      if (defaultType!=null && !defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      // The fields are written in this fixed order, while the readers match by name, so the order
      // of the input does not matter.
      XMLTools.WriteMandatoryBoolInElement(LogCreate,context,"logCreate");
      XMLTools.WriteMandatoryBoolInElement(LogRead,context,"logRead");
      XMLTools.WriteMandatoryBoolInElement(LogSearch,context,"logSearch");
      XMLTools.WriteMandatoryBoolInElement(LogUpdate,context,"logUpdate");
      XMLTools.WriteMandatoryBoolInElement(LogDelete,context,"logDelete");
    }

    //JSON
    public virtual void WriteToJSON(SerializationContext context,Type defaultType)
    {
      // Opens an object with no property name, for use where a bare value is expected, such as at
      // the top level.
      context.JsonTextWriter.WriteStartObject();
      if (defaultType!=null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MLoggingConfigurationBaseOption");
      context.JsonTextWriter.WriteStartObject();
      if (defaultType!=null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMandatoryBoolInElement(LogCreate,context,"logCreate");
      JSONTools.WriteMandatoryBoolInElement(LogRead,context,"logRead");
      JSONTools.WriteMandatoryBoolInElement(LogSearch,context,"logSearch");
      JSONTools.WriteMandatoryBoolInElement(LogUpdate,context,"logUpdate");
      JSONTools.WriteMandatoryBoolInElement(LogDelete,context,"logDelete");
    }

    public virtual void ReadFromJSON(DeserializationContext context)
    {
      // Reads until the closing brace; every token before it that is not a property name is passed
      // over by the Read at the end of each pass.
      while(context.JsonTextReader.TokenType!=JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
        {
          // The call is virtual, so a derived instance handles all of its names here; only a name
          // that matches no level is skipped.
          if (!ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }
        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      // While the reader is on a PropertyName token, Value holds the property's name.
      switch(context.JsonTextReader.Value.ToString())
      {
        case "logCreate":
        {
          LogCreate = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logRead":
        {
          LogRead = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logSearch":
        {
          LogSearch = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logUpdate":
        {
          LogUpdate = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logDelete":
        {
          LogDelete = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
      }
      return false;
    }
  } //MLoggingConfigurationBaseOption
} //TorroVan.Messages
