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
  /// Information about an external table list.
  /// </summary>
  [Serializable()]
  ///<remarks>DO NOT ADD CODE TO THIS CODE-GENERATED METHOD</remarks>
  public class MExternalTableListInfo : MExternalTableListCreateData
  { 
    /// <summary>
    /// Declared as the base type. The actual instance may be a subtype, which the copy and read
    /// paths keep.
    /// </summary>
    public MState State;

    
    #region Utilities

    public MExternalTableListInfo()
    {
      InitializeSpecificFields();   
    }
    /// <summary>
    /// Copy constructor
    /// </summary>
    /// <param name="toCopy">Source for the copy operation</param>
    public MExternalTableListInfo(MExternalTableListInfo toCopy) : base(toCopy)
    {
      // Creates the copy through the runtime type's copy constructor, so a subtype stays a
      // subtype. This requires every type assigned here to have a public constructor taking its
      // own type.
      State = toCopy.State != null ? (MState)System.Activator.CreateInstance(toCopy.State.GetType(), new object[] { toCopy.State }) : null;
    }
    
    /// <summary>
    /// Prepares class so it equal to a newly constructed one, frees memory, etc...
    /// </summary>
    public override void Initialize()
    {
      // Base fields are reset before this class's own fields.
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
      // Child fields of this element are one level deeper than the current node.
      int depth = (context.XmlTextReader.Depth) + 1;
      // A self-closing element has no end tag to stop at. Returning early keeps the loop from
      // reading past it.
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }

      // Read the response message
      while(true)
      {
        // Advances before testing depth, so the start tag is never dispatched as a field.
        context.XmlTextReader.Read();

        if (context.XmlTextReader.Depth == depth)
        {
          // we are in an object
          if (context.XmlTextReader.NodeType == XmlNodeType.Element)
          {
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context))
            {
              // A tag unknown to both this class and its base is logged as a warning. It does not
              // stop reading.
              context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          }
        }
        else if (context.XmlTextReader.Depth < depth)
        {
          // A shallower node is this element's end tag, so the loop ends there.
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
      // The base class gets the first chance at each tag. A tag it knows can never reach the
      // switch below.
      if (base.ReadFromXMLElem(context))
      {
        return true;
      }
      switch (context.XmlTextReader.Name)
      {
        case "state":
          // The name of the read method suggests the object may be a subtype named by the
          // "sdstype" attribute. The result is cast to MState.
          State = (MState)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MState));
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
        context.XmlTextWriter.WriteStartElement("MExternalTableListInfo");
      }

      // The type attribute is written only when this instance is a subclass of the expected type.
      if (defaultType != null && !(defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
    {
      // Base fields are written before State. Readers match by name, so the order does not affect
      // reading.
      base.WriteToXMLElem(context);
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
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
      // Unnamed object form for array elements. It wraps the same fields as the named form.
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
        context.JsonTextWriter.WritePropertyName("MExternalTableListInfo");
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
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
    }

    /// <summary>
    /// Deserialize an JSON payload
    /// </summary>
    /// <param name="context">Deserialization context</param>
    public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
    {
      // Loops until this object's EndObject. Unknown properties are skipped by value.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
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
      // Base properties are tried first, just as in the XML read path.
      if (base.ReadFromJSONElem(context))
      {
        return true;
      }
      switch ((context.JsonTextReader.Value).ToString())
      {
        case "state":
          // Steps from the property name onto its value, which is where the helper below expects
          // to start reading the object.
          context.JsonTextReader.Read();
          State = (MState)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MState));
          return true;
        default:
          return false;
      }
    }
    #endregion
    #endregion
  }
	
} // end namespace TorroVan.Messages
