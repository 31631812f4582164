/*
 * Holds a list of MCode entries and moves it between objects and XML or JSON text, using the
 * readers and writers carried on a context. Reading walks the children of the current element or
 * object and passes each one to a handler chosen by name. That handler loads the "codes" list
 * through ListTools. Unknown XML tags become warnings in the context's ErrorBag, and unknown JSON
 * properties are skipped. Writing opens an element or object, adds an sdstype marker when the
 * runtime type differs from the expected one, writes the list and closes it. Both formats use
 * "codes" for the list and "state" for each entry, so a rename on one side must be made on the
 * other.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using System.Collections.Generic;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [Serializable]
  public class MCodeList : IMessage
  {
    /// <summary>
    /// The readers pass this list to ListTools and the writers iterate it, so it must not be null
    /// when either runs.
    /// </summary>
    public IList<MCode> Codes = new List<MCode>();

    public MCodeList() { InitializeSpecificFields(); }
    public MCodeList(MCodeList toCopy) {
      // Builds a new list with the same entries, so adding to or removing from one object's list
      // leaves the other's unchanged. Both lists still refer to the same MCode objects. A null
      // toCopy.Codes makes the List constructor throw.
      Codes = new List<MCode>(toCopy.Codes);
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
      
      // Direct children sit one level below the current element, so an element at Depth 2 gives
      // curDepth 3. Deeper nodes belong to a child and match neither branch, so the loop walks
      // past them.
      curDepth = context.XmlTextReader.Depth + 1;
      // A self-closing element has no children and no end tag, so reading on would run into
      // content that follows it; in that case the reader stays on the element.
      if (!context.XmlTextReader.IsEmptyElement) {
        while (context.XmlTextReader.Read()) {
          if ((context.XmlTextReader.Depth == curDepth) &&
            (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
            // The tag name is pushed before the handler runs and popped after it, so the warning
            // below is recorded under that name.
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context)) {
              context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, 
                                        "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          } else if (context.XmlTextReader.Depth < curDepth) {
            // A node shallower than the children, such as this element's own end tag, means every
            // child has been seen.
            break;
          }
        }
      }
    }


    // Returns whether an element was read or not
    protected virtual bool ReadFromXMLElem(DeserializationContext context) {
      switch (context.XmlTextReader.Name) {
      case "codes": 
        // Each entry is an element named "state". WriteToXMLElem writes the same name, so the two
        // must change together.
        ListTools<MCode>.ReadListInElement(Codes, context,
                                           "state", typeof(MCode));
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
        context.XmlTextWriter.WriteStartElement("MCodeList");
      }
      // Only a runtime type other than the expected one is marked. Writing a subclass with
      // defaultType typeof(MCodeList) adds sdstype holding the subclass name, while a null or
      // matching defaultType adds nothing. The attribute must come after WriteStartElement and
      // before any child element, because XmlWriter accepts attributes only there.
      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }


    protected virtual void WriteToXMLElem(SerializationContext context) {
      context.XmlTextWriter.WriteStartElement("codes");
      foreach (MCode o in Codes) {
        // Passing typeof(MCode) as the default type means the entry is told which type it is
        // expected to be.
        o.WriteToXML(context, "state", typeof(MCode));
      }
      context.XmlTextWriter.WriteEndElement();
    }

    
    
    /* =======================================================
        ============           TO JSON METHODS           ========
        =======================================================
        ======================================================= */
    public virtual void WriteToJSON(SerializationContext context,
                                    Type defaultType) {      
      // Writes a nameless object, as needed for array items. The overload with rootTagOverride
      // writes a property name first, so it needs the writer to be inside an object.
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
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MCodeList");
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
      context.JsonTextWriter.WritePropertyName("codes");
      context.JsonTextWriter.WriteStartArray();
      foreach (MCode o in Codes) {
        // Array items have no property names, so each entry uses the overload without a tag.
        o.WriteToJSON(context, typeof(MCode));
      }
      context.JsonTextWriter.WriteEndArray();
    }



    


    /* =======================================================
        ============           FROM JSON METHODS         ========
        =======================================================
        ======================================================= */
    // Calls ReadFromJSONElem for each subelement
    public virtual void ReadFromJSON(DeserializationContext context) {
      // Stops at the first EndObject token. Each handler, and Skip, must therefore leave the
      // reader at or past the end of its value, never inside a nested object.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
          if (!ReadFromJSONElem(context)) {
            // On a property name, Skip moves past that property's whole value; the Read below then
            // moves to the next token.
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }
    

    // Returns whether an element was read or not
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
      // Called only when the current token is a PropertyName, whose Value is the name itself.
      switch (context.JsonTextReader.Value.ToString()) {
      case "codes": 
        ListTools<MCode>.ReadListInJsonElement(Codes, context,
                                           "state", typeof(MCode));
        return true;
      default: return false;
      }
    }
  }


}
