using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <remarks>
  /// Accesss Control list information
  /// </remarks>
  [Serializable]
  public class MAccessControlListInfo : MAccessControlListCreateData
  {
    #region Fields
    /// <summary>State</summary>
    public MState State;
    #endregion Fields

    #region Initialization
    /// <summary>
    /// Default constructor setting all values to null
    /// </summary>
    public MAccessControlListInfo()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy Constructor, performing a deep copy of all nested message fields.
    /// </summary>
    /// <param name="toCopy">object to copy</param>
    public MAccessControlListInfo(MAccessControlListInfo toCopy)
      : base(toCopy)
    {
      // The copy goes through the copy constructor of State's runtime type, so a subclass of
      // MState stays that subclass. A null State stays null.
      State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), new object[] { toCopy.State }) : null;
    }

    /// <summary>
    /// Calls the base first so inherited fields are reset before this class's own fields.
    /// </summary>
    public override void Initialize()
    {
      base.Initialize();
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }
    #endregion Initialization

    #region XML
    /// <summary>
    /// This method deserializes this message from an xml stream.
    /// </summary>
    /// <param name="context">context for de-serialization.</param>
    public override void ReadFromXML(DeserializationContext context)
    {
      // The reader sits on this message's start tag, so its child elements are one level deeper.
      // Only nodes at that depth are handed to ReadFromXMLElem.
      int initialDepth = context.XmlTextReader.Depth + 1; // we are already within the element
      // A self-closing element has no end tag and no children. Reading on would consume the
      // following sibling.
      if (context.XmlTextReader.IsEmptyElement)
        return;
      // loop 
      while (context.XmlTextReader.Read())
      {
        // Nodes deeper than the children belong to a child already being read and are passed over.
        // A node shallower than the children means this element's end tag has been passed.
        if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          // The tag name is pushed so that a warning raised while reading the child records where
          // it happened. It is popped on every path, including unknown tags.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context))
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < initialDepth) break;
      }
    }

    /// <summary>
    /// Inherited tags are tried first, so a tag the base knows never reaches this switch.
    /// </summary>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {

      // case sensitive string switch are really fast, so we always use those:
      if (base.ReadFromXMLElem(context))
        return true;
      switch (context.XmlTextReader.Name)
      {
        // Tag names are matched case sensitively, so "State" is reported as an unknown tag.
        case "state": 
          State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
          return true;
      }

      return false;
    }

    /// <summary>
    /// This method serializes this message into xml format
    /// </summary>
    /// <param name="context">context for serialization</param>
    /// <param name="rootTagOverride">may be null. Otherwise overrides default root tag.</param>
    /// <param name="defaultType">may be null. Otherwise specifies a default type for the actual message. Allows to omit type attribute.</param>
    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      // it is possible to the write namespaces and the schemaLocation, but in
      // general this is handled by the batcher, so we do not do this here..

      // write the root tag. we use the override, if one was provided:
      if (rootTagOverride != null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MAccessControlListInfo");

      // if a defaultType is given that does not match the actual type, write the type
      if (defaultType != null && !defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

      // now serialize the actual contents of this class
      WriteToXMLElem(context);

      // end the root tag
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Inherited elements are written before "state". The reader matches by name, so element order
    /// does not matter when reading.
    /// </summary>
    protected override void WriteToXMLElem(SerializationContext context)
    {
      base.WriteToXMLElem(context);
      XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
    }
    #endregion XML

    #region JSON
    /// <summary>
    /// Writes an unnamed object, as used for array entries. The other overload writes a property
    /// name before the object.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();

      // quickfix to be able to write default type fallback without implementing the type for this datatype
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        // The runtime type name is written only when it differs from the expected type, so a
        // reader can build the right subclass.
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      this.WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      // write the root tag. we use the override, if one was provided:
      if (rootTagOverride != null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MAccessControlListInfo");

      context.JsonTextWriter.WriteStartObject();

      // quickfix to be able to write default type fallback without implementing the type for this datatype
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      // now serialize the actual contents of this class
      this.WriteToJSONElem(context);

      // end the root tag
      context.JsonTextWriter.WriteEndObject();
    }

    protected override void WriteToJSONElem(SerializationContext context)
    {
      base.WriteToJSONElem(context);
      JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
    }

    /// <summary>
    /// This method deserializes a message from a string.
    /// </summary>
    /// <param name="context">context for de-serialization.</param>
    public override void ReadFromJSON(DeserializationContext context)
    {
      // Starts inside the object and stops at its closing brace. An unknown property has its whole
      // value skipped, so a nested object inside it cannot end the loop early.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
            context.JsonTextReader.Skip();
        }
        context.JsonTextReader.Read();
      }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      if (base.ReadFromJSONElem(context))
        return true;
      // Inherited properties are tried first, as in the XML reader.
      switch (context.JsonTextReader.Value.ToString())
      {
        case "state":
          // Moves from the property name to its value before the object is read.
          context.JsonTextReader.Read();
          State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
          return true;
      }
      return false;
    }
    #endregion JSON BODY
  }
}
