/*
 * Defines a full-text configuration variant that adds no fields of its own to
 * MFullTextConfiguration. Its serialized form differs from the base type only in the default root
 * element or property name and in the sdstype marker. Reading and writing still pass through the
 * same virtual per-field methods, so any field the base class handles is read and written here
 * unchanged.
 */
using ZalmeZa.Tools;
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MFullTextMySQLConfiguration : MFullTextConfiguration {
    public MFullTextMySQLConfiguration() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// With no fields of its own, the copy is whatever the base copy constructor produces.
    /// </summary>
    public MFullTextMySQLConfiguration(MFullTextMySQLConfiguration toCopy): base (toCopy) {
    }


    public override void Initialize() {
        base.Initialize();
        InitializeSpecificFields();
    }

    /// <summary>
    /// Empty, so Initialize has the same effect as base.Initialize.
    /// </summary>
    private void InitializeSpecificFields() {
    }

    // read methods

    public override void ReadFromXML(DeserializationContext context) {
        // Same depth-driven loop as the other configurations; every child name is decided by the
        // base class alone.
        int startDepth = context.XmlTextReader.Depth + 1;

        // Returns at once for a self-closing element, which has no end tag for the loop to stop
        // on.
        if (context.XmlTextReader.IsEmptyElement) return;

        while (true) {
            context.XmlTextReader.Read();
            if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                context.ErrorBag.PushContext(context.XmlTextReader.Name);

                // Any child the base class rejects triggers a warning, since this class adds no
                // names of its own.
                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                }

                context.ErrorBag.PopContext();
            } else if (context.XmlTextReader.Depth < startDepth) {
                // Stops on the closing tag of the element being read.
                break;
            }
        }
    }

    protected override bool ReadFromXMLElem(DeserializationContext context) {
        if (base.ReadFromXMLElem(context)) { return true; }

        switch (context.XmlTextReader.Name) {
            // Every name falls to the default, so this method returns true only when the base
            // class claimed the name.
            default: break;
        }

        return false;
    }

    // write methods

    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {

        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MFullTextMySQLConfiguration");
        }

        // An instance written where MFullTextConfiguration is expected gets
        // sdstype="MFullTextMySQLConfiguration", which is what distinguishes it when the element
        // name is overridden.
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        }

        this.WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(SerializationContext context) {
        // Only inherited fields are written; the element body holds nothing else.
        base.WriteToXMLElem(context);
    }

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

        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            // Without an override, the property is named after the class.
            context.JsonTextWriter.WritePropertyName("MFullTextMySQLConfiguration");
        }

        context.JsonTextWriter.WriteStartObject();

        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        this.WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
    }

    protected override void WriteToJSONElem(SerializationContext context) {
        base.WriteToJSONElem(context);
    }


    // read from json

    public override void ReadFromJSON(DeserializationContext context) {
        while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    // A property the base does not know is skipped silently, value and all.
                    context.JsonTextReader.Skip();
                }
            }
            context.JsonTextReader.Read();
        }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context) {
        if (base.ReadFromJSONElem(context)) { return true; }

        // Kept as a switch with only a default case; fields added to this class would be matched
        // here by their JSON property names.
        switch (context.JsonTextReader.Value.ToString()) {
            default: break;
        }

        return false;
    }
}

}
