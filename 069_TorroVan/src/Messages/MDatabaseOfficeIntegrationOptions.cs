/*
 * Carries six option fields, each holding a one-letter string code, and converts them to and from
 * XML and JSON. Static constants name the codes for each field, and an ALL_ array groups each set.
 * Nothing in this class checks field values against those arrays, so any string read is stored as
 * is. The write methods open the element or object, add an sdstype marker when needed, and call
 * the *Elem method, which emits all six fields in a fixed order. Reading passes each child element
 * or property by name to its field, using the same names in both formats.
 */
using TorroVan.LowLevel;
using System;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.Messages;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MDatabaseOfficeIntegrationOptions : IMessage
    {
        /// <summary>
        /// Codes repeat across groups. For example, "A" is the ALWAYS code of every group, and "Y"
        /// is both RESERVATION_YES and RELEASE_YES. A code therefore has meaning only together with
        /// the field that holds it.
        /// </summary>
        public static readonly String RESERVATION_YES = "Y";
        public static readonly String RESERVATION_NO = "N";
        public static readonly String RESERVATION_ALWAYS = "A";
        public static readonly String[] ALL_RESERVATION = { RESERVATION_YES, RESERVATION_NO, RESERVATION_ALWAYS };
        public static readonly String RELEASE_YES = "Y";
        public static readonly String RELEASE_NO = "N";
        public static readonly String RELEASE_ALWAYS = "A";
        public static readonly String[] ALL_RELEASE = { RELEASE_YES, RELEASE_NO, RELEASE_ALWAYS };
        /// <summary>
        /// The version group has no YES or NO codes; its choices are MAJOR, MINOR and ALWAYS.
        /// </summary>
        public static readonly String VERSION_MAJOR = "J";
        public static readonly String VERSION_MINOR = "I";
        public static readonly String VERSION_ALWAYS = "A";
        public static readonly String[] ALL_VERSION = { VERSION_MAJOR, VERSION_MINOR, VERSION_ALWAYS };
        public static readonly String ATTACHMENT_YES = "Y";
        public static readonly String ATTACHMENT_NO = "N";
        public static readonly String ATTACHMENT_ALWAYS = "A";
        public static readonly String[] ALL_ATTACHMENT = { ATTACHMENT_YES, ATTACHMENT_NO, ATTACHMENT_ALWAYS };
        /// <summary>
        /// Format is the only group with five codes. ALL_FORMAT puts its ALWAYS code first, while
        /// the other arrays put it last, so code that indexes into these arrays cannot assume a
        /// shared position.
        /// </summary>
        public static readonly String FORMAT_ALWAYS = "A";
        public static readonly String FORMAT_MSG = "M";
        public static readonly String FORMAT_EML = "E";
        public static readonly String FORMAT_BODY = "B";
        public static readonly String FORMAT_SPLIT = "S";
        public static readonly String[] ALL_FORMAT = { FORMAT_ALWAYS, FORMAT_MSG, FORMAT_EML, FORMAT_BODY, FORMAT_SPLIT };
        public static readonly String ATTACHMENTINDEX_YES = "Y";
        public static readonly String ATTACHMENTINDEX_NO = "N";
        public static readonly String ATTACHMENTINDEX_ALWAYS = "A";
        public static readonly String[] ALL_ATTACHMENTINDEX = { ATTACHMENTINDEX_YES, ATTACHMENTINDEX_NO, ATTACHMENTINDEX_ALWAYS };

        /// <summary>
        /// The six fields start as null. Neither the default constructor nor Initialize sets them,
        /// because InitializeSpecificFields is empty.
        /// </summary>
        public String Reservation;
        public String Release;
        public String Version;
        public String Attachment;
        public String Format;
        public String AttachmentIndex;

        public MDatabaseOfficeIntegrationOptions()
        {
            InitializeSpecificFields();
        }

        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Strings are immutable, so the copy can be changed without affecting the source even
        /// though the references are shared.
        /// </summary>
        public MDatabaseOfficeIntegrationOptions(MDatabaseOfficeIntegrationOptions toCopy)
        {
            this.Reservation = toCopy.Reservation;
            this.Release = toCopy.Release;
            this.Version = toCopy.Version;
            this.Attachment = toCopy.Attachment;
            this.Format = toCopy.Format;
            this.AttachmentIndex = toCopy.AttachmentIndex;
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Children are matched one level below this element. For example, if the element sits
            // at depth 1, its six fields are read at depth 2. The loop breaks on the first node
            // back at depth 1, which is the closing tag.
            var minDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag to stop the loop, so it
            // returns at once.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == minDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Each child is read inside its own error context so that warnings carry the
                    // tag name; every push must be matched by the pop below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!this.ReadFromXMLElem(context))
                    {
                        // An unknown tag only adds a warning. Its inner nodes are deeper than
                        // minDepth, so the loop passes over them.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < minDepth)
                    break;
            }
        }

        protected virtual Boolean ReadFromXMLElem(DeserializationContext context)
        {
            // Names are matched case-sensitively. "attachmentIndex" needs its capital I;
            // "AttachmentIndex" would fall to default and trigger the unknown-tag warning.
            switch (context.XmlTextReader.Name)
            {
                case "reservation":
                    Reservation = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "release":
                    Release = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "version":
                    Version = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "attachment":
                    Attachment = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "format":
                    Format = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "attachmentIndex":
                    AttachmentIndex = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            // A parent can choose the element name through rootTagOverride; null falls back to the
            // class name.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDatabaseOfficeIntegrationOptions");

            // The sdstype attribute appears only when defaultType is non-null and differs from the
            // runtime type. Written with its own type as default, this class emits no attribute.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Fields are written in a fixed order, but the readers match by name, so input in any
            // order is accepted.
            XMLTools.WriteMandatoryStringInElement(Reservation, context, "reservation");
            XMLTools.WriteMandatoryStringInElement(Release, context, "release");
            XMLTools.WriteMandatoryStringInElement(Version, context, "version");
            XMLTools.WriteMandatoryStringInElement(Attachment, context, "attachment");
            XMLTools.WriteMandatoryStringInElement(Format, context, "format");
            XMLTools.WriteMandatoryStringInElement(AttachmentIndex, context, "attachmentIndex");
        }
        #region JSON
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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
        /// This overload writes a property name before the object, so the writer must be positioned
        /// inside an enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDatabaseOfficeIntegrationOptions");
            context.JsonTextWriter.WriteStartObject();


            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryStringInElement(Reservation, context, "reservation");
            JSONTools.WriteMandatoryStringInElement(Release, context, "release");
            JSONTools.WriteMandatoryStringInElement(Version, context, "version");
            JSONTools.WriteMandatoryStringInElement(Attachment, context, "attachment");
            JSONTools.WriteMandatoryStringInElement(Format, context, "format");
            JSONTools.WriteMandatoryStringInElement(AttachmentIndex, context, "attachmentIndex");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {

            // Reading stops at the first EndObject. Each field reader must consume its whole value
            // so that a nested EndObject is not mistaken for this object's end.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {

                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!this.ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }

                context.JsonTextReader.Read();
            }
        }
        protected virtual Boolean ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token, Value holds the name. It is matched case-sensitively
            // against the same names used in XML.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "reservation":
                    Reservation = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "release":
                    Release = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "version":
                    Version = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "attachment":
                    Attachment = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "format":
                    Format = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "attachmentIndex":
                    AttachmentIndex = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
        #endregion JSON

    }
}
