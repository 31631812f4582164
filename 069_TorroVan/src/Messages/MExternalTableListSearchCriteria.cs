using System;
using System.Xml.Serialization;
using System.Security.Cryptography;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  /// <summary>
  /// Search criteria when looking for external list records.
  /// </summary>
  [Serializable()]
  ///<remarks>DO NOT ADD CODE TO THIS CODE-GENERATED METHOD</remarks>
  public class MExternalTableListSearchCriteria : MSearchCriteria
  { 
    /// <summary>
    /// Sort results with Code.
    /// </summary>
    public const string SORTING_SORTCOLUMN_CODE = "CODE";

    /// <summary>
    /// Sort results with Label.
    /// </summary>
    public const string SORTING_SORTCOLUMN_LABEL = "LABEL";

    /// <summary>
    /// Sort results with Description.
    /// </summary>
    public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";

    /// <summary>
    /// Sort results with Creation date.
    /// </summary>
    public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";

    /// <summary>
    /// If provided, return only the external table lists whose Code contains this value.
    /// </summary>
    public string CodeContaining;

    /// <summary>
    /// If provided, return only the external table lists whose Label contains this value.
    /// </summary>
    public string LabelContaining;

    /// <summary>
    /// If provided, return only the records whose Description contains this value.
    /// </summary>
    public string DescriptionContaining;

    /// <summary>
    /// All the sort columns supported by the server.
    /// </summary>
    public string[] ALL_SORTING_SORTCOLUMN = new string[] { SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_LABEL, SORTING_SORTCOLUMN_DESCRIPTION, SORTING_SORTCOLUMN_CREATION_DATE };

    
    #region Utilities

    /// <summary>
    /// ALL_SORTING_SORTCOLUMN is an instance field, so each object gets its own array of the four
    /// column names.
    /// </summary>
    public MExternalTableListSearchCriteria()
    {
      InitializeSpecificFields();   
    }
    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Source for the copy operation</param>
    public MExternalTableListSearchCriteria(MExternalTableListSearchCriteria toCopy) : base(toCopy)
    {
      // Strings are immutable, so copying the references gives a full copy of these filters. Null
      // means the filter is not applied.
      CodeContaining = toCopy.CodeContaining;
      LabelContaining = toCopy.LabelContaining;
      DescriptionContaining = toCopy.DescriptionContaining;
    }
    
    /// <summary>
    /// Prepares class so it equal to a newly constructed one, frees memory, etc...
    /// </summary>
    public override void Initialize()
    {
      // Base criteria are reset first, then the fields of this class.
      base.Initialize();
      
      InitializeSpecificFields();       
    }
    

    private void InitializeSpecificFields()
    {
      CodeContaining = null;
      LabelContaining = null;
      DescriptionContaining = null;
    }
    #endregion
    #region serialization
    /// <summary>
    /// Deserialize an XML payload
    /// </summary>
    /// <param name="context">deserialization context</param>
    public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
    {
      // Criteria fields are the direct children of the current element.
      int depth = (context.XmlTextReader.Depth) + 1;
      // A self-closing element carries no criteria. All fields keep their current values.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }

      // Read the response message
      while(true)
      {
        // Advance first, so the start tag is not read as a field.
        context.XmlTextReader.Read();

        if (context.XmlTextReader.Depth == depth)
        {
          // we are in an object
          if (context.XmlTextReader.NodeType == XmlNodeType.Element)
          {
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context))
            {
              // Unknown tags are reported as warnings. They are not errors and reading continues.
              context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          }
        }
        else if (context.XmlTextReader.Depth < depth)
        {
          // A shallower depth means this element's end tag, which ends reading.
          break;
        }
        else
        {
          // Depth is greater than expected => a member object is read entirely as
          // part of the calls to XMLTools
        }
      }
    }

    /// <summary>
    /// Deserialize a known XML element
    /// </summary>
    /// <param name="context">deserialization context</param>
    /// <returns>true iff XML element was relevant to the message</returns>
    protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
    {
      // Shared criteria handled by the base class are tried first, so a base tag can never be read
      // as one of the three below.
      if (base.ReadFromXMLElem(context))
      {
        return true;
      }
      switch (context.XmlTextReader.Name)
      {
        case "codeContaining":
          // If the element is left out, the field keeps its earlier value. It is not reset to
          // null.
          CodeContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        case "labelContaining":
          LabelContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        case "descriptionContaining":
          DescriptionContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        default:
          return false;
      }
    }

#region XML

    /// <summary>
    /// Serialize the message in XML
    /// Context object controls the endianness and representation, XmlTextWriter interface
    /// provides development helpers to help with serializing the message.
    /// </summary>
    /// <param name="context">Output object to which the XML is printed</param>
    /// <param name="rootTagOverride">if set, this is will be used as root tag name instead of default name<param>
    /// <param name="defaultType">if this type is not new, a 'sdstype' attribute is added to the XML with the type of instance.
    /// </param>
    public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MExternalTableListSearchCriteria");
      }

      // The type attribute marks a subtype instance so the reader can create the right class.
      if (defaultType != null && !(defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
    {
      // Base criteria are written first, then the three text filters.
      base.WriteToXMLElem(context);
      // Optional write: the helper name indicates a null field can be left out of the XML.
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
    }

#endregion
#region JSON

    /// <summary>
    /// Serialize the message in JSON as part of array
    /// Context object controls the endianness and representation, JsonTextWriter interface
    /// provides development helpers to help with serializing the message.
    /// </summary>
    /// <param name="context">Output object to which the JSON is printed</param>
    /// <param name="defaultType">if this type is not new, a 'sdstype' attribute is added to the JSON with the type of instance.
    /// </param>
    public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType)
    {
      // Unnamed object form, used inside arrays.
      context.JsonTextWriter.WriteStartObject();
      if (defaultType != null && !(defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();      
    }

    /// <summary>
    /// Serialize the message in JSON
    /// Context object controls the endianness and representation, JsonTextWriter interface
    /// provides development helpers to help with serializing the message.
    /// </summary>
    /// <param name="context">Output object to which the JSON is printed</param>
    /// <param name="rootTagOverride">if set, this is will be used as root tag name instead of default name<param>
    /// <param name="defaultType">if this type is not new, a 'sdstype' attribute is added to the JSON with the type of instance.
    /// </param>
    public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MExternalTableListSearchCriteria");
      }
      context.JsonTextWriter.WriteStartObject();
      if (defaultType != null && !(defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
    {
      // The same field order as the XML path. Reading matches by name, so the order only affects
      // layout.
      base.WriteToJSONElem(context);
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
    }

    /// <summary>
    /// Deserialize an JSON payload
    /// </summary>
    /// <param name="context">Deserialization context</param>
    public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
    {
      // Reads until this object's EndObject without consuming it.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // A property unknown to this class and its bases is skipped along with its value.
            context.JsonTextReader.Skip();
          }          
        }
        context.JsonTextReader.Read();
      }
    }


    /// <summary>
    /// Deserialize a known JSON element
    /// </summary>
    /// <param name="context">Deserialization context</param>
    /// <returns>true iff JSON element was relevant to the message</returns>
    protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
    {
      // Base criteria properties take priority over the three text filters.
      if (base.ReadFromJSONElem(context))
      {
        return true;
      }
      switch ((context.JsonTextReader.Value).ToString())
      {
        case "codeContaining":
          // Each text filter is read independently of the others. If one is missing, its previous
          // value is kept.
          CodeContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        case "labelContaining":
          LabelContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        case "descriptionContaining":
          DescriptionContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
	
} // end namespace TorroVan.Messages
