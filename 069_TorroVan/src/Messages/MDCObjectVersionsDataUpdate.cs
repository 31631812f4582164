/*
 * Holds four optional nested messages (VersionToAdd, VersionAdded, VersionToReplace,
 * VersionReplaced) and converts them to and from XML and JSON. WriteToXML and the two WriteToJSON
 * overloads open a wrapper, add an sdstype marker when the runtime class is not the expected one,
 * and pass each field to XMLTools or JSONTools through the matching *Elem method. ReadFromXML and
 * ReadFromJSON walk the children or properties of the current wrapper and pass each name to
 * ReadFromXMLElem or ReadFromJSONElem, which return false for names they do not handle. The *Elem
 * methods are protected virtual, so a derived class can handle extra tags by overriding them.
 */
namespace TorroVan.Messages
{
  using System;
  using System.Xml;
  using myLib = TorroVan;
  using System.Diagnostics.CodeAnalysis;
  using ZalmeZa.Tools;
  using Newtonsoft.Json;

  /// <summary>
  /// Any of the four fields may be null. The copy constructor keeps a null field null, and nothing
  /// here assigns a default.
  /// </summary>
  [Serializable]
  public class MDCObjectVersionsDataUpdate: myLib.LowLevel.IMessage
  {
    public MDCObjectVersionCreateData VersionToAdd;
    public MCode VersionAdded;
    public MDCObjectVersionReplaceData VersionToReplace;
    public MCode VersionReplaced;
  
    public MDCObjectVersionsDataUpdate() 
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Each non-null field is copied by calling, through Activator.CreateInstance, the constructor
    /// of the field's runtime type that accepts an instance of that type. This keeps a subclass
    /// stored in a field the same subclass in the copy. If the runtime type has no such
    /// constructor, CreateInstance throws.
    /// </summary>
    public MDCObjectVersionsDataUpdate(MDCObjectVersionsDataUpdate toCopy) 
    {
      VersionToAdd = toCopy.VersionToAdd != null ? (MDCObjectVersionCreateData)Activator.CreateInstance(toCopy.VersionToAdd.GetType(), toCopy.VersionToAdd) : null;
      VersionAdded = toCopy.VersionAdded != null ? (MCode)Activator.CreateInstance(toCopy.VersionAdded.GetType(), toCopy.VersionAdded) : null;
      VersionToReplace = toCopy.VersionToReplace != null ? (MDCObjectVersionReplaceData)Activator.CreateInstance(toCopy.VersionToReplace.GetType(), toCopy.VersionToReplace) : null;
      VersionReplaced = toCopy.VersionReplaced != null ? (MCode)Activator.CreateInstance(toCopy.VersionReplaced.GetType(), toCopy.VersionReplaced) : null;
    }

    /// <summary>
    /// InitializeSpecificFields sets nothing here, so calling Initialize leaves all four fields as
    /// they are.
    /// </summary>
    public virtual void Initialize() 
    {
      InitializeSpecificFields();
    }  
  
    private void InitializeSpecificFields() 
    {
    }

    /// <summary>
    /// The reader must be on this message's start element. startDepth is the depth of its direct
    /// children: for a wrapper at depth 2, the children are at depth 3. An empty element such as
    /// &lt;MDCObjectVersionsDataUpdate /&gt; has no children and no end tag, so returning at once
    /// stops the loop from running on into the siblings that follow.
    /// </summary>
    public virtual void ReadFromXML(LowLevel.DeserializationContext context)
    {   
      int startDepth = context.XmlTextReader.Depth+1;      
      if (context.XmlTextReader.IsEmptyElement)
        return;
      while (true) {
        context.XmlTextReader.Read();
        // Only element nodes at exactly startDepth are dispatched. Deeper nodes, text and end tags
        // are passed over, and this is also how the contents of an unknown child are skipped after
        // ReadFromXMLElem returns false. The tag name is pushed onto the ErrorBag context while
        // the child is read and popped afterwards.
        if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          var b = ReadFromXMLElem(context);
          if (!b) {
            context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        } else if (context.XmlTextReader.Depth < startDepth) {
          break;
        }
      }
    }
    
    /// <summary>
    /// Returns true only for the four known tag names. Each is read as an object compatible with
    /// the field's declared type. Dispatch is by name, so the order of the children does not
    /// matter, and a repeated tag overwrites the value read earlier.
    /// </summary>
    protected virtual bool ReadFromXMLElem(LowLevel.DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "versionToAdd":
          VersionToAdd = (MDCObjectVersionCreateData)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectVersionCreateData));
          return true;
        case "versionAdded":
          VersionAdded = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "versionToReplace":
          VersionToReplace = (MDCObjectVersionReplaceData)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MDCObjectVersionReplaceData));
          return true;
        case "versionReplaced":
          VersionReplaced = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        default:
          return false;
      }
    }  
    
    /// <summary>
    /// The element is opened with rootTagOverride, or with the class name when that is null.
    /// sdstype is written only when defaultType is given and differs from the runtime type. For
    /// example, a subclass written where MDCObjectVersionsDataUpdate is expected gets sdstype set
    /// to the subclass's short Name, not its full name.
    /// </summary>
    public virtual void WriteToXML(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MDCObjectVersionsDataUpdate");
      }

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
    {  
      // Each field is passed with its declared type as the default type, in a fixed order that the
      // reader does not depend on.
      XMLTools.WriteMessageInElement(VersionToAdd, context, "versionToAdd", typeof(MDCObjectVersionCreateData));
      XMLTools.WriteMessageInElement(VersionAdded, context, "versionAdded", typeof(MCode));
      XMLTools.WriteMessageInElement(VersionToReplace, context, "versionToReplace", typeof(MDCObjectVersionReplaceData));
      XMLTools.WriteMessageInElement(VersionReplaced, context, "versionReplaced", typeof(MCode));
    }

    /// <summary>
    /// This overload writes an unnamed object, the form used for array items. The overload below
    /// first writes a property name, so the object becomes a property of an enclosing object.
    /// </summary>
    public virtual  void WriteToJSON(LowLevel.SerializationContext context, Type defaultType) {
      context.JsonTextWriter.WriteStartObject();

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    public virtual  void WriteToJSON(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MDCObjectVersionsDataUpdate");
      }
      context.JsonTextWriter.WriteStartObject();

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(LowLevel.SerializationContext context) {   
      JSONTools.WriteMessageInElement(VersionToAdd, context, "versionToAdd", typeof(MDCObjectVersionCreateData));
      JSONTools.WriteMessageInElement(VersionAdded, context, "versionAdded", typeof(MCode));
      JSONTools.WriteMessageInElement(VersionToReplace, context, "versionToReplace", typeof(MDCObjectVersionReplaceData));
      JSONTools.WriteMessageInElement(VersionReplaced, context, "versionReplaced", typeof(MCode));
    }

    /// <summary>
    /// Loops until the current token is an EndObject. If the method is called on this message's
    /// StartObject, the first pass simply reads past it. A property name that ReadFromJSONElem
    /// rejects is skipped with the reader's Skip, which passes over the property's value together
    /// with any nested object or array. Unlike the XML path, no warning is logged for it.
    /// </summary>
    public virtual  void ReadFromJSON(LowLevel.DeserializationContext context)	{
      while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if(!ReadFromJSONElem(context))
          {
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }

    protected virtual bool ReadFromJSONElem(LowLevel.DeserializationContext context)
    { 
      // While the reader is on a PropertyName token, Value holds the name. For a known name, Read
      // moves the reader onto the value before ReadCompatibleObject reads it. A repeated property
      // overwrites the value read earlier.
      switch (context.JsonTextReader.Value.ToString()) {
        case "versionToAdd":
          context.JsonTextReader.Read();
          VersionToAdd = (MDCObjectVersionCreateData) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectVersionCreateData));
          return true;
        case "versionAdded":
          context.JsonTextReader.Read();
          VersionAdded = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "versionToReplace":
          context.JsonTextReader.Read();
          VersionToReplace = (MDCObjectVersionReplaceData) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectVersionReplaceData));
          return true;
        case "versionReplaced":
          context.JsonTextReader.Read();
          VersionReplaced = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        default:
          return false;
      }
    }
  }
}
