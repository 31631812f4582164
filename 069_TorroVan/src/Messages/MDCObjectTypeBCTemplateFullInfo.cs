using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using TorroVan.Types;
using TorroVan;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  /// <summary>
  /// Object representing the message type MDCObjectTypeBCTemplateFullInfo
  /// </summary>
  [Serializable]
  public class MDCObjectTypeBCTemplateFullInfo : MDCObjectTypeBCTemplateBaseInfo
  {

    #region Members
    
    /// <summary>
    /// Type of dataAsRawBinary
    /// </summary>
    public BinaryData DataAsRawBinary = new BinaryData();
    #endregion

    #region Constructor
    
    /// <summary>
    /// Initializes a new instance of the MDCObjectTypeBCTemplateFullInfo class
    /// </summary>
    public MDCObjectTypeBCTemplateFullInfo()
    {
      // DataAsRawBinary starts as an empty BinaryData, not null, so the writers can always pass it
      // on.
      InitializeSpecificFields();
    }

    /// <summary>
    /// Initializes a new instance of the MDCObjectTypeBCTemplateFullInfo class cloned from another one
    /// </summary>
    /// <param name="toCopy">TypeBCTemplateFullInfo to copy</param>
    public MDCObjectTypeBCTemplateFullInfo(MDCObjectTypeBCTemplateFullInfo toCopy)
      : base(toCopy)
    {
      DataAsRawBinary = toCopy.DataAsRawBinary;
    }
    #endregion

    #region Initialize

    public override void Initialize()
    {
      base.Initialize();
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
    public override void ReadFromXML(DeserializationContext context)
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
          if (!ReadFromXMLElem(context))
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
    /// Read <i>TypeBCTemplateFullInfo</i> elements which are not inherited from super class. 
    /// This method is called by <see cref="ReadFromXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextReader of the stream</param>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      // Base fields are tried first; only dataAsRawBinary is handled here.
      if (base.ReadFromXMLElem(context))
        return true;

      switch (context.XmlTextReader.Name)
      {
        case "dataAsRawBinary":
          // The content is read into the existing DataAsRawBinary instance instead of replacing
          // the field.
          XMLTools.ReadBinaryDataInElement(DataAsRawBinary, context);
          return true;
        default:
          return false;
      }
    }


    /// <summary>
    /// Serializes to XML
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    /// <param name="rootTagOverride">To give a specific name to the XML message tag instead of "TypeBCTemplateFullInfo". May be null. In case of abstract message.</param>
    /// <param name="defaultType">Type of the object, to compare with the type of this object (if different: sdstype will be written). May be null</param>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MDCObjectTypeBCTemplateFullInfo");
      }
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Write <i>TypeBCTemplateFullInfo</i> elements. 
    /// This method is called by <see cref="WriteToXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    protected override void WriteToXMLElem(SerializationContext context)
    {
      // Binary content is written after all base fields.
      base.WriteToXMLElem(context);
      XMLTools.WriteBinaryDataInElement(DataAsRawBinary, context, "dataAsRawBinary");
    }
    #endregion

    #region JSON

    /// <summary>
    /// Serializes to JSON
    /// </summary>
    /// <param name="context">Context holding information about the JsonTextWriter of the stream</param>
    public override void WriteToJSON(SerializationContext context, Type defaultType)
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

    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MDCObjectTypeBCTemplateFullInfo");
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

    protected override void WriteToJSONElem(SerializationContext context)
    {
      base.WriteToJSONElem(context);
      JSONTools.WriteBinaryDataInElement(DataAsRawBinary, context, "dataAsRawBinary");
    }


    public override void ReadFromJSON(DeserializationContext context)
    {
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          // Properties that neither this class nor the base knows are skipped whole so the loop
          // stays on this object's own properties.
          if (!ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }
        context.JsonTextReader.Read();
      }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      if (base.ReadFromJSONElem(context))
        return true;

      switch (context.JsonTextReader.Value.ToString())
      {
        case "dataAsRawBinary":
          // As in XML, the content is read into the existing instance.
          JSONTools.ReadBinaryDataInElement(DataAsRawBinary, context);
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
}
