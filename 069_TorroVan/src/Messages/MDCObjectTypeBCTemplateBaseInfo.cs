using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Collections.Generic;
using TorroVan.Types;
using TorroVan;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  /// <summary>
  /// Object representing the message type MDCObjectTypeBCTemplateBaseInfo
  /// </summary>
  [Serializable]
  public class MDCObjectTypeBCTemplateBaseInfo : IMessage
  {

    #region Members
    
    /// <summary>
    /// Type of code
    /// </summary>
    public MCode Code;

    
    /// <summary>
    /// Type of labels
    /// </summary>
    public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();


    
    /// <summary>
    /// Type of descriptions
    /// </summary>
    public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();


    /// <summary>
    /// Type of originalTemplateName
    /// </summary>
    public String OriginalTemplateName;
    #endregion

    #region Constructor
    
    /// <summary>
    /// Initializes a new instance of the MDCObjectTypeBCTemplateBaseInfo class
    /// </summary>
    public MDCObjectTypeBCTemplateBaseInfo()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Initializes a new instance of the MDCObjectTypeBCTemplateBaseInfo class cloned from another one
    /// </summary>
    /// <param name="toCopy">TypeBCTemplateBaseInfo to copy</param>
    public MDCObjectTypeBCTemplateBaseInfo(MDCObjectTypeBCTemplateBaseInfo toCopy)
    {
      // A null Code stays null; otherwise the runtime type's copy constructor is used, so
      // subclasses of MCode keep their type.
      this.Code = toCopy.Code == null ? (MCode) null : (MCode) Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code);
      // The lists are new, so adding to or removing from one object's list does not touch the
      // other, but both lists hold the same label and description instances.
      this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
      this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
      this.OriginalTemplateName = toCopy.OriginalTemplateName;
    }
    #endregion

    #region Initialize

    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    #endregion

    #region Methods
    
    private void InitializeSpecificFields()
    {
    }


    #region XML

    /// <summary>
    /// Deserializes from XML
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextReader of the stream</param>
    public virtual void ReadFromXML(DeserializationContext context)
    {
      int iXmlDepth = context.XmlTextReader.Depth + 1;
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }
      while (true)
      {
        context.XmlTextReader.Read();
        if ((context.XmlTextReader.Depth == iXmlDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!this.ReadFromXMLElem(context))
          {
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < iXmlDepth)
        {
          break;
        }
      }
    }

    /// <summary>
    /// Read <i>TypeBCTemplateBaseInfo</i> elements. 
    /// This method is called by <see cref="ReadFromXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextReader of the stream</param>
    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "code":
          this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "labels":
          // Items are appended to the existing list, not replacing it, so reading into an object
          // that already holds labels keeps the old ones as well.
          ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
          return true;
        case "descriptions":
          ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
          return true;
        case "originalTemplateName":
          this.OriginalTemplateName = XMLTools.ReadMandatoryStringInElement(context);
          return true;
        default:
          return false;
      }
    }


    /// <summary>
    /// Serializes to XML
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    /// <param name="rootTagOverride">To give a specific name to the XML message tag instead of "TypeBCTemplateBaseInfo". May be null. In case of abstract message.</param>
    /// <param name="defaultType">Type of the object, to compare with the type of this object (if different: sdstype will be written). May be null</param>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MDCObjectTypeBCTemplateBaseInfo");
      }
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Write <i>TypeBCTemplateBaseInfo</i> elements. 
    /// This method is called by <see cref="WriteToXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      // The wrapper elements are always written, even for empty lists, so an empty list comes out
      // as an empty element rather than being left out.
      context.XmlTextWriter.WriteStartElement("labels");
      foreach (var listItem in this.Labels)
      {
        // Each item is written under the singular tag name, the same one the reader looks for
        // inside the wrapper.
        listItem.WriteToXML(context, "label", typeof(MLocalizedLabel));
      }
      context.XmlTextWriter.WriteEndElement();
      context.XmlTextWriter.WriteStartElement("descriptions");
      foreach (var listItem in this.Descriptions)
      {
        listItem.WriteToXML(context, "description", typeof(MLocalizedDescription));
      }
      context.XmlTextWriter.WriteEndElement();
      XMLTools.WriteMandatoryStringInElement(OriginalTemplateName, context, "originalTemplateName");
    }
    #endregion

    #region JSON

    /// <summary>
    /// Serializes to JSON
    /// </summary>
    /// <param name="context">Context holding information about the JsonTextWriter of the stream</param>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MDCObjectTypeBCTemplateBaseInfo");
      }
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      // Lists become JSON arrays of bare objects, which is why the item overload without a
      // property name is used here.
      context.JsonTextWriter.WritePropertyName("labels");
      context.JsonTextWriter.WriteStartArray();
      foreach (var listItem in this.Labels)
      {
        listItem.WriteToJSON(context, typeof(MLocalizedLabel));
      }
      context.JsonTextWriter.WriteEndArray();
      context.JsonTextWriter.WritePropertyName("descriptions");
      context.JsonTextWriter.WriteStartArray();
      foreach (var listItem in this.Descriptions)
      {
        listItem.WriteToJSON(context, typeof(MLocalizedDescription));
      }
      context.JsonTextWriter.WriteEndArray();
      JSONTools.WriteMandatoryStringInElement(OriginalTemplateName, context, "originalTemplateName");
    }


    public virtual void ReadFromJSON(DeserializationContext context)
    {
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!this.ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }
        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      switch (context.JsonTextReader.Value.ToString())
      {
        case "code":
          context.JsonTextReader.Read();
          this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "labels":
          // As in XML, items are appended to whatever the list already holds.
          ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
          return true;
        case "descriptions":
          ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
          return true;
        case "originalTemplateName":
          this.OriginalTemplateName = JSONTools.ReadMandatoryStringInElement(context);
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
}
