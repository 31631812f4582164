/*
 * Extends the base logging switches with four more, for move, undelete, reserve and unreserve, and
 * carries all nine through XML and JSON. The copy constructor and Initialize handle the base class
 * first, and the per-field dispatchers try the base names before checking their own. The writers
 * emit the five inherited fields before the four new ones. The outer read and write methods follow
 * the base pattern but use this class's name as the default tag and property name.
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
  public partial class MLoggingConfigurationObjectOption : MLoggingConfigurationBaseOption
  {
    //Fields
    /// <summary>
    /// Defines whether to log Move()
    /// </summary>
    public System.Boolean LogMove;
    /// <summary>
    /// Defines whether to log Undelete()
    /// </summary>
    public System.Boolean LogUndelete;
    /// <summary>
    /// Defines whether to log Reserve()
    /// </summary>
    public System.Boolean LogReserve;
    /// <summary>
    /// Defines whether to log Unreserve()
    /// </summary>
    public System.Boolean LogUnreserve;

    //Constructor
    public MLoggingConfigurationObjectOption()
    {
      // The base constructor has already run and called its own private initializer; this call
      // reaches the one declared here, so all nine flags start false.
      InitializeSpecificFields();
    }

    //Copy constructor
    public MLoggingConfigurationObjectOption(MLoggingConfigurationObjectOption toCopy) : base(toCopy)
    {
      // base(toCopy) has already copied the five inherited flags, so only the four declared here
      // remain.
      LogMove = toCopy.LogMove;
      LogUndelete = toCopy.LogUndelete;
      LogReserve = toCopy.LogReserve;
      LogUnreserve = toCopy.LogUnreserve;
    }

    //Methods
    public override void Initialize()
    {
      // Base first, so the inherited fields are set up before this class's own.
      base.Initialize();
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    //XML
    public override void ReadFromXML(DeserializationContext context)
    {
      // Same child-depth walk as in the base class: dispatch direct child elements and stop at the
      // first node shallower than them, which is this element's end tag.
      int tagDepth = context.XmlTextReader.Depth + 1;
      if (context.XmlTextReader.IsEmptyElement)
        return;
      while (true)
      {
        context.XmlTextReader.Read();
        if (context.XmlTextReader.Depth==tagDepth && context.XmlTextReader.NodeType==XmlNodeType.Element)
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // Reaches the override below, so all nine names are recognised and only a name that
          // matches none of them is reported.
          if (!ReadFromXMLElem(context))
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,"Unknown tag read");
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth<tagDepth)
          break;
      }
    }

    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      // Inherited names are tried first: "logRead" is handled by the base, which returns true,
      // while "logMove" returns false there and falls through to this switch.
      if (base.ReadFromXMLElem(context))
        return true;
      switch(context.XmlTextReader.Name)
      {
        case "logMove":
        {
          LogMove = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logUndelete":
        {
          LogUndelete = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logReserve":
        {
          LogReserve = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logUnreserve":
        {
          LogUnreserve = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        }
      }
      // False lets the caller record a warning for XML or skip the property and its value for
      // JSON.
      return false;
    }

    public override void WriteToXML(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MLoggingConfigurationObjectOption");
      // When this object is written under a field declared as the base option type, the two types
      // differ and the element is marked with its real type name.
      if (defaultType!=null && !defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(SerializationContext context)
    {
      // Base fields come first, so the output runs logCreate through logDelete and then logMove
      // through logUnreserve.
      base.WriteToXMLElem(context);
      XMLTools.WriteMandatoryBoolInElement(LogMove,context,"logMove");
      XMLTools.WriteMandatoryBoolInElement(LogUndelete,context,"logUndelete");
      XMLTools.WriteMandatoryBoolInElement(LogReserve,context,"logReserve");
      XMLTools.WriteMandatoryBoolInElement(LogUnreserve,context,"logUnreserve");
    }

    //JSON
    public override void WriteToJSON(SerializationContext context,Type defaultType)
    {
      // Bare object for contexts where no property name is needed, such as the top level; the
      // overload below writes a name first.
      context.JsonTextWriter.WriteStartObject();
      if (defaultType!=null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public override void WriteToJSON(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MLoggingConfigurationObjectOption");
      // The property name has already been written above, so this object becomes its value.
      context.JsonTextWriter.WriteStartObject();
      if (defaultType!=null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected override void WriteToJSONElem(SerializationContext context)
    {
      base.WriteToJSONElem(context);
      JSONTools.WriteMandatoryBoolInElement(LogMove,context,"logMove");
      JSONTools.WriteMandatoryBoolInElement(LogUndelete,context,"logUndelete");
      JSONTools.WriteMandatoryBoolInElement(LogReserve,context,"logReserve");
      JSONTools.WriteMandatoryBoolInElement(LogUnreserve,context,"logUnreserve");
    }

    /// <summary>
    /// Same loop as in the base class; reads until this object's closing brace and lets the
    /// dispatcher claim each property name.
    /// </summary>
    public override void ReadFromJSON(DeserializationContext context)
    {
      while(context.JsonTextReader.TokenType!=JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
        {
          // Returns false only when neither the base names nor the four below match, and then the
          // whole value is skipped.
          if (!ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }
        context.JsonTextReader.Read();
      }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      // The base handles the five shared flags; only the other names reach the switch below.
      if (base.ReadFromJSONElem(context))
        return true;
      switch(context.JsonTextReader.Value.ToString())
      {
        case "logMove":
        {
          LogMove = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logUndelete":
        {
          LogUndelete = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logReserve":
        {
          LogReserve = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
        case "logUnreserve":
        {
          LogUnreserve = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        }
      }
      // False sends the caller to Skip, so an unknown property and its value are dropped without
      // error.
      return false;
    }
  } //MLoggingConfigurationObjectOption
} //TorroVan.Messages
