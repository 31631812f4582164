/*
 * A standalone message that carries two strings, OldValue and NewValue, and supports copy
 * construction and XML/JSON round-tripping. It implements IMessage directly, so no method here
 * calls a base class. Its methods are virtual and the *Elem ones protected, so a subclass can add
 * fields by overriding them. Both values go through the mandatory-string helpers under the names
 * 'oldValue' and 'newValue'.
 */
using TorroVan.LowLevel;
using System;
using ZalmeZa.Tools;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
  [Serializable]
  public class MValueChangeInfo : IMessage
  {
       
    public string                   OldValue;
    public string                   NewValue;

    public MValueChangeInfo()
    {
      InitializeSpecificFields();
    }

    /// <summary>
    /// Sharing the string references is enough because strings cannot change; toCopy must not be
    /// null.
    /// </summary>
    public MValueChangeInfo(MValueChangeInfo toCopy)
    {
            
      OldValue = toCopy.OldValue;
      NewValue = toCopy.NewValue;
    }

    /// <summary>
    /// There is no base to call, and the hook is empty, so OldValue and NewValue keep whatever they
    /// held.
    /// </summary>
    public virtual void Initialize()
    {
      InitializeSpecificFields();
    }

    private void InitializeSpecificFields()
    {
    }


    public virtual void ReadFromXML(DeserializationContext context)
    {
      Int32 sdsDepth;
      sdsDepth = context.XmlTextReader.Depth + 1;

      // <MValueChangeInfo/> has no children, so neither mandatory reader runs and both values stay
      // as they were.
      if (context.XmlTextReader.IsEmptyElement) return;

      while (true)
      {
        context.XmlTextReader.Read();
        // An element at depth sdsDepth is a direct child, and a node at a smaller depth is this
        // element's end tag, which ends the loop.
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

    /// <summary>
    /// The root of the lookup chain, with no base to consult. It returns false for any other tag,
    /// so ReadFromXML records a warning and goes on.
    /// </summary>
    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
            
      switch (context.XmlTextReader.Name)
            {
              case "oldValue": OldValue = XMLTools.ReadMandatoryStringInElement(context); break;
              case "newValue": NewValue = XMLTools.ReadMandatoryStringInElement(context); break;
              default: return false;
            }
            return true;
    }

    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement(@"MValueChangeInfo");
      }
      
      // Records the runtime class name only when defaultType is given and differs from it; with a
      // null or matching defaultType the attribute is left out.
      if (defaultType != null && !defaultType.Equals(GetType()))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }

      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }
    
    protected virtual void WriteToXMLElem(SerializationContext context)
    {
      XMLTools.WriteMandatoryStringInElement(OldValue, context, "oldValue");
      XMLTools.WriteMandatoryStringInElement(NewValue, context, "newValue");
    }

    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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

    /// <summary>
    /// Writes the property name first, so it must be called inside an open JSON object; the
    /// overload above writes an unnamed object.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MValueChangeInfo");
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
    
    protected virtual void WriteToJSONElem(SerializationContext context)
    {
      JSONTools.WriteMandatoryStringInElement(OldValue, context, "oldValue");
      JSONTools.WriteMandatoryStringInElement(NewValue, context, "newValue");
    }
    
    /// <summary>
    /// Reads properties up to the closing EndObject and skips unknown ones together with their
    /// values.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context)
    {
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
    
    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
            
      // Both strings are read with the reader still on the property name, with no extra Read
      // beforehand.
      switch (context.JsonTextReader.Value.ToString())
            {
              case "oldValue": OldValue = JSONTools.ReadMandatoryStringInElement(context); break;
              case "newValue": NewValue = JSONTools.ReadMandatoryStringInElement(context); break;
              default: return false;
            }
            return true;
    }
  }
}
