/*
 * Holds filters for searching delegation definitions, on top of MSearchCriteria, and moves them
 * through XML and JSON. Three text filters and three MCode references are matched by name in
 * ReadFromXMLElem or ReadFromJSONElem after MSearchCriteria has had first chance at each name.
 * They are written in a fixed order after the base fields. The sort-column constants and their
 * array are neither written nor read here. Copies keep the strings by reference and rebuild each
 * MCode from its runtime type.
 */
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [System.Serializable]
  public class MDelegationDefinitionSearchCriteria : MSearchCriteria
  {
    /// <summary>
    /// Being const, these values are compiled into any code that uses them.
    /// </summary>
    public const string SORTING_SORTCOLUMN_CODE = "CODE";
    public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
    public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
    /// <summary>
    /// An instance field, neither static nor readonly, so each object builds its own array of the
    /// three constants in code, label, description order. It is not part of the XML or JSON output.
    /// </summary>
    public string[] ALL_SORTING_SORTCOLUMN = new string[] {
  MDelegationDefinitionSearchCriteria.SORTING_SORTCOLUMN_CODE,
  MDelegationDefinitionSearchCriteria.SORTING_SORTCOLUMN_LABEL,
  MDelegationDefinitionSearchCriteria.SORTING_SORTCOLUMN_DESCRIPTION
};
    
    /// <summary>
    /// Optional text filters, each handled by the optional-string helpers of XMLTools and JSONTools
    /// under a camel-case name such as "codeContaining".
    /// </summary>
    public string CodeContaining;
    
    public string LabelContaining;
    
    public string DescriptionContaining;
    
    /// <summary>
    /// Each MCode reference is copied, written and read on its own; the copy constructor keeps a
    /// null one as null.
    /// </summary>
    public MCode Supervisor;
    
    public MCode Operator;
    
    public MCode Substitute;

    public MDelegationDefinitionSearchCriteria()
    {
      InitializeSpecificFields();
    }
    
    public MDelegationDefinitionSearchCriteria(MDelegationDefinitionSearchCriteria toCopy) : base(toCopy)
    {
      // Strings are immutable in .NET, so sharing the references gives the copy values that cannot
      // change under it.
      CodeContaining = toCopy.CodeContaining;
      LabelContaining = toCopy.LabelContaining;
      DescriptionContaining = toCopy.DescriptionContaining;
      // Each MCode is re-created from its own runtime type through a constructor taking the source
      // object, so subclasses survive the copy; null stays null.
      Supervisor = toCopy.Supervisor != null ? (MCode)System.Activator.CreateInstance(toCopy.Supervisor.GetType(), new object[] { toCopy.Supervisor }) : null;
      Operator = toCopy.Operator != null ? (MCode)System.Activator.CreateInstance(toCopy.Operator.GetType(), new object[] { toCopy.Operator }) : null;
      Substitute = toCopy.Substitute != null ? (MCode)System.Activator.CreateInstance(toCopy.Substitute.GetType(), new object[] { toCopy.Substitute }) : null;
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
      // Only direct children are dispatched. For example, a root at depth 1 gives baseDepth 2:
      // <supervisor> at depth 2 is handled, nodes at depth 3 inside it are passed over if left
      // unread, and </root> at depth 1 ends the loop.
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
      // A name that MSearchCriteria accepts never reaches the switch, so a field here sharing a
      // name with one there would not be read.
      if (base.ReadFromXMLElem(context))
        return true;
      
      switch(context.XmlTextReader.Name)
      {
        case "codeContaining":
        {
          // Text filters use ReadOptionalStringInElement and MCode fields use
          // ReadCompatibleObject, matching the helpers chosen for each field in WriteToXMLElem.
          CodeContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        }
        case "labelContaining":
        {
          LabelContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        }
        case "descriptionContaining":
        {
          DescriptionContaining = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
          return true;
        }
        case "supervisor":
        {
          Supervisor = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "operator":
        {
          Operator = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "substitute":
        {
          Substitute = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
        context.XmlTextWriter.WriteStartElement("MDelegationDefinitionSearchCriteria");
      
      // For example, a subclass instance written with defaultType
      // MDelegationDefinitionSearchCriteria gets sdstype set to the subclass name. An exact match
      // writes none.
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
      
      // Child order is the base fields, then the three text filters, then supervisor, operator and
      // substitute. Reading matches by name, so input in other orders is accepted too.
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Supervisor, context, "supervisor", typeof(MCode));
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Substitute, context, "substitute", typeof(MCode));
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
        context.JsonTextWriter.WritePropertyName("MDelegationDefinitionSearchCriteria");
      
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
      
      // Same field names and order as the XML writer above.
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Supervisor, context, "supervisor", typeof(MCode));
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Substitute, context, "substitute", typeof(MCode));
    }
    
    public override void ReadFromJSON(DeserializationContext context)
    {
      // Leaves the reader on this object's EndObject. Only PropertyName tokens trigger work; any
      // other token is stepped over by the Read at the end.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            // An unrecognised property's value, nested or not, is skipped in one step so its inner
            // names are not taken for fields of this object.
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
        case "codeContaining":
        {
          // Called with the reader still on the property name, unlike the MCode cases below, which
          // first move onto the value.
          CodeContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        }
        case "labelContaining":
        {
          LabelContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        }
        case "descriptionContaining":
        {
          DescriptionContaining = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
          return true;
        }
        case "supervisor":
        {
          // Moves onto the value token before the object reader runs.
          context.JsonTextReader.Read();
          Supervisor = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "operator":
        {
          context.JsonTextReader.Read();
          Operator = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        case "substitute":
        {
          context.JsonTextReader.Read();
          Substitute = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
          return true;
        }
        default:
          return false;
      }
    }
  }
}
