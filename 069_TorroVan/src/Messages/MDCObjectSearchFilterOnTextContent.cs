/*
 * Defines a search filter that narrows objects by a raw text query and its query language, an edit
 * mode, a MIME type, a size range and a creation-date range, with Show flags beside several of
 * these criteria. It extends MDCObjectSearchFilterBase and converts to and from XML and JSON. Each
 * writer emits the base state first and then this class's fields in a fixed order. Each reader
 * lets the base claim a tag or property before matching its own names, so the names in the readers
 * and the writers must stay equal. computeSimplifiedCopy builds a reduced filter holding only the
 * search criteria, or returns null when none is set.
 */
using System;
using System.Collections; // contains ArrayList (only in this namespace)
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System.Xml;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Messages
{
    //@ XMLRoot: MDCObjectSearchFilterOnTextContent
    [Serializable]
    public class MDCObjectSearchFilterOnTextContent : MDCObjectSearchFilterBase
    {
        /// <summary>
        /// The two edit-mode codes, gathered in ALL_EDITMODE so callers can enumerate them.
        /// </summary>
        public static readonly string EDITMODE_OPEN = "O";
        public static readonly string EDITMODE_CLOSED = "C";
        public static readonly string[] ALL_EDITMODE = { EDITMODE_OPEN, EDITMODE_CLOSED};

        /// <summary>
        /// computeSimplifiedCopy treats a null or whitespace-only value here as no text query.
        /// </summary>
        public string RawQueryString;
        /// <summary>
        /// The Show flags are serialized as mandatory booleans, and computeSimplifiedCopy does not
        /// carry them over.
        /// </summary>
        public bool ShowRawQueryString;
        public string QueryLanguage;
        public string EditMode;
        public string MimeType;
        public bool ShowMimeType;
        /// <summary>
        /// Null means no bound was given; both bounds go through the Optional long helpers in XML
        /// and JSON.
        /// </summary>
        public long? MinimumSize;
        public long? MaximumSize;
        public bool ShowSize;
        /// <summary>
        /// Null means no date bound; computeSimplifiedCopy counts a set bound as a criterion even
        /// when no text query exists.
        /// </summary>
        public DateTime? MinCreationDate;
        public DateTime? MaxCreationDate;
        public bool ShowCreationDate;

        /// <summary>
        /// InitializeSpecificFields is empty, so a new filter keeps default values: null strings
        /// and bounds, false flags.
        /// </summary>
        public MDCObjectSearchFilterOnTextContent()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// The base constructor copies the inherited state first, then each field declared here is
        /// assigned; strings are immutable and the nullable bounds are value types, so the copy
        /// shares nothing mutable through these fields.
        /// </summary>
        public MDCObjectSearchFilterOnTextContent(MDCObjectSearchFilterOnTextContent toCopy) : base(toCopy)
        {
            RawQueryString = toCopy.RawQueryString;
            ShowRawQueryString = toCopy.ShowRawQueryString;
            QueryLanguage = toCopy.QueryLanguage;
            EditMode = toCopy.EditMode;
            MimeType = toCopy.MimeType;
            ShowMimeType = toCopy.ShowMimeType;
            MinimumSize = toCopy.MinimumSize;
            MaximumSize = toCopy.MaximumSize;
            ShowSize = toCopy.ShowSize;
            MinCreationDate = toCopy.MinCreationDate;
            MaxCreationDate = toCopy.MaxCreationDate;
            ShowCreationDate = toCopy.ShowCreationDate;
        }

        /// <summary>
        /// Resets the base state; InitializeSpecificFields has no body, so the fields declared in
        /// this class keep their current values.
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
        /// Expects the reader on this filter's start tag; initialDepth is the depth of its direct
        /// children. For a start tag at depth 2, children sit at depth 3, and the first node read
        /// back at depth 2 or less (its end tag) ends the loop.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int initialDepth = context.XmlTextReader.Depth + 1;

            // A self-closing tag has no children and no separate end tag, so reading on would
            // leave this element.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();
                // Only elements at child depth are dispatched; whitespace, text and nodes nested
                // deeper inside a child fall through and are passed over.
                if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so any error recorded while reading this child
                    // carries its path; PopContext afterwards keeps push and pop balanced.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unrecognised child only adds a warning; its descendants are deeper
                        // than initialDepth, so the loop passes them over without dispatching
                        // them.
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
        /// The base class gets the first chance at each tag, so a name it handles never reaches the
        /// branches below. Returning false tells ReadFromXML to record an unknown-tag warning.
        /// </summary>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // dummy if to factorize code
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            else if (context.XmlTextReader.Name == "rawQueryString")
            {
                RawQueryString = XMLTools.ReadOptionalStringInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "showRawQueryString")
            {
                ShowRawQueryString = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "queryLanguage")
            {
                QueryLanguage = XMLTools.ReadOptionalStringInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "editMode")
            {
                EditMode = XMLTools.ReadMandatoryStringInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "mimeType")
            {
                MimeType = XMLTools.ReadOptionalStringInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "showMimeType")
            {
                ShowMimeType = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "minimumSize")
            {
                MinimumSize = XMLTools.ReadOptionalLongInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "maximumSize")
            {
                MaximumSize = XMLTools.ReadOptionalLongInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "showSize")
            {
                ShowSize = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "minCreationDate")
            {
                MinCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "maxCreationDate")
            {
                MaxCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
                return true;
            }
            else if (context.XmlTextReader.Name == "showCreationDate")
            {
                ShowCreationDate = XMLTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// The element is named rootTagOverride when given, otherwise the class name.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnTextContent");
            }

            // sdstype records the runtime class name when it differs from the type the caller
            // expects, so a reader can tell which subclass was written. It must be written right
            // after the start tag, since attributes cannot follow child content.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Base elements come first, then these in a fixed order; WriteToJSONElem writes the same
        /// names in the same order.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);

            XMLTools.WriteOptionalStringInElement(RawQueryString, context, "rawQueryString");
            XMLTools.WriteMandatoryBoolInElement(ShowRawQueryString, context, "showRawQueryString");
            XMLTools.WriteOptionalStringInElement(QueryLanguage, context, "queryLanguage");
            XMLTools.WriteMandatoryStringInElement(EditMode, context, "editMode");
            XMLTools.WriteOptionalStringInElement(MimeType, context, "mimeType");
            XMLTools.WriteMandatoryBoolInElement(ShowMimeType, context, "showMimeType");
            XMLTools.WriteOptionalLongInElement(MinimumSize, context, "minimumSize");
            XMLTools.WriteOptionalLongInElement(MaximumSize, context, "maximumSize");
            XMLTools.WriteMandatoryBoolInElement(ShowSize, context, "showSize");
            XMLTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
            XMLTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
            XMLTools.WriteMandatoryBoolInElement(ShowCreationDate, context, "showCreationDate");
        }

        /// <summary>
        /// Writes a bare object with no property name, for positions where a value stands alone.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a property name and then the object, so the caller must already be inside an
        /// enclosing JSON object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnTextContent");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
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

            JSONTools.WriteOptionalStringInElement(RawQueryString, context, "rawQueryString");
            JSONTools.WriteMandatoryBoolInElement(ShowRawQueryString, context, "showRawQueryString");
            JSONTools.WriteOptionalStringInElement(QueryLanguage, context, "queryLanguage");
            JSONTools.WriteMandatoryStringInElement(EditMode, context, "editMode");
            JSONTools.WriteOptionalStringInElement(MimeType, context, "mimeType");
            JSONTools.WriteMandatoryBoolInElement(ShowMimeType, context, "showMimeType");
            JSONTools.WriteOptionalLongInElement(MinimumSize, context, "minimumSize");
            JSONTools.WriteOptionalLongInElement(MaximumSize, context, "maximumSize");
            JSONTools.WriteMandatoryBoolInElement(ShowSize, context, "showSize");
            JSONTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
            JSONTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
            JSONTools.WriteMandatoryBoolInElement(ShowCreationDate, context, "showCreationDate");
        }

        /// <summary>
        /// Loops until the EndObject token that closes this filter. Tokens that are not property
        /// names, such as a leading StartObject, are stepped over by the Read at the end of each
        /// pass.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // For an unknown property, Skip on a PropertyName token moves past the whole
                    // value, including a nested object or array, so its contents are not taken for
                    // this filter's properties.
                    if (!ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Only called on PropertyName tokens, so Value.ToString() is the property name. As with
        /// XML, the base class gets the first chance at each name.
        /// </summary>
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // dummy if to factor code
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "rawQueryString")
            {
                RawQueryString = JSONTools.ReadOptionalStringInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "showRawQueryString")
            {
                ShowRawQueryString = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "queryLanguage")
            {
                QueryLanguage = JSONTools.ReadOptionalStringInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "editMode")
            {
                EditMode = JSONTools.ReadMandatoryStringInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "mimeType")
            {
                MimeType = JSONTools.ReadOptionalStringInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "showMimeType")
            {
                ShowMimeType = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "minimumSize")
            {
                MinimumSize = JSONTools.ReadOptionalLongInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "maximumSize")
            {
                MaximumSize = JSONTools.ReadOptionalLongInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "showSize")
            {
                ShowSize = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "minCreationDate")
            {
                MinCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "maxCreationDate")
            {
                MaxCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
                return true;
            }
            else if (context.JsonTextReader.Value.ToString() == "showCreationDate")
            {
                ShowCreationDate = JSONTools.ReadMandatoryBoolInElement(context);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns a new filter built with the default constructor. It keeps the text query, query
        /// language, MIME type and both ranges, but not the Show flags, EditMode or the base state.
        /// The first branch applies when RawQueryString has non-whitespace text. Otherwise a MIME
        /// type or any size or date bound selects the second branch, which builds the same object.
        /// For example, RawQueryString "  " with MinimumSize 10 gives a copy that still holds "  "
        /// and 10. A QueryLanguage alone selects neither branch.
        /// </summary>
        public override MDCObjectSearchFilterBase computeSimplifiedCopy()
        {

            if (RawQueryString != null && RawQueryString.Trim().Length != 0)
            {
                return new MDCObjectSearchFilterOnTextContent()
                {
                    RawQueryString = RawQueryString,
                    QueryLanguage = QueryLanguage,
                    MinCreationDate = MinCreationDate,
                    MaxCreationDate = MaxCreationDate,
                    MinimumSize = MinimumSize,
                    MaximumSize = MaximumSize,
                    MimeType = MimeType
                };
            }
            else if (MimeType != null
                    || MinimumSize.HasValue
                    || MaximumSize.HasValue
                    || MinCreationDate.HasValue
                    || MaxCreationDate.HasValue)
            {
                return new MDCObjectSearchFilterOnTextContent()
                {
                    RawQueryString = RawQueryString,
                    QueryLanguage = QueryLanguage,
                    MinCreationDate = MinCreationDate,
                    MaxCreationDate = MaxCreationDate,
                    MinimumSize = MinimumSize,
                    MaximumSize = MaximumSize,
                    MimeType = MimeType
                };
            }

            // Null signals that no search criterion is set, so callers get no filter at all rather
            // than an empty one.
            return null;
        }
    }
}
