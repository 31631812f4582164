/*
 * Carries search results as a list of MDCObjectIndexCardInfo entries on top of
 * MDCObjectSearchResultsBase, and converts them to and from XML and JSON. The public WriteToXML
 * and WriteToJSON methods open the element or object, add an sdstype marker when the runtime type
 * differs from the expected one, and then call the protected *Elem step. That step writes the base
 * fields followed by the "results" list. Reading works the other way: ReadFromXML and ReadFromJSON
 * walk the child elements or properties and pass each name first to the base and then to this
 * class's switch.
 */
using System;
using System.Collections.Generic;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public  class MDCObjectSearchResultsIndexCardInfo : MDCObjectSearchResultsBase
    {
        public MDCObjectSearchResultsIndexCardInfo()
        {
            this.InitializeSpecificFields();
        }

         /// <summary>
         /// Serialized as "result" items under "results" in XML and as an array named "results" in
         /// JSON, in list order.
         /// </summary>
         public IList<MDCObjectIndexCardInfo> Results = new List<MDCObjectIndexCardInfo>();

        /// <summary>
        /// The copy gets its own new list with the source's items, so later changes to either
        /// list's membership don't affect the other.
        /// </summary>
        public MDCObjectSearchResultsIndexCardInfo(MDCObjectSearchResultsIndexCardInfo toCopy) : base(toCopy)
        {
            this.Results = new List<MDCObjectIndexCardInfo>(toCopy.Results);
        }

        public override void Initialize()
        {
            // Order matters: base fields are reset before this class's own reset step runs.
            base.Initialize();
            InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Child elements sit one level below the current tag; an opening tag at depth 1 gives
            // selfDepth 2.
            int selfDepth = context.XmlTextReader.Depth + 1;

            // An element written as <tag/> has nothing to read and no closing tag, so the reader
            // is left where it is.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do {
                context.XmlTextReader.Read();

                // Nodes deeper than selfDepth, such as the contents of an unknown element, match
                // neither branch and are skipped by the next Read.
                if (context.XmlTextReader.Depth == selfDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // While the handler runs, entries added to the error bag carry this element's
                    // name as context; the context is popped only after the warning has been
                    // added.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if(!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < selfDepth)
                {
                    // The end tag of this element is at selfDepth - 1, which ends the loop with
                    // the reader on it.
                    break;
                }
            } while (true);
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base class sees each tag first; the switch only gets names it rejected, and
            // false from here becomes an "Unknown tag read" warning.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            string tag_name = (context.XmlTextReader.Name);

            switch (tag_name)
            {
                case ("results"):
                    // The "result" children of this element are read as MDCObjectIndexCardInfo
                    // entries into Results.
                    ListTools<MDCObjectIndexCardInfo>.ReadListInElement(this.Results, context, "result", typeof(MDCObjectIndexCardInfo));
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
                context.XmlTextWriter.WriteStartElement("MDCObjectSearchResultsIndexCardInfo");
            }

            // sdstype names the runtime class when it differs from defaultType; it is written here
            // because XmlWriter allows attributes only before child content.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", (this.GetType().Name));
            }

            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields come out before "results"; with no entries the element is written empty.
            base.WriteToXMLElem(context);
            context.XmlTextWriter.WriteStartElement("results");
            foreach (MDCObjectIndexCardInfo item in this.Results)
            {
                // Entries whose type is exactly MDCObjectIndexCardInfo match the expected type and
                // get no sdstype marker.
                item.WriteToXML(context, "result", typeof(MDCObjectIndexCardInfo));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // Used where no property name is needed, as for array items; the rootTagOverride
            // overload writes a property name and so must sit inside an open object.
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
                context.JsonTextWriter.WritePropertyName("MDCObjectSearchResultsIndexCardInfo");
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
            // Mirrors the XML layout: base properties, then a "results" array that may be empty.
            context.JsonTextWriter.WritePropertyName("results");
            context.JsonTextWriter.WriteStartArray();
            foreach (MDCObjectIndexCardInfo item in this.Results)
            {
                item.WriteToJSON(context, typeof(MDCObjectIndexCardInfo));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // The reader must start inside this object. The loop ends at the first EndObject it
            // reaches, so any value left half-read would end it too early.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip moves past an unknown property's whole value, including nested
                        // arrays or objects.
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

            // On a PropertyName token, Value is the property name, which is matched against the
            // known names.
            string tag_name = (context.JsonTextReader.Value.ToString());

            switch (tag_name)
            {
                case ("results"):
                    ListTools<MDCObjectIndexCardInfo>.ReadListInJsonElement(this.Results, context, "result", typeof(MDCObjectIndexCardInfo));
                    return true;

                default:
                    return false;
            }
        }
    }
}
