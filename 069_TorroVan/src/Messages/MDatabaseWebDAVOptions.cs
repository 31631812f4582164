/*
 * Holds a WebDAV enabled flag and an optional host string and converts them to and from XML and
 * JSON in the same way as MDatabaseViewerOptions. The public entry points open the element or
 * object and optionally tag the runtime type, and protected virtual *Elem methods read or write
 * the two fields. The readers dispatch child elements or JSON properties by name, log a warning
 * for unknown XML tags and skip unknown JSON values.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages {
  [Serializable]
  public class MDatabaseWebDAVOptions:IMessage {
    public bool Enabled;
    public string Host;

    public MDatabaseWebDAVOptions() {
      InitializeSpecificFields();
    }
    /// <summary>
    /// Copies both fields without calling InitializeSpecificFields; a null toCopy throws a
    /// NullReferenceException.
    /// </summary>
    public MDatabaseWebDAVOptions(MDatabaseWebDAVOptions toCopy) {
      Enabled = toCopy.Enabled;
      Host = toCopy.Host;
    }
    public virtual void Initialize() {
      InitializeSpecificFields();
    }
    void InitializeSpecificFields() {
    }

    #region XmlCoders
    public virtual void ReadFromXML(DeserializationContext context) {
      // This is the depth of the direct children, one level below the current element.
      int parentDepth = context.XmlTextReader.Depth + 1;
      // A self-closing element has no end tag to stop at, so the method returns at once and leaves
      // both fields unchanged.
      if (context.XmlTextReader.IsEmptyElement) {
        // a tag with no children
        return;
      }
      while (true) {
        context.XmlTextReader.Read();
        // Only elements exactly one level down are dispatched; deeper content of an unrecognised
        // tag is passed over by the following Reads.
        if (context.XmlTextReader.Depth == parentDepth &&
            context.XmlTextReader.NodeType == XmlNodeType.Element) {
          // a child tag
          context.ErrorBag.PushContext(context.XmlTextReader.Name);
          // The pushed context puts any warning, including the unknown-tag one, under this child's
          // name until PopContext.
          if (!ReadFromXMLElem(context)) {
            context.ErrorBag.AddEntry(
              ErrorBag.EntryType.Warning, "Unknown tag read"
            );
          }
          context.ErrorBag.PopContext();
          continue;
        }
        // Reaching the parent's end tag drops the depth below the child level and ends the loop.
        if (context.XmlTextReader.Depth < parentDepth) {
          // this is the closing parenttag
          break;
        }
      }
    } // ReadFromXML
    /// <summary>
    /// Returns false for any name other than enabled or host, which makes ReadFromXML record an
    /// unknown-tag warning.
    /// </summary>
    protected virtual bool ReadFromXMLElem(DeserializationContext context) {
      switch(context.XmlTextReader.Name) {
      case "enabled":
        Enabled = XMLTools.ReadMandatoryBoolInElement(context);
        return true;
      case "host":
        Host = XMLTools.ReadOptionalStringInElement(context);
        return true;
      default: break;
      }
      return false;
    }
    public virtual void WriteToXML(SerializationContext context, string rootTagOverride, 
                                    Type defaultType) {
      if (rootTagOverride != null) {
        context.XmlTextWriter.WriteStartElement(rootTagOverride);
      } else {
        context.XmlTextWriter.WriteStartElement("MDatabaseWebDAVOptions");
      }
      // Adds sdstype with the runtime class name only when a non-null defaultType differs from the
      // actual type.
      if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
      }
      WriteToXMLElem(context);
      context.XmlTextWriter.WriteEndElement();
    }
    /// <summary>
    /// enabled is written with the mandatory-bool helper and host with the optional-string helper.
    /// </summary>
    protected virtual void WriteToXMLElem(SerializationContext context) {
      XMLTools.WriteMandatoryBoolInElement(Enabled, context, "enabled");
      XMLTools.WriteOptionalStringInElement(Host, context, "host");
    }
    #endregion

    #region JSonCoders
    /// <summary>
    /// Writes an unnamed object, as needed for an array item.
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
    /// Writes the property name (the override or the class name) and then the object.
    /// </summary>
    public virtual void WriteToJSON(SerializationContext context, string rootTagOverride,
                                    Type defaultType) {
      if (rootTagOverride != null) {
        context.JsonTextWriter.WritePropertyName(rootTagOverride);
      } else {
        context.JsonTextWriter.WritePropertyName("MDatabaseWebDAVOptions");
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
      JSONTools.WriteMandatoryBoolInElement(Enabled, context, "enabled");
      JSONTools.WriteOptionalStringInElement(Host, context, "host");
    }
    public virtual void ReadFromJSON(DeserializationContext context) {
      // Ends at the EndObject of this object, advancing one token after each step.
      while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
        if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
          // Unknown properties have their whole value skipped, so nested tokens cannot end the
          // loop early.
          if (!ReadFromJSONElem(context)) {
            // elements we donot know, skip the value part
            context.JsonTextReader.Skip();
          }
        }
        context.JsonTextReader.Read();
      }
    }
    protected virtual bool ReadFromJSONElem(DeserializationContext context) {
      // On a PropertyName token, Value is the property name being matched.
      switch(context.JsonTextReader.Value.ToString()) {
      case "enabled":
        Enabled = JSONTools.ReadMandatoryBoolInElement(context);
        return true;
      case "host":
        Host = JSONTools.ReadOptionalStringInElement(context);
        return true;
      default: break;
      }
      return false;
    }
    #endregion
  }
}
