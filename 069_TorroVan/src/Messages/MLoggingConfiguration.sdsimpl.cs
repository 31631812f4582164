/*
 * Holds the two groups of logging switches, one for base operations and one for object operations,
 * and converts them to and from XML and JSON. Each group is a message of its own that reads and
 * writes its flags; this class routes the names "baseOptions" and "objectOptions" to the matching
 * field and delegates the content to XMLTools and JSONTools, giving each call the field's declared
 * type. MLoggingConfigurationObjectOption derives from MLoggingConfigurationBaseOption, so
 * BaseOptions can also hold an object option.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Logging configuration that controls logging for read/write operations of TS* messages.
  ///   <para>MLoggingConfiguration controls logging for read/write operations of TS* messages. Logging configuration consists of base options and object options (including base options).</para>
  /// </summary>
  [Serializable]
  public partial class MLoggingConfiguration : IMessage
  {
    //Fields
    public MLoggingConfigurationBaseOption BaseOptions;
    /// <summary>
    /// Both fields start null, because InitializeSpecificFields sets nothing, and a field whose tag
    /// is absent from the input stays null after reading.
    /// </summary>
    public MLoggingConfigurationObjectOption ObjectOptions;

    //Constructor
    public MLoggingConfiguration()
    {
      InitializeSpecificFields();
    }

    //Copy constructor
    public MLoggingConfiguration(MLoggingConfiguration toCopy)
    {
      // Each group is rebuilt through a constructor of its runtime type that takes the source; an
      // MLoggingConfigurationObjectOption held in BaseOptions is therefore copied as that type,
      // together with its four extra flags.
      BaseOptions = toCopy.BaseOptions == null ? null : (MLoggingConfigurationBaseOption)Activator.CreateInstance(toCopy.BaseOptions.GetType(), toCopy.BaseOptions);
      ObjectOptions = toCopy.ObjectOptions == null ? null : (MLoggingConfigurationObjectOption)Activator.CreateInstance(toCopy.ObjectOptions.GetType(), toCopy.ObjectOptions);
    }

    //Methods
    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    //XML
    public virtual void ReadFromXML(DeserializationContext context)
    {
      // Children are expected exactly one level below this element; the first node that is
      // shallower than that is this element's own end tag and ends the loop.
      int tagDepth = context.XmlTextReader.Depth + 1;
      // Returns at once for a self-closing tag, leaving both groups as they were.
      if (context.XmlTextReader.IsEmptyElement)
        return;
      while (true)
      {
        context.XmlTextReader.Read();
        // Only direct child elements are dispatched; the nested flag elements of each group sit
        // deeper and are passed over here.
        if (context.XmlTextReader.Depth==tagDepth && context.XmlTextReader.NodeType==XmlNodeType.Element)
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // A child name other than the two group names is kept as a warning in the error bag and
          // does not stop reading.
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
      switch(context.XmlTextReader.Name)
      {
        case "baseOptions":
        {
          // The helper is given the declared field type, and its result is cast back to that type
          // before it is stored.
          BaseOptions = (MLoggingConfigurationBaseOption)XMLTools.ReadCompatibleObject(context,typeof(MLoggingConfigurationBaseOption));
          return true;
        }
        case "objectOptions":
        {
          ObjectOptions = (MLoggingConfigurationObjectOption)XMLTools.ReadCompatibleObject(context,typeof(MLoggingConfigurationObjectOption));
          return true;
        }
      }
      return false;
    }

    public virtual void WriteToXML(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MLoggingConfiguration");
      // Example: with defaultType set to this class and an instance of this exact class, no
      // sdstype attribute is written.
      if (defaultType!=null && !defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      // Written in this fixed order, while the readers match by name, so input that lists
      // objectOptions first is read the same way.
      XMLTools.WriteMessageInElement(BaseOptions,context,"baseOptions",typeof(MLoggingConfigurationBaseOption));
      XMLTools.WriteMessageInElement(ObjectOptions,context,"objectOptions",typeof(MLoggingConfigurationObjectOption));
    }

    //JSON
    public virtual void WriteToJSON(SerializationContext context,Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();
      if (defaultType!=null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Writes the property name first, so this overload places the configuration as a named member
    /// of an object that is already open.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MLoggingConfiguration");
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
      JSONTools.WriteMessageInElement(BaseOptions,context,"baseOptions",typeof(MLoggingConfigurationBaseOption));
      JSONTools.WriteMessageInElement(ObjectOptions,context,"objectOptions",typeof(MLoggingConfigurationObjectOption));
    }

    public virtual void ReadFromJSON(DeserializationContext context)
    {
      // Loops until the closing brace of this object; each group reader is expected to consume its
      // own nested object fully first.
      while(context.JsonTextReader.TokenType!=JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
        {
          // An unknown property and its entire value are skipped in one step, so the loop
          // continues at the next sibling property.
          if (!ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }
        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      switch(context.JsonTextReader.Value.ToString())
      {
        case "baseOptions":
        {
          // Steps from the property name to the StartObject of the group before handing over,
          // unlike the bool readers in the option classes, which are called while the reader is
          // still on the name.
          context.JsonTextReader.Read();
          BaseOptions = (MLoggingConfigurationBaseOption)JSONTools.ReadCompatibleObject(context,typeof(MLoggingConfigurationBaseOption));
          return true;
        }
        case "objectOptions":
        {
          context.JsonTextReader.Read();
          ObjectOptions = (MLoggingConfigurationObjectOption)JSONTools.ReadCompatibleObject(context,typeof(MLoggingConfigurationObjectOption));
          return true;
        }
      }
      return false;
    }
  } //MLoggingConfiguration
} //TorroVan.Messages
