using System;

using System.Collections.Generic;

using System.Xml;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable()]
    // <summary>
    // Data used to create/update the generic part of a job (actual class depends on job type)
    // </summary>
    public partial class MJobData : IMessage
    {
        /// <summary>
        /// Log policy codes stored in LogPolicy. The values are exchanged as plain integers in both
        /// XML and JSON, so changing a number changes what existing messages mean.
        /// </summary>
        public static readonly int LOGPOLICY_REDIRECT = (int)(0);

        public static readonly int LOGPOLICY_KEEP_ERRORS = (int)(1);

        public static readonly int LOGPOLICY_KEEP_EVERYTHING = (int)(2);

        /// <summary>
        /// Log level codes for LogLevel, numbered from 5 for errors down to 1 for the finest
        /// detail, so a higher number is a less detailed level.
        /// </summary>
        public static readonly int LOGLEVEL_ERROR = (int)(5);

        public static readonly int LOGLEVEL_WARNING = (int)(4);

        public static readonly int LOGLEVEL_INFO = (int)(3);

        public static readonly int LOGLEVEL_DEBUG = (int)(2);

        public static readonly int LOGLEVEL_FINE = (int)(1);

        /// <summary>
        /// Mail option codes for MailOption. 3 is the sum of 1 (failure) and 2 (success), so the
        /// values also read as two flag bits.
        /// </summary>
        public static readonly int MAILOPTION_FAILURE_AND_SUCCESS = (int)(3);

        public static readonly int MAILOPTION_SUCCESS = (int)(2);

        public static readonly int MAILOPTION_FAILURE = (int)(1);

        public static readonly int MAILOPTION_NONE = (int)(0);


        /// <summary>
        /// Written as a mandatory element, so it is expected to be set before serialization.
        /// </summary>
        public string Scheduling;


        public int LogPolicy;

        public int LogLevel;

        public int MailOption;

        /// <summary>
        /// Optional on both read and write, unlike the other scalar fields.
        /// </summary>
        public string Mail;

        // List of labels associated to that job, localized.
        public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();

        // List of descriptions associated to that job, localized.
        public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();




        // <summary>
        // Default constructor.
        // </summary>
        public MJobData()
        {
            InitializeSpecificFields();
        }

        // <summary>
        // Copy constructor.
        // </summary>
        // <param name="toCopy">Object to copy, mustn't be null.</param>
        public MJobData(MJobData toCopy)
        {
            // The lists are copied, but the label and description objects inside them are shared
            // with the source.
            Labels = new List<MLocalizedLabel>(toCopy.Labels);
            Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
            Scheduling = toCopy.Scheduling;
            LogPolicy = toCopy.LogPolicy;
            LogLevel = toCopy.LogLevel;
            MailOption = toCopy.MailOption;
            Mail = toCopy.Mail;

        }

        // <inheritdoc/>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        // <summary>
        // Deserializes an object from an XML stream.
        // </summary>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Child elements sit one level below the element the reader is on now, so only nodes
            // at this depth are dispatched.
            int parentDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no content and no end tag, so reading on would run into
            // the parent's content.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                // Advancing first moves the reader past the start tag on the first pass, and past
                // each handled child on later passes.
                context.XmlTextReader.Read();
                if ((context.XmlTextReader.Depth == parentDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    // The element name is pushed so that warnings raised while reading this child
                    // carry its tag, and it is popped again afterwards.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    bool processed = ReadFromXMLElem(context);
                    if (!processed)
                    {
                        // Unknown tags are recorded as warnings and reading goes on, so newer
                        // senders do not make parsing fail.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < parentDepth)
                {
                    // A depth below the children's level means this element's end tag has been
                    // reached.
                    break;
                }
            }
        }

        // <summary>
        // Read specifc Xml element into the structure. Should contain the generic inherited elements.
        // </summary>
        // <returns>true if a processing has been done</returns>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // Subclasses call this first and only try their own tags when it returns false, so a
            // tag handled here cannot be redefined below.
            switch (context.XmlTextReader.Name)
            {
                // An empty name is treated the same as any unknown tag.
                case "" :
                default:
                    return false;
                case "labels":
                    // The items are added to the current list, so reading into a non-empty object
                    // keeps the existing entries.
                    ZalmeZa.Tools.ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "scheduling":
                    Scheduling = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "logPolicy":
                    LogPolicy = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
                    return true;
                case "logLevel":
                    LogLevel = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
                    return true;
                case "mailOption":
                    MailOption = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
                    return true;
                case "mail":
                    Mail = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }
        }

        // <summary>
        // Serializes the structure into an XML stream.
        // </summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info.</param>
        // <param name="rootTagOverride">Root tag to use if not the standard one for that class</param>
        // <param name="defaultType">Default type expected to be guessed at example time</param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MJobData");
            }
            // The type attribute is written only when the receiver would otherwise assume a
            // different class, so it can build the right subclass.
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        // <summary>
        // Write specifc XML element into the structure. Should contain only the subclasse's elements.
        // <summary>
        // <param name="context">Context of the serialization process, keeps readers and error record</param>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Both lists are always written, even when empty, and each list item is wrapped in its
            // own tag.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach(var curVal in Labels)
            {
                curVal.WriteToXML(context, "label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();
context.XmlTextWriter.WriteStartElement("descriptions");
            foreach(var curVal in Descriptions)
            {
                curVal.WriteToXML(context, "description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
XMLTools.WriteMandatoryStringInElement(Scheduling, context, "scheduling");
            XMLTools.WriteMandatoryIntInElement(LogPolicy, context, "logPolicy");
            XMLTools.WriteMandatoryIntInElement(LogLevel, context, "logLevel");
            XMLTools.WriteMandatoryIntInElement(MailOption, context, "mailOption");
            XMLTools.WriteOptionalStringInElement(Mail, context, "mail");
        }

        // <summary>
        // Serializes the structure into a JSON stream.
        // </summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info.</param>
        // <param name="defaultType">Default type expected to be guessed at example time</param>
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        // <summary>
        // Serializes the structure into a JSON stream.
        // </summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info.</param>
        // <param name="rootTagOverride">Root tag to use if not the standard one for that class</param>
        // <param name="defaultType">Default type expected to be guessed at example time</param>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            // This overload writes a named property, so it is only valid inside an enclosing
            // object, while the other overload writes a bare object.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MJobData");
            }
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        // <summary>
        // Write specifc JSON element into the structure. Should contain only the subclasse's elements.
        // <summary>
        // <param name="context">Context of the serialization process, keeps readers and other needed info</param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach(var curVal in Labels)
            {
                curVal.WriteToJSON(context, typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();
context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach(var curVal in Descriptions)
            {
                curVal.WriteToJSON(context, typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();
JSONTools.WriteMandatoryStringInElement(Scheduling, context, "scheduling");
            JSONTools.WriteMandatoryIntInElement(LogPolicy, context, "logPolicy");
            JSONTools.WriteMandatoryIntInElement(LogLevel, context, "logLevel");
            JSONTools.WriteMandatoryIntInElement(MailOption, context, "mailOption");
            JSONTools.WriteOptionalStringInElement(Mail, context, "mail");
        }

        // <summary>
        // Deserializes an object from an JSON stream.
        // </summary>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Assumes the reader is positioned inside the object and stops on its closing token.
            // Each property handler must leave the reader on the property's last token so that the
            // Read below moves on cleanly.
            while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    bool processed = ReadFromJSONElem(context);
                    if (!processed)
                    {
                        // Skip consumes the unknown property's value so it is not mistaken for the
                        // next property name.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        // <summary>
        // Read specifc Json element into the structure. Should contain the generic inherited elements.
        // </summary>
        // <returns>true if a processing has been done</returns>
        // <param name="context">Context of the deserialization process, keeps readers and error record</param>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value holds the property name here, because this is only called when the reader is
            // on a PropertyName token.
            switch(context.JsonTextReader.Value.ToString())
            {
                case "":
                default:
                    return false;
                case "labels":
                    ZalmeZa.Tools.ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "scheduling":
                    Scheduling = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "logPolicy":
                    LogPolicy = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
                    return true;
                case "logLevel":
                    LogLevel = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
                    return true;
                case "mailOption":
                    MailOption = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
                    return true;
                case "mail":
                    Mail = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
        }
    }
}
