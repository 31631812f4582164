/*
 * Holds a duration as seven separate int components, from years down to milliseconds, and converts
 * it to and from XML and JSON. This class stores the components as given and does not normalize
 * them, so 90 minutes stays Minutes = 90 and does not become 1 hour 30 minutes. The public Read
 * and Write methods handle the enclosing element or object and call protected virtual *Elem
 * methods that deal with one component at a time, and a subclass can override these to add
 * members. Reading dispatches on element or property name, with a warning for unknown XML tags and
 * a silent skip for unknown JSON properties.
 */
namespace TorroVan.Messages
{
    using TorroVan.LowLevel;
    using Newtonsoft.Json;
    using ZalmeZa.Tools;
    using System;
    using System.Xml;
    using System.Linq;
    using System.Web;

    [System.Serializable]
    public class MDuration : IMessage
    {
        //Public fields associated with the deserialization
        /// <summary>
        /// years
        /// </summary>
        public System.Int32 Years;

        /// <summary>
        /// months
        /// </summary>
        public System.Int32 Months;

        /// <summary>
        /// days
        /// </summary>
        public System.Int32 Days;

        /// <summary>
        /// hours
        /// </summary>
        public System.Int32 Hours;

        /// <summary>
        /// minutes
        /// </summary>
        public System.Int32 Minutes;

        /// <summary>
        /// seconds
        /// </summary>
        public System.Int32 Seconds;

        /// <summary>
        /// milliseconds
        /// </summary>
        public System.Int32 Milliseconds;


        /// <summary>
        /// All seven components start at 0, the int default. The empty hook leaves them there.
        /// </summary>
        public MDuration()
            : base()
        {
            InitializeSpecificFields();

        }

        /// <summary>
        /// Copies all seven components. Since they are ints, the copy and the source share nothing
        /// afterwards.
        /// </summary>
        public MDuration(MDuration toCopy)
            : base()
        {
            Years = toCopy.Years;
            Months = toCopy.Months;
            Days = toCopy.Days;
            Hours = toCopy.Hours;
            Minutes = toCopy.Minutes;
            Seconds = toCopy.Seconds;
            Milliseconds = toCopy.Milliseconds;
        }


        /// <inheritdoc />
        public virtual void Initialize()
        {
            // Runs only the empty hook. Calling Initialize on a used object therefore leaves every
            // component as it was; it does not reset them to zero.
            InitializeSpecificFields();
        }


        /// <summary>
        /// Hook for component defaults, shared by the default constructor and Initialize. It sets
        /// nothing.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }


        /// <inheritdoc />
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // The component elements sit at the start tag's depth plus one. The loop stops at the
            // first node shallower than that, which is this element's end tag.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing MDuration element has no children, so every component keeps its
            // current value.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            do
            {
                // Each pass reads one node. Deeper nodes, and non-element nodes at child depth,
                // are passed over.
                context.XmlTextReader.Read();
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag adds a warning under that tag's name on the error context,
                    // and reading carries on.
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                    break;
            }
            while (true);
        }

        /// <summary>
        /// There is no base class to consult, so this switch decides alone, and a false result is
        /// what makes ReadFromXML warn. A component whose element is absent keeps its previous
        /// value, which is 0 for a fresh object.
        /// </summary>
        protected virtual Boolean ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "years":
                    Years = XMLTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "months":
                    Months = XMLTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "days":
                    Days = XMLTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "hours":
                    Hours = XMLTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "minutes":
                    Minutes = XMLTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "seconds":
                    Seconds = XMLTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "milliseconds":
                    Milliseconds = XMLTools.ReadMandatoryIntInElement(context);
                    return (true);
    			default:
                    return (false);
            }
        }

        /// <inheritdoc />
        public virtual void WriteToXML(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            // The element is named rootTagOverride or MDuration. sdstype is added only when
            // defaultType is given and differs from the runtime type, which is the case when a
            // subclass fills an MDuration slot.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDuration");
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// All seven components are written in a fixed order, zeros included, because an int field
        /// always has a value. The JSON writer uses the same names in the same order.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryIntInElement(Years, context, "years");
            XMLTools.WriteMandatoryIntInElement(Months, context, "months");
            XMLTools.WriteMandatoryIntInElement(Days, context, "days");
            XMLTools.WriteMandatoryIntInElement(Hours, context, "hours");
            XMLTools.WriteMandatoryIntInElement(Minutes, context, "minutes");
            XMLTools.WriteMandatoryIntInElement(Seconds, context, "seconds");
            XMLTools.WriteMandatoryIntInElement(Milliseconds, context, "milliseconds");
        }

        /// <inheritdoc />
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // Unnamed object form, for array items or values with no property name of their own.
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <inheritdoc />
        public virtual void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType)
        {
            // Named-property form, for an MDuration held as a member of an enclosing object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDuration");
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Years, context, "years");
            ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Months, context, "months");
            ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Days, context, "days");
            ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Hours, context, "hours");
            ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Minutes, context, "minutes");
            ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Seconds, context, "seconds");
            ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Milliseconds, context, "milliseconds");
        }


        /// <inheritdoc />
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Reads properties up to this object's EndObject. Each handler must leave the reader
            // on its value's last token, so the Read below moves on to the next property.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // An unknown property name is skipped together with its whole value, and
                    // unlike the XML reader no warning is recorded.
                    if (ReadFromJSONElem(context) == false)
                        context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual Boolean ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token, Value holds the name, and the int helper is handed the
            // reader still on that name. Matching is case-sensitive, so a property spelled Years
            // with a capital Y would be skipped.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "years":
                    Years = JSONTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "months":
                    Months = JSONTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "days":
                    Days = JSONTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "hours":
                    Hours = JSONTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "minutes":
                    Minutes = JSONTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "seconds":
                    Seconds = JSONTools.ReadMandatoryIntInElement(context);
                    return (true);
                case "milliseconds":
                    Milliseconds = JSONTools.ReadMandatoryIntInElement(context);
                    return (true);
                default:
                    return (false);
            }
        }
    }
}
