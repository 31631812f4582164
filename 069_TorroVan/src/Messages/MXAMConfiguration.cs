/*
 * A configuration message with a mandatory server string, an optional log file and an optional log
 * level, converted to and from XML and JSON with XMLTools and JSONTools. The read loops walk the
 * children of the current element or object and pass each name to a switch. The switch calls the
 * mandatory or optional helper that fits the field. Unknown names record a warning in XML and are
 * skipped in JSON. The writers open an element or object, add sdstype when the runtime type
 * differs from the expected one, and write server, logFile and logLevel in that order.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages {
  [Serializable]
  public class MXAMConfiguration : IMessage {

    /// <summary>
    /// The levels rise from 0 for OFF to 5 for ALL. LogLevel is not checked against this range
    /// here, so a value of 7 that is read or assigned is kept as is.
    /// </summary>
    public static readonly int LOGLEVEL_OFF = 0;
    public static readonly int LOGLEVEL_FATAL = 1;
    public static readonly int LOGLEVEL_ERROR = 2;
    public static readonly int LOGLEVEL_WARN = 3;
    public static readonly int LOGLEVEL_INFO = 4;
    public static readonly int LOGLEVEL_ALL = 5;

    // the mandatory flag only applies for outgoing messages
    // the field Server is mandatory
    // (simple)
    public string Server;
    // the field LogFile
    // (simple)
    public string LogFile;
    // the field LogLevel
    // (simple)
    public Nullable<Int32> LogLevel;

    /**
     * Class constructor. 
     */   
    public MXAMConfiguration()
    {
      // Initialization of specific fields
      InitializeSpecificFields();
    }
    
    /**
     * Class copy constructor. 
     */   
 
    public MXAMConfiguration(MXAMConfiguration toCopy)
    {
      // Strings are immutable and Nullable<Int32> is a value type, so plain assignment leaves the
      // copy independent of the source.
      Server = toCopy.Server;
      LogFile = toCopy.LogFile;
      LogLevel = toCopy.LogLevel;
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
    /// Empty, so a new object has Server, LogFile and LogLevel all null until they are read or
    /// assigned.
    /// </summary>
    private void InitializeSpecificFields()
    {
    }


    public virtual void ReadFromXML(DeserializationContext context)
    {
      // Fields are read one level below the current element, and the loop ends at the first
      // shallower node, the element's end tag.
      int currentDepth = context.XmlTextReader.Depth+1;
      bool isEmptyElem = context.XmlTextReader.IsEmptyElement;
      // A self-closing element returns at once and leaves every field null on a new object.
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
            // An unknown tag records a warning and reading goes on; the element name stays on the
            // error context only while this child is handled.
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
      // Names must match exactly, case included, and may come in any order. A missing tag leaves
      // its field unchanged.
      string xmlElemName = context.XmlTextReader.Name;
      switch (xmlElemName)
      {

      case "server":
        Server = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
        
        return true;

      case "logFile":
        LogFile = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
        
        return true;

      case "logLevel":
        // LogLevel is stored without being checked against the LOGLEVEL constants.
        LogLevel = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
        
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
        context.XmlTextWriter.WriteStartElement("MXAMConfiguration");
      }
      // For example, when the caller expects MXAMConfiguration and the object is exactly that
      // type, no sdstype attribute is written; a null defaultType also writes none.
      if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
      {
        context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
      }

      WriteToXMLElem(context);

      context.XmlTextWriter.WriteEndElement();
    }

    virtual protected void WriteToXMLElem(SerializationContext context)
    {

      // Server goes through the mandatory writer, while LogFile and LogLevel go through the
      // optional writers, matching the reader's choice of helper for each field.
      ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Server, context, "server");
      
      ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(LogFile, context, "logFile");
      
      ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(LogLevel, context, "logLevel");
      
    }





    public virtual void WriteToJSON(SerializationContext context, Type defaultType)
    {

      // Writes a bare object for positions that take a value; the overload below writes a property
      // name first and needs an object that is already open.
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

      // When no override is given, the class name becomes the property name.
      if (rootTagOverride != null)
      {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      }
      else
      {
        context.JsonTextWriter.WritePropertyName("MXAMConfiguration");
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

      ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Server, context, "server");
      
      ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(LogFile, context, "logFile");
      
      ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(LogLevel, context, "logLevel");
      
    }





    public virtual void ReadFromJSON(DeserializationContext context)
    {

      // The loop runs until the reader reaches this object's EndObject and leaves the reader
      // there.
      while(context.JsonTextReader.TokenType != JsonToken.EndObject)
      {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
        {
          if (ReadFromJSONElem(context) == false)
          {
            // An unknown property is skipped together with its whole value, so the next Read lands
            // on the following property.
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }



    protected virtual bool ReadFromJSONElem(DeserializationContext context)
    {
      // On a PropertyName token, Value holds the name being dispatched.
      string jsonElemName = context.JsonTextReader.Value.ToString();
      switch (jsonElemName)
      {

      case "server":
        // Unlike the MCode fields in the other messages, these helpers receive the reader still on
        // the property name rather than on the value.
        Server = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
        
        return true;

      case "logFile":
        LogFile = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
        
        return true;

      case "logLevel":
        LogLevel = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
        
        return true;

        
      }
      return false;
    }


  }
}
