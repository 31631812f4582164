/*
 * Adds Code, Supervisor and a CreationDate to MDelegationData and moves them through XML and JSON.
 * Each reader walks the current object's children and gives each name to MDelegationData's handler
 * first, then to the switch here. Names neither knows draw a warning in XML or are skipped in
 * JSON. Writers emit the base fields, then code, supervisor and creationDate in that order.
 * CreationDate goes through the mandatory-date helpers, while the two MCode fields go through the
 * message helpers.
 */
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [System.Serializable]
  public class MDelegationInfo : MDelegationData
  {
    public MCode Code;
    
    public MCode Supervisor;
    
    /// <summary>
    /// A value type, so it is never null. It keeps its default value unless "creationDate" is read
    /// or it is assigned.
    /// </summary>
    public System.DateTime CreationDate;

    public MDelegationInfo()
    {
      InitializeSpecificFields();
    }
    
    public MDelegationInfo(MDelegationInfo toCopy) : base(toCopy)
    {
      // Both MCode fields are re-created from their runtime types with the source as the
      // constructor argument; null stays null.
      Code = toCopy.Code != null ? (MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }) : null;
      Supervisor = toCopy.Supervisor != null ? (MCode)System.Activator.CreateInstance(toCopy.Supervisor.GetType(), new object[] { toCopy.Supervisor }) : null;
      // DateTime is a struct, so plain assignment copies the value.
      CreationDate = toCopy.CreationDate;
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
      // For example, a root at depth 0 gives baseDepth 1. <code>, <supervisor> and <creationDate>
      // at depth 1 are dispatched, deeper nodes left unread are passed over, and the closing root
      // tag at depth 0 ends the loop.
      int baseDepth = context.XmlTextReader.Depth + 1;
      
      // An empty root has no end tag, so returning here keeps the loop from reading into the
      // content that follows.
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
      // MDelegationData sees each name first; only the names it rejects reach the switch below.
      if (base.ReadFromXMLElem(context))
        return true;
      
      switch(context.XmlTextReader.Name)
      {
        case "code":
        {
          Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "supervisor":
        {
          Supervisor = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "creationDate":
        {
          // Uses the mandatory-date helper, matching WriteMandatoryDateInElement in the writer.
          CreationDate = ZalmeZa.Tools.XMLTools.ReadMandatoryDateInElement(context);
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
        context.XmlTextWriter.WriteStartElement("MDelegationInfo");
      
      // With a null defaultType, no sdstype attribute is written, whatever the runtime type.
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
      
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Supervisor, context, "supervisor", typeof(MCode));
      // Written after code and supervisor. The read side matches by name, so this order is not
      // needed for reading back.
      ZalmeZa.Tools.XMLTools.WriteMandatoryDateInElement(CreationDate, context, "creationDate");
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
    /// Property-name form: writes the override or "MDelegationInfo" as the name, then the same
    /// object body as the bare overload.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MDelegationInfo");
      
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
      
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Supervisor, context, "supervisor", typeof(MCode));
      ZalmeZa.Tools.JSONTools.WriteMandatoryDateInElement(CreationDate, context, "creationDate");
    }
    
    public override void ReadFromJSON(DeserializationContext context)
    {
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // Skip on a property name also passes over its value, so unknown nested objects are
            // dropped whole.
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
        case "code":
        {
          // MCode values need the reader moved from the name onto the value first.
          context.JsonTextReader.Read();
          Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "supervisor":
        {
          context.JsonTextReader.Read();
          Supervisor = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "creationDate":
        {
          // No Read before the date helper, as with text fields, so it starts on the property
          // name.
          CreationDate = ZalmeZa.Tools.JSONTools.ReadMandatoryDateInElement(context);
          return true;
        }
        default:
          return false;
      }
    }
  }
}
