using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Access Control list instance information
  /// </summary>
  [Serializable]
  public class MAccessControlListInstanceInfo : MAccessControlListInstanceData
  {
    #region Fields
    
    /// <summary>
    /// Code used in models to identify "local" instances of Access Control List
    /// </summary>
    public MCode Code;
    #endregion Fields

    #region Initialization
    /// <summary>
    /// Default constructor setting all values to null
    /// </summary>
    public MAccessControlListInstanceInfo()
    {
      // Runs this class's own field setup after the base constructor has set up Acl and Roles.
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy Constructor, performing a deep copy of all nested message fields.
    /// </summary>
    /// <param name="toCopy">object to copy</param>
    public MAccessControlListInstanceInfo(MAccessControlListInstanceInfo toCopy)
      : base(toCopy)
    {
      // The copy goes through the copy constructor of Code's runtime type, so the concrete
      // subclass is kept. A null Code stays null.
      Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }) : null;
    }

    /// <summary>
    /// Calls the base first so Acl and Roles are reset before Code.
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
      int initialDepth = context.XmlTextReader.Depth + 1; // we are already within the element
      // A self-closing element has no end tag. Reading on would consume the next sibling.
      if (context.XmlTextReader.IsEmptyElement)
        return;
      // loop 
      while (context.XmlTextReader.Read())
      {
        // Only direct children are dispatched. A shallower node means this element has ended.
        if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context))
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < initialDepth) break;
      }
    }

    /// <summary>
    /// Inherited tags ("acl", "roles") are tried first, so only "code" reaches this switch.
    /// </summary>
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {

      // case sensitive string switch are really fast, so we always use those:
      if (base.ReadFromXMLElem(context))
        return true;
      switch (context.XmlTextReader.Name)
      {
        case "code": 
          Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
        context.XmlTextWriter.WriteStartElement("MAccessControlListInstanceInfo");

      // if a defaultType is given that does not match the actual type, write the type
      if (defaultType != null && !defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

      // now serialize the actual contents of this class
      WriteToXMLElem(context);

      // end the root tag
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Inherited elements are written before "code". The reader matches by name, not by position.
    /// </summary>
    protected override void WriteToXMLElem(SerializationContext context)
    {
      base.WriteToXMLElem(context);
      XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
    }
    #endregion XML

    #region JSON
    /// <summary>
    /// Writes an unnamed object, as used inside arrays.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();

      // quickfix to be able to write default type fallback without implementing the type for this datatype
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        // The runtime type name is written only when it differs from the expected type.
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
        context.JsonTextWriter.WritePropertyName("MAccessControlListInstanceInfo");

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
      JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
    }

    /// <summary>
    /// This method deserializes a message from a string.
    /// </summary>
    /// <param name="context">context for de-serialization.</param>
    public override void ReadFromJSON(DeserializationContext context)
    {
      // Stops at this object's closing brace. An unknown property has its whole value skipped.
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
      // Inherited properties are tried first.
      if (base.ReadFromJSONElem(context))
        return true;
      switch (context.JsonTextReader.Value.ToString())
      {
        case "code":
          // Moves from the property name to its value.
          context.JsonTextReader.Read();
          Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
      }
      return false;
    }
    #endregion JSON BODY
  }
}
