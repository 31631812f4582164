using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  [Serializable]
  public class MFormFieldGroup : IMessage
  {
    // /!\ Generated code: do NOT edit ! /!\

    public MCode Code;

    public MFormFieldGroup()
    {
      InitializeSpecificFields();
    }

    public MFormFieldGroup(MFormFieldGroup toCopy)
    {
			this.Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
    }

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
        context.XmlTextWriter.WriteStartElement("MFormFieldGroup");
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
        context.JsonTextWriter.WritePropertyName("MFormFieldGroup");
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
      default:
        return false;
      }
    }

  }
}
