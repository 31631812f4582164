/*
 * Holds the install options for a database configuration: a mode string, names for six table
 * spaces and an install script name. It copies them to and from XML elements and JSON properties.
 * Each reader walks the children of the current element or object and dispatches by name to a
 * handler that sets one field through XMLTools or JSONTools. Each writer opens an element or
 * object, adds an sdstype marker when the runtime type differs from the expected one, writes mode
 * and then the seven names in a fixed order, and closes it. Mode uses the Mandatory helpers and
 * every other field uses the Optional ones.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
  [Serializable]
  public class MDatabaseConfigurationInstallOptions : IMessage
  {
    /// <summary>
    /// The single-letter codes "S", "A" and "E" are the values offered for Mode.
    /// </summary>
    public static readonly string MODE_SIMPLE = "S";
    public static readonly string MODE_ADVANCED = "A";
    public static readonly string MODE_EXPERT = "E";
    /// <summary>
    /// Static field initializers run in textual order, so this array sees the three values only
    /// because it is declared after them. Moved above them, it would hold three nulls.
    /// </summary>
    public static readonly string[] ALL_MODE = new string[] {
      MODE_SIMPLE, MODE_ADVANCED, MODE_EXPERT };

    /// <summary>
    /// Stored as read. The shown code compares it with none of the MODE_ constants, so any string,
    /// or none, can end up here.
    /// </summary>
    public string Mode;
    /// <summary>
    /// Only read handlers and the copy constructor assign this and the other name fields. A name
    /// missing from the input stays null.
    /// </summary>
    public string AdmTableSpaceName;
    public string AdmIndexTableSpaceName;
    public string ObjTableSpaceName;
    public string ObjIndexTableSpaceName;
    public string LogTableSpaceName;
    public string LogIndexTableSpaceName;
    public string InstallScriptName;

    public MDatabaseConfigurationInstallOptions() { InitializeSpecificFields(); }
    /// <summary>
    /// Copies all eight fields one by one. A field added to the class must also be added here, or
    /// copies will leave it null.
    /// </summary>
    public MDatabaseConfigurationInstallOptions(MDatabaseConfigurationInstallOptions toCopy) {
      Mode = toCopy.Mode;
      AdmTableSpaceName = toCopy.AdmTableSpaceName;
      AdmIndexTableSpaceName = toCopy.AdmIndexTableSpaceName;
      ObjTableSpaceName = toCopy.ObjTableSpaceName;
      ObjIndexTableSpaceName = toCopy.ObjIndexTableSpaceName;
      LogTableSpaceName = toCopy.LogTableSpaceName;
      LogIndexTableSpaceName = toCopy.LogIndexTableSpaceName;
      InstallScriptName = toCopy.InstallScriptName;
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
      
      // With the reader on the options element at Depth 1, curDepth is 2, so only its direct
      // children reach the handler below.
      curDepth = context.XmlTextReader.Depth + 1;
      // An empty element has no children and no end tag. Reading on would step into the next
      // sibling, so the reader stays on the element and the fields keep their values.
      if (!context.XmlTextReader.IsEmptyElement) {
        while (context.XmlTextReader.Read()) {
          // Non-element nodes at this depth, such as text or comments, are ignored, and nodes
          // deeper than curDepth are passed over.
          if ((context.XmlTextReader.Depth == curDepth) &&
            (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
            // The tag is pushed before the handler runs and popped after it, so a warning for an
            // unknown tag is recorded under that tag's name.
            context.ErrorBag.PushContext(context.XmlTextReader.Name);
            if (!ReadFromXMLElem(context)) {
              context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, 
                                        "Unknown tag read");
            }
            context.ErrorBag.PopContext();
          } else if (context.XmlTextReader.Depth < curDepth) {
            // The first node shallower than curDepth is this element's own end tag, so all
            // children have been handled.
            break;
          }
        }
      }
    }


    // Returns whether an element was read or not
    protected virtual bool ReadFromXMLElem(DeserializationContext context) {
      // Matching is exact and case-sensitive, so "Mode" would fall to default and raise a warning.
      // A repeated element overwrites the value read earlier.
      switch (context.XmlTextReader.Name) {
      // The only field read through a Mandatory helper; the seven below use the Optional string
      // helper.
      case "mode": 
        Mode = XMLTools.ReadMandatoryStringInElement(context);
        return true;
      case "admTableSpaceName": 
        AdmTableSpaceName = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "admIndexTableSpaceName": 
        AdmIndexTableSpaceName = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "objTableSpaceName": 
        ObjTableSpaceName = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "objIndexTableSpaceName": 
        ObjIndexTableSpaceName = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "logTableSpaceName": 
        LogTableSpaceName = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "logIndexTableSpaceName": 
        LogIndexTableSpaceName = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "installScriptName": 
        InstallScriptName = XMLTools.ReadOptionalStringInElement(context);
        return true;
      // Returning false is what makes ReadFromXML record the unknown-tag warning.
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
        context.XmlTextWriter.WriteStartElement("MDatabaseConfigurationInstallOptions");
      }
      // Marks only a runtime type different from the expected one. With defaultType
      // typeof(MDatabaseConfigurationInstallOptions), a subclass instance gets sdstype holding its
      // class name, while a plain instance or a null defaultType gets none. XmlWriter allows
      // attributes only before child content, so this must stay between WriteStartElement and
      // WriteToXMLElem.
      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }


    protected virtual void WriteToXMLElem(SerializationContext context) {
      // Mode is written first and the seven names follow in declaration order. The reader does not
      // depend on this order.
      XMLTools.WriteMandatoryStringInElement(Mode, context, "mode");
      XMLTools.WriteOptionalStringInElement(AdmTableSpaceName, context, "admTableSpaceName");
      XMLTools.WriteOptionalStringInElement(AdmIndexTableSpaceName, context, "admIndexTableSpaceName");
      XMLTools.WriteOptionalStringInElement(ObjTableSpaceName, context, "objTableSpaceName");
      XMLTools.WriteOptionalStringInElement(ObjIndexTableSpaceName, context, "objIndexTableSpaceName");
      XMLTools.WriteOptionalStringInElement(LogTableSpaceName, context, "logTableSpaceName");
      XMLTools.WriteOptionalStringInElement(LogIndexTableSpaceName, context, "logIndexTableSpaceName");
      XMLTools.WriteOptionalStringInElement(InstallScriptName, context, "installScriptName");
    }

    
    
    /* =======================================================
        ============           TO JSON METHODS           ========
        =======================================================
        ======================================================= */
    public virtual void WriteToJSON(SerializationContext context,
                                    Type defaultType) {      
      // Writes an unnamed object, for use where no property name goes before it.
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    
    /// <summary>
    /// Writes a property name before the object, so the writer must already be inside an enclosing
    /// object.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context,
                                    string rootTagOverride,
                                    Type defaultType) {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MDatabaseConfigurationInstallOptions");
      }
                            
      context.JsonTextWriter.WriteStartObject();

      if ((defaultType != null) && (! defaultType.Equals(GetType()))) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    
    
    /// <summary>
    /// The property names match the XML element names and the JSON read handlers, so a rename must
    /// be made in all of them.
    /// </summary>
    protected virtual void WriteToJSONElem(SerializationContext context) {
      JSONTools.WriteMandatoryStringInElement(Mode, context, "mode");
      JSONTools.WriteOptionalStringInElement(AdmTableSpaceName, context, "admTableSpaceName");
      JSONTools.WriteOptionalStringInElement(AdmIndexTableSpaceName, context, "admIndexTableSpaceName");
      JSONTools.WriteOptionalStringInElement(ObjTableSpaceName, context, "objTableSpaceName");
      JSONTools.WriteOptionalStringInElement(ObjIndexTableSpaceName, context, "objIndexTableSpaceName");
      JSONTools.WriteOptionalStringInElement(LogTableSpaceName, context, "logTableSpaceName");
      JSONTools.WriteOptionalStringInElement(LogIndexTableSpaceName, context, "logIndexTableSpaceName");
      JSONTools.WriteOptionalStringInElement(InstallScriptName, context, "installScriptName");
    }



    


    /* =======================================================
        ============           FROM JSON METHODS         ========
        =======================================================
        ======================================================= */
    // Calls ReadFromJSONElem for each subelement
    public virtual void ReadFromJSON(DeserializationContext context) {
      // Runs until the first EndObject token. Each handler or Skip must leave the reader on or
      // after the end of its value, or a nested EndObject would end the loop early.
      while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
          if (!ReadFromJSONElem(context)) {
            // For an unknown property, Skip passes over its entire value, including any nested
            // object or array. The Read below then advances to the next token.
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }
    

    // Returns whether an element was read or not
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
      // ReadFromJSON calls this only on a PropertyName token, whose Value is the name being
      // matched.
      switch (context.JsonTextReader.Value.ToString()) {
      case "mode": 
        Mode = JSONTools.ReadMandatoryStringInElement(context);
        return true;
      case "admTableSpaceName": 
        AdmTableSpaceName = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "admIndexTableSpaceName": 
        AdmIndexTableSpaceName = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "objTableSpaceName": 
        ObjTableSpaceName = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "objIndexTableSpaceName": 
        ObjIndexTableSpaceName = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "logTableSpaceName": 
        LogTableSpaceName = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "logIndexTableSpaceName": 
        LogIndexTableSpaceName = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "installScriptName": 
        InstallScriptName = JSONTools.ReadOptionalStringInElement(context);
        return true;
      // Returning false makes ReadFromJSON skip the property's value.
      default: return false;
      }
    }
  }


}
