using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Access Control List Role
  /// </summary>
  [Serializable]
  public class MAccessControlListRole : IMessage
  {
    #region Fields
    /// <summary>
    /// If the role is specified in the Part 4 library the code may be null.
    /// In this case, the system refers to a concept that SHALL be specified in the
    /// Part 4 library. If a flavor of the access control has product specific additional
    /// roles, these roles MAY have a code.
    /// </summary>
    public MCode Code = null;
    
    /// <summary>Human readable labels</summary>
    public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
    
    /// <summary>Human readable descriptions</summary>
    public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
    #endregion Fields

    #region Initialization
    /// <summary>
    /// Default constructor setting all values to null
    /// </summary>
    public MAccessControlListRole()
    {
      // The fields already hold a null Code and empty label and description lists, not nulls.
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy Constructor, performing a deep copy of all nested message fields.
    /// </summary>
    /// <param name="toCopy">object to copy</param>
    public MAccessControlListRole(MAccessControlListRole toCopy)
    {
      // The copy goes through the copy constructor of Code's runtime type, so the concrete
      // subclass is kept. A null Code stays null.
      Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }) : null;
      // New lists are built, so adding or removing entries on the copy leaves the source lists
      // unchanged.
      Labels = new List<MLocalizedLabel>();
      foreach (MLocalizedLabel entry in toCopy.Labels)
        Labels.Add(entry != null ? (MLocalizedLabel)Activator.CreateInstance(entry.GetType(), new object[] { entry }) : null);
      Descriptions = new List<MLocalizedDescription>();
      foreach (MLocalizedDescription entry in toCopy.Descriptions)
        Descriptions.Add(entry != null ? (MLocalizedDescription)Activator.CreateInstance(entry.GetType(), new object[] { entry }) : null);
    }

    /// <summary>
    /// Virtual so that subclasses can chain their own reset.
    /// </summary>
    public virtual void Initialize()
    {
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
    public virtual void ReadFromXML(DeserializationContext context)
    {
      // The reader sits on this message's start tag, so its child elements are one level deeper.
      int initialDepth = context.XmlTextReader.Depth + 1; // we are already within the element
      // A self-closing element has no children and no end tag. Reading on would consume the next
      // sibling.
      if (context.XmlTextReader.IsEmptyElement)
        return;
      // loop 
      while (context.XmlTextReader.Read())
      {
        // Only direct children are dispatched. A shallower node means this element's end has been
        // passed.
        if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          // The tag name is pushed so warnings from the child carry its name. It is popped on
          // every path.
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context))
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < initialDepth) break;
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        // Tag names are case sensitive. Any other tag returns false and is logged as a warning.
        case "code":
          Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "labels":
          // Entries are read from "label" elements and added to the existing Labels list.
          ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof (MLocalizedLabel));
          return true;
        case "descriptions":
          // Entries are read from "description" elements and added to the existing Descriptions
          // list.
          ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof (MLocalizedDescription));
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
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      // it is possible to the write namespaces and the schemaLocation, but in
      // general this is handled by the batcher, so we do not do this here..

      // write the root tag. we use the override, if one was provided:
      if (rootTagOverride != null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MAccessControlListRole");

      // if a defaultType is given that does not match the actual type, write the type
      if (defaultType != null && !defaultType.Equals(GetType()))
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

      // now serialize the actual contents of this class
      WriteToXMLElem(context);

      // end the root tag
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      // "labels" and "descriptions" are always written, even when empty.
      XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
      context.XmlTextWriter.WriteStartElement("labels");
      foreach (MLocalizedLabel entry in Labels)
        entry.WriteToXML(context, "label", typeof(MLocalizedLabel));
      context.XmlTextWriter.WriteEndElement();
      context.XmlTextWriter.WriteStartElement("descriptions");
      foreach (MLocalizedDescription entry in Descriptions)
        entry.WriteToXML(context, "description", typeof(MLocalizedDescription));
      context.XmlTextWriter.WriteEndElement();
    }
    #endregion XML

    #region JSON
    /// <summary>
    /// Writes an unnamed object, as used for array entries. The other overload writes a property
    /// name first.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();

      // quickfix to be able to write default type fallback without implementing the type for this datatype
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        // The runtime type name is written only when it differs from the expected type, so the
        // reader can build the right subclass.
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      this.WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      // write the root tag. we use the override, if one was provided:
      if (rootTagOverride != null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MAccessControlListRole");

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
    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));

      // Labels and descriptions are plain JSON arrays. Each entry names its own type only when it
      // is a subclass.
      context.JsonTextWriter.WritePropertyName("labels");
      context.JsonTextWriter.WriteStartArray();
      foreach (MLocalizedLabel entry in Labels)
        entry.WriteToJSON(context, typeof(MLocalizedLabel));
      context.JsonTextWriter.WriteEndArray();

      context.JsonTextWriter.WritePropertyName("descriptions");
      context.JsonTextWriter.WriteStartArray();
      foreach (MLocalizedDescription entry in Descriptions)
        entry.WriteToJSON(context, typeof(MLocalizedDescription));
      context.JsonTextWriter.WriteEndArray();

    }

    /// <summary>
    /// This method deserializes a message from a string.
    /// </summary>
    /// <param name="context">context for de-serialization.</param>
    public virtual void ReadFromJSON(DeserializationContext context)
    {
      // Starts inside the object and stops at its closing brace. An unknown property has its whole
      // value skipped, so its nested objects cannot end the loop.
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

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {

      // Property names are matched case sensitively.
      switch (context.JsonTextReader.Value.ToString())
      {
        case "code":
          // Moves from the property name to its value before the object is read.
          context.JsonTextReader.Read();
          Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "labels":
          // Entries are added to the existing Labels list.
          ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
          return true;
        case "descriptions":
          // Entries are added to the existing Descriptions list.
          ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
          return true;
      }
      return false;
    }
    #endregion JSON BODY
  }
}
