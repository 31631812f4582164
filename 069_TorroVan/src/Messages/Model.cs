/*
 * Defines three serializable job messages that convert to and from XML and JSON. The first holds
 * import settings: an error-handling code, a thread count, a data source and five action lists.
 * The second holds job status: codes, state, progress and timestamps. The third is that job status
 * plus one nested set of import settings. Each class builds on its base class in the same way: the
 * copy constructor copies the base first, each Read*Elem lets the base claim a tag before trying
 * its own, and each Write*Elem writes the base fields before its own. The result is that every
 * serialized object lists its inherited fields first. When the runtime type differs from the
 * declared default type, an sdstype marker is written with the type name.
 */
using System.Xml;
using System.Collections.Generic;
using System;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// Import settings layered on MJobDetails. The five action lists are kept separately, and each
    /// is written under its own wrapper tag or property in this order: before execution, before
    /// batch, actions, after batch, after execution.
    /// </summary>
    [Serializable]
    public class MImportJobDetails : MJobDetails
    { 
        /// <summary>
        /// One of the two accepted codes for ErrorHandling. It is stored as a one-letter string and
        /// both codes are gathered in ALL_ERRORHANDLING.
        /// </summary>
        public static readonly string ERRORHANDLING_STOP_AND_ROLLBACK_BATCH_ON_ERROR= "S";
        public static readonly string ERRORHANDLING_CONTINUE_ON_ERROR= "C";
        /// <summary>
        /// Holds one of the ERRORHANDLING_* codes. It starts as null because
        /// InitializeSpecificFields sets nothing. It is read and written as a mandatory string, and
        /// nothing in these classes checks it against ALL_ERRORHANDLING.
        /// </summary>
        public string ErrorHandling;
        /// <summary>
        /// Starts at 0 and is always serialized, even when 0, because it goes through the
        /// mandatory-int writers.
        /// </summary>
        public int BatchThreads;
        /// <summary>
        /// May be null or any subclass of MImportDataSource. The copy constructor and the readers
        /// both keep the runtime subtype rather than reducing it to the declared type.
        /// </summary>
        public MImportDataSource ImportDataSource;
        /// <summary>
        /// Static field initializers run in textual order, so the two constants above already hold
        /// their values when this array is built. If this line moved above them, the array would
        /// hold two nulls.
        /// </summary>
        public static readonly string[] ALL_ERRORHANDLING = new string[]{ERRORHANDLING_STOP_AND_ROLLBACK_BATCH_ON_ERROR, ERRORHANDLING_CONTINUE_ON_ERROR};
        /// <summary>
        /// All five lists are created here, so they are never null on a new object. The write loops
        /// iterate them without null checks, and the read methods pass these existing list
        /// instances to ListTools to be filled.
        /// </summary>
        public IList<MAction> BeforeExecutionActions = new List<MAction>();
        public IList<MAction> BeforeBatchActions = new List<MAction>();
        public IList<MAction> Actions = new List<MAction>();
        public IList<MAction> AfterBatchActions = new List<MAction>();
        public IList<MAction> AfterExecutionActions = new List<MAction>();

        public MImportJobDetails() : base()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copies the base part, then this class's fields. Strings and ints are plain copies.
        /// ImportDataSource is cloned through its own runtime type. The lists become new List
        /// objects that hold the same MAction references, so changing an action in the copy changes
        /// it in the source, while adding or removing an action affects one side only.
        /// </summary>
        public MImportJobDetails(MImportJobDetails toCopy) : base(toCopy)
        {
            this.ErrorHandling = toCopy.ErrorHandling;
            this.BatchThreads = toCopy.BatchThreads;
            // Activator.CreateInstance looks for a constructor on the runtime type that accepts
            // this one argument. If a data source subclass has no such copy constructor, this
            // throws MissingMethodException, so every subclass needs one.
            this.ImportDataSource = (toCopy.ImportDataSource != null) ? (MImportDataSource)Activator.CreateInstance(toCopy.ImportDataSource.GetType(), new object[]{toCopy.ImportDataSource}) : null;
            this.BeforeExecutionActions = new List<MAction>(toCopy.BeforeExecutionActions);
            this.BeforeBatchActions = new List<MAction>(toCopy.BeforeBatchActions);
            this.Actions = new List<MAction>(toCopy.Actions);
            this.AfterBatchActions = new List<MAction>(toCopy.AfterBatchActions);
            this.AfterExecutionActions = new List<MAction>(toCopy.AfterExecutionActions);
        }

        /// <summary>
        /// Resets the base class, then runs InitializeSpecificFields, which is empty here. The
        /// fields declared in this class therefore keep whatever values they already had.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Expects the reader to sit on this object's start element. It consumes every child
        /// element and stops when the reader climbs back to the level of that start element, which
        /// is normally its end tag.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            // This is the depth of direct children. For example, with the start element at depth
            // 2, children are at depth 3 and the end tag is back at depth 2.
            int initialDepth = context.XmlTextReader.Depth+1;
            // A self-closing element has no children and no separate end tag. Entering the loop
            // would read past it into the following content, so the method returns with all fields
            // left unchanged.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched. Text, whitespace and anything nested
                // deeper fall through both branches and are read past. This includes the contents
                // of an unknown tag, so an unknown element is skipped whole, not parsed.
                if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the tag name puts any warning or error raised while reading this
                    // child under that tag. The matching PopContext runs after the child on both
                    // the known and the unknown path.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unknown tag only produces a warning and does not stop the read. Extra
                        // elements from another version of the format are therefore tolerated.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    // The first node above child depth is the parent's end element, and it ends
                    // the read.
                    break;
                }
            }
        }

        /// <summary>
        /// Returns true when the current element's name belongs to this class or one of its bases.
        /// The base gets the first chance, so a base tag with the same name as one of these would
        /// be claimed by the base.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
            case "errorHandling":
                this.ErrorHandling = XMLTools.ReadMandatoryStringInElement(context);
                return true;
            case "batchThreads":
                this.BatchThreads = XMLTools.ReadMandatoryIntInElement(context);
                return true;
            case "importDataSource":
                // Reads the nested element as MImportDataSource or a compatible type and casts the
                // result. The cast throws InvalidCastException if the returned object is not an
                // MImportDataSource.
                this.ImportDataSource = (MImportDataSource)XMLTools.ReadCompatibleObject(context, typeof(MImportDataSource));
                return true;
            case "beforeExecutionActions":
                    // Each item inside the wrapper is expected under the tag "action", the same
                    // item tag that WriteToXMLElem uses. Changing one side without the other
                    // breaks the round trip.
                    ListTools<MAction>.ReadListInElement(this.BeforeExecutionActions, context, "action", typeof(MAction));
                return true;
            case "beforeBatchActions":
                    ListTools<MAction>.ReadListInElement(this.BeforeBatchActions, context, "action", typeof(MAction));
                return true;
            case "actions":
                    ListTools<MAction>.ReadListInElement(this.Actions, context, "action", typeof(MAction));
                return true;
            case "afterBatchActions":
                    ListTools<MAction>.ReadListInElement(this.AfterBatchActions, context, "action", typeof(MAction));
                return true;
            case "afterExecutionActions":
                    ListTools<MAction>.ReadListInElement(this.AfterExecutionActions, context, "action", typeof(MAction));
                return true;
            }
            return false;
        }

        /// <summary>
        /// Opens the element, writes the optional type marker, then the fields. For example, when
        /// this object is written where MJobDetails is declared, the element gets
        /// sdstype="MImportJobDetails". With a null defaultType no marker is written.
        /// </summary>
        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MImportJobDetails");
            }
            // The attribute has to come before WriteToXMLElem opens any child element, because an
            // XML writer accepts attributes only directly after a start element.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes base fields first, then this class's fields. ReadFromXMLElem dispatches by tag
        /// name, so the reader does not depend on this order.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMandatoryStringInElement(this.ErrorHandling, context, "errorHandling");
            XMLTools.WriteMandatoryIntInElement(this.BatchThreads, context, "batchThreads");
            XMLTools.WriteMessageInElement(this.ImportDataSource, context, "importDataSource", typeof(MImportDataSource));
            // The wrapper element is written even for an empty list, which produces an empty
            // element rather than omitting the tag.
            context.XmlTextWriter.WriteStartElement("beforeExecutionActions");
            foreach (MAction item in this.BeforeExecutionActions)
            {
                // Each item is declared as MAction, so a subclass instance gets an sdstype
                // attribute naming its type.
                item.WriteToXML(context, "action", typeof(MAction));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("beforeBatchActions");
            foreach (MAction item in this.BeforeBatchActions)
            {
                item.WriteToXML(context, "action", typeof(MAction));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("actions");
            foreach (MAction item in this.Actions)
            {
                item.WriteToXML(context, "action", typeof(MAction));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("afterBatchActions");
            foreach (MAction item in this.AfterBatchActions)
            {
                item.WriteToXML(context, "action", typeof(MAction));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("afterExecutionActions");
            foreach (MAction item in this.AfterExecutionActions)
            {
                item.WriteToXML(context, "action", typeof(MAction));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object, as needed for array items such as the actions written in
        /// WriteToJSONElem. When a marker is needed, sdstype is the first property, ahead of all
        /// the fields.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a property name and then the object. It must be called while a JSON object is
        /// open on the writer, because a property name is only valid there.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MImportJobDetails");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Mirrors WriteToXMLElem but writes each list as a JSON array. Items go through the
        /// unnamed WriteToJSON overload, so the "action" item tag appears only in XML.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMandatoryStringInElement(this.ErrorHandling, context, "errorHandling");
            JSONTools.WriteMandatoryIntInElement(this.BatchThreads, context, "batchThreads");
            JSONTools.WriteMessageInElement(this.ImportDataSource, context, "importDataSource", typeof(MImportDataSource));
            context.JsonTextWriter.WritePropertyName("beforeExecutionActions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MAction item in this.BeforeExecutionActions)
            {
                item.WriteToJSON(context, typeof(MAction));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("beforeBatchActions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MAction item in this.BeforeBatchActions)
            {
                item.WriteToJSON(context, typeof(MAction));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("actions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MAction item in this.Actions)
            {
                item.WriteToJSON(context, typeof(MAction));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("afterBatchActions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MAction item in this.AfterBatchActions)
            {
                item.WriteToJSON(context, typeof(MAction));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("afterExecutionActions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MAction item in this.AfterExecutionActions)
            {
                item.WriteToJSON(context, typeof(MAction));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        /// <summary>
        /// Loops until the EndObject of the current object. Every property name is offered to
        /// ReadFromJSONElem, and unclaimed ones are skipped together with their value. The Read at
        /// the bottom then moves to the next token, so handlers need to leave the reader on the
        /// last token of the value they consumed.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !this.ReadFromJSONElem(context))
                {
                        // On a property name, Skip moves past the property's value, whole nested
                        // objects and arrays included. Unknown properties are therefore dropped
                        // without producing a warning, unlike the XML path.
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            // On a PropertyName token, Value holds the property name as a string.
            switch ((context.JsonTextReader.Value).ToString())
            {
            case "errorHandling":
                this.ErrorHandling = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            case "batchThreads":
                this.BatchThreads = JSONTools.ReadMandatoryIntInElement(context);
                return true;
            case "importDataSource":
                // Moves from the property name to the value's first token before reading the
                // object. The string, int and list cases below call their helpers with the reader
                // still on the property name.
                context.JsonTextReader.Read();
                this.ImportDataSource = (MImportDataSource)JSONTools.ReadCompatibleObject(context, typeof(MImportDataSource));
                return true;
            case "beforeExecutionActions":
                ListTools<MAction>.ReadListInJsonElement(this.BeforeExecutionActions, context, "action", typeof(MAction));
                return true;
            case "beforeBatchActions":
                ListTools<MAction>.ReadListInJsonElement(this.BeforeBatchActions, context, "action", typeof(MAction));
                return true;
            case "actions":
                ListTools<MAction>.ReadListInJsonElement(this.Actions, context, "action", typeof(MAction));
                return true;
            case "afterBatchActions":
                ListTools<MAction>.ReadListInJsonElement(this.AfterBatchActions, context, "action", typeof(MAction));
                return true;
            case "afterExecutionActions":
                ListTools<MAction>.ReadListInJsonElement(this.AfterExecutionActions, context, "action", typeof(MAction));
                return true;
            }
            return false;
        }
    }

    /// <summary>
    /// Job status message built on MJobData: identifying codes, a state, an optional progress and
    /// four optional timestamps. It uses the same base-first layering and XML/JSON pattern as
    /// MImportJobDetails.
    /// </summary>
    [Serializable]
    public class MJobInfo : MJobData
    { 
        /// <summary>
        /// Code, State, JobCategory and JobType are nested message objects. Each may be null and
        /// may hold a subclass.
        /// </summary>
        public MCode Code;
        public MState State;
        public MCode JobCategory;
        public MCode JobType;
        /// <summary>
        /// Null means no value. The Optional read and write helpers are used so that null is
        /// carried through serialization instead of becoming 0.
        /// </summary>
        public int? Progress;
        /// <summary>
        /// The timestamps are nullable for the same reason and pass through the Optional DateTime
        /// helpers.
        /// </summary>
        public DateTime? NextRun;
        public DateTime? LastRun;
        public DateTime? LastSignOfLife;
        public DateTime? LastTouch;

        public MJobInfo() : base()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// The four nested messages are cloned through their runtime types' copy constructors. Each
        /// subclass of MCode or MState needs one, or Activator.CreateInstance throws
        /// MissingMethodException. Nullable values are copied as values.
        /// </summary>
        public MJobInfo(MJobInfo toCopy) : base(toCopy)
        {
            this.Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new object[]{toCopy.Code}) : null;
            this.State = (toCopy.State != null) ? (MState)Activator.CreateInstance(toCopy.State.GetType(), new object[]{toCopy.State}) : null;
            this.JobCategory = (toCopy.JobCategory != null) ? (MCode)Activator.CreateInstance(toCopy.JobCategory.GetType(), new object[]{toCopy.JobCategory}) : null;
            this.JobType = (toCopy.JobType != null) ? (MCode)Activator.CreateInstance(toCopy.JobType.GetType(), new object[]{toCopy.JobType}) : null;
            this.Progress = toCopy.Progress;
            this.NextRun = toCopy.NextRun;
            this.LastRun = toCopy.LastRun;
            this.LastSignOfLife = toCopy.LastSignOfLife;
            this.LastTouch = toCopy.LastTouch;
        }

        /// <summary>
        /// Resets base state only, because InitializeSpecificFields sets nothing here.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Follows the same child-depth walk as MImportJobDetails.ReadFromXML and dispatches each
        /// direct child to this class's ReadFromXMLElem override.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int initialDepth = context.XmlTextReader.Depth+1;
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Unclaimed tags fall through to false, which makes ReadFromXML log a warning.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
            case "code":
                // The declared type MCode is passed as the expected type. The result is cast back,
                // which throws if the object read is not an MCode.
                this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "state":
                this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                return true;
            case "jobCategory":
                this.JobCategory = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "jobType":
                this.JobType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "progress":
                // A nullable result: an absent value leaves Progress null rather than 0.
                this.Progress = XMLTools.ReadOptionalIntInElement(context);
                return true;
            case "nextRun":
                this.NextRun = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "lastRun":
                this.LastRun = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "lastSignOfLife":
                this.LastSignOfLife = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "lastTouch":
                this.LastTouch = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same layout as the other WriteToXML overrides, with "MJobInfo" as the default root tag.
        /// </summary>
        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MJobInfo");
            }
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// After the base fields the order is code, state, jobCategory, jobType, then progress and
        /// the four timestamps.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            XMLTools.WriteMessageInElement(this.JobCategory, context, "jobCategory", typeof(MCode));
            XMLTools.WriteMessageInElement(this.JobType, context, "jobType", typeof(MCode));
            XMLTools.WriteOptionalIntInElement(this.Progress, context, "progress");
            XMLTools.WriteOptionalDateTimeInElement(this.NextRun, context, "nextRun");
            XMLTools.WriteOptionalDateTimeInElement(this.LastRun, context, "lastRun");
            XMLTools.WriteOptionalDateTimeInElement(this.LastSignOfLife, context, "lastSignOfLife");
            XMLTools.WriteOptionalDateTimeInElement(this.LastTouch, context, "lastTouch");
        }

        /// <summary>
        /// Unnamed-object form, used where the caller has already opened a place for a value, such
        /// as an array slot or a property value.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Named-property form, with "MJobInfo" as the default property name.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MJobInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            JSONTools.WriteMessageInElement(this.JobCategory, context, "jobCategory", typeof(MCode));
            JSONTools.WriteMessageInElement(this.JobType, context, "jobType", typeof(MCode));
            JSONTools.WriteOptionalIntInElement(this.Progress, context, "progress");
            JSONTools.WriteOptionalDateTimeInElement(this.NextRun, context, "nextRun");
            JSONTools.WriteOptionalDateTimeInElement(this.LastRun, context, "lastRun");
            JSONTools.WriteOptionalDateTimeInElement(this.LastSignOfLife, context, "lastSignOfLife");
            JSONTools.WriteOptionalDateTimeInElement(this.LastTouch, context, "lastTouch");
        }

        /// <summary>
        /// Same loop as MImportJobDetails.ReadFromJSON: it runs to this object's EndObject and
        /// skips unclaimed properties with their values.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !this.ReadFromJSONElem(context))
                {
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// The base claims its own properties first. Anything left unmatched here returns false and
        /// is then skipped by ReadFromJSON.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch ((context.JsonTextReader.Value).ToString())
            {
            case "code":
                // Steps onto the value token so that ReadCompatibleObject starts at the nested
                // object rather than at the property name. The same step comes before each nested
                // message below.
                context.JsonTextReader.Read();
                this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "state":
                context.JsonTextReader.Read();
                this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                return true;
            case "jobCategory":
                context.JsonTextReader.Read();
                this.JobCategory = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "jobType":
                context.JsonTextReader.Read();
                this.JobType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                return true;
            case "progress":
                // Unlike the nested-message cases, the reader is not advanced here, so the helper
                // starts on the property name.
                this.Progress = JSONTools.ReadOptionalIntInElement(context);
                return true;
            case "nextRun":
                this.NextRun = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "lastRun":
                this.LastRun = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "lastSignOfLife":
                this.LastSignOfLife = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            case "lastTouch":
                this.LastTouch = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            }
            return false;
        }
    }

    /// <summary>
    /// Job status from MJobInfo plus one nested MImportJobDetails. Serialized output holds the job
    /// info fields first and then a details element or property carrying the full import settings.
    /// </summary>
    [Serializable]
    public class MImportJobInfo : MJobInfo
    { 
        /// <summary>
        /// May be null or a subclass. When present it is serialized as its own nested object under
        /// the "details" key.
        /// </summary>
        public MImportJobDetails Details;

        public MImportJobInfo() : base()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copies the job info fields through the base copy constructor, then clones Details
        /// through its runtime type. The action lists inside the cloned details still share their
        /// MAction items with the source.
        /// </summary>
        public MImportJobInfo(MImportJobInfo toCopy) : base(toCopy)
        {
            this.Details = (toCopy.Details != null) ? (MImportJobDetails)Activator.CreateInstance(toCopy.Details.GetType(), new object[]{toCopy.Details}) : null;
        }

        /// <summary>
        /// Resets base state only, because InitializeSpecificFields sets nothing here.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Same child-depth walk as the other ReadFromXML overrides. Tags unknown to both this
        /// class and MJobInfo are reported as warnings.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int initialDepth = context.XmlTextReader.Depth+1;
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    break;
                }
            }
        }

        /// <summary>
        /// Only "details" is added here. Every other tag is left to MJobInfo and its bases.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
            case "details":
                // Reads the nested settings and casts them. Its own ReadFromXML walk then runs one
                // level deeper than this object's.
                this.Details = (MImportJobDetails)XMLTools.ReadCompatibleObject(context, typeof(MImportJobDetails));
                return true;
            }
            return false;
        }

        /// <summary>
        /// Default root tag is "MImportJobInfo". The sdstype rule is the same as in the other
        /// classes.
        /// </summary>
        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MImportJobInfo");
            }
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// All MJobInfo elements come first, followed by the single details element.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(this.Details, context, "details", typeof(MImportJobDetails));
        }

        /// <summary>
        /// Unnamed-object form with the same sdstype rule.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Named-property form, with "MImportJobInfo" as the default property name.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MImportJobInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// The details are written as a nested JSON object after all inherited properties.
        /// </summary>
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(this.Details, context, "details", typeof(MImportJobDetails));
        }

        /// <summary>
        /// Same property loop as the other ReadFromJSON overrides.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !this.ReadFromJSONElem(context))
                {
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Tries the base chain first, then "details". Any other name returns false and is skipped
        /// by the caller.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch ((context.JsonTextReader.Value).ToString())
            {
            case "details":
                // Steps from the property name onto the nested object's first token before reading
                // it as MImportJobDetails.
                context.JsonTextReader.Read();
                this.Details = (MImportJobDetails)JSONTools.ReadCompatibleObject(context, typeof(MImportJobDetails));
                return true;
            }
            return false;
        }
    }
}
