/*
 * Carries the filters for a barcode search: the object and version, a text, the creating user and
 * an optional creation date range, along with the two allowed SortColumn values. It reads and
 * writes these fields in XML and JSON after the base MSearchCriteria fields, using the same
 * dispatch-by-name loops as the other messages. Text and the dates go through the optional helpers
 * and the dates are DateTime?, so an absent date stays null rather than taking a default. The copy
 * constructor copies the base part first, then clones each nested message through its runtime
 * type.
 */
namespace TorroVan.Messages
{
    // Class: TorroVan.Messages.MBarcodeSearchCriteria (MBarcodeSearchCriteria)
    using System;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;

    // Parameters for obtaining barcodes
    [Serializable]
    public class MBarcodeSearchCriteria : MSearchCriteria
    {
        // Identifica el objeto a consultar
        public MCode ObjectId;

        // Identifica la versión del objeto a consultar
        public MCode VersionId;

        // Texto al que se aplica el filtrado
        public string Text;

        // Usuario que ha creado el código
        public MCode CreateUser;

        // Fecha de creación mínima
        public DateTime? MinCreationDate;

        // Fecha de creación máxima
        public DateTime? MaxCreationDate;


        // Allowed values for SortColumn in request of type MBarcodeSearchCriteria
        public const string SORTING_SORTCOLUMN_CREATION_USER = "CRUSER";
        /// <summary>
        /// Nothing in this class checks a SortColumn against these two values.
        /// </summary>
        public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";

        /// <summary>
        /// An instance field, so each new object builds its own two-element array in declaration
        /// order; the copy constructor does not copy it, and a copy gets a fresh array from this
        /// initializer.
        /// </summary>
        public string[] ALL_SORTING_SORTCOLUMN = {
            SORTING_SORTCOLUMN_CREATION_USER,
            SORTING_SORTCOLUMN_CREATION_DATE
        };


        // constructor
        public MBarcodeSearchCriteria()
        {
            // initialize fields
            InitializeSpecificFields();
        }
        // constructor
        public MBarcodeSearchCriteria(MBarcodeSearchCriteria toCopy) : base(toCopy)
        {
            // copy fields
            this.ObjectId = null == toCopy.ObjectId ? null : (MCode)Activator.CreateInstance(toCopy.ObjectId.GetType(), toCopy.ObjectId);
            // As for ObjectId above, a nested MCode is cloned through its runtime type's
            // one-argument copy constructor, and null stays null.
            this.VersionId = null == toCopy.VersionId ? null : (MCode)Activator.CreateInstance(toCopy.VersionId.GetType(), toCopy.VersionId);
            this.Text = toCopy.Text;
            this.CreateUser = null == toCopy.CreateUser ? null : (MCode)Activator.CreateInstance(toCopy.CreateUser.GetType(), toCopy.CreateUser);
            // Nullable DateTime is a value type, so the copy is independent and a null date stays
            // null.
            this.MinCreationDate = toCopy.MinCreationDate;
            // No check here keeps MinCreationDate at or before MaxCreationDate; both are copied,
            // read and written as given.
            this.MaxCreationDate = toCopy.MaxCreationDate;

        }

        /// <summary>
        /// Runs the base's Initialize before this class's own step, which has no statements.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            // initialize fields
            this.InitializeSpecificFields();
        }


        void InitializeSpecificFields()
        {
            // initialize fields

        }
        /// <summary>
        /// Expects the reader on this element's start tag and returns on its end tag, or at once
        /// for an empty element.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {

            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element carries no filters; the fields keep their current values.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            bool found;
            //read until empty (Depth change and in an element)
            while (context.XmlTextReader.Read())
            {

                // Only elements exactly one level down are dispatched; the inner nodes of a nested
                // message or of an unknown tag are passed over.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    found = this.ReadFromXMLElem(context);
                    if (!found)
                    {
                        // The warning is logged under the tag name pushed just above.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // A node above child depth is this element's end tag.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
        {
            // The MSearchCriteria fields are matched first, so a base name shadows any case below
            // with the same name.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
                case "objectId":
                    this.ObjectId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "versionId":
                    this.VersionId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "text":
                    // The optional helper is used, unlike the mandatory one for Text in
                    // MBarcodeInfo.
                    this.Text = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "createUser":
                    this.CreateUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "minCreationDate":
                    // Read into a DateTime?, so a date that is left out stays null.
                    this.MinCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "maxCreationDate":
                    this.MaxCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;

            }
            return false;
        }


        /// <summary>
        /// Names the element rootTagOverride when given, else after this class, and adds sdstype
        /// when the runtime type differs from a non-null defaultType.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MBarcodeSearchCriteria");
            }

            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base search fields are written first, then the barcode filters in the order below.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
            XMLTools.WriteMessageInElement(this.VersionId, context, "versionId", typeof(MCode));
            // Written through the optional helper, matching the optional read above.
            XMLTools.WriteOptionalStringInElement(this.Text, context, "text");
            XMLTools.WriteMessageInElement(this.CreateUser, context, "createUser", typeof(MCode));
            // Each bound is written on its own; either can be null without affecting the other.
            XMLTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
            XMLTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");

        }


        /// <summary>
        /// Writes an unnamed object for value positions.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a property name before the object, so an enclosing object must already be open.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MBarcodeSearchCriteria");
            }

            context.JsonTextWriter.WriteStartObject();

            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            // The base fields come first in the JSON object as well.
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
            JSONTools.WriteMessageInElement(this.VersionId, context, "versionId", typeof(MCode));
            JSONTools.WriteOptionalStringInElement(this.Text, context, "text");
            JSONTools.WriteMessageInElement(this.CreateUser, context, "createUser", typeof(MCode));
            JSONTools.WriteOptionalDateTimeInElement(this.MinCreationDate, context, "minCreationDate");
            JSONTools.WriteOptionalDateTimeInElement(this.MaxCreationDate, context, "maxCreationDate");

        }

        /// <summary>
        /// Walks properties until an EndObject token and leaves the reader on it for the caller.
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // An unknown property's value, nested or not, is passed over without any
                        // ErrorBag entry.
                        context.JsonTextReader.Skip();
                    }
                }
                // Runs after every token, so a handler must leave the reader on the last token of
                // its value.
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            // On a PropertyName token, Value is the property name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "objectId":
                    context.JsonTextReader.Read();
                    // Read first steps from the property name onto the nested object's first
                    // token.
                    this.ObjectId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "versionId":
                    context.JsonTextReader.Read();
                    this.VersionId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "text":
                    // Entered while the reader is still on the property name token, as are both
                    // date cases below.
                    this.Text = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "createUser":
                    context.JsonTextReader.Read();
                    this.CreateUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "minCreationDate":
                    // Gives a DateTime?, so a missing bound stays null.
                    this.MinCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;
                case "maxCreationDate":
                    this.MaxCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;

            }
            // False makes ReadFromJSON skip the property's value.
            return false;
        }

    }
}
