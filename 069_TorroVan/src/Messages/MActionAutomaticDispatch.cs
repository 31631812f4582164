/*
 * Carries a link category and direction, a workflow code, a synchronisation flag and a nested
 * decision action on top of the MAction fields, and converts them to and from XML and JSON. Each
 * Elem method calls its base version first, so base fields are written before these, and a tag the
 * base recognises never reaches the switch here. Fields that are themselves messages are read
 * through ReadCompatibleObject with their declared type and cast back. The copy constructor
 * rebuilds those nested messages by their runtime type rather than sharing them.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionAutomaticDispatch : MAction
    {
        public MCode LinkCategory;
        public String LinkDirection;
        public MCode WorkflowCode;
        public Boolean SynchronizeWorkflow;
        public MActionDecision UserDecision;

        public MActionAutomaticDispatch()
        {
            InitializeSpecificFields();
        }

        public MActionAutomaticDispatch(MActionAutomaticDispatch toCopy) :
             base(toCopy)
        {
            // Activator.CreateInstance calls the copy constructor of the field's runtime type, so
            // a subclass of MCode stays that subclass in the copy; a null field stays null, and a
            // runtime type with no constructor accepting the source throws MissingMethodException.
            LinkCategory = (toCopy.LinkCategory == null) ? null : (MCode)Activator.CreateInstance(toCopy.LinkCategory.GetType(), toCopy.LinkCategory);
            LinkDirection = toCopy.LinkDirection;
            WorkflowCode = (toCopy.WorkflowCode == null) ? null : (MCode)Activator.CreateInstance(toCopy.WorkflowCode.GetType(), toCopy.WorkflowCode);
            SynchronizeWorkflow = toCopy.SynchronizeWorkflow;
            UserDecision = (toCopy.UserDecision == null) ? null : (MActionDecision)Activator.CreateInstance(toCopy.UserDecision.GetType(), toCopy.UserDecision);
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Expects the reader on this action's start element; fields are the elements exactly one
        /// level below it, and the loop ends at the first node at or above the start depth, the
        /// closing tag.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            Int32 readUntilDepth = context.XmlTextReader.Depth + 1;
            // Returning at once keeps a self-closing element from pulling in the parent's
            // following nodes.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == readUntilDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    
                    if (!ReadFromXMLElem(context))
                    {
                        // An unknown tag is only logged; the loop goes on, and its nested nodes
                        // fail the depth test.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else
                {
                    if (context.XmlTextReader.Depth < readUntilDepth)
                        break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base fields are tried first, so a tag that MAction also knows is stored there and
            // this switch is not consulted.
            if (base.ReadFromXMLElem(context))
                return true;
            
            switch (context.XmlTextReader.Name)
            {
                case "linkCategory":
                    // The cast throws InvalidCastException if the object read is not an MCode; a
                    // null result is stored as null.
                    LinkCategory = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "linkDirection":
                    LinkDirection = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "workflowCode":
                    WorkflowCode = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "synchronizeWorkflow":
                    SynchronizeWorkflow = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "userDecision":
                    UserDecision = (MActionDecision)XMLTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionAutomaticDispatch");

            // Records the runtime class name only when a default type is supplied and differs,
            // e.g. a subclass written in place of this class.
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // The order of these calls is the order of the elements in the output, after the base
            // fields.
            XMLTools.WriteMessageInElement(LinkCategory, context, "linkCategory", typeof(MCode));
            XMLTools.WriteMandatoryStringInElement(LinkDirection, context, "linkDirection");
            XMLTools.WriteMessageInElement(WorkflowCode, context, "workflowCode", typeof(MCode));
            XMLTools.WriteMandatoryBoolInElement(SynchronizeWorkflow, context, "synchronizeWorkflow");
            XMLTools.WriteMessageInElement(UserDecision, context, "userDecision", typeof(MActionDecision));
        }

        /// <summary>
        /// Writes a nameless object for a value position; the overload below first writes a
        /// property name, so it must be called inside an open object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionAutomaticDispatch");

            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(LinkCategory, context, "linkCategory", typeof(MCode));
            JSONTools.WriteMandatoryStringInElement(LinkDirection, context, "linkDirection");
            JSONTools.WriteMessageInElement(WorkflowCode, context, "workflowCode", typeof(MCode));
            JSONTools.WriteMandatoryBoolInElement(SynchronizeWorkflow, context, "synchronizeWorkflow");
            JSONTools.WriteMessageInElement(UserDecision, context, "userDecision", typeof(MActionDecision));
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop stops at the first EndObject, so the reader must already be in this object
            // or on its StartObject.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                    
                context.JsonTextReader.Read();
            }
        }

        protected override Boolean ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context) == true)
                return true;

            switch (context.JsonTextReader.Value.ToString())
            {
                case "linkCategory":
                    // For message-valued properties the reader is moved from the name onto the
                    // value before ReadCompatibleObject; the string and bool helpers below receive
                    // it still on the name.
                    context.JsonTextReader.Read();
                    LinkCategory = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "linkDirection":
                    LinkDirection = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "workflowCode":
                    context.JsonTextReader.Read();
                    WorkflowCode = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "synchronizeWorkflow":
                    // A flag missing from the input keeps its current value, false on a new
                    // instance.
                    SynchronizeWorkflow = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "userDecision":
                    context.JsonTextReader.Read();
                    UserDecision = (MActionDecision)JSONTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
            }
            return false;
        }
    }
}
