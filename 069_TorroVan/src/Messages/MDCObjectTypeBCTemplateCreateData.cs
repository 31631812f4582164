/*
 * Reads and writes this message object as XML and JSON, but it adds no fields of its own, so every
 * element and property is handled by the base type's overrides. XML reading walks the elements one
 * level below the current node and passes each to ReadFromXMLElem, which defers to the base.
 * Unrecognized tags are logged as warnings in the error bag under a pushed context. Writing opens
 * a wrapper element or object and adds an "sdstype" marker when the runtime type differs from the
 * expected one. The base then writes the content.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;

namespace TorroVan.Messages
{
  [Serializable]
  public class MDCObjectTypeBCTemplateCreateData : MDCObjectTypeBCTemplateFullInfo
  {
    #region Accessors

    #endregion

    #region Construction/Destruction

    public MDCObjectTypeBCTemplateCreateData() : base()
    {
      InitializeSpecificFields();
    }

    public MDCObjectTypeBCTemplateCreateData(MDCObjectTypeBCTemplateCreateData toCopy) : base(toCopy)
    {
    }

    #endregion

    #region Methods

    public override void Initialize()
    {
      base.Initialize();
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    //---------------------------------------------------------------------------------------------------------------------------------------------
    //  Serializer
    //---------------------------------------------------------------------------------------------------------------------------------------------

    public override void ReadFromXML(DeserializationContext context)
    {
      // The reader sits on this object's start tag, so its children are one level deeper; a start
      // tag at depth 2 means the fields are at depth 3.
      int nMyLevel = context.XmlTextReader.Depth + 1;
      // A self-closing tag has no children and no end tag, so reading on would consume the
      // siblings that follow it.
      if (context.XmlTextReader.IsEmptyElement)
        return;

      while (true)
      {
        context.XmlTextReader.Read();
        // Only direct child elements are dispatched; deeper nodes are left to whatever reads that
        // child, and text nodes at this depth are passed over.
        if (context.XmlTextReader.Depth == nMyLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          // The tag name is pushed so that any entry logged while parsing this child is recorded
          // under it; each push is matched by the PopContext below.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);

          if (ReadFromXMLElem(context) == false)
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");

          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < nMyLevel)
        {
          // Dropping below child depth means the reader has passed this object's children, so
          // reading stops there.
          break;
        }
      }
    }

    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      bool bParsedData;

      // Base fields are tried first; returning false tells the caller the tag was not recognized
      // at any level.
      bParsedData = base.ReadFromXMLElem(context);
      if (bParsedData == true)
        return (true);

      string sTagName = context.XmlTextReader.Name;

      return (false);
    }

    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MDCObjectTypeBCTemplateCreateData");

      // The sdstype attribute marks that a subtype was written; it is omitted when defaultType is
      // null or equals the runtime type.
      if (defaultType != null && defaultType.Equals(this.GetType()) == false)
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(SerializationContext context)
    {
      base.WriteToXMLElem(context);
    }

    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {
      // Writes an unnamed object for callers that have already written a property name or are
      // inside an array; the overload below writes the name itself.
      context.JsonTextWriter.WriteStartObject();
      if (defaultType != null && defaultType.Equals(this.GetType()) == false)
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MDCObjectTypeBCTemplateCreateData");

      context.JsonTextWriter.WriteStartObject();

      if (defaultType != null && defaultType.Equals(this.GetType()) == false)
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
    }

    public override void ReadFromJSON(DeserializationContext context)
    {
      // Loops until this object's closing token, so the reader is expected to start inside the
      // object.
      while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
      {
        if ((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) && (ReadFromJSONElem(context) == false))
          context.JsonTextReader.Skip();
        context.JsonTextReader.Read();
      }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      bool bParsedData = base.ReadFromJSONElem(context);
      if (bParsedData == true)
        return (true);

      string sTagName = context.JsonTextReader.Value + string.Empty;

      return (false);
    }

    #endregion

    #region Members

    #endregion
  }
}
