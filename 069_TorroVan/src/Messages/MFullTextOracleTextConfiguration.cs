/*
 * Describes a full-text configuration with two flags, two optional tablespace names and a
 * mandatory synchronize-memory string, on top of the MFullTextConfiguration fields. Each public
 * reader or writer opens or walks the enclosing element or object and delegates the fields to a
 * protected virtual method. That method defers to the base class first, then to a switch on the
 * field name. The class also serves as the base of MFullTextOracleTextRemoteConfiguration, whose
 * overrides call into these methods through base calls, so any change to names or order here also
 * shows in that subclass's output.
 */
using ZalmeZa.Tools;
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MFullTextOracleTextConfiguration : MFullTextConfiguration {
    public bool UseSimplifiedSyntax;
    public bool UseKnowledgeBase;
    public string TableTableSpace;
    public string IndexTableSpace;
    /// <summary>
    /// Kept as a string, not a number, and read and written with the Mandatory string helpers in
    /// both formats.
    /// </summary>
    public string SynchronizeMemory;

    public MFullTextOracleTextConfiguration() {
        InitializeSpecificFields();
    }

    /// <summary>
    /// The base constructor copies the inherited fields before this constructor copies all five of
    /// its own; a subclass instance passed here is copied only up to this class's fields.
    /// </summary>
    public MFullTextOracleTextConfiguration(MFullTextOracleTextConfiguration toCopy): base (toCopy) {
        this.UseSimplifiedSyntax = toCopy.UseSimplifiedSyntax;
        this.UseKnowledgeBase = toCopy.UseKnowledgeBase;
        this.TableTableSpace = toCopy.TableTableSpace;
        this.IndexTableSpace = toCopy.IndexTableSpace;
        this.SynchronizeMemory = toCopy.SynchronizeMemory;
    }


    public override void Initialize() {
        base.Initialize();
        InitializeSpecificFields();
    }

    /// <summary>
    /// Assigns nothing, so the flags start false, the strings start null, and Initialize does not
    /// reset them.
    /// </summary>
    private void InitializeSpecificFields() {
    }

    // read methods

    public override void ReadFromXML(DeserializationContext context) {
        // For an element at depth 1, startDepth is 2, and only depth-2 elements are treated as
        // fields.
        int startDepth = context.XmlTextReader.Depth + 1;

        // An empty element leaves all five fields as they were, because there is no content and no
        // end tag to read.
        if (context.XmlTextReader.IsEmptyElement) return;

        while (true) {
            context.XmlTextReader.Read();
            // Any other node at child depth, such as text, is ignored; nodes deeper down are read
            // past without a check.
            if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
                context.ErrorBag.PushContext(context.XmlTextReader.Name);

                // The ErrorBag context was pushed just before this call, so the warning is added
                // while the child name is on the stack.
                if (!ReadFromXMLElem(context)) {
                    context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                }

                context.ErrorBag.PopContext();
            } else if (context.XmlTextReader.Depth < startDepth) {
                // The depth drops below startDepth once the reader reaches the parent's end tag.
                break;
            }
        }
    }

    protected override bool ReadFromXMLElem(DeserializationContext context) {
        // When called from the Remote subclass, this runs after that subclass has deferred to it,
        // and it in turn defers to MFullTextConfiguration.
        if (base.ReadFromXMLElem(context)) { return true; }

        switch (context.XmlTextReader.Name) {
            case "useSimplifiedSyntax": {
                this.UseSimplifiedSyntax = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            case "useKnowledgeBase": {
                this.UseKnowledgeBase = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            case "tableTableSpace": {
                // Tablespace names use the Optional helper, while the flags and SynchronizeMemory
                // use Mandatory ones; the writer below mirrors each choice.
                this.TableTableSpace = XMLTools.ReadOptionalStringInElement(context);
                return true;
            }
            case "indexTableSpace": {
                this.IndexTableSpace = XMLTools.ReadOptionalStringInElement(context);
                return true;
            }
            case "synchronizeMemory": {
                this.SynchronizeMemory = XMLTools.ReadMandatoryStringInElement(context);
                return true;
            }
        }

        // Unmatched names return false, so the caller can log or skip them.
        return false;
    }

    // write methods

    public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {

        if (rootTagOverride != null) {
            context.XmlTextWriter.WriteStartElement(rootTagOverride);
        } else {
            context.XmlTextWriter.WriteStartElement("MFullTextOracleTextConfiguration");
        }

        // The attribute must precede the child elements, because XmlWriter accepts attributes only
        // right after the start tag.
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
        }

        this.WriteToXMLElem(context);
        context.XmlTextWriter.WriteEndElement();
    }

    protected override void WriteToXMLElem(SerializationContext context) {
        // Output order is base fields, then the two flags, the two tablespaces and
        // SynchronizeMemory; the reader matches by name and does not rely on this order.
        base.WriteToXMLElem(context);

        XMLTools.WriteMandatoryBoolInElement(this.UseSimplifiedSyntax, context, "useSimplifiedSyntax");
        XMLTools.WriteMandatoryBoolInElement(this.UseKnowledgeBase, context, "useKnowledgeBase");
        XMLTools.WriteOptionalStringInElement(this.TableTableSpace, context, "tableTableSpace");
        XMLTools.WriteOptionalStringInElement(this.IndexTableSpace, context, "indexTableSpace");
        XMLTools.WriteMandatoryStringInElement(this.SynchronizeMemory, context, "synchronizeMemory");
    }

    /// <summary>
    /// Opens the object without a property name, so this overload is for a value position such as
    /// an array element.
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

    /// <summary>
    /// Writes "name": { ... }, so the writer must already be inside an open object.
    /// </summary>
    public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {

        if (rootTagOverride != null) {
            context.JsonTextWriter.WritePropertyName(rootTagOverride);
        } else {
            context.JsonTextWriter.WritePropertyName("MFullTextOracleTextConfiguration");
        }

        context.JsonTextWriter.WriteStartObject();

        // Example: written with defaultType typeof(MFullTextConfiguration), the object starts with
        // "sdstype": "MFullTextOracleTextConfiguration".
        if (defaultType != null && !defaultType.Equals(GetType())) {
            context.JsonTextWriter.WritePropertyName("sdstype");
            context.JsonTextWriter.WriteValue(this.GetType().Name);
        }

        this.WriteToJSONElem(context);
        context.JsonTextWriter.WriteEndObject();
    }

    protected override void WriteToJSONElem(SerializationContext context) {
        base.WriteToJSONElem(context);

        JSONTools.WriteMandatoryBoolInElement(this.UseSimplifiedSyntax, context, "useSimplifiedSyntax");
        JSONTools.WriteMandatoryBoolInElement(this.UseKnowledgeBase, context, "useKnowledgeBase");
        JSONTools.WriteOptionalStringInElement(this.TableTableSpace, context, "tableTableSpace");
        JSONTools.WriteOptionalStringInElement(this.IndexTableSpace, context, "indexTableSpace");
        JSONTools.WriteMandatoryStringInElement(this.SynchronizeMemory, context, "synchronizeMemory");
    }


    // read from json

    public override void ReadFromJSON(DeserializationContext context) {
        // Continues until the first EndObject at this object's level; the reader is left
        // positioned on it.
        while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
            if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                if (!ReadFromJSONElem(context)) {
                    // Unrecognized properties are skipped without a warning; Skip also consumes a
                    // nested object or array value, so its EndObject cannot stop this loop.
                    context.JsonTextReader.Skip();
                }
            }
            // Also steps past the initial StartObject, which is not a PropertyName and so skips
            // the check above.
            context.JsonTextReader.Read();
        }
    }

    protected override bool ReadFromJSONElem(DeserializationContext context) {
        if (base.ReadFromJSONElem(context)) { return true; }

        // Matching is an exact string comparison on the property name held in Value.
        switch (context.JsonTextReader.Value.ToString()) {
            case "useSimplifiedSyntax": {
                this.UseSimplifiedSyntax = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            case "useKnowledgeBase": {
                this.UseKnowledgeBase = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            case "tableTableSpace": {
                this.TableTableSpace = JSONTools.ReadOptionalStringInElement(context);
                return true;
            }
            case "indexTableSpace": {
                this.IndexTableSpace = JSONTools.ReadOptionalStringInElement(context);
                return true;
            }
            case "synchronizeMemory": {
                this.SynchronizeMemory = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            }
        }

        return false;
    }
}

}
