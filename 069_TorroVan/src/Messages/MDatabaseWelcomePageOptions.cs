/*
 * Carries sixteen boolean settings and moves them to and from XML and JSON, with one child element
 * or property per field. The XML reader walks the children of the current element and hands each
 * one to ReadFromXMLElem, which maps a tag name to the field it sets; the JSON reader does the
 * same for property names through ReadFromJSONElem. Each writer emits all sixteen flags in
 * declaration order, under the field name with a lowercase first letter, so HideSearchesPanel
 * travels as hideSearchesPanel. A flag missing from the input keeps the value it had before
 * reading, which is false on a new instance. A new flag must be added to the copy constructor and
 * to all four per-field methods, under matching names.
 */
using System;
using System.Xml;

using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MDatabaseWelcomePageOptions : IMessage
    {
        /// <summary>
        /// Its name does not follow the Hide pattern of the other fields, but it is stored, copied
        /// and serialised exactly like them.
        /// </summary>
        public bool FilterPanelsOnUpdateRight;

        /// <summary>
        /// Like every flag here it starts false, because no field has an initializer and
        /// InitializeSpecificFields sets nothing.
        /// </summary>
        public bool HideMainDocumentTreePanel;

        public bool HideSearchesPanel;

        public bool HidePersonalSearchesEntry;

        public bool HidePredefinedSearchesEntry;

        public bool HideFullTextSearchEntry;

        public bool HideSearchOnLabelEntry;

        public bool HideQuickSearchEntry;

        public bool HideBrowseEntry;

        public bool HidePersonalPanel;

        public bool HideWorkOnObjectsPanel;

        public bool HideTasksPanel;

        public bool HideAdminPanel;

        public bool HideConfigurationPanel;

        public bool HideSecurityPanel;

        public bool HideMonitoringPanel;

        public MDatabaseWelcomePageOptions() { InitializeSpecificFields(); }
        /// <summary>
        /// Copies the sixteen flags one by one; they are plain values, so the new instance does not
        /// depend on the source. A flag missing from this list would come out false in every copy.
        /// </summary>
        public MDatabaseWelcomePageOptions(MDatabaseWelcomePageOptions toCopy)
        {
            FilterPanelsOnUpdateRight = toCopy.FilterPanelsOnUpdateRight;
            HideMainDocumentTreePanel = toCopy.HideMainDocumentTreePanel;
            HideSearchesPanel = toCopy.HideSearchesPanel;
            HidePersonalSearchesEntry = toCopy.HidePersonalSearchesEntry;
            HidePredefinedSearchesEntry = toCopy.HidePredefinedSearchesEntry;
            HideFullTextSearchEntry = toCopy.HideFullTextSearchEntry;
            HideSearchOnLabelEntry = toCopy.HideSearchOnLabelEntry;
            HideQuickSearchEntry = toCopy.HideQuickSearchEntry;
            HideBrowseEntry = toCopy.HideBrowseEntry;
            HidePersonalPanel = toCopy.HidePersonalPanel;
            HideWorkOnObjectsPanel = toCopy.HideWorkOnObjectsPanel;
            HideTasksPanel = toCopy.HideTasksPanel;
            HideAdminPanel = toCopy.HideAdminPanel;
            HideConfigurationPanel = toCopy.HideConfigurationPanel;
            HideSecurityPanel = toCopy.HideSecurityPanel;
            HideMonitoringPanel = toCopy.HideMonitoringPanel;
        }
        /// <summary>
        /// Virtual hook; here it only calls InitializeSpecificFields, whose body is empty, so
        /// calling it does not reset any flag to false.
        /// </summary>
        public virtual void Initialize() { InitializeSpecificFields(); }
        private void InitializeSpecificFields() { }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Children of the current element are one level deeper, so only elements at exactly
            // this depth are treated as flags, and content nested inside an unknown tag is stepped
            // over.
            int depth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag, and every flag keeps its
            // value. Returning here keeps the reader on the element instead of moving one node
            // past it.
            if (context.XmlTextReader.IsEmptyElement) { return; }
            while (true)
            {
                context.XmlTextReader.Read();
                // The loop stops at the first node above the child depth, normally this element's
                // end tag, and leaves the reader there for the caller to continue.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that warnings from the boolean reader, or the
                    // unknown-tag warning below, name the element. The pop after dispatch keeps
                    // pushes and pops balanced.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unrecognised tag produces a warning and does not stop the read. This
                    // includes a tag that differs only in case, such as HideAdminPanel.
                    if (!ReadFromXMLElem(context)) { context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read"); }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth) { break; }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // Each case assigns without condition, so if a tag appears twice the later value wins.
            switch (context.XmlTextReader.Name)
            {
                case "filterPanelsOnUpdateRight": FilterPanelsOnUpdateRight = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideMainDocumentTreePanel": HideMainDocumentTreePanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideSearchesPanel": HideSearchesPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hidePersonalSearchesEntry": HidePersonalSearchesEntry = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hidePredefinedSearchesEntry": HidePredefinedSearchesEntry = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideFullTextSearchEntry": HideFullTextSearchEntry = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideSearchOnLabelEntry": HideSearchOnLabelEntry = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideQuickSearchEntry": HideQuickSearchEntry = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideBrowseEntry": HideBrowseEntry = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hidePersonalPanel": HidePersonalPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideWorkOnObjectsPanel": HideWorkOnObjectsPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideTasksPanel": HideTasksPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideAdminPanel": HideAdminPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideConfigurationPanel": HideConfigurationPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideSecurityPanel": HideSecurityPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                case "hideMonitoringPanel": HideMonitoringPanel = XMLTools.ReadMandatoryBoolInElement(context); return true;
                default: return false;
            }
        }

        /// <summary>
        /// The element takes the name rootTagOverride when one is given, and the class name
        /// otherwise.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride = null, Type defaultType = null)
        {
            if (rootTagOverride != null) { context.XmlTextWriter.WriteStartElement(rootTagOverride); }
            else { context.XmlTextWriter.WriteStartElement("MDatabaseWelcomePageOptions"); }
            // The sdstype attribute is added only when a defaultType is passed and differs from
            // the runtime type. A plain MDatabaseWelcomePageOptions written with its own type as
            // defaultType gets no attribute; a subclass instance gets its short class name.
            if (defaultType != null && !defaultType.Equals(GetType())) { context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name); }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// All sixteen flags are written every time, false ones included, so the output never
        /// relies on the reader's rule for missing tags. The order is fixed here, but the readers
        /// match by name and accept any order.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMandatoryBoolInElement(FilterPanelsOnUpdateRight, context, "filterPanelsOnUpdateRight");
            XMLTools.WriteMandatoryBoolInElement(HideMainDocumentTreePanel, context, "hideMainDocumentTreePanel");
            XMLTools.WriteMandatoryBoolInElement(HideSearchesPanel, context, "hideSearchesPanel");
            XMLTools.WriteMandatoryBoolInElement(HidePersonalSearchesEntry, context, "hidePersonalSearchesEntry");
            XMLTools.WriteMandatoryBoolInElement(HidePredefinedSearchesEntry, context, "hidePredefinedSearchesEntry");
            XMLTools.WriteMandatoryBoolInElement(HideFullTextSearchEntry, context, "hideFullTextSearchEntry");
            XMLTools.WriteMandatoryBoolInElement(HideSearchOnLabelEntry, context, "hideSearchOnLabelEntry");
            XMLTools.WriteMandatoryBoolInElement(HideQuickSearchEntry, context, "hideQuickSearchEntry");
            XMLTools.WriteMandatoryBoolInElement(HideBrowseEntry, context, "hideBrowseEntry");
            XMLTools.WriteMandatoryBoolInElement(HidePersonalPanel, context, "hidePersonalPanel");
            XMLTools.WriteMandatoryBoolInElement(HideWorkOnObjectsPanel, context, "hideWorkOnObjectsPanel");
            XMLTools.WriteMandatoryBoolInElement(HideTasksPanel, context, "hideTasksPanel");
            XMLTools.WriteMandatoryBoolInElement(HideAdminPanel, context, "hideAdminPanel");
            XMLTools.WriteMandatoryBoolInElement(HideConfigurationPanel, context, "hideConfigurationPanel");
            XMLTools.WriteMandatoryBoolInElement(HideSecurityPanel, context, "hideSecurityPanel");
            XMLTools.WriteMandatoryBoolInElement(HideMonitoringPanel, context, "hideMonitoringPanel");
        }

        /// <summary>
        /// Writes the flags as an unnamed object, the form needed where no property name comes
        /// before it, such as an array entry.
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
        /// <summary>
        /// Writes a property named after rootTagOverride, or after the class name, followed by the
        /// object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType = null)
        {
            if (rootTagOverride != null) { context.JsonTextWriter.WritePropertyName(rootTagOverride); }
            else { context.JsonTextWriter.WritePropertyName("MDatabaseWelcomePageOptions"); }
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
        /// The property names match the XML tag names. Keep them matching on any rename, since each
        /// reader recognises only the names in its own switch.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMandatoryBoolInElement(FilterPanelsOnUpdateRight, context, "filterPanelsOnUpdateRight");
            JSONTools.WriteMandatoryBoolInElement(HideMainDocumentTreePanel, context, "hideMainDocumentTreePanel");
            JSONTools.WriteMandatoryBoolInElement(HideSearchesPanel, context, "hideSearchesPanel");
            JSONTools.WriteMandatoryBoolInElement(HidePersonalSearchesEntry, context, "hidePersonalSearchesEntry");
            JSONTools.WriteMandatoryBoolInElement(HidePredefinedSearchesEntry, context, "hidePredefinedSearchesEntry");
            JSONTools.WriteMandatoryBoolInElement(HideFullTextSearchEntry, context, "hideFullTextSearchEntry");
            JSONTools.WriteMandatoryBoolInElement(HideSearchOnLabelEntry, context, "hideSearchOnLabelEntry");
            JSONTools.WriteMandatoryBoolInElement(HideQuickSearchEntry, context, "hideQuickSearchEntry");
            JSONTools.WriteMandatoryBoolInElement(HideBrowseEntry, context, "hideBrowseEntry");
            JSONTools.WriteMandatoryBoolInElement(HidePersonalPanel, context, "hidePersonalPanel");
            JSONTools.WriteMandatoryBoolInElement(HideWorkOnObjectsPanel, context, "hideWorkOnObjectsPanel");
            JSONTools.WriteMandatoryBoolInElement(HideTasksPanel, context, "hideTasksPanel");
            JSONTools.WriteMandatoryBoolInElement(HideAdminPanel, context, "hideAdminPanel");
            JSONTools.WriteMandatoryBoolInElement(HideConfigurationPanel, context, "hideConfigurationPanel");
            JSONTools.WriteMandatoryBoolInElement(HideSecurityPanel, context, "hideSecurityPanel");
            JSONTools.WriteMandatoryBoolInElement(HideMonitoringPanel, context, "hideMonitoringPanel");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Must be called with the reader on this object's StartObject or on one of its
            // properties. It returns with the reader on this object's EndObject.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // For an unknown property, the value is skipped so that the next Read lands on a
                // property name or on the closing EndObject. The boolean reader is expected to
                // leave the reader on the value it consumed, for the same reason.
                if ((context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) && (!ReadFromJSONElem(context))) { context.JsonTextReader.Skip(); }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Value holds the text of the current property-name token. Matching is case-sensitive,
            // so a property such as HideAdminPanel is skipped without any warning, unlike in the
            // XML reader.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "filterPanelsOnUpdateRight": FilterPanelsOnUpdateRight = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideMainDocumentTreePanel": HideMainDocumentTreePanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideSearchesPanel": HideSearchesPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hidePersonalSearchesEntry": HidePersonalSearchesEntry = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hidePredefinedSearchesEntry": HidePredefinedSearchesEntry = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideFullTextSearchEntry": HideFullTextSearchEntry = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideSearchOnLabelEntry": HideSearchOnLabelEntry = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideQuickSearchEntry": HideQuickSearchEntry = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideBrowseEntry": HideBrowseEntry = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hidePersonalPanel": HidePersonalPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideWorkOnObjectsPanel": HideWorkOnObjectsPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideTasksPanel": HideTasksPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideAdminPanel": HideAdminPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideConfigurationPanel": HideConfigurationPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideSecurityPanel": HideSecurityPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                case "hideMonitoringPanel": HideMonitoringPanel = JSONTools.ReadMandatoryBoolInElement(context); return true;
                default: return false;
            }
        }

    }
}
