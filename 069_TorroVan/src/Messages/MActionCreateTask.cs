/*
 * Stores the parameters of an action message and moves them to and from XML and JSON. The
 * parameters are an MActionDecision task type, an integer priority, object and operator
 * expressions, a result variable name and a one-task-per-object flag. The public read and write
 * methods handle the enclosing element or object and call protected per-member methods. Those
 * methods let MAction deal with its own members first and then match this class's six by name. XML
 * and JSON use the same member names.
 */
using System;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    // ReSharper disable once RedundantDefaultMemberInitializer
    [Serializable]
    public class MActionCreateTask : MAction
    {
        #region Fields

        public MActionDecision TaskType;
        /// <summary>
        /// Any int is stored as is. A new instance starts at 0, equal to PRIORITY_NORMAL, and the
        /// named levels run from -2 to 2.
        /// </summary>
        public int Priority;
        public string ObjectExpression;
        public string OperatorExpression;
        public string ResultVariableName;
        /// <summary>
        /// A new instance holds false. Both writers emit it on every call through the mandatory
        /// bool helpers.
        /// </summary>
        public bool UniqueTaskForObject;

        #endregion

        #region Construction

        /// <summary>
        /// Leaves TaskType and the three strings null, Priority at 0 and UniqueTaskForObject false;
        /// the shared helper adds no values.
        /// </summary>
        public MActionCreateTask()
        {
            InitializeSpecificFields();
        }

        public MActionCreateTask(MActionCreateTask toCopy)
            : base(toCopy)
        {
            // TaskType is cloned through a one-argument constructor of its runtime class, so a
            // subclass of MActionDecision stays that subclass and is not shared with toCopy. The
            // int, bool and immutable string members are copied by plain assignment.
            TaskType = toCopy.TaskType == null ? null : (MActionDecision)Activator.CreateInstance(toCopy.TaskType.GetType(), toCopy.TaskType);
            Priority = toCopy.Priority;
            ObjectExpression = toCopy.ObjectExpression;
            OperatorExpression = toCopy.OperatorExpression;
            ResultVariableName = toCopy.ResultVariableName;
            UniqueTaskForObject = toCopy.UniqueTaskForObject;
        }

        public override void Initialize()
        {
            // Inherited state is reset before this class's own.
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        #endregion

        #region XML

        /// <summary>
        /// These are static readonly fields, not const, so their values are read at run time and
        /// cannot serve as case labels or attribute arguments.
        /// </summary>
        public static readonly int PRIORITY_VERY_LOW = -2;
        public static readonly int PRIORITY_LOW = -1;
        public static readonly int PRIORITY_NORMAL = 0;
        public static readonly int PRIORITY_HIGH = 1;
        public static readonly int PRIORITY_VERY_HIGH = 2;

        public override void ReadFromXML(DeserializationContext context)
        {
            // Children lie one level below the current element. Example: a reader on this element
            // at depth 1 handles children at depth 2 and stops at the closing tag back at depth 1.
            int depth = context.XmlTextReader.Depth + 1;
            // An empty element has neither members nor an end tag, so nothing further is read and
            // the fields are left unchanged.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth
                    && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unrecognised child only adds a warning under its own tag name, and
                    // reading continues with the next sibling.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // MAction's members are tried first; false from here means neither class knows the
            // tag.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "taskType":
                    // The expected type passed, MActionDecision, matches the cast applied to the
                    // result.
                    TaskType = (MActionDecision)XMLTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
                case "priority":
                    // Nothing in this method limits the value to the PRIORITY_ range.
                    Priority = XMLTools.ReadMandatoryIntInElement(context);
                    return true;
                case "objectExpression":
                    ObjectExpression = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "operatorExpression":
                    OperatorExpression = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "uniqueTaskForObject":
                    UniqueTaskForObject = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The caller's member name wins over the class name as the element tag.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionCreateTask");
            // The runtime class name goes into sdstype only when it differs from the declared type
            // given by the caller.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base members first, then these six in the same order as the JSON writer; reading
            // matches by name, not by position.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(TaskType, context, "taskType", typeof(MActionDecision));
            XMLTools.WriteMandatoryIntInElement(Priority, context, "priority");
            XMLTools.WriteMandatoryStringInElement(ObjectExpression, context, "objectExpression");
            XMLTools.WriteOptionalStringInElement(OperatorExpression, context, "operatorExpression");
            XMLTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
            XMLTools.WriteMandatoryBoolInElement(UniqueTaskForObject, context, "uniqueTaskForObject");
        }

        #endregion


        #region JSON

        /// <summary>
        /// Unnamed object for use as an array element; the next overload adds a property name in
        /// front.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The property name is rootTagOverride when given, otherwise the class name; the object
        /// body matches the unnamed form.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionCreateTask");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(TaskType, context, "taskType", typeof(MActionDecision));
            JSONTools.WriteMandatoryIntInElement(Priority, context, "priority");
            JSONTools.WriteMandatoryStringInElement(ObjectExpression, context, "objectExpression");
            JSONTools.WriteOptionalStringInElement(OperatorExpression, context, "operatorExpression");
            JSONTools.WriteOptionalStringInElement(ResultVariableName, context, "resultVariableName");
            JSONTools.WriteMandatoryBoolInElement(UniqueTaskForObject, context, "uniqueTaskForObject");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Loops to this object's EndObject and advances one token per pass after any property
            // has been handled.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "taskType":
                    // Only the object member moves the reader off the property name before its
                    // helper runs; the int, string and bool helpers receive the reader on the
                    // name.
                    context.JsonTextReader.Read();
                    TaskType = (MActionDecision)JSONTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
                case "priority":
                    Priority = JSONTools.ReadMandatoryIntInElement(context);
                    return true;
                case "objectExpression":
                    ObjectExpression = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "operatorExpression":
                    OperatorExpression = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "resultVariableName":
                    ResultVariableName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "uniqueTaskForObject":
                    UniqueTaskForObject = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
            }
            return false;
        }
        #endregion
    }
}
