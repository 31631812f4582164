/*
 * Handles search results made of MDCObjectShortInfo entries, adding a "results" list to the fields
 * of MDCObjectSearchResultsBase for XML and JSON. The public write methods open an element or
 * object and add sdstype when the actual class is not the expected one. They then call the
 * protected *Elem method, which writes the base fields before the list. The public read methods
 * loop over the children of the current element or object and hand each name to the *Elem method.
 * Names unknown both to the base class and to this class end up as an error-bag warning in XML and
 * are skipped in JSON.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public  class MDCObjectSearchResultsShortInfo : MDCObjectSearchResultsBase
    {
        public MDCObjectSearchResultsShortInfo()
        {
            this.InitializeSpecificFields();
        }

         /// <summary>
         /// In XML each entry becomes a "result" element inside "results"; in JSON the entries form
         /// the "results" array, in the same order.
         /// </summary>
         public IList<MDCObjectShortInfo> Results = new List<MDCObjectShortInfo>();

        /// <summary>
        /// The copy's Results is a separate new list filled with the source's items, so adding or
        /// removing items later affects only one of the two.
        /// </summary>
        public MDCObjectSearchResultsShortInfo(MDCObjectSearchResultsShortInfo toCopy) : base(toCopy)
        {
            this.Results = new List<MDCObjectShortInfo>(toCopy.Results);
        }

        public override void Initialize()
        {
            // This class's reset step runs after the base has reset its own fields.
            base.Initialize();
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Field elements are direct children, one level below the current tag: an opening tag
            // at depth 0 puts them at depth 1.
            int selfDepth = context.XmlTextReader.Depth + 1;

            // A self-closing tag has no children and no end tag to stop at, so reading is skipped.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do {
                context.XmlTextReader.Read();

                // Anything deeper than the direct children, such as the inside of an unrecognised
                // element, is passed over by later Read calls.
                if (context.XmlTextReader.Depth == selfDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Entries added while this element is handled, including the unknown-tag
                    // warning, are tagged with its name until the context is popped.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if(!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < selfDepth)
                {
                    // Only this element's end tag has a depth below selfDepth, so the loop ends
                    // there with the reader on that tag.
                    break;
                }
            } while (true);
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base class gets each name first; only names it rejects reach the switch, and
            // false here leads to the warning in ReadFromXML.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            string tag_name = (context.XmlTextReader.Name);

            switch (tag_name)
            {
                case ("results"):
                    // The "result" children are read as MDCObjectShortInfo entries into Results.
                    ListTools<MDCObjectShortInfo>.ReadListInElement(this.Results, context, "result", typeof(MDCObjectShortInfo));
                    return true;

                default:
                    return false;
            }
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MDCObjectSearchResultsShortInfo");
            }

            // When the caller's expected type is null or equals the runtime type, no marker is
            // written. Otherwise the attribute must go out now, before any child content is
            // written.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", (this.GetType().Name));
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // The base properties appear before the "results" element, which is written even when
            // empty.
            base.WriteToXMLElem(context);
            context.XmlTextWriter.WriteStartElement("results");
            foreach (MDCObjectShortInfo item in this.Results)
            {
                // Entries of exactly MDCObjectShortInfo match the expected type and get no sdstype
                // marker.
                item.WriteToXML(context, "result", typeof(MDCObjectShortInfo));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Writes an unnamed object, which is the form used for array items; the overload
            // taking rootTagOverride emits a property name first and so belongs inside an open
            // object.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue((this.GetType().Name));
            }

            this.WriteToJSONElem(context);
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
                context.JsonTextWriter.WritePropertyName("MDCObjectSearchResultsShortInfo");
            }
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue((this.GetType().Name));
            }
            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            // Written after the base properties; an empty list gives an empty array.
            context.JsonTextWriter.WritePropertyName("results");
            context.JsonTextWriter.WriteStartArray();
            foreach (MDCObjectShortInfo item in this.Results)
            {
                item.WriteToJSON(context, typeof(MDCObjectShortInfo));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Expects the reader inside this object and ends at the first EndObject token it sees,
            // so every value has to be consumed completely by its handler or by Skip.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip on a property name passes over the whole value, nested containers
                        // included.
                        context.JsonTextReader.Skip();
                    }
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

            // For a PropertyName token, Value is the property name, which the switch matches.
            string tag_name = (context.JsonTextReader.Value.ToString());

            switch (tag_name)
            {
                case ("results"):
                    ListTools<MDCObjectShortInfo>.ReadListInJsonElement(this.Results, context, "result", typeof(MDCObjectShortInfo));
                    return true;

                default:
                    return false;
            }
        }
    }
}
