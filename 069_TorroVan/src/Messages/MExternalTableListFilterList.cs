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
  /// This is a group of filters for an external list
  /// </summary>
  [Serializable()]
  ///<remarks>DO NOT ADD CODE TO THIS CODE-GENERATED METHOD</remarks>
  public class MExternalTableListFilterList : IMessage
  { 
    /// <summary>
    /// Starts as an empty list rather than null, so the write and read paths can loop over it and
    /// append to it without a null check.
    /// </summary>
    public IList<MExternalTableListFilterValue> Filters = new List<MExternalTableListFilterValue>();

    
    #region Utilities

    public MExternalTableListFilterList()
    {
      InitializeSpecificFields();   
    }
    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Source for the copy operation</param>
    public MExternalTableListFilterList(MExternalTableListFilterList toCopy)
    {
      // A shallow copy: the new list is separate, but its elements are the same filter objects as
      // the source. Editing a filter in one is seen in the other.
      Filters = new List<MExternalTableListFilterValue>(toCopy.Filters);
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
      // Direct children of this element sit one level deeper than the current node. Only nodes at
      // that depth are read as fields.
      int depth = (context.XmlTextReader.Depth) + 1;
      // A self-closing element has no end tag, so the loop below would read past it into the
      // parent's content. Returning here leaves the list unchanged.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }

      // Read the response message
      while(true)
      {
        context.XmlTextReader.Read();

        // The reader is advanced first and the depth checked after, so the opening tag itself is
        // never handled as a field.
        if (context.XmlTextReader.Depth == depth)
        {
          // we are in an object
          if (context.XmlTextReader.NodeType == XmlNodeType.Element)
          {
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context))
            {
              // An unknown tag is recorded as a warning and reading continues. Its children are
              // deeper than the field depth, so the loop passes over them.
              context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          }
        }
        else if (context.XmlTextReader.Depth < depth)
        {
          // Reaching a shallower depth means the closing tag of this element has been read.
          // Leaving here puts the reader on that end tag for the caller.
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
        case "filters":
          // Items are appended to the existing list and it is not cleared first, so reading into
          // an object that already holds filters keeps the old ones too.
          ZalmeZa.Tools.ListTools<MExternalTableListFilterValue>.ReadListInElement(Filters, context, "filter", typeof(MExternalTableListFilterValue));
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
        context.XmlTextWriter.WriteStartElement("MExternalTableListFilterList");
      }

      // The type attribute is written only when the instance is a subclass of the expected type,
      // so a reader can create the right subtype. A null defaultType never writes it.
      if (defaultType != null && !(defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
    {
      // The wrapper element is always written, so an empty list gives an empty "filters" element
      // rather than no element.
      context.XmlTextWriter.WriteStartElement("filters");
      foreach (var item in Filters)
      {
        // Each item is written under the tag "filter", which is the tag the read path expects
        // inside "filters".
        item.WriteToXML(context, "filter", typeof(MExternalTableListFilterValue));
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
      // This overload writes a bare object with no property name, for use as an array element. The
      // other overload writes a named property.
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
        context.JsonTextWriter.WritePropertyName("MExternalTableListFilterList");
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
      context.JsonTextWriter.WritePropertyName("filters");
      context.JsonTextWriter.WriteStartArray();
      foreach (var item in Filters)
      {
        item.WriteToJSON(context, typeof(MExternalTableListFilterValue));
      }
      context.JsonTextWriter.WriteEndArray();
    }

    /// <summary>
    /// Deserialize an JSON payload
    /// </summary>
    /// <param name="context">Deserialization context</param>
    public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
    {
      // Expects the reader to be positioned inside the object. It stops on the matching EndObject
      // without consuming it.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // An unknown property name is skipped together with its value, so nested objects or
            // arrays under it are not read as fields.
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
      // Only called on a PropertyName token, so Value is the property name and is not null here.
      switch ((context.JsonTextReader.Value).ToString())
      {
        case "filters":
          ZalmeZa.Tools.ListTools<MExternalTableListFilterValue>.ReadListInJsonElement(Filters, context, "filter", typeof(MExternalTableListFilterValue));
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
	
} // end namespace TorroVan.Messages
