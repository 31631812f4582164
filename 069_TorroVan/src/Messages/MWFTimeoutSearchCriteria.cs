/*
 * Search criteria for timeout records: extends MSearchCriteria with node token, execution and
 * timeout-date fields and converts them to and from XML and JSON. Each step defers to the base
 * class first: the copy constructor and Initialize call the base, the element readers try the base
 * switch before their own, and the writers emit base fields before the three added ones. For
 * reading, a loop walks child elements or properties and dispatches each name. For writing, an
 * element or object is opened under the override or class name, gets sdstype when the runtime type
 * differs from the expected one, and is filled with fields.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
  [Serializable]
  public class MWFTimeoutSearchCriteria : MSearchCriteria {

    /// <summary>
    /// The only value listed in ALL_SORTING_SORTCOLUMN. That array is an instance field, so each
    /// object holds its own array.
    /// </summary>
    public const string SORTING_SORTCOLUMN_TIMEOUT_DATE = "CRDATE";
    // sortingsortColumn valid values
    public string[] ALL_SORTING_SORTCOLUMN =
    {
      SORTING_SORTCOLUMN_TIMEOUT_DATE
    };

    // the field NodeTokenId
    // (complex)
    public MCode NodeTokenId;
    // the field ExecutionId
    // (complex)
    public MCode ExecutionId;
    // the field TimeoutDate is mandatory
    // (simple)
    public DateTime TimeoutDate;

    /**
     * Class constructor. 
     */   
    public MWFTimeoutSearchCriteria()
    {
      // Initialization of specific fields
      InitializeSpecificFields();
    }
    
    /**
     * Class copy constructor. 
     */   
 
    public MWFTimeoutSearchCriteria(MWFTimeoutSearchCriteria toCopy)
    : base(toCopy)
    {
      // Each nested MCode is rebuilt through the one-argument constructor of its runtime type,
      // keeping its subclass; null fields stay null.
      NodeTokenId = (toCopy.NodeTokenId != null) ? (MCode)Activator.CreateInstance(toCopy.NodeTokenId.GetType(),new object[]{toCopy.NodeTokenId}) : null;
      ExecutionId = (toCopy.ExecutionId != null) ? (MCode)Activator.CreateInstance(toCopy.ExecutionId.GetType(),new object[]{toCopy.ExecutionId}) : null;
      TimeoutDate = toCopy.TimeoutDate;
    }
    
    /**
     * This method is part of .NET serialization optimization
     * (FormatterServices.GetUninitializedObject), which does not call constructor.
     * Based on XmlSerializer code.
     */
    public override void Initialize() 
    {
      // Base fields are set up before this class's own, the same order in which the base
      // constructor runs before this constructor's body.
      base.Initialize();
      // Initialization of specific fields
      InitializeSpecificFields();
    }
    
    private void InitializeSpecificFields()
    {
    }







    public override void ReadFromXML(DeserializationContext context)
    {
      // Fields are read one level below the reader's current depth, and the loop stops at the
      // first node that is shallower, which is this element's end tag.
      int currentDepth = context.XmlTextReader.Depth+1;
      bool isEmptyElem = context.XmlTextReader.IsEmptyElement;
      // A self-closing element leaves every field, base ones included, unchanged.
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
            // Since ReadFromXMLElem is called virtually, this warning is recorded only after both
            // the base class and this class have rejected the tag.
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

    protected override bool ReadFromXMLElem(DeserializationContext context)
    {
      // The base class sees every tag first, so if it knows a tag, the cases below never receive
      // it, even when the names are the same.
      if (base.ReadFromXMLElem(context))
      {
        return true;
      }
      string xmlElemName = context.XmlTextReader.Name;
      switch (xmlElemName)
      {

      case "nodeTokenId":
        NodeTokenId = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "executionId":
        ExecutionId = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "timeoutDate":
        TimeoutDate = ZalmeZa.Tools.XMLTools.ReadMandatoryDateTimeInElement(context);
        
        return true;

        
      }
      // False means neither this class nor the base knows the tag.
      return false;
    }

    override public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
    {
      if (rootTagOverride != null)
      {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      }
      else
      {
        context.XmlTextWriter.WriteStartElement("MWFTimeoutSearchCriteria");
      }
      // sdstype is written only when defaultType is set and differs from the runtime type.
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }

      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }

    override protected void WriteToXMLElem(SerializationContext context)
    {
      // Base criteria elements come first, then the three timeout fields.
      base.WriteToXMLElem(context);

      ZalmeZa.Tools.XMLTools.WriteMessageInElement(NodeTokenId, context, "nodeTokenId", typeof(MCode));
      
      ZalmeZa.Tools.XMLTools.WriteMessageInElement(ExecutionId, context, "executionId", typeof(MCode));
      
      // An unset TimeoutDate reaches the mandatory writer as DateTime.MinValue.
      ZalmeZa.Tools.XMLTools.WriteMandatoryDateTimeInElement(TimeoutDate, context, "timeoutDate");
      
    }







    public override void WriteToJSON(SerializationContext context, Type defaultType)
    {

      // Writes a bare object for array entries or the top level; sdstype, when written, precedes
      // every field.
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(this.GetType().Name);
      }

      WriteToJSONElem(context);

      context.JsonTextWriter.WriteEndObject();
    }

    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
    {

      if (rootTagOverride != null)
      {
        // The named overload writes a property name first, so the caller must already be inside an
        // open object.
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MWFTimeoutSearchCriteria");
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

    override protected void WriteToJSONElem(SerializationContext context)
    {
      // Base properties are written before this class's three properties, in the same order as the
      // XML writer.
      base.WriteToJSONElem(context);

      ZalmeZa.Tools.JSONTools.WriteMessageInElement(NodeTokenId, context, "nodeTokenId", typeof(MCode));
      
      ZalmeZa.Tools.JSONTools.WriteMessageInElement(ExecutionId, context, "executionId", typeof(MCode));
      
      ZalmeZa.Tools.JSONTools.WriteMandatoryDateTimeInElement(TimeoutDate, context, "timeoutDate");
      
    }





    public override void ReadFromJSON(DeserializationContext context)
    {

      // The loop runs until the reader reaches this object's EndObject and leaves the reader
      // there.
      while(context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (ReadFromJSONElem(context) == false)
          {
            // A name that neither class knows is skipped together with its whole value.
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }



    protected override bool ReadFromJSONElem(DeserializationContext context)
    {
      // As in the XML reader, the base switch wins whenever both classes know a name.
      if (base.ReadFromJSONElem(context))
      {
        return true;
      }
      string jsonElemName = context.JsonTextReader.Value.ToString();
      switch (jsonElemName)
      {

      case "nodeTokenId":
        // Moves onto the value before the object reader takes over; the date case below leaves the
        // reader on the property name.
        context.JsonTextReader.Read();
        NodeTokenId = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "executionId":
        context.JsonTextReader.Read();
        ExecutionId = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
        
        return true;

      case "timeoutDate":
        TimeoutDate = ZalmeZa.Tools.JSONTools.ReadMandatoryDateTimeInElement(context);
        
        return true;

        
      }
      return false;
    }


  }
}
