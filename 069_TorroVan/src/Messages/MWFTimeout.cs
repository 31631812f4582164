/*
 * Holds one timeout record and converts it to and from XML and JSON through the XMLTools and
 * JSONTools helpers. The record has three MCode references, a mandatory timeout date and an
 * MState. For reading, a loop walks the children of the current element or object and passes each
 * name to a switch that fills the matching field. For writing, the five fields go out in a fixed
 * order inside an element or object that the writer opens and closes. An sdstype marker is added
 * only when the runtime type differs from the type the caller expects.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
  [Serializable]
  public class MWFTimeout : IMessage {


    // the field Code
    // (complex)
    public MCode Code;
    // the field NodeTokenId
    // (complex)
    public MCode NodeTokenId;
    // the field ExecutionId
    // (complex)
    public MCode ExecutionId;
    // the field TimeoutDate is mandatory
    // (simple)
    public DateTime TimeoutDate;
    // the field State
    // (complex)
    public MState State;

    /**
     * Class constructor. 
     */   
    public MWFTimeout()
    {
      // Initialization of specific fields
      InitializeSpecificFields();
    }
    
    /**
     * Class copy constructor. 
     */   
 
    public MWFTimeout(MWFTimeout toCopy)
    {
      // Activator.CreateInstance calls the one-argument constructor of the field's runtime type,
      // so a subclass of MCode is copied as that subclass rather than as a plain MCode; a null
      // field stays null.
      Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(),new object[]{toCopy.Code}) : null;
      NodeTokenId = (toCopy.NodeTokenId != null) ? (MCode)Activator.CreateInstance(toCopy.NodeTokenId.GetType(),new object[]{toCopy.NodeTokenId}) : null;
      ExecutionId = (toCopy.ExecutionId != null) ? (MCode)Activator.CreateInstance(toCopy.ExecutionId.GetType(),new object[]{toCopy.ExecutionId}) : null;
      // DateTime is a value type, so plain assignment copies it.
      TimeoutDate = toCopy.TimeoutDate;
      State = (toCopy.State != null) ? (MState)Activator.CreateInstance(toCopy.State.GetType(),new object[]{toCopy.State}) : null;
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
    /// Empty, so neither the constructor nor Initialize sets anything: the references stay null and
    /// TimeoutDate stays DateTime.MinValue until a reader or caller assigns them.
    /// </summary>
    private void InitializeSpecificFields()
    {
    }





    public virtual void ReadFromXML(DeserializationContext context)
    {
      // Fields sit one level below the current element. For example, with the reader on an element
      // at depth 2, fields are read at depth 3, and the loop ends on the first node back at depth
      // 2, which is this element's end tag.
      int currentDepth = context.XmlTextReader.Depth+1;
      bool isEmptyElem = context.XmlTextReader.IsEmptyElement;
      // A self-closing element has no children and no end tag, so the method returns with every
      // field unchanged and the reader still on that element.
      if (isEmptyElem == true)
      {
        return;
      }
      while(true)
      {
        context.XmlTextReader.Read();
        // Only nodes exactly at field depth are examined. Deeper nodes fall through both branches,
        // and text or whitespace at field depth is passed over because only Element nodes are
        // dispatched.
        if (context.XmlTextReader.Depth == currentDepth)
        {
          if (context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
          {
            // The element name is pushed before dispatch and popped after it, whether or not the
            // tag was known, so each child adds one context entry and removes it again.
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (ReadFromXMLElem(context) == false)
            {
              // An unknown child only records a warning; the loop then carries on with the next
              // node.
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
      // The switch compares names ordinally, so case must match exactly, and tags may come in any
      // order. A field whose tag is absent keeps its previous value.
      string xmlElemName = context.XmlTextReader.Name;
      switch (xmlElemName)
      {

      case "code":
        Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "nodeTokenId":
        NodeTokenId = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "executionId":
        ExecutionId = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "timeoutDate":
        TimeoutDate = ZalmeZa.Tools.XMLTools.ReadMandatoryDateTimeInElement(context);
        
        return true;

      case "state":
        State = (MState)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MState));
        
        return true;

        
      }
      // Returning false makes ReadFromXML record the unknown-tag warning for this child.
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
        context.XmlTextWriter.WriteStartElement("MWFTimeout");
      }
      // For example, when defaultType is MWFTimeout and the object is exactly MWFTimeout, no
      // attribute is written. When a subclass instance is written, its class name goes into
      // sdstype. A null defaultType writes no attribute.
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }

      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }

    virtual protected void WriteToXMLElem(SerializationContext context)
    {

      // The writers emit code, nodeTokenId, executionId, timeoutDate and state in this order;
      // ReadFromXMLElem matches by name, so the order does not matter when reading.
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
      
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(NodeTokenId, context, "nodeTokenId", typeof(MCode));
      
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(ExecutionId, context, "executionId", typeof(MCode));
      
      ZalmeZa.Tools.XMLTools.WriteMandatoryDateTimeInElement(TimeoutDate, context, "timeoutDate");
      
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
      
    }





    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

      // Writes a bare object for positions that take a value. The overload below writes a property
      // name first, so it must be called inside an object that is already open.
      context.JsonTextWriter.WriteStartObject();
      // The sdstype property, when present, comes before all field properties.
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
        context.JsonTextWriter.WritePropertyName("MWFTimeout");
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
      
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(NodeTokenId, context, "nodeTokenId", typeof(MCode));
      
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(ExecutionId, context, "executionId", typeof(MCode));
      
      ZalmeZa.Tools.JSONTools.WriteMandatoryDateTimeInElement(TimeoutDate, context, "timeoutDate");
      
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
      
    }





    public virtual void ReadFromJSON(DeserializationContext context)
    {

      // The reader must be on or before this object's first property. The loop ends with the
      // reader on the matching EndObject.
      while(context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (ReadFromJSONElem(context) == false)
          {
            // For an unknown property name, JsonReader.Skip moves past that property's value,
            // including any nested object or array, before the Read below.
            context.JsonTextReader.Skip();
          }
        }
        // This advances from the last token handled to the next property or to EndObject.
        context.JsonTextReader.Read();
      }
    }



    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      // On a PropertyName token, Value holds the property's name.
      string jsonElemName = context.JsonTextReader.Value.ToString();
      switch (jsonElemName)
      {

      case "code":
        // Moves from the property name onto its value before the object reader takes over.
        context.JsonTextReader.Read();
        Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "nodeTokenId":
        context.JsonTextReader.Read();
        NodeTokenId = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "executionId":
        context.JsonTextReader.Read();
        ExecutionId = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "timeoutDate":
        // Unlike the object fields, the date helper is called with the reader still on the
        // property name.
        TimeoutDate = ZalmeZa.Tools.JSONTools.ReadMandatoryDateTimeInElement(context);
        
        return true;

      case "state":
        context.JsonTextReader.Read();
        State = (MState)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MState));
        
        return true;

        
      }
      return false;
    }


  }
}
