/*
 * Describes a full-text configuration carrying two optional tablespace names, one for tables and
 * one for indexes, besides the inherited MFullTextConfiguration fields. It reads and writes these
 * in XML and JSON through paired methods: a public method handles the wrapping element or object,
 * and a protected virtual method handles the fields. Each per-field method defers to the base
 * class before matching this class's names, so the whole inheritance chain is covered. Both names
 * use the Optional read and write helpers, whereas the Lucene variant uses Mandatory ones.
 */
using ZalmeZa.Tools;
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MFullTextMSIndexConfiguration : MFullTextConfiguration {
    public string TableTableSpace;
    public string IndexTableSpace;

    public MFullTextMSIndexConfiguration() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// Inherited fields are copied by the base constructor; the two tablespace strings are then
    /// shared by reference, which is harmless because .NET strings are immutable.
    /// </summary>
    public MFullTextMSIndexConfiguration(MFullTextMSIndexConfiguration toCopy): base (toCopy) {
        this.TableTableSpace = toCopy.TableTableSpace;
        this.IndexTableSpace = toCopy.IndexTableSpace;
    }


    public override void Initialize() {
        base.Initialize();
        InitializeSpecificFields();
    }

    /// <summary>
    /// Has no assignments, so both tablespace names start as null and Initialize leaves any values
    /// already set in place.
    /// </summary>
    private void InitializeSpecificFields() {
    }

    // read methods

    public override void ReadFromXML(DeserializationContext context) {
        // startDepth is the depth at which this element's direct children appear.
        int startDepth = context.XmlTextReader.Depth + 1;

        // Without this check, an empty element such as <x/> would give the loop no end tag to stop
        // at.
        if (context.XmlTextReader.IsEmptyElement) return;

        while (true) {
            context.XmlTextReader.Read();
            // Only direct child elements are dispatched; text, whitespace and nodes nested inside
            // an unrecognized child fall through both tests and are skipped by the next Read.
            if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                context.ErrorBag.PushContext(context.XmlTextReader.Name);

                // A name that neither this class nor any ancestor recognizes produces a warning,
                // not an error, so reading goes on with the next sibling.
                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                }

                context.ErrorBag.PopContext();
            } else if (context.XmlTextReader.Depth < startDepth) {
                // Depth falls below startDepth on the parent's closing tag.
                break;
            }
        }
    }

    protected override bool ReadFromXMLElem(DeserializationContext context) {
        // Ancestor fields are checked first; true from the base ends the lookup here.
        if (base.ReadFromXMLElem(context)) { return true; }

        switch (context.XmlTextReader.Name) {
            case "tableTableSpace": {
                // The Optional helper is used, matching the writer in WriteToXMLElem, so a missing
                // or empty value is handled by that helper on both sides.
                this.TableTableSpace = XMLTools.ReadOptionalStringInElement(context);
                return true;
            }
            case "indexTableSpace": {
                this.IndexTableSpace = XMLTools.ReadOptionalStringInElement(context);
                return true;
            }
        }

        // Returning false tells ReadFromXML to log the unknown-tag warning.
        return false;
    }

    // write methods

    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {

        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MFullTextMSIndexConfiguration");
        }

        // Records the runtime class name only when the caller expected some other type, for
        // example a base type. A null defaultType suppresses the attribute.
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        }

        this.WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(SerializationContext context) {
        // Base fields are written first, so in the output they precede tableTableSpace and
        // indexTableSpace.
        base.WriteToXMLElem(context);

        XMLTools.WriteOptionalStringInElement(this.TableTableSpace, context, "tableTableSpace");
        XMLTools.WriteOptionalStringInElement(this.IndexTableSpace, context, "indexTableSpace");
    }

    /// <summary>
    /// Unlike the overload below, no property name is written, so this suits an array slot or a
    /// top-level value.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, Type defaultType) {

        context.JsonTextWriter.WriteStartObject();

        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        this.WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
    }

    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {

        // Needs an open object on the writer, since a property name is only valid inside one.
        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MFullTextMSIndexConfiguration");
        }

        context.JsonTextWriter.WriteStartObject();

        // sdstype is written as the first property so it appears ahead of every field.
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        this.WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
    }

    protected override void WriteToJSONElem(SerializationContext context) {
        base.WriteToJSONElem(context);

        JSONTools.WriteOptionalStringInElement(this.TableTableSpace, context, "tableTableSpace");
        JSONTools.WriteOptionalStringInElement(this.IndexTableSpace, context, "indexTableSpace");
    }


    // read from json

    public override void ReadFromJSON(DeserializationContext context) {
        // Starts from the object's StartObject token, or from any token inside it, and finishes on
        // that object's EndObject.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    // Skip moves over the value of the unknown property, including any nested
                    // object or array, so its inner EndObject does not stop the loop.
                    context.JsonTextReader.Skip();
                }
            }
            // Advances past the current token; after a known field, it continues from wherever the
            // field handler left the reader.
            context.JsonTextReader.Read();
        }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context) {
        if (base.ReadFromJSONElem(context)) { return true; }

        // The property name text is compared case-sensitively, so "TableTableSpace" would not
        // match and would be skipped.
        switch (context.JsonTextReader.Value.ToString()) {
            case "tableTableSpace": {
                this.TableTableSpace = JSONTools.ReadOptionalStringInElement(context);
                return true;
            }
            case "indexTableSpace": {
                this.IndexTableSpace = JSONTools.ReadOptionalStringInElement(context);
                return true;
            }
        }

        return false;
    }
}

}
