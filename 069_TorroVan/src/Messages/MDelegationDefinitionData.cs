/*
 * Holds a delegation definition: two optional MCode supervisors, lists of localized labels and
 * descriptions, four lists of MCode (operator users and groups, substitute users and groups), and
 * the Isself flag. It converts all of these to and from XML and JSON. The single fields go through
 * XMLTools or JSONTools. Each list is written as a wrapper element or array whose items are
 * written by the item's own WriteToXML or WriteToJSON, and it is read back through ListTools with
 * the matching item tag. Reading dispatches by name through ReadFromXMLElem or ReadFromJSONElem,
 * and writing always emits every list, even an empty one.
 */
namespace TorroVan.Messages
{
  using System;
  using System.Xml;
  using myLib = TorroVan;
  using System.Collections.Generic;
  using System.Diagnostics.CodeAnalysis;
  using ZalmeZa.Tools;
  using Newtonsoft.Json;

  /// <summary>
  /// The six lists are created at declaration, so a default-constructed instance never has a null
  /// list. The ListTools readers receive these existing instances. SupervisorUser and
  /// SupervisorGroup can be null, and Isself is false until it is set or read.
  /// </summary>
  [Serializable]
  public class MDelegationDefinitionData: myLib.LowLevel.IMessage
  {
    public MCode SupervisorUser;
    public MCode SupervisorGroup;
    public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
    public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
    public IList<MCode> OperatorUsers = new List<MCode>();
    public IList<MCode> OperatorGroups = new List<MCode>();
    public IList<MCode> SubstituteUsers = new List<MCode>();
    public IList<MCode> SubstituteGroups = new List<MCode>();
    public bool Isself;
  
    public MDelegationDefinitionData() 
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Each list gets a new List&lt;T&gt; filled from the source, so adding or removing items in
    /// the copy does not affect the source list. The items themselves are not rebuilt the way the
    /// supervisor MCode fields are. A null list in toCopy makes the List&lt;T&gt; constructor throw
    /// ArgumentNullException.
    /// </summary>
    public MDelegationDefinitionData(MDelegationDefinitionData toCopy) 
    {
      Labels = new List<MLocalizedLabel>(toCopy.Labels);
      Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
      SupervisorUser = toCopy.SupervisorUser != null ? (MCode)Activator.CreateInstance(toCopy.SupervisorUser.GetType(), toCopy.SupervisorUser) : null;
      SupervisorGroup = toCopy.SupervisorGroup != null ? (MCode)Activator.CreateInstance(toCopy.SupervisorGroup.GetType(), toCopy.SupervisorGroup) : null;
      OperatorUsers = new List<MCode>(toCopy.OperatorUsers);
      OperatorGroups = new List<MCode>(toCopy.OperatorGroups);
      SubstituteUsers = new List<MCode>(toCopy.SubstituteUsers);
      SubstituteGroups = new List<MCode>(toCopy.SubstituteGroups);
      Isself = toCopy.Isself;
    }

    /// <summary>
    /// InitializeSpecificFields sets nothing here, so Initialize leaves the lists and fields
    /// untouched.
    /// </summary>
    public virtual void Initialize() 
    {
      InitializeSpecificFields();
    }  
  
    private void InitializeSpecificFields() 
    {
    }

    /// <summary>
    /// The reader must be on this message's start element. startDepth is the depth of the direct
    /// children, such as labels or supervisorUser. An empty element is returned from at once
    /// because it has no end tag to stop the loop.
    /// </summary>
    public virtual void ReadFromXML(LowLevel.DeserializationContext context)
    {   
      int startDepth = context.XmlTextReader.Depth+1;      
      if (context.XmlTextReader.IsEmptyElement)
        return;
      while (true) {
        context.XmlTextReader.Read();
        // Only element children at startDepth are dispatched. List items such as label are deeper
        // and are left to ListTools within the call for their wrapper. The unknown-tag warning is
        // recorded while the tag name is pushed onto the ErrorBag context.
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
    /// List wrappers are handled by ListTools, which receives the field's list, the item tag name
    /// and the item type. For example, labels holds label items of type MLocalizedLabel. The single
    /// fields are read as objects compatible with MCode, and Isself uses the mandatory bool helper.
    /// Any other name returns false.
    /// </summary>
    protected virtual bool ReadFromXMLElem(LowLevel.DeserializationContext context)
    {
      switch (context.XmlTextReader.Name)
      {
        case "labels":
          ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
          return true;
        case "descriptions":
          ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
          return true;
        case "supervisorUser":
          SupervisorUser = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "supervisorGroup":
          SupervisorGroup = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "operatorUsers":
          ListTools<MCode>.ReadListInElement(OperatorUsers, context, "operatorUser", typeof(MCode));
          return true;
        case "operatorGroups":
          ListTools<MCode>.ReadListInElement(OperatorGroups, context, "operatorGroup", typeof(MCode));
          return true;
        case "substituteUsers":
          ListTools<MCode>.ReadListInElement(SubstituteUsers, context, "substituteUser", typeof(MCode));
          return true;
        case "substituteGroups":
          ListTools<MCode>.ReadListInElement(SubstituteGroups, context, "substituteGroup", typeof(MCode));
          return true;
        case "isself":
          Isself = XMLTools.ReadMandatoryBoolInElement(context);
          return true;
        default:
          return false;
      }
    }  
    
    /// <summary>
    /// The element is opened with rootTagOverride, or with the class name when that is null.
    /// sdstype, set to the runtime type's short Name, is written only when defaultType is non-null
    /// and not equal to that type.
    /// </summary>
    public virtual void WriteToXML(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MDelegationDefinitionData");
      }

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    /// <summary>
    /// Every list wrapper is written even when the list is empty. With XmlWriter, an empty Labels
    /// then comes out as &lt;labels /&gt;. Each item is written under its singular tag with its
    /// declared list type as the default type, so a subclass item gets its own sdstype attribute.
    /// Items must not be null, because each item's own WriteToXML is called.
    /// </summary>
    protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
    {
      context.XmlTextWriter.WriteStartElement("labels");  
      foreach (MLocalizedLabel cur_label in Labels)
      {
        cur_label.WriteToXML(context, "label", typeof(MLocalizedLabel));
      }
      context.XmlTextWriter.WriteEndElement();
      context.XmlTextWriter.WriteStartElement("descriptions");  
      foreach (MLocalizedDescription cur_description in Descriptions)
      {
        cur_description.WriteToXML(context, "description", typeof(MLocalizedDescription));
      }
      context.XmlTextWriter.WriteEndElement();
      // The supervisor fields sit between the text lists and the operator lists. The reader
      // dispatches by name, so this order is not required when reading.
      XMLTools.WriteMessageInElement(SupervisorUser, context, "supervisorUser", typeof(MCode));
      XMLTools.WriteMessageInElement(SupervisorGroup, context, "supervisorGroup", typeof(MCode));
      context.XmlTextWriter.WriteStartElement("operatorUsers");  
      foreach (MCode cur_operatorUser in OperatorUsers)
      {
        cur_operatorUser.WriteToXML(context, "operatorUser", typeof(MCode));
      }
      context.XmlTextWriter.WriteEndElement();
      context.XmlTextWriter.WriteStartElement("operatorGroups");  
      foreach (MCode cur_operatorGroup in OperatorGroups)
      {
        cur_operatorGroup.WriteToXML(context, "operatorGroup", typeof(MCode));
      }
      context.XmlTextWriter.WriteEndElement();
      context.XmlTextWriter.WriteStartElement("substituteUsers");  
      foreach (MCode cur_substituteUser in SubstituteUsers)
      {
        cur_substituteUser.WriteToXML(context, "substituteUser", typeof(MCode));
      }
      context.XmlTextWriter.WriteEndElement();
      context.XmlTextWriter.WriteStartElement("substituteGroups");  
      foreach (MCode cur_substituteGroup in SubstituteGroups)
      {
        cur_substituteGroup.WriteToXML(context, "substituteGroup", typeof(MCode));
      }
      context.XmlTextWriter.WriteEndElement();
      // Isself is always written, including when it is false.
      XMLTools.WriteMandatoryBoolInElement(Isself, context, "isself");
    }

    /// <summary>
    /// This overload writes an unnamed object, which is how each list item below is emitted inside
    /// its array. The overload with rootTagOverride writes a named property instead.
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
        context.JsonTextWriter.WritePropertyName("MDelegationDefinitionData");
      }
      context.JsonTextWriter.WriteStartObject();

      if (defaultType != null && !defaultType.Equals(GetType())) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    /// <summary>
    /// Each list becomes a named array, written even when it is empty; for example, no labels gives
    /// "labels": []. Items are written as unnamed objects with the declared item type as the
    /// default type, and a null item would fail when its WriteToJSON is called.
    /// </summary>
    protected virtual void WriteToJSONElem(LowLevel.SerializationContext context)
    {
      context.JsonTextWriter.WritePropertyName("labels");  
      context.JsonTextWriter.WriteStartArray();
      foreach (MLocalizedLabel cur_label in Labels)
      {
        cur_label.WriteToJSON(context, typeof(MLocalizedLabel));
      }
      context.JsonTextWriter.WriteEndArray();
      context.JsonTextWriter.WritePropertyName("descriptions");  
      context.JsonTextWriter.WriteStartArray();
      foreach (MLocalizedDescription cur_description in Descriptions)
      {
        cur_description.WriteToJSON(context, typeof(MLocalizedDescription));
      }
      context.JsonTextWriter.WriteEndArray();
      JSONTools.WriteMessageInElement(SupervisorUser, context, "supervisorUser", typeof(MCode));
      JSONTools.WriteMessageInElement(SupervisorGroup, context, "supervisorGroup", typeof(MCode));
      context.JsonTextWriter.WritePropertyName("operatorUsers");  
      context.JsonTextWriter.WriteStartArray();
      foreach (MCode cur_operatorUser in OperatorUsers)
      {
        cur_operatorUser.WriteToJSON(context, typeof(MCode));
      }
      context.JsonTextWriter.WriteEndArray();
      context.JsonTextWriter.WritePropertyName("operatorGroups");  
      context.JsonTextWriter.WriteStartArray();
      foreach (MCode cur_operatorGroup in OperatorGroups)
      {
        cur_operatorGroup.WriteToJSON(context, typeof(MCode));
      }
      context.JsonTextWriter.WriteEndArray();
      context.JsonTextWriter.WritePropertyName("substituteUsers");  
      context.JsonTextWriter.WriteStartArray();
      foreach (MCode cur_substituteUser in SubstituteUsers)
      {
        cur_substituteUser.WriteToJSON(context, typeof(MCode));
      }
      context.JsonTextWriter.WriteEndArray();
      context.JsonTextWriter.WritePropertyName("substituteGroups");  
      context.JsonTextWriter.WriteStartArray();
      foreach (MCode cur_substituteGroup in SubstituteGroups)
      {
        cur_substituteGroup.WriteToJSON(context, typeof(MCode));
      }
      context.JsonTextWriter.WriteEndArray();
      // The flag is written whatever its value, so false appears explicitly.
      JSONTools.WriteMandatoryBoolInElement(Isself, context, "isself");
    }

    /// <summary>
    /// Loops until an EndObject token. Unknown properties are skipped together with their whole
    /// value, with no warning, and the Read at the end of each pass moves to the next token.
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
      // List cases pass the reader to ListTools while it is still on the property name, together
      // with the existing list and the item tag and type. Only the supervisor cases call Read
      // first to move onto the value. Isself is read by the mandatory bool helper from the
      // property name as well.
      switch (context.JsonTextReader.Value.ToString()) {
        case "labels":
          ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
          return true;
        case "descriptions":
          ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
          return true;
        case "supervisorUser":
          context.JsonTextReader.Read();
          SupervisorUser = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "supervisorGroup":
          context.JsonTextReader.Read();
          SupervisorGroup = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        case "operatorUsers":
          ListTools<MCode>.ReadListInJsonElement(OperatorUsers, context, "operatorUser", typeof(MCode));
          return true;
        case "operatorGroups":
          ListTools<MCode>.ReadListInJsonElement(OperatorGroups, context, "operatorGroup", typeof(MCode));
          return true;
        case "substituteUsers":
          ListTools<MCode>.ReadListInJsonElement(SubstituteUsers, context, "substituteUser", typeof(MCode));
          return true;
        case "substituteGroups":
          ListTools<MCode>.ReadListInJsonElement(SubstituteGroups, context, "substituteGroup", typeof(MCode));
          return true;
        case "isself":
          Isself = JSONTools.ReadMandatoryBoolInElement(context);
          return true;
        default:
          return false;
      }
    }
  }
}
