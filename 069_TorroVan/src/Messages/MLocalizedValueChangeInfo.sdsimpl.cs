/*
 * Carries one culture name together with one value-change record, and converts that pair to and
 * from XML and JSON. The readers walk the child elements or properties of the current node and
 * pass each name to a per-field dispatcher, which assigns Language from "language" and Data from
 * "data". The writers open a wrapper element or object, add an optional "sdstype" marker, and then
 * write both fields through the shared XMLTools and JSONTools helpers. The outer read and write
 * methods call the protected Elem methods virtually, so a subclass can add fields by overriding
 * only those.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Describes a ValueChange in a specific language.
  ///   &lt;para>Use this message to define a value change for a specific language. This is used within MEvent.ChildrenStateChanged to transfer culture-specific data. Instead of duplicating MValueChangeInfo in separate lists for each language, this message allows to pass only the language and it's value change in separate objects.&lt;/para>
  /// </summary>
  [Serializable]
  public partial class MLocalizedValueChangeInfo : IMessage
  {
    //Fields
    /// <summary>
    /// Culture in which the value is returned (CultureInfo.Name).
    /// </summary>
    public System.String Language;
    /// <summary>
    /// May be null, for example after copying a source whose Data is null; the copy constructor
    /// keeps it null instead of creating an empty record.
    /// </summary>
    public MValueChangeInfo Data;

    //Constructor
    public MLocalizedValueChangeInfo()
    {
      InitializeSpecificFields();
    }

    //Copy constructor
    public MLocalizedValueChangeInfo(MLocalizedValueChangeInfo toCopy)
    {
      Language = toCopy.Language;
      // Builds the copy through a one-argument constructor of Data's runtime type, so a derived
      // value-change type stays derived instead of becoming a plain MValueChangeInfo.
      Data = toCopy.Data == null ? null : (MValueChangeInfo)Activator.CreateInstance(toCopy.Data.GetType(), toCopy.Data);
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
      // Fields sit one level below the current start tag; if this element is at depth 2, its
      // children are read at depth 3, and the closing tag back at depth 2 ends the loop.
      int tagDepth = context.XmlTextReader.Depth + 1;
      // A self-closing element has no end tag, so reading on would step past this message into
      // whatever node follows it.
      if (context.XmlTextReader.IsEmptyElement)
        return;
      while (true)
      {
        context.XmlTextReader.Read();
        // Deeper nodes, such as the contents of an unknown child, and text or whitespace nodes at
        // any depth fall through both branches and are passed over.
        if (context.XmlTextReader.Depth==tagDepth && context.XmlTextReader.NodeType==XmlNodeType.Element)
        {
          // The tag name is pushed so that a warning raised while handling this child is filed
          // under it, and it is popped once the child is done.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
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
        case "language":
        {
          Language = XMLTools.ReadMandatoryStringInElement(context);
          return true;
        }
        case "data":
        {
          Data = (MValueChangeInfo)XMLTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// A non-null rootTagOverride replaces the class name as the element name.
    /// </summary>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MLocalizedValueChangeInfo");
      // The runtime type name is written only when it differs from the type the reader expects, so
      // a subclass instance can be marked as such; a null defaultType never adds the marker.
      if (defaultType!=null && !defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype",GetType().Name);
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMandatoryStringInElement(Language,context,"language");
      XMLTools.WriteMessageInElement(Data,context,"data",typeof(MValueChangeInfo));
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
    /// Unlike the overload above, which writes a bare object, this one first writes a property
    /// name, for an object nested as a property value.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride,Type defaultType)
    {
      if (rootTagOverride!=null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MLocalizedValueChangeInfo");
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
      JSONTools.WriteMandatoryStringInElement(Language,context,"language");
      JSONTools.WriteMessageInElement(Data,context,"data",typeof(MValueChangeInfo));
    }

    public virtual void ReadFromJSON(DeserializationContext context)
    {
      // Stops at the first EndObject token, so each field reader must consume a nested value up to
      // its own closing token, or that token would end this loop early.
      while(context.JsonTextReader.TokenType!=JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
        {
          // An unrecognised property is skipped together with its value, so unknown JSON fields
          // are dropped without the warning the XML reader records.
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
        case "language":
        {
          Language = JSONTools.ReadMandatoryStringInElement(context);
          return true;
        }
        case "data":
        {
          // Moves from the property name onto its value, so the nested object reader starts at the
          // object itself rather than at its name.
          context.JsonTextReader.Read();
          Data = (MValueChangeInfo)JSONTools.ReadCompatibleObject(context,typeof(MValueChangeInfo));
          return true;
        }
      }
      return false;
    }
  } //MLocalizedValueChangeInfo
} //TorroVan.Messages
