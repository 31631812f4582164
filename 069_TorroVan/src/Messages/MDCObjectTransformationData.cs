using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  /// <summary>
  /// Object representing the message type MDCObjectTransformationData
  /// </summary>
  [Serializable]
  public class MDCObjectTransformationData : MDCObjectCreateData
  {

    #region Members
    
    /// <summary>
    /// Type of ApplyRecursiveSecurity
    /// </summary>
    public Boolean? ApplyRecursiveSecurity;


    /// <summary>
    /// Type of ApplyRecursiveRetention
    /// </summary>
    public Boolean? ApplyRecursiveRetention;
    #endregion

    #region Constructor
    
    /// <summary>
    /// Initializes a new instance of the MDCObjectTransformationData class
    /// </summary>
    public MDCObjectTransformationData()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Initializes a new instance of the MDCObjectTransformationData class cloned from another one
    /// </summary>
    /// <param name="toCopy">TransformationData to copy</param>
    public MDCObjectTransformationData(MDCObjectTransformationData toCopy)
      : base(toCopy)
    {
      // Nullable bools are value types, so plain assignment already gives an independent copy;
      // null means the option was not given.
      this.ApplyRecursiveSecurity = toCopy.ApplyRecursiveSecurity;
      this.ApplyRecursiveRetention = toCopy.ApplyRecursiveRetention;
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
      // Same depth rule as the base message: only direct children are dispatched, and a shallower
      // node ends the read.
      int iXmlDepth = context.XmlTextReader.Depth + 1;
      // A self-closing element has no children and no end tag, so it returns at once and leaves
      // both options as they are.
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
    /// Read <i>TransformationData</i> elements which are not inherited from super class. 
    /// This method is called by <see cref="ReadFromXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextReader of the stream</param>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      // Inherited fields are tried first, so a tag the base already handles never reaches this
      // switch.
      if (base.ReadFromXMLElem(context))
        return true;

      switch (context.XmlTextReader.Name)
      {
        case "applyRecursiveSecurity":
          // An element that is present but carries no value leaves the option null rather than
          // false.
          this.ApplyRecursiveSecurity = XMLTools.ReadOptionalBoolInElement(context);
          return true;
        case "applyRecursiveRetention":
          this.ApplyRecursiveRetention = XMLTools.ReadOptionalBoolInElement(context);
          return true;
        default:
          return false;
      }
    }


    /// <summary>
    /// Serializes to XML
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    /// <param name="rootTagOverride">To give a specific name to the XML message tag instead of "TransformationData". May be null. In case of abstract message.</param>
    /// <param name="defaultType">Type of the object, to compare with the type of this object (if different: sdstype will be written). May be null</param>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MDCObjectTransformationData");
      }
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Write <i>TransformationData</i> elements. 
    /// This method is called by <see cref="WriteToXML"/> method.
    /// </summary>
    /// <param name="context">Context holding information about the XmlTextWriter of the stream</param>
    protected override void WriteToXMLElem(SerializationContext context)
    {
      // Base fields are written before the two options, matching the order a reader of the base
      // type expects.
      base.WriteToXMLElem(context);
      XMLTools.WriteOptionalBoolInElement(ApplyRecursiveSecurity, context, "applyRecursiveSecurity");
      XMLTools.WriteOptionalBoolInElement(ApplyRecursiveRetention, context, "applyRecursiveRetention");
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
        context.JsonTextWriter.WritePropertyName("MDCObjectTransformationData");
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
      // Base properties come first, then the two options, in the same order as the XML.
      base.WriteToJSONElem(context);
      JSONTools.WriteOptionalBoolInElement(ApplyRecursiveSecurity, context, "applyRecursiveSecurity");
      JSONTools.WriteOptionalBoolInElement(ApplyRecursiveRetention, context, "applyRecursiveRetention");

    }


    public override void ReadFromJSON(DeserializationContext context)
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

    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      // Inherited properties are tried first; only names the base does not know fall through to
      // the options.
      if (base.ReadFromJSONElem(context))
        return true;

      switch (context.JsonTextReader.Value.ToString())
      {
        case "applyRecursiveSecurity":
          this.ApplyRecursiveSecurity = JSONTools.ReadOptionalBoolInElement(context);
          return true;
        case "applyRecursiveRetention":
          this.ApplyRecursiveRetention = JSONTools.ReadOptionalBoolInElement(context);
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
}
