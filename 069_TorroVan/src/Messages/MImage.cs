/*
 * Carries an image as a full name plus binary content and converts those two fields to and from
 * XML and JSON with a name-dispatching reader and a fixed-order writer. Name and LastModified
 * carry Json.NET property names, which take effect when Json.NET's own serializer processes the
 * object, since the hand-written methods here neither read nor write them. Reading fills Data in
 * place rather than replacing it. Writing emits fullname then data inside an element or object
 * named by the caller or after the class.
 */
namespace TorroVan.Messages
{
  using TorroVan.LowLevel;
  using Newtonsoft.Json;
  using Newtonsoft.Json.Linq;
  using TorroVan.Messages;
  using Newtonsoft.Json.Serialization;
  using TorroVan.Types;
  using ZalmeZa.Tools;
  using System;
  using System.Xml;
  #pragma warning disable 108
  #pragma warning disable 618

  /// <summary>
  /// *** MImage ***
  /// </summary>
  [Serializable]
  public class MImage : TorroVan.LowLevel.IMessage
  {

    /// <summary>
    /// Field Fullname of message MImage
    /// </summary>
    public String Fullname;

    /// <summary>Short name of the image, as the REST theme service lists it.</summary>
    [JsonProperty(PropertyName = "name")]
    public String Name;

    /// <summary>Last change of the image on the server (REST theme service).</summary>
    [JsonProperty(PropertyName = "lastModified")]
    public DateTime LastModified;

    /// <summary>
    /// Field Data of message MImage
    /// </summary>
    public TorroVan.Types.BinaryData Data = new TorroVan.Types.BinaryData();

    public MImage() : base()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor. Fullname is copied; Data refers to the same BinaryData as the source.
    /// </summary>
    public MImage(MImage toCopy) : base()
    {
      Fullname = toCopy.Fullname;
      Data = toCopy.Data;
      // Name and LastModified are copied as well, though none of the serialization methods in this
      // class reads or writes them.
      Name = toCopy.Name;
      LastModified = toCopy.LastModified;
    }

    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    public virtual void ReadFromXML(DeserializationContext context)
    {
      // initialDepth is the depth of the direct children, and a self-closing tag returns at once
      // with nothing read.
      int initialDepth = context.XmlTextReader.Depth + 1;

      if (context.XmlTextReader.IsEmptyElement)
      {
        return; 
      }
      while (true)
      {
        context.XmlTextReader.Read();
        if ((context.XmlTextReader.Depth == initialDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // An unknown tag adds a warning under the pushed tag name, and reading goes on with the
          // next child.
          if (!ReadFromXMLElem(context))
          {
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }

          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < initialDepth)
        {
          break;
        }
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "fullname":
          Fullname = XMLTools.ReadMandatoryStringInElement(context);
          return true;
        case "data":
          // Data is passed in, not reassigned, so the read goes into the BinaryData object it
          // already refers to, which an instance made by the copy constructor shares with its
          // source.
          XMLTools.ReadBinaryDataInElement(Data, context);
          return true;
      }

      return false;
    }

    public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MImage");
      }

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }

      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement(); 
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMandatoryStringInElement(Fullname, context, "fullname");
      XMLTools.WriteBinaryDataInElement(Data, context, "data");
    }

    /// <summary>
    /// This overload writes a bare object with no property name, the form used for array entries or
    /// a top-level value.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// This overload writes a property name first, so it may only be called while an enclosing JSON
    /// object is open.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      if (rootTagOverride!=null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MImage");
      }
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMandatoryStringInElement(Fullname, context, "fullname");
      JSONTools.WriteBinaryDataInElement(Data, context, "data");
    }

    public virtual void ReadFromJSON(DeserializationContext context)
    {
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // Unknown properties, including "name" and "lastModified", are skipped together with
            // their values.
            context.JsonTextReader.Skip();
          }
        }

        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      switch (context.JsonTextReader.Value.ToString())
        {
        case "fullname":
          // Both helpers here are handed the reader while it is still on the property name.
          Fullname = JSONTools.ReadMandatoryStringInElement(context);
          return true;
        case "data":
          JSONTools.ReadBinaryDataInElement(Data, context);
          return true;
      }

      return false;
    }
  }

}
