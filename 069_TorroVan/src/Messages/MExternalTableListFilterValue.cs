using System.Collections;
using System.Collections.Generic;
using System;
using System.Xml.Serialization;
using System.Security.Cryptography;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  /// <summary>
  /// Codegenerated data-only class mirroring the as-designed && as-implemented IDL.
  /// This is a filter for an external list.
  /// </summary>
  [Serializable()]
  ///<remarks>DO NOT ADD CODE TO THIS CODE-GENERATED METHOD</remarks>
  public class MExternalTableListFilterValue : IMessage
  { 
    /// <summary>
    /// Null means the value is absent. It is not treated as false, and is written as an optional
    /// element.
    /// </summary>
    public System.Nullable<bool> Negate;
    /// <summary>
    /// Never null after construction, so the write paths can loop over it directly. Reads append to
    /// it.
    /// </summary>
    public IList<string> Values = new List<string>();

    
    #region Utilities

    public MExternalTableListFilterValue()
    {
      InitializeSpecificFields();   
    }
    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Source for the copy operation</param>
    public MExternalTableListFilterValue(MExternalTableListFilterValue toCopy)
    {
      // The nullable bool is a value type, so it is copied outright. The string list gets a new
      // list; strings are immutable, so sharing them is harmless.
      Negate = toCopy.Negate;
      Values = new List<string>(toCopy.Values);
    }
    
    /// <summary>
    /// Prepares class so it equal to a newly constructed one, frees memory, etc...
    /// </summary>
    public virtual void Initialize()
    {
      InitializeSpecificFields();       
    }
    

    private void InitializeSpecificFields()
    {
    }
    #endregion
    #region serialization
    /// <summary>
    /// Deserialize an XML payload
    /// </summary>
    /// <param name="context">deserialization context</param>
    public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
    {
      // Fields of this filter are the direct children, one level below the current node.
      int depth = (context.XmlTextReader.Depth) + 1;
      // A self-closing element has no content. Returning keeps the reader from running into the
      // parent's next sibling.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }

      // Read the response message
      while(true)
      {
        // Advance before checking, so the start tag is not treated as one of its own fields.
        context.XmlTextReader.Read();

        if (context.XmlTextReader.Depth == depth)
        {
          // we are in an object
          if (context.XmlTextReader.NodeType == XmlNodeType.Element)
          {
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context))
            {
              // An unrecognised child only raises a warning. Its nested content is passed over by
              // the depth check.
              context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          }
        }
        else if (context.XmlTextReader.Depth < depth)
        {
          // A shallower depth means the end tag of this element has been reached and reading is
          // done.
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
    protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "negate":
          // Leaving out the "negate" element keeps whatever Negate already held. It is not reset
          // to null.
          Negate = ZalmeZa.Tools.XMLTools.ReadOptionalBoolInElement(context);
          return true;
        case "values":
          // Values are appended to the current list. Reading into an object that already has
          // values keeps the earlier ones.
          ZalmeZa.Tools.XMLTools.ReadStringListInElement(Values, context, "value");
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
    public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MExternalTableListFilterValue");
      }

      // Adds the subtype name only when the runtime type differs from the expected one.
      if (defaultType != null && !(defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
    {
      // When Negate is null the helper name says it is optional, so the XML may have no "negate"
      // element. The read path treats that as absent.
      ZalmeZa.Tools.XMLTools.WriteOptionalBoolInElement(Negate, context, "negate");
      context.XmlTextWriter.WriteStartElement("values");
      foreach (var item in Values)
      {
        // Each value is written as a required element, unlike the JSON path below, which checks
        // for null first.
        ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(item, context, "value");
      }
      context.XmlTextWriter.WriteEndElement();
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
    public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType)
    {
      // Bare object form, used for items inside an array such as the filter list.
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
    public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MExternalTableListFilterValue");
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

    protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
    {
      ZalmeZa.Tools.JSONTools.WriteOptionalBoolInElement(Negate, context, "negate");
      context.JsonTextWriter.WritePropertyName("values");
      context.JsonTextWriter.WriteStartArray();
      foreach (var item in Values)
      {
        // Null entries are dropped from the JSON array. A list holding a null therefore reads back
        // one entry shorter, e.g. ["a", null, "b"] becomes ["a", "b"].
        if (item != null)
        {
          context.JsonTextWriter.WriteValue(item);
        }
      }
      context.JsonTextWriter.WriteEndArray();
    }

    /// <summary>
    /// Deserialize an JSON payload
    /// </summary>
    /// <param name="context">Deserialization context</param>
    public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
    {
      // Runs until the EndObject of this filter. That token is left as the current one for the
      // caller.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // Skip consumes the value of an unknown property, including any nested structure.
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
    protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
    {
      // Called only on PropertyName tokens, where Value is the name string.
      switch ((context.JsonTextReader.Value).ToString())
      {
        case "negate":
          Negate = ZalmeZa.Tools.JSONTools.ReadOptionalBoolInElement(context);
          return true;
        case "values":
          ZalmeZa.Tools.JSONTools.ReadStringListInElement(Values, context, "value");
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
	
} // end namespace TorroVan.Messages
