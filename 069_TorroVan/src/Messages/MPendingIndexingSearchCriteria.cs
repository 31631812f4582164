/*
 * Holds filters for querying pending indexing requests: a code object, optional priority bounds
 * and optional creation-date bounds, on top of whatever MSearchCriteria carries, plus two
 * sort-column codes. WriteToXML and WriteToJSON open the node and add sdstype when the runtime
 * type differs from the expected one. WriteTo*Elem then writes the MSearchCriteria fields followed
 * by these. Reading walks child elements or JSON properties and offers each name to
 * MSearchCriteria first, then to this class's switch. Only fields whose names appear are assigned,
 * so on a new instance the bounds stay null unless present.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MPendingIndexingSearchCriteria : MSearchCriteria
    {
        public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";
        public const string SORTING_SORTCOLUMN_PRIORITY = "PRIORITY";
        /// <summary>
        /// Lists both sort column codes, creation date first, then priority. It is an instance
        /// field, so each criteria object builds its own array.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = new string[]
        {
            SORTING_SORTCOLUMN_CREATION_DATE,
            SORTING_SORTCOLUMN_PRIORITY
        };

        /// <summary>
        /// Code object to be indexed.
        /// </summary>
        public MCode Object;
        /// <summary>
        /// Minimal priority of the operation in the pending indexing waiting queue.
        /// </summary>
        public int? MinPriority;
        /// <summary>
        /// Maximal priority of the operation in the pending indexing waiting queue.
        /// </summary>
        public int? MaxPriority;
        /// <summary>
        /// Minimum date and time of the indexing operation request creation.
        /// </summary>
        public DateTime? MinCreationDate;
        /// <summary>
        /// Maximum date and time of the indexing operation request creation.
        /// </summary>
        public DateTime? MaxCreationDate;

        public MPendingIndexingSearchCriteria()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// MSearchCriteria's copy constructor copies the base fields first. Object goes through the
        /// constructor of its runtime type that takes the source, and null stays null. The nullable
        /// bounds are value copies, so a missing bound stays null in the copy.
        /// </summary>
        public MPendingIndexingSearchCriteria(
            MPendingIndexingSearchCriteria toCopy
        ) : base(toCopy) {
            Object = toCopy.Object != null ?
                (MCode)Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) :
                null;
            MinPriority = toCopy.MinPriority;
            MaxPriority = toCopy.MaxPriority;
            MinCreationDate = toCopy.MinCreationDate;
            MaxCreationDate = toCopy.MaxCreationDate;
        }

        /// <summary>
        /// Chained base-first like the other messages. This class's InitializeSpecificFields is
        /// empty, so the bounds are not reset here.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Example: on <MPendingIndexingSearchCriteria> at depth 0, level is 1. Each child,
            // such as <minPriority> at depth 1, is dispatched, and the closing tag at depth 0
            // stops the loop.
            int level = context.XmlTextReader.Depth + 1;
            // A self-closing <MPendingIndexingSearchCriteria/> has no end tag, so the method
            // returns and every field keeps its current value.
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
                    // The child's tag name is pushed around the dispatch and popped on both the
                    // handled and the unknown path.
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
            // MSearchCriteria gets each name first; only a name it rejects reaches the switch
            // below.
            if (base.ReadFromXMLElem(context))
                return true;
            switch (context.XmlTextReader.Name)
            {
                case "object":
                    Object = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "minPriority":
                    // Each bound is read on its own, so a minimum may be present without its
                    // maximum, and the other way round.
                    MinPriority = XMLTools.ReadOptionalIntInElement(context);
                    return true;
                case "maxPriority":
                    MaxPriority = XMLTools.ReadOptionalIntInElement(context);
                    return true;
                case "minCreationDate":
                    MinCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "maxCreationDate":
                    MaxCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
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
                context.XmlTextWriter.WriteStartElement("MPendingIndexingSearchCriteria");
            // sdstype holds the short name from GetType().Name. A derived criteria class written
            // where defaultType is this class carries its own name, and when defaultType is null
            // or equal nothing is added.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // MSearchCriteria writes its elements first. Then object, minPriority, maxPriority,
            // minCreationDate and maxCreationDate follow, in that order.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(Object, context, "object", typeof(MCode));
            XMLTools.WriteOptionalIntInElement(MinPriority, context, "minPriority");
            XMLTools.WriteOptionalIntInElement(MaxPriority, context, "maxPriority");
            XMLTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
            XMLTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
        }

        /// <summary>
        /// This overload writes an unnamed object. The next one writes a property name first,
        /// rootTagOverride or the class name, so it must be called inside an open object.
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
                context.JsonTextWriter.WritePropertyName("MPendingIndexingSearchCriteria");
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
            JSONTools.WriteMessageInElement(Object, context, "object", typeof(MCode));
            JSONTools.WriteOptionalIntInElement(MinPriority, context, "minPriority");
            JSONTools.WriteOptionalIntInElement(MaxPriority, context, "maxPriority");
            JSONTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
            JSONTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop runs until this object's EndObject and leaves the reader on it. Unknown
            // properties are skipped together with their whole value, with no warning.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (
                    context.JsonTextReader.TokenType == JsonToken.PropertyName &&
                    !ReadFromJSONElem(context)
                )
                {
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            switch (context.JsonTextReader.Value.ToString())
            {
                case "object":
                    // Only the object case advances from the name to the value before reading. The
                    // bound cases hand the reader to their helpers while it is still on the name.
                    context.JsonTextReader.Read();
                    Object = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "minPriority":
                    MinPriority = JSONTools.ReadOptionalIntInElement(context);
                    return true;
                case "maxPriority":
                    MaxPriority = JSONTools.ReadOptionalIntInElement(context);
                    return true;
                case "minCreationDate":
                    MinCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "maxCreationDate":
                    MaxCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
            }
            return false;
        }
    }
}
