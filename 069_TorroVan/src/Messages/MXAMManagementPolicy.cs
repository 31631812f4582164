/*
 * Wraps a single MCode and converts it to a code child in XML or a code property in JSON, and
 * back. ReadFromXML walks child elements and ReadFromJSON walks properties. Each hands names to a
 * switch that recognises only code; anything else records a warning in XML or is skipped in JSON.
 * The writers open an element or object named by the override or the class name, add sdstype when
 * the runtime type differs from the expected one, and then write code.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
  [Serializable]
  public class MXAMManagementPolicy : IMessage {


    // the field Code
    // (complex)
    public MCode Code;

    /**
     * Class constructor. 
     */   
    public MXAMManagementPolicy()
    {
      // Initialization of specific fields
      InitializeSpecificFields();
    }
    
    /**
     * Class copy constructor. 
     */   
 
    public MXAMManagementPolicy(MXAMManagementPolicy toCopy)
    {
      // The one-argument constructor of the runtime type rebuilds Code, so a subclass of MCode is
      // copied as that subclass; a null Code stays null.
      Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(),new object[]{toCopy.Code}) : null;
    }
    
    /**
     * This method is part of .NET serialization optimization
     * (FormatterServices.GetUninitializedObject), which does not call constructor.
     * Based on XmlSerializer code.
     */
    public virtual void Initialize() 
    {
      // Initialization of specific fields
      InitializeSpecificFields();
    }
    
    /// <summary>
    /// Empty, so Code stays null until it is read or assigned.
    /// </summary>
    private void InitializeSpecificFields()
    {
    }


    public virtual void ReadFromXML(DeserializationContext context)
    {
      // The code child is looked for one level below the current element. The loop stops at the
      // first shallower node, the element's end tag.
      int currentDepth = context.XmlTextReader.Depth+1;
      bool isEmptyElem = context.XmlTextReader.IsEmptyElement;
      // A self-closing element leaves Code unchanged.
      if (isEmptyElem == true)
      {
        return;
      }
      while(true)
      {
        context.XmlTextReader.Read();
        if (context.XmlTextReader.Depth == currentDepth)
        {
          if (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
          {
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            // Any child other than code, such as a misspelt Code with a capital letter, records a
            // warning and is otherwise ignored.
            if (ReadFromXMLElem(context) == false)
            {
              context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning,
                "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          }
        }
        else
        {
          if (context.XmlTextReader.Depth < currentDepth)
          {
            break;
          }
        }
      }
    }

    protected virtual bool ReadFromXMLElem(DeserializationContext context)
    {
      // If several code children appear, each one overwrites Code, so the last one wins.
      string xmlElemName = context.XmlTextReader.Name;
      switch (xmlElemName)
      {

      case "code":
        Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

        
      }
      return false;
    }

    virtual public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MXAMManagementPolicy");
      }
      // sdstype is written only when defaultType is given and differs from the runtime type.
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }

      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }

    virtual protected void WriteToXMLElem(SerializationContext context)
    {

      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      
    }





    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

      // Writes a bare object; the overload below first writes a property name, so it must be
      // called inside an open object.
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }

      WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {

      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        // Without an override, the class name becomes the property name.
        context.JsonTextWriter.WritePropertyName("MXAMManagementPolicy");
      }
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }

      WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    virtual protected void WriteToJSONElem(SerializationContext context)
    {

      ZalmeZa.Tools.JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      
    }





    public virtual void ReadFromJSON(DeserializationContext context)
    {

      // The loop ends with the reader on this object's EndObject. A duplicated code property is
      // read again and replaces the earlier value.
      while(context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (ReadFromJSONElem(context) == false)
          {
            // Skip moves past the unknown property's whole value, nested content included.
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }



    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      string jsonElemName = context.JsonTextReader.Value.ToString();
      switch (jsonElemName)
      {

      case "code":
        // Moves from the property name onto its value before the object reader takes over.
        context.JsonTextReader.Read();
        Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

        
      }
      return false;
    }


  }
}
