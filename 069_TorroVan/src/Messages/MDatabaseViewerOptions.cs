/*
 * Holds viewer option settings (a license string, a default viewer name, browse and mail button
 * flags, a note-order flag, a list of extension configurations and a script path) and converts
 * them to and from XML and JSON. Writing goes through WriteToXML or WriteToJSON, which open the
 * enclosing element or object, optionally tag the runtime type, and then call a protected *Elem
 * method that emits each field. Reading goes through ReadFromXML or ReadFromJSON, which walk the
 * child nodes and pass each name to a protected *Elem switch. The *Elem methods are virtual, so a
 * subclass can override them to handle more fields. Extension entries are written by calling each
 * item's own coder methods.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
  [Serializable]
  public class MDatabaseViewerOptions:IMessage {
    public string BrarozoViewerLicense;
    public string DefaultViewer;
    public bool ShowDocumentBrowseButtons;
    public bool ShowPageBrowseButtons;
    public bool ShowVersionBrowseButtons;
    public bool ShowRenditionBrowseButtons;
    public bool ShowMailButtons;
    public bool MostRecentNotesFirst;
    /// <summary>
    /// Starts as an empty list, so the writers and the list reader always have a list to use even
    /// when no extensions are configured; an empty list still writes an empty extensionsConfig
    /// wrapper.
    /// </summary>
    public IList<MDatabaseViewerExtensionsOptions> ExtensionsConfig =
      new List<MDatabaseViewerExtensionsOptions>();
    public string RelativeScriptPath;
    /// <summary>
    /// InitializeSpecificFields is currently empty; Initialize lets callers run it again on an
    /// existing instance.
    /// </summary>
    public MDatabaseViewerOptions() {
      InitializeSpecificFields();
    }
    /// <summary>
    /// Copies every field without calling InitializeSpecificFields; a null toCopy throws a
    /// NullReferenceException on the first field access.
    /// </summary>
    public MDatabaseViewerOptions(MDatabaseViewerOptions toCopy) {
      BrarozoViewerLicense = toCopy.BrarozoViewerLicense;
      DefaultViewer = toCopy.DefaultViewer;
      ShowDocumentBrowseButtons = toCopy.ShowDocumentBrowseButtons;
      ShowPageBrowseButtons = toCopy.ShowPageBrowseButtons;
      ShowVersionBrowseButtons = toCopy.ShowVersionBrowseButtons;
      ShowRenditionBrowseButtons = toCopy.ShowRenditionBrowseButtons;
      ShowMailButtons = toCopy.ShowMailButtons;
      MostRecentNotesFirst = toCopy.MostRecentNotesFirst;
      // The copy gets its own List holding the same item references, so adding or removing entries
      // on the copy leaves the source list alone, but changes made inside an item show up in both.
      ExtensionsConfig = new List<MDatabaseViewerExtensionsOptions>(toCopy.ExtensionsConfig);
      RelativeScriptPath = toCopy.RelativeScriptPath;
    }
    public virtual void Initialize() {
      InitializeSpecificFields();
    }
    void InitializeSpecificFields() {
    }
    #region XmlCoders
    public virtual void ReadFromXML(DeserializationContext context) {
      // Children of the current element sit one level deeper, so this is the depth at which fields
      // are dispatched; for example, if the options element is at depth 2, its fields are at depth
      // 3.
      int parentDepth = context.XmlTextReader.Depth + 1;
      // A self-closing element has no end tag, so the loop would read past it into following
      // siblings; returning early leaves all fields at their current values.
      if (context.XmlTextReader.IsEmptyElement) {
        // a tag with no children
        return;
      }
      while (true) {
        context.XmlTextReader.Read();
        // Only direct child elements are dispatched; text, whitespace and nodes nested inside an
        // unrecognised child are at another depth or node type and are passed over by the next
        // Read.
        if (context.XmlTextReader.Depth == parentDepth &&
            context.XmlTextReader.NodeType == XmlNodeType.Element) {
          // a child tag
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // The child name is pushed before reading so that any warning, including the unknown-tag
          // one, is recorded under that tag; PopContext then restores the outer context before the
          // next sibling.
          if (!ReadFromXMLElem(context)) {
            context.ErrorBag.AddEntry(
              ErrorBag.EntryType.Warning, "Unknown tag read"
            );
          }
          context.ErrorBag.PopContext();
          continue;
        }
        // A depth below the children's level means the reader has reached the parent's end tag, so
        // reading stops with the reader on it.
        if (context.XmlTextReader.Depth < parentDepth) {
          // this is the closing parenttag
          break;
        }
      }
    } // ReadFromXML
    /// <summary>
    /// Returns true when the current element name matches a field and that field was read, and
    /// false otherwise, so the caller logs an unknown tag; names are matched case-sensitively.
    /// </summary>
    protected virtual bool ReadFromXMLElem(DeserializationContext context) {
      switch(context.XmlTextReader.Name) {
      case "brarozoViewerLicense":
        BrarozoViewerLicense = XMLTools.ReadOptionalStringInElement(context);
        return true;
      case "defaultViewer":
        DefaultViewer = XMLTools.ReadMandatoryStringInElement(context);
        return true;
      case "showDocumentBrowseButtons":
        ShowDocumentBrowseButtons = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showPageBrowseButtons":
        ShowPageBrowseButtons = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showVersionBrowseButtons":
        ShowVersionBrowseButtons = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showRenditionBrowseButtons":
        ShowRenditionBrowseButtons = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showMailButtons":
        ShowMailButtons = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "mostRecentNotesFirst":
        MostRecentNotesFirst = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "extensionsConfig":
        // Passes the existing ExtensionsConfig list in, with extensionConfig as the item tag,
        // which is the same tag WriteToXMLElem uses.
        ListTools<MDatabaseViewerExtensionsOptions>.ReadListInElement(
          ExtensionsConfig, context, "extensionConfig", typeof(
            MDatabaseViewerExtensionsOptions
          )
        );
        return true;
      case "relativeScriptPath":
        RelativeScriptPath = XMLTools.ReadOptionalStringInElement(context);
        return true;
      default:
        return false;
      }
    }
    /// <summary>
    /// Uses rootTagOverride as the element name when it is given and the class name otherwise, so
    /// the same object can be nested under a field-specific tag such as extensionConfig.
    /// </summary>
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride,
                                    Type defaultType) {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MDatabaseViewerOptions");
      }
      // Writes sdstype only when a default type is supplied and differs from the runtime type. For
      // example, a subclass instance written with typeof(MDatabaseViewerOptions) gets the subclass
      // name, while an exact match or a null defaultType writes no attribute.
      if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }
    /// <summary>
    /// Fields are written in a fixed order; both readers match fields by name, so they do not
    /// depend on this order.
    /// </summary>
    protected virtual void WriteToXMLElem(SerializationContext context) {
      XMLTools.WriteOptionalStringInElement(BrarozoViewerLicense, context, "brarozoViewerLicense");
      XMLTools.WriteMandatoryStringInElement(DefaultViewer, context, "defaultViewer");
      XMLTools.WriteMandatoryBoolInElement(ShowDocumentBrowseButtons, context, "showDocumentBrowseButtons");
      XMLTools.WriteMandatoryBoolInElement(ShowPageBrowseButtons, context, "showPageBrowseButtons");
      XMLTools.WriteMandatoryBoolInElement(ShowVersionBrowseButtons, context, "showVersionBrowseButtons");
      XMLTools.WriteMandatoryBoolInElement(ShowRenditionBrowseButtons, context, "showRenditionBrowseButtons");
      XMLTools.WriteMandatoryBoolInElement(ShowMailButtons, context, "showMailButtons");
      XMLTools.WriteMandatoryBoolInElement(MostRecentNotesFirst, context, "mostRecentNotesFirst");
      // The extension entries are wrapped in a single extensionsConfig element, with one
      // extensionConfig child per item.
      context.XmlTextWriter.WriteStartElement("extensionsConfig");
      foreach (MDatabaseViewerExtensionsOptions item in ExtensionsConfig) {
        item.WriteToXML(context, "extensionConfig", typeof(MDatabaseViewerExtensionsOptions));
      }
      context.XmlTextWriter.WriteEndElement();
      XMLTools.WriteOptionalStringInElement(RelativeScriptPath, context, "relativeScriptPath");
    }
    #endregion
    #region JSonCoders
    /// <summary>
    /// Writes a bare object with no property name before it, as needed for array items such as the
    /// extension entries.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    /// <summary>
    /// Writes a property name before the object, for use where this object is a named member of an
    /// enclosing object.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride,
                                    Type defaultType) {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MDatabaseViewerOptions");
      }
      context.JsonTextWriter.WriteStartObject();
      if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
        context.JsonTextWriter.WritePropertyName("sdstype");
        context.JsonTextWriter.WriteValue(GetType().Name);
      }
      WriteToJSONElem(context);
      context.JsonTextWriter.WriteEndObject();
    }
    protected virtual void WriteToJSONElem(SerializationContext context) {
      JSONTools.WriteOptionalStringInElement(BrarozoViewerLicense, context, "brarozoViewerLicense");
      JSONTools.WriteMandatoryStringInElement(DefaultViewer, context, "defaultViewer");
      JSONTools.WriteMandatoryBoolInElement(ShowDocumentBrowseButtons, context, "showDocumentBrowseButtons");
      JSONTools.WriteMandatoryBoolInElement(ShowPageBrowseButtons, context, "showPageBrowseButtons");
      JSONTools.WriteMandatoryBoolInElement(ShowVersionBrowseButtons, context, "showVersionBrowseButtons");
      JSONTools.WriteMandatoryBoolInElement(ShowRenditionBrowseButtons, context, "showRenditionBrowseButtons");
      JSONTools.WriteMandatoryBoolInElement(ShowMailButtons, context, "showMailButtons");
      JSONTools.WriteMandatoryBoolInElement(MostRecentNotesFirst, context, "mostRecentNotesFirst");
      context.JsonTextWriter.WritePropertyName("extensionsConfig");
      context.JsonTextWriter.WriteStartArray();
      // Each item is written with the bare-object overload, because array items take no property
      // name.
      foreach (MDatabaseViewerExtensionsOptions item in ExtensionsConfig) {
        item.WriteToJSON(context, typeof(MDatabaseViewerExtensionsOptions));
      }
      context.JsonTextWriter.WriteEndArray();
      JSONTools.WriteOptionalStringInElement(RelativeScriptPath, context, "relativeScriptPath");
    }
    /// <summary>
    /// Steps through the tokens until the EndObject of the current object, dispatching each
    /// PropertyName token and then advancing one token; a starting StartObject token is simply
    /// stepped over.
    /// </summary>
    public virtual void ReadFromJSON(DeserializationContext context) {
      while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
          // For unknown names, Skip passes over the property's whole value, including any nested
          // object or array, so its inner tokens are not mistaken for this object's properties or
          // its EndObject.
          if (!ReadFromJSONElem(context)) {
            // elements we donot know, skip the value part
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
      // The reader is on a PropertyName token here, so Value holds the property name.
      switch(context.JsonTextReader.Value.ToString()) {
      case "brarozoViewerLicense":
        BrarozoViewerLicense = JSONTools.ReadOptionalStringInElement(context);
        return true;
      case "defaultViewer":
        DefaultViewer = JSONTools.ReadMandatoryStringInElement(context);
        return true;
      case "showDocumentBrowseButtons":
        ShowDocumentBrowseButtons = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showPageBrowseButtons":
        ShowPageBrowseButtons = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showVersionBrowseButtons":
        ShowVersionBrowseButtons = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showRenditionBrowseButtons":
        ShowRenditionBrowseButtons = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "showMailButtons":
        ShowMailButtons = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "mostRecentNotesFirst":
        MostRecentNotesFirst = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "extensionsConfig":
        ListTools<MDatabaseViewerExtensionsOptions>.ReadListInJsonElement(
          ExtensionsConfig, context, "extensionConfig", typeof(
            MDatabaseViewerExtensionsOptions
          )
        );
        return true;
      case "relativeScriptPath":
        RelativeScriptPath = JSONTools.ReadOptionalStringInElement(context);
        return true;
      default:
        return false;
      }
    }
    #endregion
  }
}
