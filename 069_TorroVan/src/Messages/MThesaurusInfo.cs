using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Object returned by the service on creation of a thesaurus.
  /// </summary>
  [Serializable]
  public class MThesaurusInfo : MThesaurusCreateData
  {
    #region Members

    /// <summary>
    /// State of the thesaurus.
    /// </summary>
    public MState State;

    /// <summary>
    /// Date and hour of object creation.
    /// </summary>
    public DateTime CreationDate;

    /// <summary>
    /// Last time this object instance has changed.
    /// </summary>
    public DateTime UpdateDate;

    #endregion

    #region Constructors

    /// <summary>
    /// Create a new message of this type.
    /// </summary>
    public MThesaurusInfo():base()
    {
      // Fields here are filled by the service; a new object has null State and both dates at
      // DateTime.MinValue.
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    public MThesaurusInfo(MThesaurusInfo toCopy):base(toCopy)
    {
      // The state is copied through a constructor of its runtime type, keeping any subclass; the
      // dates are value types and copied directly.
      this.State = (toCopy.State != null) ? (MState)Activator.CreateInstance(toCopy.State.GetType(), new Object[] {toCopy.State}) : null;
      this.CreationDate = toCopy.CreationDate;
      this.UpdateDate = toCopy.UpdateDate;
    }

    #endregion

    #region Initialization functions

    /// <summary>
    /// Prepare this object to be reused with the same parameters as constructed.
    /// </summary>
    public override void Initialize()
    {
      // Resetting from the base upward keeps every level of the hierarchy in its constructed
      // state.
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
      // Same loop as the base so that the overridden element reader sees state and date tags as
      // well.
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
      // Inherited fields are tried through the whole chain before the local ones.
      if (base.ReadFromXMLElem(context))
        return true;

      String name = context.XmlTextReader.Name;
      switch(name)
      {
        case "state":
          // The state element may name a subclass of MState through its type tag.
          State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
          break;
        case "creationDate":
          // Dates are mandatory; a missing element keeps the current value, DateTime.MinValue on a
          // new object.
          CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
          break;
        case "updateDate":
          UpdateDate = XMLTools.ReadMandatoryDateTimeInElement(context);
          break;
        default:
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
      // Default root tag is the class name.
      if(rootTagOverride != null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MThesaurusInfo");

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
      // Base and code fields come first, then state and the two dates.
      base.WriteToXMLElem(context);

      // The declared type lets the writer mark a subclass of MState.
      XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
      // Dates are always written, even when unset, as DateTime.MinValue.
      XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
      XMLTools.WriteMandatoryDateTimeInElement(UpdateDate, context, "updateDate");
    }

    /// <summary>
    /// Serialization function.
    /// </summary>
    /// <param name="context">The serialization context.</param>
    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {
      // Unnamed form, for array items or an already named value.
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
      // Named form: property name, then the object.
      if(rootTagOverride != null)
        {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MThesaurusInfo");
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
      // Same field order as the XML form.
      base.WriteToJSONElem(context);

      JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
      JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
      JSONTools.WriteMandatoryDateTimeInElement(UpdateDate, context, "updateDate");
    }

    /// <summary>
    /// Deserialization function.
    /// </summary>
    /// <param name="context">The deserialization context.</param>
    public override void ReadFromJSON(DeserializationContext context)
    {
      // Runs to the closing brace so that all levels' properties are dispatched.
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
      // Inherited properties are handled first, including the code.
      if (base.ReadFromJSONElem(context))
        return true;

      String name = context.JsonTextReader.Value.ToString();
      switch(name)
      {
        case "state":
          // Steps onto the value before the object reader starts.
          context.JsonTextReader.Read();
          State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
          break;
        case "creationDate":
          // The date reader takes the value itself, unlike the object readers, which need the
          // extra Read first.
          CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
          break;
        case "updateDate":
          UpdateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
          break;
        default:
          return false;
      }

      return true;
    }

    #endregion
  }
}
