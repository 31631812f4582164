/*
 * Adds a Code field to MDelegationDefinitionData and carries it through XML and JSON. Readers walk
 * the current object's children and pass each name to ReadFromXMLElem or ReadFromJSONElem, which
 * let the base class claim it first and take "code" only if the base declines. Writers open the
 * element or object, add an "sdstype" class name when the runtime type differs from the expected
 * one, then emit the base fields before "code".
 */
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [System.Serializable]
  public class MDelegationDefinitionCreateData : MDelegationDefinitionData
  {
    public MCode Code;
    
    public MDelegationDefinitionCreateData()
    {
      InitializeSpecificFields();
    }
    
    public MDelegationDefinitionCreateData(MDelegationDefinitionCreateData toCopy) : base(toCopy)
    {
      // Builds the copy with Activator from the source's runtime type, passing the source as the
      // sole argument, so an MCode subclass keeps its class; a null Code stays null.
      Code = toCopy.Code != null ? (MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }) : null;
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
      // Children sit one level below the current element. With the root at depth 2, baseDepth is
      // 3: elements at depth 3 are dispatched, deeper nodes are passed over, and the end tag back
      // at depth 2 stops the loop.
      int baseDepth = context.XmlTextReader.Depth + 1;
      
      // A self-closing element has no end tag, so the loop below would read past it into the
      // caller's content.
      if (context.XmlTextReader.IsEmptyElement)
        return;
      
      while(true)
      {
        context.XmlTextReader.Read();

        if (context.XmlTextReader.Depth == baseDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          // Pushed so that the warning below, or any entry made while reading this child, is filed
          // under its tag name.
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
      if (base.ReadFromXMLElem(context))
        return true;
      
      switch(context.XmlTextReader.Name)
      {
        case "code":
        {
          Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
        context.XmlTextWriter.WriteStartElement("MDelegationDefinitionCreateData");
      
      // Written only when an expected type is given and this object is of another class. It has to
      // follow the start tag, before any child element.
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
    
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
    {
      if (rootTagOverride != null)
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      else
        context.JsonTextWriter.WritePropertyName("MDelegationDefinitionCreateData");
      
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
    }
    
    public override void ReadFromJSON(DeserializationContext context)
    {
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // Skip on a property name jumps over its whole value, so the nested content of an
            // unknown property is not read as fields here.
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
          // Moves from the property name onto its value before the object reader runs.
          context.JsonTextReader.Read();
          Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        default:
          return false;
      }
    }
  }
}
