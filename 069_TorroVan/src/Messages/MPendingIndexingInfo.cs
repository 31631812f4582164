/*
 * Extends a pending indexing request with its own code, a state, creation, start and error
 * timestamps, and an error text, and adds those fields to the XML and JSON forms that
 * MPendingIndexingData defines. Each *Elem override defers to the base first. As a result, output
 * lists object and priority before code, and incoming names are matched against the base fields
 * before this class's switch. Reading dispatches by name, so children may arrive in any order. A
 * missing child leaves its field unchanged, which on a new instance means null for the nullable
 * fields and DateTime.MinValue for CreationDate.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MPendingIndexingInfo : MPendingIndexingData
    {
        /// <summary>
        /// Id of the pending indexing operation.
        /// </summary>
        public MCode Code;
        /// <summary>
        /// State of the pending operation.
        /// </summary>
        public MState State;
        /// <summary>
        /// Date and time at which the indexing operation request was created.
        /// </summary>
        public DateTime CreationDate;
        /// <summary>
        /// Date and time at which the indexing operation was started.
        /// </summary>
        public DateTime? StartDate;
        /// <summary>
        /// Date and time at which the error occurred.
        /// </summary>
        public DateTime? ErrorDate;
        /// <summary>
        /// In case of error, additional information.
        /// </summary>
        public string ErrorText;

        public MPendingIndexingInfo()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// The base copy runs first, for Object and Priority. Code and State are rebuilt through
        /// the constructors of their runtime types that take the source, and nulls stay null. The
        /// DateTime values, nullable ones included, are value copies, and ErrorText shares the same
        /// immutable string.
        /// </summary>
        public MPendingIndexingInfo(
            MPendingIndexingInfo toCopy
        ) : base(toCopy) {
            Code = toCopy.Code != null ?
                (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) :
                null;
            State = toCopy.State != null ?
                (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) :
                null;
            CreationDate = toCopy.CreationDate;
            StartDate = toCopy.StartDate;
            ErrorDate = toCopy.ErrorDate;
            ErrorText = toCopy.ErrorText;
        }

        /// <summary>
        /// Runs the base initialization before this class's own. Both InitializeSpecificFields
        /// bodies are empty, so nothing is reset yet.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// This repeats the base walk. It dispatches through the virtual ReadFromXMLElem, so the
        /// base version would reach this class's names as well.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int level = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (
                    context.XmlTextReader.Depth == level &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element
                )
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < level)
                    break;
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base names come first, so object and priority are consumed there and never reach
            // this switch. A name that neither level knows returns false, and the caller then logs
            // the warning.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "creationDate":
                    // CreationDate uses the mandatory reader, while the start and error dates use
                    // the optional ones, matching the nullable field types.
                    CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "startDate":
                    StartDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "errorDate":
                    ErrorDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "errorText":
                    ErrorText = XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }

        public override void WriteToXML(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType
        ) {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MPendingIndexingInfo");
            // Example: writing this instance with defaultType typeof(MPendingIndexingData) adds
            // sdstype="MPendingIndexingInfo". With typeof(MPendingIndexingInfo) or null, no
            // attribute is added.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields are written first, so the element order is object, priority, code,
            // state, creationDate, startDate, errorDate, errorText.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            XMLTools.WriteMessageInElement(State, context, "state", typeof(MState));
            XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
            XMLTools.WriteOptionalDateTimeInElement(StartDate, context, "startDate");
            XMLTools.WriteOptionalDateTimeInElement(ErrorDate, context, "errorDate");
            XMLTools.WriteOptionalStringInElement(ErrorText, context, "errorText");
        }

        /// <summary>
        /// Writes an unnamed object for a position that expects a value, such as an array item. The
        /// overload taking rootTagOverride writes a property name first, so it needs an open
        /// enclosing object, or Json.NET throws.
        /// </summary>
        public override void WriteToJSON(
            SerializationContext context,
            Type defaultType
        ) {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType
        ) {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MPendingIndexingInfo");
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
            JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
            JSONTools.WriteMessageInElement(State, context, "state", typeof(MState));
            JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");
            JSONTools.WriteOptionalDateTimeInElement(StartDate, context, "startDate");
            JSONTools.WriteOptionalDateTimeInElement(ErrorDate, context, "errorDate");
            JSONTools.WriteOptionalStringInElement(ErrorText, context, "errorText");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Entered on StartObject or on a property, the loop stops on this object's EndObject
            // and leaves the reader there for the caller. Unknown properties are skipped without
            // the warning that the XML path records.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (
                    context.JsonTextReader.TokenType == JsonToken.PropertyName &&
                    !ReadFromJSONElem(context)
                )
                {
                    // Skip from a property name passes over that property's entire value, so the
                    // EndObject of an unknown nested object never ends this loop early.
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // As in the XML path, base names win. On a miss the base returns false without moving
            // the reader, so this switch still sees the property name.
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    // The reader moves from the name onto the value's first token before
                    // ReadCompatibleObject. The date and text cases call their helpers while still
                    // on the name, so advancing is left to those helpers.
                    context.JsonTextReader.Read();
                    Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    context.JsonTextReader.Read();
                    State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "creationDate":
                    CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "startDate":
                    StartDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "errorDate":
                    ErrorDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "errorText":
                    ErrorText = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
    }
}
