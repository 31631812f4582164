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
  /// Information about an external table list and its entries.
  /// </summary>
  [Serializable()]
  ///<remarks>DO NOT ADD CODE TO THIS CODE-GENERATED METHOD</remarks>
  public class MExternalTableListFullInfo : MExternalTableListInfo
  { 
    /// <summary>
    /// Never null after construction. Entries are appended on read.
    /// </summary>
    public IList<MExternalTableListEntryData> Entries = new List<MExternalTableListEntryData>();

    
    #region Utilities

    public MExternalTableListFullInfo()
    {
      InitializeSpecificFields();   
    }
    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Source for the copy operation</param>
    public MExternalTableListFullInfo(MExternalTableListFullInfo toCopy) : base(toCopy)
    {
      // Shallow copy: the new list holds the same entry objects as the source, so changing an
      // entry affects both.
      Entries = new List<MExternalTableListEntryData>(toCopy.Entries);
    }
    
    /// <summary>
    /// Prepares class so it equal to a newly constructed one, frees memory, etc...
    /// </summary>
    public override void Initialize()
    {
      // Resets the inherited info and state fields before this class's own fields.
      base.Initialize();
      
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
    public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
    {
      // Fields are the direct children, one level down from the current node.
      int depth = (context.XmlTextReader.Depth) + 1;
      // An empty element has no closing tag. Returning stops the loop from reading into the
      // parent's content.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }

      // Read the response message
      while(true)
      {
        // Advance first, so the opening tag itself is not handled as a field.
        context.XmlTextReader.Read();

        if (context.XmlTextReader.Depth == depth)
        {
          // we are in an object
          if (context.XmlTextReader.NodeType == XmlNodeType.Element)
          {
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context))
            {
              // An unknown tag only adds a warning. Its subtree is passed over by depth.
              context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          }
        }
        else if (context.XmlTextReader.Depth < depth)
        {
          // A shallower depth marks this element's end tag.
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
      // The base chain, Info and then its own base, handles shared tags first.
      if (base.ReadFromXMLElem(context))
      {
        return true;
      }
      switch (context.XmlTextReader.Name)
      {
        case "entries":
          // Entries are appended, not replaced, so reading twice into the same object doubles
          // them.
          ZalmeZa.Tools.ListTools<MExternalTableListEntryData>.ReadListInElement(Entries, context, "entry", typeof(MExternalTableListEntryData));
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
        context.XmlTextWriter.WriteStartElement("MExternalTableListFullInfo");
      }

      // Adds the subtype name only when the runtime type differs from the expected one.
      if (defaultType != null && !(defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
    {
      // The inherited fields come first, then the "entries" wrapper.
      base.WriteToXMLElem(context);
      // The wrapper is always written, so zero entries gives an empty "entries" element.
      context.XmlTextWriter.WriteStartElement("entries");
      foreach (var item in Entries)
      {
        // Each entry goes under the tag "entry", which is the tag the list reader looks for.
        item.WriteToXML(context, "entry", typeof(MExternalTableListEntryData));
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
    public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType)
    {
      // Bare object form, used when this object is an element of an array.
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
        context.JsonTextWriter.WritePropertyName("MExternalTableListFullInfo");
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
      base.WriteToJSONElem(context);
      context.JsonTextWriter.WritePropertyName("entries");
      context.JsonTextWriter.WriteStartArray();
      foreach (var item in Entries)
      {
        item.WriteToJSON(context, typeof(MExternalTableListEntryData));
      }
      context.JsonTextWriter.WriteEndArray();
    }

    /// <summary>
    /// Deserialize an JSON payload
    /// </summary>
    /// <param name="context">Deserialization context</param>
    public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
    {
      // Stops on this object's EndObject and leaves it as the current token.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // Skips the whole value of a property no class in the chain knows.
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
      // Inherited properties are tried before "entries".
      if (base.ReadFromJSONElem(context))
      {
        return true;
      }
      switch ((context.JsonTextReader.Value).ToString())
      {
        case "entries":
          // Adds the parsed entries to the current list.
          ZalmeZa.Tools.ListTools<MExternalTableListEntryData>.ReadListInJsonElement(Entries, context, "entry", typeof(MExternalTableListEntryData));
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
	
} // end namespace TorroVan.Messages
