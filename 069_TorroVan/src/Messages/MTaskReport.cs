/*
 * Extends a statistics report with four lists of MCode values and two optional dates, and converts
 * the object to and from XML and JSON. In XML each list is a wrapper element with one child per
 * code; in JSON it is an array property. Each list is read back through ListTools using the same
 * singular item tag that the writer uses. The readers loop over the children of one element or
 * object and dispatch names through ReadFromXMLElem or ReadFromJSONElem, which try the base class
 * first. The writers emit base fields, then the four lists in fixed order, then the two dates.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MTaskReport : MStatReport
    {
        /// <summary>
        /// The lists start empty and are only replaced by the copy constructor. Both writers
        /// iterate them directly, so a list set to null, or a null entry in a list, throws
        /// NullReferenceException during writing.
        /// </summary>
        public IList<MCode> Operators = new List<MCode>();
        public IList<MCode> Creators = new List<MCode>();
        public IList<MCode> Supervisors = new List<MCode>();
        public IList<MCode> Types = new List<MCode>();
        /// <summary>
        /// Either date may be null on its own; the optional-date helpers handle reading and writing
        /// them.
        /// </summary>
        public DateTime? BeginDate;
        public DateTime? EndDate;

        //MTaskReport
        public MTaskReport() : base()
        {
            InitializeSpecificFields();
        }

        public MTaskReport(MTaskReport toCopy)
            : base(toCopy)
        {
            // Each list is a new List holding the same MCode references. Adding or removing
            // entries in the copy leaves toCopy's list unchanged, but changes made inside a shared
            // MCode show in both. A null list in toCopy makes the List constructor throw
            // ArgumentNullException.
            Operators = new List<MCode>(toCopy.Operators);
            Creators = new List<MCode>(toCopy.Creators);
            Supervisors = new List<MCode>(toCopy.Supervisors);
            Types = new List<MCode>(toCopy.Types);
            // DateTime? is a value type, so both dates are copied outright.
            BeginDate = toCopy.BeginDate;
            EndDate = toCopy.EndDate;
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        /// <summary>
        /// Sets nothing, so Initialize does not clear the four lists or reset the dates.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Children are read at one level below this element. Deeper nodes, such as the items
            // inside a list wrapper that was not consumed, are passed over until the reader
            // returns above this level.
            int localDepth = context.XmlTextReader.Depth + 1;
            // A self-closing report has no end tag, so the method returns at once and the fields
            // keep their current values.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == localDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // Unknown tags are logged as warnings under their own name instead of stopping
                    // the read.
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < localDepth)
                    break;
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context))
                return true;
            string lName = context.XmlTextReader.Name;
            switch (lName)
            {
                case "operators":
                    // Reading fills the field's existing list instance. The item tag "operator"
                    // matches the tag WriteToXMLElem uses for each entry in operators, and the
                    // other three lists pair their tags the same way.
                    ListTools<MCode>.ReadListInElement(Operators, context, "operator", typeof(MCode));
                    break;
                case "creators":
                    ListTools<MCode>.ReadListInElement(Creators, context, "creator", typeof(MCode));
                    break;
                case "supervisors":
                    ListTools<MCode>.ReadListInElement(Supervisors, context, "supervisor", typeof(MCode));
                    break;
                case "types":
                    ListTools<MCode>.ReadListInElement(Types, context, "type", typeof(MCode));
                    break;
                case "beginDate":
                    // Dates go through the optional-date helper, so the field stays nullable on
                    // read as it is on write.
                    BeginDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    break;
                case "endDate":
                    EndDate = XMLTools.ReadOptionalDateTimeInElement(context);
                    break;
                default:
                    return false;
            }
            return true;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MTaskReport");
            }
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            // The wrapper is written even when the list is empty; a start tag closed at once
            // produces a self-closing element such as <operators />.
            context.XmlTextWriter.WriteStartElement("operators");
            foreach(MCode operatorCode in Operators)
            {
                // Each entry is written under the singular item tag with MCode as the default
                // type. An sdstype attribute appears only for entries whose type is an MCode
                // subclass.
                operatorCode.WriteToXML(context, "operator", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("creators");
            foreach(MCode creator in Creators)
            {
                creator.WriteToXML(context, "creator", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("supervisors");
            foreach(MCode supervisor in Supervisors)
            {
                supervisor.WriteToXML(context, "supervisor", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("types");
            foreach(MCode typeCode in Types)
            {
                typeCode.WriteToXML(context, "type", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            // Both dates come after all four lists, keeping the output order fixed. The reader
            // matches by name and does not depend on that order.
            XMLTools.WriteOptionalDateTimeInElement(BeginDate, context, "beginDate");
            XMLTools.WriteOptionalDateTimeInElement(EndDate, context, "endDate");
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            // Writes an unnamed object; the overload below writes the property name first.
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MTaskReport");
            }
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
            // Each list becomes a JSON array. Its items use the WriteToJSON overload that takes no
            // property name, because array elements have no name.
            context.JsonTextWriter.WritePropertyName("operators");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode operatorCode in Operators)
            {
                operatorCode.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("creators");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode creator in Creators)
            {
                creator.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("supervisors");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode supervisor in Supervisors)
            {
                supervisor.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("types");
            context.JsonTextWriter.WriteStartArray();
            foreach(MCode typeCode in Types)
            {
                typeCode.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            // The dates follow the arrays, as in the XML writer, and use the JSON optional-date
            // helper.
            JSONTools.WriteOptionalDateTimeInElement(BeginDate, context, "beginDate");
            JSONTools.WriteOptionalDateTimeInElement(EndDate, context, "endDate");
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop ends at the first EndObject it lands on. The array and date readers must
            // therefore leave the reader at the end of their own values.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // A property rejected by both this class and the base is skipped along with its
                // entire value.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            } //end of while
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            string name = context.JsonTextReader.Value.ToString();
            switch (name)
            {
                case "operators":
                    // The list reader receives the reader while it is still on the property name.
                    // The single-object fields in the other message classes call Read first, but
                    // no Read is made here.
                    ListTools<MCode>.ReadListInJsonElement(Operators, context, "operator", typeof(MCode));
                    break;
                case "creators":
                    ListTools<MCode>.ReadListInJsonElement(Creators, context, "creator", typeof(MCode));
                    break;
                case "supervisors":
                    ListTools<MCode>.ReadListInJsonElement(Supervisors, context, "supervisor", typeof(MCode));
                    break;
                case "types":
                    ListTools<MCode>.ReadListInJsonElement(Types, context, "type", typeof(MCode));
                    break;
                case "beginDate":
                    // No Read comes before the date helper either; it also starts on the property
                    // name.
                    BeginDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    break;
                case "endDate":
                    EndDate = JSONTools.ReadOptionalDateTimeInElement(context);
                    break;
                default:
                    return false;
            }
            return true;
        }
    }
}
