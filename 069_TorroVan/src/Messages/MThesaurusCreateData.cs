using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Data posted to the service to create a thesaurus. This message may be
  /// interpreted by the service (ex: automatic creation of identifiers) and completed by filling
  /// additional fields.
  /// </summary>
  [Serializable]
  public class MThesaurusCreateData : MThesaurusData
  {
    #region Members

    /// <summary>
    /// Code of the thesaurus object.
    /// </summary>
    public MCode Code;

    #endregion

    #region Constructors

    /// <summary>
    /// Create a new message of this type.
    /// </summary>
    public MThesaurusCreateData():base()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    public MThesaurusCreateData(MThesaurusCreateData toCopy):base(toCopy)
    {
      // The code is copied through a constructor of its runtime type, so a subclass of MCode stays
      // that subclass; that type needs a public constructor taking the instance.
      this.Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new Object[] {toCopy.Code}) : null;
    }

    #endregion

    #region Initialization functions

    /// <summary>
    /// Prepare this object to be reused with the same parameters as constructed.
    /// </summary>
    public override void Initialize()
    {
      // Base fields are reset first so that this level works on an already prepared base.
      base.Initialize();
      InitializeSpecificFields();
    }

    /// <summary>
    /// Prepare the fields specific to this type.
    /// </summary>
    private void InitializeSpecificFields()
    {
    }

    #endregion

    #region Serialization functions
    /// <summary>
    /// Deserialization function.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    public override void ReadFromXML(DeserializationContext context)
    {
      // Repeated in full because the loop calls the overridden ReadFromXMLElem, which covers both
      // base and local fields.
      int readUntil = context.XmlTextReader.Depth+1;
      if(context.XmlTextReader.IsEmptyElement)
        return;
      while(context.XmlTextReader.Read())
      {
        if(context.XmlTextReader.Depth == readUntil && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if(!this.ReadFromXMLElem(context))
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          context.ErrorBag.PopContext();
        }
        else if(context.XmlTextReader.Depth < readUntil)
          break;
      }
    }

    /// <summary>
    /// Attempt to read an element in the XML message.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    /// <returns>true if the element has been read.</returns>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      // Base fields are tried first; a name known to both would always go to the base.
      if (base.ReadFromXMLElem(context))
        return true;

      String name = context.XmlTextReader.Name;
      switch(name)
      {
        case "code":
          // The concrete code type can be chosen by the message, so the value may be a subclass of
          // MCode.
          Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
          break;
        default:
          // False lets a further subclass handle the tag or the caller report it.
          return false;
      }
      return true;
    }

    /// <summary>
    /// Serialization function.
    /// </summary>
    /// <param name="context">The serialization context.</param>
    public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      // Default root tag is the class name, so it changes if the class is renamed.
      if(rootTagOverride != null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MThesaurusCreateData");

      if(defaultType != null && ! defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

      this.WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Serialize the element of this message.
    /// </summary>
    protected override void WriteToXMLElem(SerializationContext context)
    {
      // Base fields come first, so the code element is always written after the links collection.
      base.WriteToXMLElem(context);

      // The declared type lets the writer add a type tag only when the code is a subclass.
      XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
    }

    /// <summary>
    /// Serialization function.
    /// </summary>
    /// <param name="context">The serialization context.</param>
    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {
      // Unnamed form, used where this object is an item or the value already has a name.
      context.JsonTextWriter.WriteStartObject();

      if(defaultType != null && ! defaultType.Equals(GetType()))
        {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      this.WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Serialization function.
    /// </summary>
    /// <param name="context">The serialization context.</param>
    public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
    {
      // Named form: writes the property name, then the object.
      if(rootTagOverride != null)
        {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MThesaurusCreateData");
      }

      context.JsonTextWriter.WriteStartObject();

      if(defaultType != null && ! defaultType.Equals(GetType()))
        {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      this.WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Serialize the element of this message.
    /// </summary>
    protected override void WriteToJSONElem(SerializationContext context)
    {
      // Base properties are written before the code, as in the XML form.
      base.WriteToJSONElem(context);

      JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
    }

    /// <summary>
    /// Deserialization function.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    public override void ReadFromJSON(DeserializationContext context)
    {
      // Loop runs until the closing brace so every property, base or local, goes through the
      // overridden reader.
      while(context.JsonTextReader.TokenType != JsonToken.EndObject)
        {
        if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if(! this.ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }

        context.JsonTextReader.Read();
      }
    }

    /// <summary>
    /// Attempt to read an element in the JSON message.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    /// <returns>true if the element has been read.</returns>
    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      // Base properties are checked first; only names the base does not know reach the switch.
      if (base.ReadFromJSONElem(context))
        return true;

      String name = context.JsonTextReader.Value.ToString();
      switch(name)
      {
        case "code":
          // Moves from the property name onto the value, which the object reader expects as its
          // start.
          context.JsonTextReader.Read();
          // The value may carry a type tag choosing a subclass of MCode.
          Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
          break;
        default:
          return false;
      }

      return true;
    }

    #endregion
  }
}
