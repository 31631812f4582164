/*
 * Converts a search-result message whose Results field is a list of MCode items to and from XML
 * and JSON, building on MDCObjectSearchResultsBase. Each format has a public method that writes or
 * reads the outer element or object and the optional sdstype marker. A protected *Elem step first
 * lets the base class handle its own fields and then handles the "results" list here. While
 * reading, each child element or property name goes through ReadFromXMLElem or ReadFromJSONElem.
 * Names that neither this class nor the base accepts are logged as a warning in XML and skipped in
 * JSON.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public  class MDCObjectSearchResultsId : MDCObjectSearchResultsBase
    {
        public MDCObjectSearchResultsId()
        {
            this.InitializeSpecificFields();
        }

         /// <summary>
         /// Kept in list order and written as one "result" child per item inside a "results"
         /// element in XML, or as a JSON array under "results".
         /// </summary>
         public IList<MCode> Results = new List<MCode>();

        /// <summary>
        /// The base copies its own fields, and Results becomes a new list holding the same items,
        /// so adding or removing items on the copy leaves the source's list unchanged.
        /// </summary>
        public MDCObjectSearchResultsId(MDCObjectSearchResultsId toCopy) : base(toCopy)
        {
            this.Results = new List<MCode>(toCopy.Results);
        }

        public override void Initialize()
        {
            // The base reset runs before this class's own step, so that step sees base fields that
            // are already reset.
            base.Initialize();
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields are the direct children of the current element, one level deeper: if the
            // opening tag is at depth 2, its fields are at depth 3.
            int selfDepth = context.XmlTextReader.Depth + 1;

            // A self-closing tag has no children and no end tag, so reading further would step
            // into the parent's content.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do {
                context.XmlTextReader.Read();

                // Only direct children are dispatched; nodes nested deeper inside an unknown
                // element match neither branch and are passed over.
                if (context.XmlTextReader.Depth == selfDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The tag name is pushed before the handler runs, so the warning below and any
                    // entry the handler adds are filed under this element's name.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if(!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < selfDepth)
                {
                    // Depth first falls below selfDepth at this element's own end tag, so the read
                    // stops with the reader on that tag.
                    break;
                }
            } while (true);
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base fields are tried first, and only names the base rejects reach the switch;
            // returning false makes ReadFromXML log the unknown-tag warning.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            string tag_name = (context.XmlTextReader.Name);

            switch (tag_name)
            {
                case ("results"):
                    // Each "result" child inside the element is read as an MCode into Results.
                    ListTools<MCode>.ReadListInElement(this.Results, context, "result", typeof(MCode));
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
                context.XmlTextWriter.WriteStartElement("MDCObjectSearchResultsId");
            }

            // The marker is added only when the caller expected some other type; with a null or
            // exactly matching defaultType it is left out. It must come before WriteToXMLElem,
            // because an XmlWriter accepts attributes only before the element's content.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", (this.GetType().Name));
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields are written first, so they come before "results" in the output; an empty
            // Results list still produces an empty "results" element.
            base.WriteToXMLElem(context);
            context.XmlTextWriter.WriteStartElement("results");
            foreach (MCode item in this.Results)
            {
                // Passing typeof(MCode) as the expected type means items of exactly that type get
                // no sdstype attribute.
                item.WriteToXML(context, "result", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Writes an unnamed object, as used for array items in WriteToJSONElem; the overload
            // below writes a property name first, so an enclosing object must already be open.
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
                context.JsonTextWriter.WritePropertyName("MDCObjectSearchResultsId");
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
            context.JsonTextWriter.WritePropertyName("results");
            // An empty Results list gives "results": [].
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode item in this.Results)
            {
                item.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Expects the reader to be inside this object and stops on the first EndObject it
            // lands on. Every property value must therefore be fully consumed, by the handler or
            // by Skip, before the next Read.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip on a property name moves past its whole value, including nested
                        // objects or arrays, so their EndObject tokens can't end the loop early.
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

            // On a PropertyName token, Value holds the property's name.
            string tag_name = (context.JsonTextReader.Value.ToString());

            switch (tag_name)
            {
                case ("results"):
                    ListTools<MCode>.ReadListInJsonElement(this.Results, context, "result", typeof(MCode));
                    return true;

                default:
                    return false;
            }
        }
    }
}
