/*
 * Extends MDelegationDefinitionCreateData with a State field and serializes it as "state" in XML
 * and JSON. Each element or property name first goes up the ReadFromXMLElem or ReadFromJSONElem
 * chain. "code" is taken by MDelegationDefinitionCreateData, and only names that it and its bases
 * reject reach the switch here. Write calls chain upward the same way, so "state" is emitted after
 * the inherited fields.
 */
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [System.Serializable]
  public class MDelegationDefinitionInfo : MDelegationDefinitionCreateData
  {
    public MState State;
    
    public MDelegationDefinitionInfo()
    {
      InitializeSpecificFields();
    }
    
    public MDelegationDefinitionInfo(MDelegationDefinitionInfo toCopy) : base(toCopy)
    {
      // Same pattern as Code in the base copy constructor: the runtime type of State is
      // instantiated with the source State as argument, and null is kept as null.
      State = toCopy.State != null ? (MState)System.Activator.CreateInstance(toCopy.State.GetType(), new object[] { toCopy.State }) : null;
    }
    
    public override void Initialize()
    {
      base.Initialize();
      InitializeSpecificFields();
    }
    
    private void InitializeSpecificFields()
    {
    }
    
    public override void ReadFromXML(DeserializationContext context)
    {
      // baseDepth marks the direct children. Nested nodes that a child handler leaves unread fall
      // into neither branch and are passed over while the loop reads on.
      int baseDepth = context.XmlTextReader.Depth + 1;
      
      if (context.XmlTextReader.IsEmptyElement)
        return;
      
      while(true)
      {
        context.XmlTextReader.Read();

        if (context.XmlTextReader.Depth == baseDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          
          if (!ReadFromXMLElem(context))
          {
            // Unknown tags do not stop reading. They leave a warning in the error bag, and their
            // content is passed over by the depth check.
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }
          
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < baseDepth)
        {
          break;
        }
      }
    }
    
    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      // Asks MDelegationDefinitionCreateData first, which in turn asks its own base, so the switch
      // below sees only names none of them accept.
      if (base.ReadFromXMLElem(context))
        return true;
      
      switch(context.XmlTextReader.Name)
      {
        case "state":
        {
          State = (MState)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MState));
          return true;
        }
        default:
          return false;
      }
    }
    
    public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      else
        context.XmlTextWriter.WriteStartElement("MDelegationDefinitionInfo");
      
      // For example, with defaultType MDelegationDefinitionCreateData and this object an
      // MDelegationDefinitionInfo, the attribute carries "MDelegationDefinitionInfo". When
      // defaultType is null or equal to the runtime type, nothing is written.
      if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }
    
    protected override void WriteToXMLElem(SerializationContext context)
    {
      base.WriteToXMLElem(context);
      
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
    }
    
    public override void WriteToJSON(SerializationContext context, System.Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();
      
      if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    /// <summary>
    /// Unlike the overload above, this one first writes a property name, either the override or the
    /// class name, so it fills a slot inside an enclosing object.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MDelegationDefinitionInfo");
      
      context.JsonTextWriter.WriteStartObject();
      
      if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    
    protected override void WriteToJSONElem(SerializationContext context)
    {
      base.WriteToJSONElem(context);
      
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
    }
    
    public override void ReadFromJSON(DeserializationContext context)
    {
      // Stops on the EndObject of this object without consuming it. Tokens other than property
      // names, such as a leading StartObject, are just read past.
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
    
    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      if (base.ReadFromJSONElem(context))
        return true;
      
      switch(context.JsonTextReader.Value.ToString())
      {
        case "state":
        {
          // Steps from the "state" name onto its value before the object reader is called.
          context.JsonTextReader.Read();
          State = (MState)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MState));
          return true;
        }
        default:
          return false;
      }
    }
  }
}
