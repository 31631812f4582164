/*
 * Holds a full-text configuration that adds an index store string and a hit limit to the fields
 * kept by MFullTextConfiguration, and moves all of them to and from XML and JSON. Each public
 * reader or writer handles the enclosing element or object and calls a virtual per-field method.
 * That method hands each name to the base class first and only then checks this class's own names.
 * Reading matches fields by name, so input order does not matter, while writing emits the
 * inherited fields before IndexStore and MaxHits.
 */
using ZalmeZa.Tools;
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MFullTextLuceneConfiguration : MFullTextConfiguration {
    public string IndexStore;
    public int MaxHits;

    public MFullTextLuceneConfiguration() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// The base constructor copies the inherited fields before these two assignments; the copy
    /// shares the IndexStore string instance, which is harmless because .NET strings are immutable.
    /// </summary>
    public MFullTextLuceneConfiguration(MFullTextLuceneConfiguration toCopy): base (toCopy) {
        this.IndexStore = toCopy.IndexStore;
        this.MaxHits = toCopy.MaxHits;
    }


    public override void Initialize() {
        base.Initialize();
        InitializeSpecificFields();
    }

    /// <summary>
    /// Assigns nothing, so the default constructor leaves IndexStore null and MaxHits 0, and
    /// calling Initialize on a used instance does not clear either field.
    /// </summary>
    private void InitializeSpecificFields() {
    }

    // read methods

    public override void ReadFromXML(DeserializationContext context) {
        // Children of the current element sit one level deeper: for an element at depth 2, only
        // elements at depth 3 are handed to ReadFromXMLElem.
        int startDepth = context.XmlTextReader.Depth + 1;

        // A self-closing element has no end tag to stop the loop below, so reading returns at once
        // and leaves every field unchanged.
        if (context.XmlTextReader.IsEmptyElement) return;

        while (true) {
            context.XmlTextReader.Read();
            // Nodes deeper than startDepth, such as the inside of an unknown child, match neither
            // test and are simply read past.
            if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                // The child name is pushed before the field handler runs and popped after it, so
                // the unknown-tag warning is added while that name is on the context stack.
                context.ErrorBag.PushContext(context.XmlTextReader.Name);

                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                }

                context.ErrorBag.PopContext();
            } else if (context.XmlTextReader.Depth < startDepth) {
                // The parent's end tag lies at startDepth - 1, so reaching it ends the loop with
                // the reader on that end tag.
                break;
            }
        }
    }

    protected override bool ReadFromXMLElem(DeserializationContext context) {
        // Ancestors get the first claim on every name, so a name they handle never reaches the
        // switch below.
        if (base.ReadFromXMLElem(context)) { return true; }

        switch (context.XmlTextReader.Name) {
            case "indexStore": {
                this.IndexStore = XMLTools.ReadMandatoryStringInElement(context);
                return true;
            }
            case "maxHits": {
                this.MaxHits = XMLTools.ReadMandatoryIntInElement(context);
                return true;
            }
        }

        return false;
    }

    // write methods

    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {

        // The root element name is the override when one is given, otherwise the class name.
        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MFullTextLuceneConfiguration");
        }

        // Example: with defaultType typeof(MFullTextConfiguration), this instance gets
        // sdstype="MFullTextLuceneConfiguration"; with a null defaultType or this exact type, no
        // attribute is written. XmlWriter takes attributes only before child content, so this must
        // come before WriteToXMLElem.
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        }

        this.WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(SerializationContext context) {
        base.WriteToXMLElem(context);

        // Each field uses the same Mandatory helper pair in XML and JSON for both reading and
        // writing, so changing a field's kind means changing all four calls.
        XMLTools.WriteMandatoryStringInElement(this.IndexStore, context, "indexStore");
        XMLTools.WriteMandatoryIntInElement(this.MaxHits, context, "maxHits");
    }

    /// <summary>
    /// Writes an unnamed object, for a spot where a bare value is expected, such as an array item
    /// or the top level.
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

        // The property name comes first, so this overload needs an object already open on the
        // writer.
        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MFullTextLuceneConfiguration");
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

        JSONTools.WriteMandatoryStringInElement(this.IndexStore, context, "indexStore");
        JSONTools.WriteMandatoryIntInElement(this.MaxHits, context, "maxHits");
    }


    // read from json

    public override void ReadFromJSON(DeserializationContext context) {
        // Loops token by token until the first EndObject at this level and leaves the reader on
        // it.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    // An unknown property is dropped without any ErrorBag warning, unlike in XML.
                    // Skip passes over its whole value, so an EndObject inside a nested value
                    // cannot end the loop early.
                    context.JsonTextReader.Skip();
                }
            }
            context.JsonTextReader.Read();
        }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context) {
        if (base.ReadFromJSONElem(context)) { return true; }

        // Value holds the property name here, because ReadFromJSON calls this method only on a
        // PropertyName token.
        switch (context.JsonTextReader.Value.ToString()) {
            case "indexStore": {
                this.IndexStore = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            }
            case "maxHits": {
                this.MaxHits = JSONTools.ReadMandatoryIntInElement(context);
                return true;
            }
        }

        return false;
    }
}

}
