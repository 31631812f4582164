/*
 * Extends the Oracle Text configuration with a mandatory file URL string, giving a three-level
 * chain: MFullTextConfiguration, then MFullTextOracleTextConfiguration, then this class. Every
 * per-field reader and writer calls its base first, so the XML or JSON body holds the base fields,
 * then the five Oracle fields, then fileURL. The public readers and writers are overridden again
 * so that the default root name and the sdstype value reflect this class.
 */
using ZalmeZa.Tools;
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MFullTextOracleTextRemoteConfiguration : MFullTextOracleTextConfiguration {
    public string FileURL;

    public MFullTextOracleTextRemoteConfiguration() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// The chain of copy constructors copies the base fields, then the five Oracle fields, and only
    /// then FileURL.
    /// </summary>
    public MFullTextOracleTextRemoteConfiguration(MFullTextOracleTextRemoteConfiguration toCopy): base (toCopy) {
        this.FileURL = toCopy.FileURL;
    }


    public override void Initialize() {
        base.Initialize();
        InitializeSpecificFields();
    }

    /// <summary>
    /// Empty, so FileURL starts null and survives a call to Initialize.
    /// </summary>
    private void InitializeSpecificFields() {
    }

    // read methods

    public override void ReadFromXML(DeserializationContext context) {
        // startDepth targets direct children only; the field names of all three levels appear at
        // this depth.
        int startDepth = context.XmlTextReader.Depth + 1;

        // A self-closing element leaves FileURL and every inherited field unchanged.
        if (context.XmlTextReader.IsEmptyElement) return;

        while (true) {
            context.XmlTextReader.Read();
            if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                // The child name is pushed before the handler chain runs and popped after it, so
                // every push has a matching pop, whichever level handles the field.
                context.ErrorBag.PushContext(context.XmlTextReader.Name);

                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                }

                context.ErrorBag.PopContext();
            } else if (context.XmlTextReader.Depth < startDepth) {
                // Exits on the parent's end tag, one level above the children.
                break;
            }
        }
    }

    protected override bool ReadFromXMLElem(DeserializationContext context) {
        // The base call reaches the Oracle reader, which itself consults MFullTextConfiguration
        // first, so "fileURL" is checked only after both ancestors decline the name.
        if (base.ReadFromXMLElem(context)) { return true; }

        switch (context.XmlTextReader.Name) {
            case "fileURL": {
                this.FileURL = XMLTools.ReadMandatoryStringInElement(context);
                return true;
            }
        }

        // False here means none of the three levels knows the name.
        return false;
    }

    // write methods

    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {

        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MFullTextOracleTextRemoteConfiguration");
        }

        // Example: a Remote instance written where MFullTextOracleTextConfiguration is expected
        // gets sdstype="MFullTextOracleTextRemoteConfiguration".
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        }

        this.WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(SerializationContext context) {
        // The base call writes the base fields and the five Oracle fields before fileURL.
        base.WriteToXMLElem(context);

        XMLTools.WriteMandatoryStringInElement(this.FileURL, context, "fileURL");
    }

    /// <summary>
    /// Writes an object with no name, for a slot where a value is expected.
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

        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            // The default property name is this class's name; it is not inherited from the Oracle
            // writer.
            context.JsonTextWriter.WritePropertyName("MFullTextOracleTextRemoteConfiguration");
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

        JSONTools.WriteMandatoryStringInElement(this.FileURL, context, "fileURL");
    }


    // read from json

    public override void ReadFromJSON(DeserializationContext context) {
        // Reads until this object's EndObject; properties from every level of the chain are
        // handled through ReadFromJSONElem.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    // Skip moves past the unknown property's whole value, so nested content cannot
                    // end the loop early.
                    context.JsonTextReader.Skip();
                }
            }
            context.JsonTextReader.Read();
        }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context) {
        // Oracle and base properties are tried first; "fileURL" is matched only if both pass.
        if (base.ReadFromJSONElem(context)) { return true; }

        switch (context.JsonTextReader.Value.ToString()) {
            case "fileURL": {
                this.FileURL = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            }
        }

        return false;
    }
}

}
