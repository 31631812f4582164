/*
 * Holds the settings of a directory-based import data source and converts them to and from XML and
 * JSON. Fields are public strings, two nested options objects and a nullable integer. The copy
 * constructor clones the nested options by their runtime type. On reading, each child element or
 * property name goes first to the base class's element reader and then to this class's switch, so
 * the base wins when a name is shared. Writing emits the base fields first and then this class's
 * fields in a fixed order, using the same names in both formats, plus an sdstype marker when the
 * runtime type differs from the expected one.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// Adds paths, per-stage behaviour codes, search options and a quiet period to the fields of
    /// MImportDataSource, extending each of the base class's copy, reset, read and write hooks to
    /// cover them.
    /// </summary>
    [Serializable]
    public class MImportVFSDataSource : MImportDataSource
    {
        /// <summary>
        /// RootPath and IncomingDirectory, like the three behaviour codes, go through the Mandatory
        /// string helpers on both reading and writing. The other string fields use the Optional
        /// helpers.
        /// </summary>
        public String RootPath;
        public String IncomingDirectory;
        public String OutgoingDirectory;
        public String ErrorDirectory;
        public String WorkDirectory;
        /// <summary>
        /// OnStartBehaviour is meant to hold one of the codes in ALL_ONSTARTBEHAVIOUR, but the
        /// readers store whatever string arrives without checking it against that array.
        /// </summary>
        public String OnStartBehaviour;
        public static readonly String ONSTARTBEHAVIOUR_CREATE = "C";
        public static readonly String ONSTARTBEHAVIOUR_MOVE = "M";
        public static readonly String[] ALL_ONSTARTBEHAVIOUR = {ONSTARTBEHAVIOUR_CREATE, ONSTARTBEHAVIOUR_MOVE};
        public String OnStartFile;
        /// <summary>
        /// Uses the same one-letter scheme as the start codes plus "D". Because "C" and "M" have
        /// identical values in all three groups, a code alone does not show which stage it belongs
        /// to.
        /// </summary>
        public String OnSuccessBehaviour;
        public static readonly String ONSUCCESSBEHAVIOUR_CREATE = "C";
        public static readonly String ONSUCCESSBEHAVIOUR_MOVE = "M";
        public static readonly String ONSUCCESSBEHAVIOUR_DELETE = "D";
        public static readonly String[] ALL_ONSUCCESSBEHAVIOUR = {ONSUCCESSBEHAVIOUR_CREATE, ONSUCCESSBEHAVIOUR_MOVE, ONSUCCESSBEHAVIOUR_DELETE};
        public String OnSuccessFile;
        /// <summary>
        /// As with the other stages, the readers assign the string as read, so any value outside
        /// ALL_ONFAILUREBEHAVIOUR is kept unchanged.
        /// </summary>
        public String OnFailureBehaviour;
        public static readonly String ONFAILUREBEHAVIOUR_CREATE = "C";
        public static readonly String ONFAILUREBEHAVIOUR_MOVE = "M";
        public static readonly String ONFAILUREBEHAVIOUR_DELETE = "D";
        public static readonly String[] ALL_ONFAILUREBEHAVIOUR = {ONFAILUREBEHAVIOUR_CREATE, ONFAILUREBEHAVIOUR_MOVE, ONFAILUREBEHAVIOUR_DELETE};
        public String OnFailureFile;
        /// <summary>
        /// Declared as the base options types, so an instance here may be a subclass. The copy
        /// constructor keeps that concrete type.
        /// </summary>
        public MImportBatchSearchOptions BatchSearchOptions;
        public MImportDocumentSearchOptions DocumentSearchOptions;
        /// <summary>
        /// Nullable, so an unset value is kept apart from any number. It is read and written
        /// through the optional int helpers in both formats.
        /// </summary>
        public Int32? QuietPeriod;
        
        /// <summary>
        /// Runs base construction and then this class's own field step. Initialize repeats the same
        /// two steps on an existing instance.
        /// </summary>
        public MImportVFSDataSource() : base()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// Strings are immutable and QuietPeriod is a value type, so copying them leaves source and
        /// copy independent. The nested options are cloned rather than shared.
        /// InitializeSpecificFields is not called on this path.
        /// </summary>
        public MImportVFSDataSource(MImportVFSDataSource toCopy) : base(toCopy)
        {
            RootPath = toCopy.RootPath;
            IncomingDirectory = toCopy.IncomingDirectory;
            OutgoingDirectory = toCopy.OutgoingDirectory;
            ErrorDirectory = toCopy.ErrorDirectory;
            WorkDirectory = toCopy.WorkDirectory;
            OnStartBehaviour = toCopy.OnStartBehaviour;
            OnStartFile = toCopy.OnStartFile;
            OnSuccessBehaviour = toCopy.OnSuccessBehaviour;
            OnSuccessFile = toCopy.OnSuccessFile;
            OnFailureBehaviour = toCopy.OnFailureBehaviour;
            OnFailureFile = toCopy.OnFailureFile;
            // Activator.CreateInstance is given the runtime type and the source object, so a
            // subclass is cloned as that subclass through a constructor taking one argument. If
            // that type has no such constructor, the call throws MissingMethodException. A null
            // source stays null.
            BatchSearchOptions = toCopy.BatchSearchOptions!=null ? (MImportBatchSearchOptions)Activator.CreateInstance(toCopy.BatchSearchOptions.GetType(), toCopy.BatchSearchOptions) : null;
            DocumentSearchOptions = toCopy.DocumentSearchOptions!=null ? (MImportDocumentSearchOptions)Activator.CreateInstance(toCopy.DocumentSearchOptions.GetType(), toCopy.DocumentSearchOptions) : null;
            QuietPeriod = toCopy.QuietPeriod;
        }
        
        /// <summary>
        /// Calls the base reset before this class's step, in the same order as the parameterless
        /// constructor.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// Called from the parameterless constructor and from Initialize. It assigns nothing, so
        /// every field declared here keeps its default of null after either call.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }
        
        /// <summary>
        /// Expects the reader on this message's start element and consumes child elements until
        /// that element's end tag.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields sit one level below the current element. With the message element at depth 2,
            // its fields are at depth 3 and its end tag is back at depth 2.
            int messageDepth = context.XmlTextReader.Depth+1;
            // A self-closing element has no children and no separate end tag, so reading on would
            // step past it into the parent's content.
            if (context.XmlTextReader.IsEmptyElement) return;
            while(true)
            {
                context.XmlTextReader.Read();
                // Only element nodes at the child depth are dispatched. Text, whitespace and
                // anything deeper, such as the content of an unrecognised tag, fall through to the
                // depth test and are passed over on later Reads.
                if (context.XmlTextReader.Depth == messageDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed onto the error bag's context while the element is
                    // handled and popped afterwards, whether or not the tag was recognised.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag only adds a warning. Its content then lies deeper than
                    // messageDepth, so the loop reads past it without dispatching anything.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                    // Skips the depth test for this pass; the next Read continues from wherever
                    // the element reader left the reader.
                    continue;
                }
                // The first node shallower than the children ends the read. With the element at
                // depth 2, its end tag is at depth 2, which is less than 3, so the loop breaks.
                if (context.XmlTextReader.Depth < messageDepth)
                    break;
            }
        }
        
        /// <summary>
        /// Returns true after reading the current tag's value into the matching field of the base
        /// class or this class. Returns false when neither the base nor this switch knows the tag
        /// name.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base class sees each tag first, so a base field with the same tag name would
            // take the value before this switch is reached.
            if (base.ReadFromXMLElem(context)) return true;
            switch(context.XmlTextReader.Name)
            {
                // The switch compares names case-sensitively, so a tag written as "RootPath" falls
                // through to false and is reported as unknown.
                case "rootPath":
                    RootPath = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "incomingDirectory":
                    IncomingDirectory = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "outgoingDirectory":
                    OutgoingDirectory = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "errorDirectory":
                    ErrorDirectory = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "workDirectory":
                    WorkDirectory = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "onStartBehaviour":
                    OnStartBehaviour = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "onStartFile":
                    OnStartFile = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "onSuccessBehaviour":
                    OnSuccessBehaviour = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "onSuccessFile":
                    OnSuccessFile = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "onFailureBehaviour":
                    OnFailureBehaviour = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "onFailureFile":
                    OnFailureFile = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "batchSearchOptions":
                    // ReadCompatibleObject is told the expected base type, and its object result
                    // is cast back to that type before assignment.
                    BatchSearchOptions = (MImportBatchSearchOptions)XMLTools.ReadCompatibleObject(context, typeof(MImportBatchSearchOptions));
                    return true;
                case "documentSearchOptions":
                    DocumentSearchOptions = (MImportDocumentSearchOptions)XMLTools.ReadCompatibleObject(context, typeof(MImportDocumentSearchOptions));
                    return true;
                case "quietPeriod":
                    QuietPeriod = XMLTools.ReadOptionalIntInElement(context);
                    return true;
            }
            return false;
        }
        
        /// <summary>
        /// Writes one element named by rootTagOverride when given, otherwise by the class name. An
        /// override is how a caller places this message under a field or list-item tag.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MImportVFSDataSource");
            // sdstype is written only when the caller names an expected type and this object's
            // runtime type differs, for example a subclass written where MImportVFSDataSource was
            // expected. A null defaultType never writes it.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        /// <summary>
        /// Base fields come first, then this class's fields in declaration order. Reading
        /// dispatches by tag name, so the reader here does not rely on that order.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryStringInElement(RootPath, context, "rootPath");
            XMLTools.WriteMandatoryStringInElement(IncomingDirectory, context, "incomingDirectory");
            XMLTools.WriteOptionalStringInElement(OutgoingDirectory, context, "outgoingDirectory");
            XMLTools.WriteOptionalStringInElement(ErrorDirectory, context, "errorDirectory");
            XMLTools.WriteOptionalStringInElement(WorkDirectory, context, "workDirectory");
            XMLTools.WriteMandatoryStringInElement(OnStartBehaviour, context, "onStartBehaviour");
            XMLTools.WriteOptionalStringInElement(OnStartFile, context, "onStartFile");
            XMLTools.WriteMandatoryStringInElement(OnSuccessBehaviour, context, "onSuccessBehaviour");
            XMLTools.WriteOptionalStringInElement(OnSuccessFile, context, "onSuccessFile");
            XMLTools.WriteMandatoryStringInElement(OnFailureBehaviour, context, "onFailureBehaviour");
            XMLTools.WriteOptionalStringInElement(OnFailureFile, context, "onFailureFile");
            XMLTools.WriteMessageInElement(BatchSearchOptions, context, "batchSearchOptions", typeof(MImportBatchSearchOptions));
            XMLTools.WriteMessageInElement(DocumentSearchOptions, context, "documentSearchOptions", typeof(MImportDocumentSearchOptions));
            XMLTools.WriteOptionalIntInElement(QuietPeriod, context, "quietPeriod");
        }
        
        /// <summary>
        /// Writes a bare JSON object with no property name in front, the form needed for array
        /// items. The writer must already be at a value position.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a named property whose value is this object, for use inside an enclosing object.
        /// Without an override, the class name becomes the property name.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MImportVFSDataSource");
            context.JsonTextWriter.WriteStartObject();
            // The sdstype marker is written as the first property, ahead of every field.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        /// <summary>
        /// Mirrors WriteToXMLElem with the same names and order, so the XML and JSON forms of a
        /// message carry the same fields.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMandatoryStringInElement(RootPath, context, "rootPath");
            JSONTools.WriteMandatoryStringInElement(IncomingDirectory, context, "incomingDirectory");
            JSONTools.WriteOptionalStringInElement(OutgoingDirectory, context, "outgoingDirectory");
            JSONTools.WriteOptionalStringInElement(ErrorDirectory, context, "errorDirectory");
            JSONTools.WriteOptionalStringInElement(WorkDirectory, context, "workDirectory");
            JSONTools.WriteMandatoryStringInElement(OnStartBehaviour, context, "onStartBehaviour");
            JSONTools.WriteOptionalStringInElement(OnStartFile, context, "onStartFile");
            JSONTools.WriteMandatoryStringInElement(OnSuccessBehaviour, context, "onSuccessBehaviour");
            JSONTools.WriteOptionalStringInElement(OnSuccessFile, context, "onSuccessFile");
            JSONTools.WriteMandatoryStringInElement(OnFailureBehaviour, context, "onFailureBehaviour");
            JSONTools.WriteOptionalStringInElement(OnFailureFile, context, "onFailureFile");
            JSONTools.WriteMessageInElement(BatchSearchOptions, context, "batchSearchOptions", typeof(MImportBatchSearchOptions));
            JSONTools.WriteMessageInElement(DocumentSearchOptions, context, "documentSearchOptions", typeof(MImportDocumentSearchOptions));
            JSONTools.WriteOptionalIntInElement(QuietPeriod, context, "quietPeriod");
        }
        
        /// <summary>
        /// Stops at the first EndObject token it meets. Each nested value must therefore be read
        /// through to its own end by its element reader, or its closing token would be taken as the
        /// end of this object.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Tokens other than property names, such as an opening StartObject, are only
                // stepped over by the Read below.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }
        
        /// <summary>
        /// Uses the same dispatch as ReadFromXMLElem, keyed on the property name held in Value
        /// while the reader sits on a PropertyName token.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) return true;
            switch(context.JsonTextReader.Value.ToString())
            {
                case "rootPath":
                    RootPath = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "incomingDirectory":
                    IncomingDirectory = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "outgoingDirectory":
                    OutgoingDirectory = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "errorDirectory":
                    ErrorDirectory = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "workDirectory":
                    WorkDirectory = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "onStartBehaviour":
                    OnStartBehaviour = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "onStartFile":
                    OnStartFile = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "onSuccessBehaviour":
                    OnSuccessBehaviour = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "onSuccessFile":
                    OnSuccessFile = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "onFailureBehaviour":
                    OnFailureBehaviour = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "onFailureFile":
                    OnFailureFile = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "batchSearchOptions":
                    // This extra Read moves from the property name onto the value's opening token
                    // before the object reader starts. The string and int readers in this switch
                    // are called while still on the property name.
                    context.JsonTextReader.Read();
                    BatchSearchOptions = (MImportBatchSearchOptions)JSONTools.ReadCompatibleObject(context, typeof(MImportBatchSearchOptions));
                    return true;
                case "documentSearchOptions":
                    context.JsonTextReader.Read();
                    DocumentSearchOptions = (MImportDocumentSearchOptions)JSONTools.ReadCompatibleObject(context, typeof(MImportDocumentSearchOptions));
                    return true;
                case "quietPeriod":
                    QuietPeriod = JSONTools.ReadOptionalIntInElement(context);
                    return true;
            }
            return false;
        }
    }
}
