/*
 * Reads and writes a search-result message whose Results field holds MDCObjectInfo entries,
 * extending MDCObjectSearchResultsBase for XML and JSON. Writing goes from the public WriteToXML
 * or WriteToJSON, which handle the outer element or object and the sdstype type marker, into
 * WriteToXMLElem or WriteToJSONElem. These write the base fields and then the "results" list.
 * Reading goes from ReadFromXML or ReadFromJSON, which loop over child elements or property names,
 * into the matching *Elem method. That method offers each name to the base class before trying
 * "results" here.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public  class MDCObjectSearchResultsInfo : MDCObjectSearchResultsBase
    {
        public MDCObjectSearchResultsInfo()
        {
            this.InitializeSpecificFields();
        }

         /// <summary>
         /// Written in list order as "result" children of "results" in XML, or as a JSON array
         /// named "results".
         /// </summary>
         public IList<MDCObjectInfo> Results = new List<MDCObjectInfo>();

        /// <summary>
        /// The base copies its fields first; Results is then rebuilt as a new list with the same
        /// items, so adding or removing items on the copy doesn't change the source's list.
        /// </summary>
        public MDCObjectSearchResultsInfo(MDCObjectSearchResultsInfo toCopy) : base(toCopy)
        {
            this.Results = new List<MDCObjectInfo>(toCopy.Results);
        }

        public override void Initialize()
        {
            // The base reset comes first, and then the reset for this class.
            base.Initialize();
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Direct children of the current element are one level deeper, for example depth 4 for
            // an opening tag at depth 3.
            int selfDepth = context.XmlTextReader.Depth + 1;

            // There is no content or end tag to consume on a self-closing element, so the method
            // returns without moving the reader.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do {
                context.XmlTextReader.Read();

                // Only elements at exactly selfDepth are dispatched, so nested content under an
                // unknown tag is read past without handling.
                if (context.XmlTextReader.Depth == selfDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The element name stays on the error bag's context stack until the warning
                    // below has been recorded, so the warning points at this tag.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if(!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < selfDepth)
                {
                    // Reached at this element's end tag, which is one level shallower than its
                    // children; the reader stays on that tag.
                    break;
                }
            } while (true);
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Names the base class claims never reach the switch; a false result tells ReadFromXML
            // to log the unknown tag.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            string tag_name = (context.XmlTextReader.Name);

            switch (tag_name)
            {
                case ("results"):
                    // The "result" children are read as MDCObjectInfo entries into Results.
                    ListTools<MDCObjectInfo>.ReadListInElement(this.Results, context, "result", typeof(MDCObjectInfo));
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
                context.XmlTextWriter.WriteStartElement("MDCObjectSearchResultsInfo");
            }

            // The marker lets the output record a runtime type that differs from the expected one.
            // It has to precede WriteToXMLElem, because attributes can't be written after child
            // content has started.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", (this.GetType().Name));
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // The base's fields precede "results" in the output; an empty Results list still
            // yields an empty "results" element.
            base.WriteToXMLElem(context);
            context.XmlTextWriter.WriteStartElement("results");
            foreach (MDCObjectInfo item in this.Results)
            {
                // With typeof(MDCObjectInfo) as the expected type, only entries of a different
                // runtime type get an sdstype attribute.
                item.WriteToXML(context, "result", typeof(MDCObjectInfo));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Produces a bare object, as needed for each array item in WriteToJSONElem; the named
            // overload below needs an enclosing object already open.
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
                context.JsonTextWriter.WritePropertyName("MDCObjectSearchResultsInfo");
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
            // The array is written even when Results is empty.
            context.JsonTextWriter.WritePropertyName("results");
            context.JsonTextWriter.WriteStartArray();
            foreach (MDCObjectInfo item in this.Results)
            {
                item.WriteToJSON(context, typeof(MDCObjectInfo));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // The reader must be inside this object. The loop stops at the first EndObject it
            // reaches, so each property's value must be consumed completely before Read moves on.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // An unknown property's entire value, however deeply nested, is passed
                        // over by Skip, so its own EndObject tokens can't stop the loop.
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

            // At a PropertyName token, Value holds the name being dispatched.
            string tag_name = (context.JsonTextReader.Value.ToString());

            switch (tag_name)
            {
                case ("results"):
                    ListTools<MDCObjectInfo>.ReadListInJsonElement(this.Results, context, "result", typeof(MDCObjectInfo));
                    return true;

                default:
                    return false;
            }
        }
    }
}
