/*
 * Holds three barcode option fields: an Active flag, an optional UniversalIdentifier string and an
 * optional integer ExpirationTime. It copies them to and from XML elements and JSON properties.
 * Each reader loops over the children of the current element or object and sends each one by name
 * to a handler that sets a single field through XMLTools or JSONTools. Each writer opens an
 * element or object, adds sdstype when the runtime type differs from the expected one, writes the
 * three fields in a fixed order and closes it. Active goes through the Mandatory helpers and the
 * other two through the Optional ones, in both formats.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [Serializable]
  public class MDatabaseBarcodeOptions : IMessage
  {
    /// <summary>
    /// Only the read handlers assign it, so it stays false if no "active" element or property is
    /// read.
    /// </summary>
    public bool Active;
    public string UniversalIdentifier;
    /// <summary>
    /// Nullable, so a missing value can be told apart from 0. It stays null unless an
    /// expirationTime value is read.
    /// </summary>
    public int? ExpirationTime;

    public MDatabaseBarcodeOptions() { InitializeSpecificFields(); }
    /// <summary>
    /// Copies field by field. The bool and int? are values and the string is immutable, so later
    /// changes to one object never show in the other.
    /// </summary>
    public MDatabaseBarcodeOptions(MDatabaseBarcodeOptions toCopy) {
      Active = toCopy.Active;
      UniversalIdentifier = toCopy.UniversalIdentifier;
      ExpirationTime = toCopy.ExpirationTime;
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
      
      // Children of the current element are one level deeper; grandchildren are deeper still and
      // are passed over by the loop.
      curDepth = context.XmlTextReader.Depth + 1;
      // An empty element such as <x/> has no end tag to stop at, so nothing more is read and every
      // field keeps its current value.
      if (!context.XmlTextReader.IsEmptyElement) {
        while (context.XmlTextReader.Read()) {
          if ((context.XmlTextReader.Depth == curDepth) &&
            (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
            // Brackets the handler so the "Unknown tag read" warning carries the tag's name.
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context)) {
              context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, 
                                        "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          } else if (context.XmlTextReader.Depth < curDepth) {
            // Reached at this element's end tag, the first node shallower than its children.
            break;
          }
        }
      }
    }


    // Returns whether an element was read or not
    protected virtual bool ReadFromXMLElem(DeserializationContext context) {
      // Names are matched exactly and case-sensitively, as the switch compares strings ordinally.
      // A repeated element overwrites the value read earlier.
      switch (context.XmlTextReader.Name) {
      case "active": 
        Active = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "universalIdentifier": 
        UniversalIdentifier = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "expirationTime": 
        ExpirationTime = XMLTools.ReadOptionalIntInElement(context);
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
        context.XmlTextWriter.WriteStartElement("MDatabaseBarcodeOptions");
      }
      // With defaultType typeof(MDatabaseBarcodeOptions) and a plain instance, no attribute is
      // written; a subclass instance gets sdstype set to its own class name. A null defaultType
      // never adds it.
      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }


    protected virtual void WriteToXMLElem(SerializationContext context) {
      // Written as active, universalIdentifier, expirationTime, while the reader accepts the three
      // in any order.
      XMLTools.WriteMandatoryBoolInElement(Active, context, "active");
      XMLTools.WriteOptionalStringInElement(UniversalIdentifier, context, "universalIdentifier");
      XMLTools.WriteOptionalIntInElement(ExpirationTime, context, "expirationTime");
    }

    
    
    /* =======================================================
        ============           TO JSON METHODS           ========
        =======================================================
        ======================================================= */
    public virtual void WriteToJSON(SerializationContext context,
                                    Type defaultType) {      
      // For use where no property name is wanted, such as an item in a JSON array.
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
      // WritePropertyName is valid only inside an object, so this overload is for an options
      // object nested as a named property.
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MDatabaseBarcodeOptions");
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
      // The same three names as the XML writer, in the same order.
      JSONTools.WriteMandatoryBoolInElement(Active, context, "active");
      JSONTools.WriteOptionalStringInElement(UniversalIdentifier, context, "universalIdentifier");
      JSONTools.WriteOptionalIntInElement(ExpirationTime, context, "expirationTime");
    }



    


    /* =======================================================
        ============           FROM JSON METHODS         ========
        =======================================================
        ======================================================= */
    // Calls ReadFromJSONElem for each subelement
    public virtual void ReadFromJSON(DeserializationContext context) {
      // Loops until the object's closing token, handling only property names. A handler that
      // stopped inside a nested object would end the loop early at that object's EndObject.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
          if (!ReadFromJSONElem(context)) {
            // Moves past the unknown property's value, so that value is not misread as a property.
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }
    

    // Returns whether an element was read or not
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
      // Reached only on a PropertyName token, so Value holds the property's name.
      switch (context.JsonTextReader.Value.ToString()) {
      case "active": 
        Active = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "universalIdentifier": 
        UniversalIdentifier = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "expirationTime": 
        ExpirationTime = JSONTools.ReadOptionalIntInElement(context);
        return true;
      default: return false;
      }
    }
  }


}
