using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  [Serializable]
  public class MFormFieldGroupInfo : IMessage
  {
    // /!\ Generated code: do NOT edit ! /!\

    public MCode Code;

    public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();

    public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

    public int MinimumCardinality;
    public int MaximumCardinality;

    public string DisplayMode;

    public MFormFieldGroupInfo()
    {
      InitializeSpecificFields();
    }

    public MFormFieldGroupInfo(MFormFieldGroupInfo toCopy)
    {
			this.Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
			this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
      this.MinimumCardinality = toCopy.MinimumCardinality;
      this.MaximumCardinality = toCopy.MaximumCardinality;
      this.DisplayMode = toCopy.DisplayMode;
    }
    public readonly static string DISPLAYMODE_OPEN = "O";
    public readonly static string DISPLAYMODE_OPEN_IF_DATA = "D";
    public readonly static string DISPLAYMODE_CLOSED = "C";
    public readonly static string[] ALL_DISPLAYMODE
          = new string[] { DISPLAYMODE_OPEN, DISPLAYMODE_OPEN_IF_DATA, DISPLAYMODE_CLOSED };

    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }

    public virtual void ReadFromXML(DeserializationContext context)
    {
      int localOriginalDepth = context.XmlTextReader.Depth + 1;
      if (context.XmlTextReader.IsEmptyElement)
      {
        return;
      }
      while(true)
      {
        context.XmlTextReader.Read();
        if ((context.XmlTextReader.Depth == localOriginalDepth) &&
            (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element))
        {
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          if (!ReadFromXMLElem(context))
          {
            context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,
                                      "Unknown tag read");
          }
          context.ErrorBag.PopContext();
        }
        else if (context.XmlTextReader.Depth < localOriginalDepth)
        {
          break;
        }
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      switch(context.XmlTextReader.Name)
      {
      case "code":
        Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
        return true;
      case "labels":
        ListTools<MLocalizedLabel>.ReadListInElement(Labels,
                                     context,
                                     "label",
                                     typeof(MLocalizedLabel));
        return true;
      case "descriptions":
        ListTools<MLocalizedDescription>.ReadListInElement(Descriptions,
                                     context,
                                     "description",
                                     typeof(MLocalizedDescription));
        return true;
      case "minimumCardinality":
        MinimumCardinality = XMLTools.ReadMandatoryIntInElement(context);
        return true;
      case "maximumCardinality":
        MaximumCardinality = XMLTools.ReadMandatoryIntInElement(context);
        return true;
      case "displayMode":
        DisplayMode = XMLTools.ReadMandatoryStringInElement(context);
        return true;
      default:
        return false;
      }
    }

    public virtual void WriteToXML(SerializationContext context,
                                   string rootTagOverride,
                                   Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else
      {
        context.XmlTextWriter.WriteStartElement("MFormFieldGroupInfo");
      }
      if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }

    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      context.XmlTextWriter.WriteStartElement("labels");
      foreach(var item in Labels)
      {
        item.WriteToXML(context, "label", typeof(MLocalizedLabel));
      }
      context.XmlTextWriter.WriteEndElement(); // labels
      context.XmlTextWriter.WriteStartElement("descriptions");
      foreach(var item in Descriptions)
      {
        item.WriteToXML(context, "description", typeof(MLocalizedDescription));
      }
      context.XmlTextWriter.WriteEndElement(); // descriptions
      XMLTools.WriteMandatoryIntInElement(MinimumCardinality, context, "minimumCardinality");
      XMLTools.WriteMandatoryIntInElement(MaximumCardinality, context, "maximumCardinality");
      XMLTools.WriteMandatoryStringInElement(DisplayMode, context, "displayMode");
    }

    // ----------------- JSON ----------------

    public virtual void WriteToJSON(SerializationContext context,
                                    Type defaultType)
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

    public virtual void WriteToJSON(SerializationContext context,
                                    string rootTagOverride,
                                    Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else
      {
        context.JsonTextWriter.WritePropertyName("MFormFieldGroupInfo");
      }
      context.JsonTextWriter.WriteStartObject();
      if (defaultType != null && !defaultType.Equals(this.GetType()))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }

    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      context.JsonTextWriter.WritePropertyName("labels");
      context.JsonTextWriter.WriteStartArray();
      foreach(var item in Labels)
      {
        item.WriteToJSON(context, typeof(MLocalizedLabel));
      }
      context.JsonTextWriter.WriteEndArray();
      context.JsonTextWriter.WritePropertyName("descriptions");
      context.JsonTextWriter.WriteStartArray();
      foreach(var item in Descriptions)
      {
        item.WriteToJSON(context, typeof(MLocalizedDescription));
      }
      context.JsonTextWriter.WriteEndArray();
      JSONTools.WriteMandatoryIntInElement(MinimumCardinality, context, "minimumCardinality");
      JSONTools.WriteMandatoryIntInElement(MaximumCardinality, context, "maximumCardinality");
      JSONTools.WriteMandatoryStringInElement(DisplayMode, context, "displayMode");
    }

    public virtual void ReadFromJSON(DeserializationContext context)
    {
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

    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      switch(context.JsonTextReader.Value.ToString())
      {
      case "code":
        context.JsonTextReader.Read();
        Code = (MCode)JSONTools.ReadCompatibleObject(context,
                                                     typeof(MCode));
        return true;
      case "labels":
        ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels,
                                       context,
                                       "label",
                                       typeof(MLocalizedLabel));
        return true;
      case "descriptions":
        ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions,
                                       context,
                                       "description",
                                       typeof(MLocalizedDescription));
        return true;
      case "minimumCardinality":
        MinimumCardinality = JSONTools.ReadMandatoryIntInElement(context);
        return true;
      case "maximumCardinality":
        MaximumCardinality = JSONTools.ReadMandatoryIntInElement(context);
        return true;
      case "displayMode":
        DisplayMode = JSONTools.ReadMandatoryStringInElement(context);
        return true;
      default:
        return false;
      }
    }

  }
}
