using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
  /// <summary>
  /// Access Control list instance data
  /// </summary>
  [Serializable]
  public class MAccessControlListInstanceData : IMessage
  {
    #region Fields
    /// <summary>
    /// The code of the545Part4 base library containing this access control list instance
    /// In a ModelView this code has more specific use cases as decribed in 545Part.
    /// </summary>
    public MCode Acl;
    
    /// <summary>Roles</summary>
    public IList<MAccessControlListRoleInstance> Roles = new List<MAccessControlListRoleInstance>();
    #endregion Fields

    #region Initialization
    /// <summary>
    /// Default constructor setting all values to null
    /// </summary>
    public MAccessControlListInstanceData()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Copy Constructor, performing a deep copy of all nested message fields.
    /// </summary>
    /// <param name="toCopy">object to copy</param>
    public MAccessControlListInstanceData(MAccessControlListInstanceData toCopy)
    {
      // The copy goes through the copy constructor of Acl's runtime type, so the concrete MCode
      // subclass is kept. A null Acl stays null.
      Acl = toCopy.Acl != null ? (MCode)Activator.CreateInstance(toCopy.Acl.GetType(), new object[] { toCopy.Acl }) : null;
      // A new list is built, so adding or removing roles on the copy leaves the source list
      // unchanged.
      Roles = new List<MAccessControlListRoleInstance>();
      foreach (MAccessControlListRoleInstance entry in toCopy.Roles)
        Roles.Add(entry != null ? (MAccessControlListRoleInstance)Activator.CreateInstance(entry.GetType(), new object[] { entry }) : null);
    }

    /// <summary>
    /// Virtual so that subclasses can chain their own reset after this one.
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
        // Only direct children are dispatched. A shallower node means the end of this element has
        // been passed.
        if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          // The tag name is pushed so that warnings from the child carry its name. It is popped
          // whether or not the tag was known.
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
        // Tag names are case sensitive. A tag that matches no case returns false and is logged as
        // a warning.
        case "acl":
          Acl = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "roles":
          // Entries are read from "role" elements inside "roles" and added to the existing list,
          // not a fresh one.
          ListTools<MAccessControlListRoleInstance>.ReadListInElement(Roles, context, "role", typeof (MAccessControlListRoleInstance));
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
        context.XmlTextWriter.WriteStartElement("MAccessControlListInstanceData");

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
      // "roles" is always written, even when empty, so an empty list still appears as an element.
      XMLTools.WriteMessageInElement(this.Acl, context, "acl", typeof(MCode));
      context.XmlTextWriter.WriteStartElement("roles");
      foreach (MAccessControlListRoleInstance entry in Roles)
        entry.WriteToXML(context, "role", typeof(MAccessControlListRoleInstance));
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
        context.JsonTextWriter.WritePropertyName("MAccessControlListInstanceData");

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
      JSONTools.WriteMessageInElement(this.Acl, context, "acl", typeof(MCode));

      // Roles are written as a plain JSON array. Each entry names its own type only when it is a
      // subclass of the role instance.
      context.JsonTextWriter.WritePropertyName("roles");
      context.JsonTextWriter.WriteStartArray();
      foreach (MAccessControlListRoleInstance entry in Roles)
        entry.WriteToJSON(context, typeof(MAccessControlListRoleInstance));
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
        case "acl":
          // Moves from the property name to its value before the object is read.
          context.JsonTextReader.Read();
          Acl = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "roles":
          // Entries are added to the existing Roles list.
          ListTools<MAccessControlListRoleInstance>.ReadListInJsonElement(Roles, context, "role", typeof(MAccessControlListRoleInstance));
          return true;
      }
      return false;
    }
    #endregion JSON BODY
  }
}
