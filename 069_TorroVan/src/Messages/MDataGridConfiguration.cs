/*
 * Holds a grid setup, made of two lists of MCode items, a list of sort options and a tooltip flag,
 * and moves it to and from XML and JSON. Each format has a public entry point that handles the
 * enclosing element or object, and a protected per-field method that subclasses can override to
 * add fields. The readers dispatch on the child tag or property name, so field order in the input
 * does not matter. The writers emit every field, and an empty list still gets its wrapper or
 * array. A new field must be added to the copy constructor and to all four per-field methods.
 */
using System;
using System.Collections.Generic;
using System.Xml;

using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MDataGridConfiguration : IMessage
    {
        public IList<MCode> ColumnsConfiguration = new List<MCode>();

        public IList<MDCObjectSortOption> SortOptions = new List<MDCObjectSortOption>();

        public bool DisplayTooltip;

        public IList<MCode> TooltipConfiguration = new List<MCode>();

        public MDataGridConfiguration() { InitializeSpecificFields(); }
        /// <summary>
        /// Gives the copy its own list objects that hold the source's elements, so adding or
        /// removing entries on one instance leaves the other's lists unchanged; the elements
        /// themselves are not cloned here.
        /// </summary>
        public MDataGridConfiguration(MDataGridConfiguration toCopy)
        {
            ColumnsConfiguration = new List<MCode>(toCopy.ColumnsConfiguration);
            SortOptions = new List<MDCObjectSortOption>(toCopy.SortOptions);
            DisplayTooltip = toCopy.DisplayTooltip;
            TooltipConfiguration = new List<MCode>(toCopy.TooltipConfiguration);
        }
        /// <summary>
        /// Virtual hook for subclasses; here it calls InitializeSpecificFields, whose body is
        /// empty, so no field is reset.
        /// </summary>
        public virtual void Initialize() { InitializeSpecificFields(); }
        private void InitializeSpecificFields() { }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Child elements sit one level below the element the reader is on, so only nodes at
            // this depth are dispatched. Deeper nodes, such as the content of an unrecognised tag,
            // are passed over by the loop.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag; without this return the loop
            // would move one node past the element before stopping.
            if (context.XmlTextReader.IsEmptyElement) { return; }
            while (true)
            {
                context.XmlTextReader.Read();
                // The loop ends on the first node shallower than the children, normally this
                // element's end tag, and leaves the reader there for the caller.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the tag name before dispatch and popping it after lets any warning
                    // raised by the field reader, or the unknown-tag warning, carry this tag in
                    // its context.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context)) { context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read"); }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth) { break; }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "columnsConfiguration": ListTools<MCode>.ReadListInElement(ColumnsConfiguration, context, "columnConfiguration", typeof(MCode)); return true;
                case "sortOptions": ListTools<MDCObjectSortOption>.ReadListInElement(SortOptions, context, "sortOption", typeof(MDCObjectSortOption)); return true;
                case "displayTooltip": DisplayTooltip = XMLTools.ReadMandatoryBoolInElement(context); return true;
                // Each item uses the container's own name as its tag, unlike the singular item
                // names of the other two lists. WriteToXMLElem uses the same names, so a rename
                // must be made in both methods.
                case "tooltipConfiguration": ListTools<MCode>.ReadListInElement(TooltipConfiguration, context, "tooltipConfiguration", typeof(MCode)); return true;
                default: return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
        {
            if (rootTagOverride != null) { context.XmlTextWriter.WriteStartElement(rootTagOverride); }
            else { context.XmlTextWriter.WriteStartElement("MDataGridConfiguration"); }
            // The sdstype attribute is written only when the caller names an expected type and the
            // runtime type differs. For example, a subclass instance written with defaultType
            // typeof(MDataGridConfiguration) gets its short class name, without namespace, as the
            // value.
            if (defaultType != null && !defaultType.Equals(GetType())) { context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name); }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Each list gets a wrapper element even when it is empty, so an empty list is written
            // as an empty wrapper and not as a missing tag.
            context.XmlTextWriter.WriteStartElement("columnsConfiguration");
            foreach (MCode item in ColumnsConfiguration) { item.WriteToXML(context, "columnConfiguration", typeof(MCode)); };
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("sortOptions");
            foreach (MDCObjectSortOption item in SortOptions) { item.WriteToXML(context, "sortOption", typeof(MDCObjectSortOption)); };
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMandatoryBoolInElement(DisplayTooltip, context, "displayTooltip");
            context.XmlTextWriter.WriteStartElement("tooltipConfiguration");
            foreach (MCode item in TooltipConfiguration) { item.WriteToXML(context, "tooltipConfiguration", typeof(MCode)); };
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object, as array entries need. The list items below reach this
        /// overload because typeof yields a Type and not a string.
        /// </summary>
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
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType = null)
        {
            if (rootTagOverride != null) { context.JsonTextWriter.WritePropertyName(rootTagOverride); }
            else { context.JsonTextWriter.WritePropertyName("MDataGridConfiguration"); }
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
            context.JsonTextWriter.WritePropertyName("columnsConfiguration");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode item in ColumnsConfiguration) { item.WriteToJSON(context, typeof(MCode)); };
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("sortOptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MDCObjectSortOption item in SortOptions) { item.WriteToJSON(context, typeof(MDCObjectSortOption)); };
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMandatoryBoolInElement(DisplayTooltip, context, "displayTooltip");
            context.JsonTextWriter.WritePropertyName("tooltipConfiguration");
            context.JsonTextWriter.WriteStartArray();
            foreach (MCode item in TooltipConfiguration) { item.WriteToJSON(context, typeof(MCode)); };
            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Runs until the EndObject that closes this object and stops on it. Nested EndObject
            // tokens never reach this check, because values are consumed by the field readers or
            // by Skip.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // For an unrecognised property, Skip passes over the property's value, so the
                // following Read lands on the next property or on the closing EndObject.
                // Recognised properties rely on their readers leaving the reader on the last token
                // of the value.
                if ((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) && (!ReadFromJSONElem(context))) { context.JsonTextReader.Skip(); }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // On a property-name token, Value holds the name's text. The match is case-sensitive,
            // so a differently cased name falls to default and is skipped.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "columnsConfiguration": ListTools<MCode>.ReadListInJsonElement(ColumnsConfiguration, context, "columnConfiguration", typeof(MCode)); return true;
                case "sortOptions": ListTools<MDCObjectSortOption>.ReadListInJsonElement(SortOptions, context, "sortOption", typeof(MDCObjectSortOption)); return true;
                case "displayTooltip": DisplayTooltip = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "tooltipConfiguration": ListTools<MCode>.ReadListInJsonElement(TooltipConfiguration, context, "tooltipConfiguration", typeof(MCode)); return true;
                default: return false;
            }
        }

    }
}
