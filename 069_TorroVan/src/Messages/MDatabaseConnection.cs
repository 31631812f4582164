/*
 * Holds the four connection settings for a database (Driver, Url, Username and Password) and
 * copies them to and from XML elements and JSON properties. Each reader steps through the children
 * of the current element or object and hands each one, by name, to a handler that sets one field
 * through XMLTools or JSONTools. Each writer opens an element or object, adds an sdstype marker
 * when the runtime type differs from the expected one, writes the four fields in a fixed order and
 * closes it. All four fields use the Mandatory string helpers for both reading and writing.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [Serializable]
  public class MDatabaseConnection : IMessage
  {
    public string Driver;
    public string Url;
    public string Username;
    public string Password;

    public MDatabaseConnection() { InitializeSpecificFields(); }
    /// <summary>
    /// Copies the four string references. Strings are immutable, so the copy is independent of the
    /// source in practice.
    /// </summary>
    public MDatabaseConnection(MDatabaseConnection toCopy) {
      Driver = toCopy.Driver;
      Url = toCopy.Url;
      Username = toCopy.Username;
      Password = toCopy.Password;
    }

    public virtual void Initialize() { InitializeSpecificFields(); }
    private void InitializeSpecificFields() {
      
    }


    /* =======================================================
        ============           FROM XML METHODS          ========
        =======================================================
        ======================================================= */
    // Calls ReadFromXMLElem for each subelement
    public virtual void ReadFromXML(DeserializationContext context) {
      int curDepth;
      
      // Direct children are one level below the current node, so handlers see only elements at
      // exactly this depth.
      curDepth = context.XmlTextReader.Depth + 1;
      // A self-closing element has no end tag to stop at, so the loop is not entered and all four
      // fields keep their current values.
      if (!context.XmlTextReader.IsEmptyElement) {
        while (context.XmlTextReader.Read()) {
          if ((context.XmlTextReader.Depth == curDepth) &&
            (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
            // Push and pop bracket the handler, so any unknown-tag warning is recorded under that
            // tag's name.
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context)) {
              context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, 
                                        "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          } else if (context.XmlTextReader.Depth < curDepth) {
            // The first node above child depth is the element's end tag, which ends the read.
            break;
          }
        }
      }
    }


    // Returns whether an element was read or not
    protected virtual bool ReadFromXMLElem(DeserializationContext context) {
      // Exact, case-sensitive matching: "URL" would not match "url" and would be reported as
      // unknown. A repeated element replaces the earlier value.
      switch (context.XmlTextReader.Name) {
      case "driver": 
        Driver = XMLTools.ReadMandatoryStringInElement(context);
        return true;
      case "url": 
        Url = XMLTools.ReadMandatoryStringInElement(context);
        return true;
      case "username": 
        Username = XMLTools.ReadMandatoryStringInElement(context);
        return true;
      case "password": 
        Password = XMLTools.ReadMandatoryStringInElement(context);
        return true;
      default: return false;
      }
    }



    
    /* =======================================================
        ============          TO XML METHODS             ========
        =======================================================
        ======================================================= */
    public virtual void WriteToXML(SerializationContext context,
                                   string rootTagOverride,
                                   Type defaultType) {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MDatabaseConnection");
      }
      // Only a runtime type other than defaultType is marked. A subclass written with defaultType
      // typeof(MDatabaseConnection) gets sdstype set to its class name, while a null or equal
      // defaultType writes nothing. The attribute must come before WriteToXMLElem adds child
      // elements.
      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }


    protected virtual void WriteToXMLElem(SerializationContext context) {
      // Writes driver, url, username and password in that order; the reader accepts them in any
      // order.
      XMLTools.WriteMandatoryStringInElement(Driver, context, "driver");
      XMLTools.WriteMandatoryStringInElement(Url, context, "url");
      XMLTools.WriteMandatoryStringInElement(Username, context, "username");
      XMLTools.WriteMandatoryStringInElement(Password, context, "password");
    }

    
    
    /* =======================================================
        ============           TO JSON METHODS           ========
        =======================================================
        ======================================================= */
    public virtual void WriteToJSON(SerializationContext context,
                                    Type defaultType) {      
      // Writes an object without a property name, for places such as array items.
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    
    public virtual void WriteToJSON(SerializationContext context,
                                    string rootTagOverride,
                                    Type defaultType) {
      // WritePropertyName is valid only inside an object, so the caller must already have opened
      // one.
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MDatabaseConnection");
      }
                            
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    
    
    protected virtual void WriteToJSONElem(SerializationContext context) {
      // The same four names the JSON read handlers match, so the two lists must stay in step.
      JSONTools.WriteMandatoryStringInElement(Driver, context, "driver");
      JSONTools.WriteMandatoryStringInElement(Url, context, "url");
      JSONTools.WriteMandatoryStringInElement(Username, context, "username");
      JSONTools.WriteMandatoryStringInElement(Password, context, "password");
    }



    


    /* =======================================================
        ============           FROM JSON METHODS         ========
        =======================================================
        ======================================================= */
    // Calls ReadFromJSONElem for each subelement
    public virtual void ReadFromJSON(DeserializationContext context) {
      // Ends at the first EndObject token. Handlers and Skip must not leave the reader inside a
      // nested object, or the loop would stop there.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
          if (!ReadFromJSONElem(context)) {
            // Skip on a property name moves past its value; the following Read then reaches the
            // next property or the closing token.
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }
    

    // Returns whether an element was read or not
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
      // Reached only on a PropertyName token, whose Value is the name to match.
      switch (context.JsonTextReader.Value.ToString()) {
      case "driver": 
        Driver = JSONTools.ReadMandatoryStringInElement(context);
        return true;
      case "url": 
        Url = JSONTools.ReadMandatoryStringInElement(context);
        return true;
      case "username": 
        Username = JSONTools.ReadMandatoryStringInElement(context);
        return true;
      case "password": 
        Password = JSONTools.ReadMandatoryStringInElement(context);
        return true;
      default: return false;
      }
    }
  }


}
