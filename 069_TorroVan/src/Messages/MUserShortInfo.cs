/*
 * A message that extends MUserBaseInfo with a single nested MUserBaseData field, Data, and
 * supports copy construction and XML/JSON round-tripping. Every read and write path hands the
 * inherited fields to the base class first and then handles Data under the element or property
 * name 'data'. Reading looks up each child element or JSON property by name, and it warns about or
 * skips names that neither this class nor the base knows.
 */
using TorroVan.LowLevel;
using System;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  [Serializable]
  public class MUserShortInfo : MUserBaseInfo
  {
       
    /// <summary>
    /// May be null: the copy constructor then keeps it null instead of cloning, and the writers
    /// hand it to WriteMessageInElement unchanged.
    /// </summary>
    public MUserBaseData                   Data;

    public MUserShortInfo()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// base(toCopy) copies the inherited fields. Data is cloned through the constructor of its
    /// runtime type that takes a Data instance, so a subclass of MUserBaseData stays that subclass.
    /// </summary>
    public MUserShortInfo(MUserShortInfo toCopy)
      : base(toCopy)
    {
            
      Data = toCopy.Data != null ? (MUserBaseData)Activator.CreateInstance(toCopy.Data.GetType(), toCopy.Data) : null;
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
      Int32 sdsDepth;
      sdsDepth = context.XmlTextReader.Depth + 1;

      // An empty element leaves Data and the inherited fields as they were; without this return
      // the loop would read into the next sibling.
      if (context.XmlTextReader.IsEmptyElement) return;

      while (true)
      {
        context.XmlTextReader.Read();
        // Only direct children at depth sdsDepth are handled; the loop ends at the first shallower
        // node, which is this element's end tag.
        if (context.XmlTextReader.Depth == sdsDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);

          if (!ReadFromXMLElem(context))
          {
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
          }

          context.ErrorBag.PopContext();

        }
        else if (context.XmlTextReader.Depth < sdsDepth)
        {
          break;
        }
      }

    }

    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      // If the base class claims the tag, 'data' is never checked. A false result makes
      // ReadFromXML log an 'Unknown tag read' warning.
      if (base.ReadFromXMLElem(context)) return true;
      switch (context.XmlTextReader.Name)
      {
        case "data": Data = (MUserBaseData)XMLTools.ReadCompatibleObject(context, typeof(MUserBaseData)); break;
        default: return false;
      }
      return true;
    }

    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement(@"MUserShortInfo");
      }
      
      // sdstype is written only when the runtime type differs from the expected one. It comes
      // before any child content, as XmlWriter requires.
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }

      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }
    
    protected override void WriteToXMLElem(SerializationContext context)
    {
      base.WriteToXMLElem(context);
      XMLTools.WriteMessageInElement(Data, context, "data", typeof(MUserBaseData));
    }

    /// <summary>
    /// This overload writes an unnamed object. The next one writes a property name first, so it
    /// needs an open enclosing object.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {
      context.JsonTextWriter.WriteStartObject();
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MUserShortInfo");
      }
      context.JsonTextWriter.WriteStartObject();
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }

      WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }
    
    protected override void WriteToJSONElem(SerializationContext context)
    {
      base.WriteToJSONElem(context);
      JSONTools.WriteMessageInElement(Data, context, "data", typeof(MUserBaseData));
    }
    
    public override void ReadFromJSON(DeserializationContext context)
    {
      // Reads until this object's EndObject and skips unknown properties together with their
      // values. The increment Read moves past whatever token each handler finished on.
      for (; context.JsonTextReader.TokenType != JsonToken.EndObject; context.JsonTextReader.Read())
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (!ReadFromJSONElem(context))
          {
            context.JsonTextReader.Skip();
          }
        }
      }
    }
    
    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      if (base.ReadFromJSONElem(context)) return true;
      switch (context.JsonTextReader.Value.ToString())
      {
        case "data":
          // Moves from the 'data' property name onto its value before ReadCompatibleObject reads
          // it.
          context.JsonTextReader.Read();
          Data = (MUserBaseData)JSONTools.ReadCompatibleObject(context, typeof(MUserBaseData)); break;
        default: return false;
      }
      return true;
    }
  }
}
