/*
 * Describes an XML import format, made of an optional XSLT string, an XPath and an ordered list of
 * named variables, and converts it to and from XML and JSON. The base class reads and writes its
 * own fields first, then this class handles its three. The variable list is written as a
 * "variables" wrapper holding one "variable" element per item, or as a JSON array of bare objects.
 * On reading, the existing Variables list is passed to the list helpers together with the item tag
 * and item type.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// Extends MImportFormat with transformation and extraction settings, overriding each of the
    /// base class's copy, reset, read and write hooks for them.
    /// </summary>
    [Serializable]
    public class MImportXMLFormat : MImportFormat
    {
        public String Xslt;
        public String Xpath;
        /// <summary>
        /// Starts as an empty list, so a new instance can be written at once: the writers iterate
        /// this list directly and emit an empty wrapper.
        /// </summary>
        public IList<MImportXMLFormatVariable> Variables = new List<MImportXMLFormatVariable>();
        
        public MImportXMLFormat() : base()
        {
            InitializeSpecificFields();
        }
        
        /// <summary>
        /// Variables gets a new list holding the same item objects. Adding or removing items in the
        /// copy leaves the source's list alone, but editing a shared MImportXMLFormatVariable
        /// changes both.
        /// </summary>
        public MImportXMLFormat(MImportXMLFormat toCopy) : base(toCopy)
        {
            Xslt = toCopy.Xslt;
            Xpath = toCopy.Xpath;
            Variables = new List<MImportXMLFormatVariable>(toCopy.Variables);
        }
        
        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }
        
        private void InitializeSpecificFields()
        {
        }
        
        /// <summary>
        /// Uses the same child-element loop as the other messages: elements one level down are
        /// dispatched, deeper nodes are passed over, and the element's end tag stops it.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            int messageDepth = context.XmlTextReader.Depth+1;
            if (context.XmlTextReader.IsEmptyElement) return;
            while(true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == messageDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                    continue;
                }
                if (context.XmlTextReader.Depth < messageDepth)
                    break;
            }
        }
        
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            if (base.ReadFromXMLElem(context)) return true;
            switch(context.XmlTextReader.Name)
            {
                case "xslt":
                    // Xslt uses the optional reader and Xpath the mandatory one, matching the
                    // helpers used when the two are written.
                    Xslt = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "xpath":
                    Xpath = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "variables":
                    // The list helper receives the item tag "variable" and the item type, the same
                    // names and type WriteToXMLElem uses, so a written list reads back item by
                    // item.
                    ListTools<MImportXMLFormatVariable>.ReadListInElement(Variables, context, "variable", typeof(MImportXMLFormatVariable));
                    return true;
            }
            return false;
        }
        
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MImportXMLFormat");
            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteOptionalStringInElement(Xslt, context, "xslt");
            XMLTools.WriteMandatoryStringInElement(Xpath, context, "xpath");
            // The wrapper is written even for an empty list, so the output always contains a
            // "variables" element, with no children in that case.
            context.XmlTextWriter.WriteStartElement("variables");
            foreach (MImportXMLFormatVariable listitem in Variables)
            {
                // Each item is written under the tag "variable" with MImportXMLFormatVariable as
                // the expected type, so a subclass item gets an sdstype attribute naming its
                // class.
                listitem.WriteToXML(context, "variable", typeof(MImportXMLFormatVariable));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MImportXMLFormat");
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        
        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteOptionalStringInElement(Xslt, context, "xslt");
            JSONTools.WriteMandatoryStringInElement(Xpath, context, "xpath");
            // The array is always written, giving an empty array for an empty list. Items use the
            // bare-object overload because array entries carry no property names.
            context.JsonTextWriter.WritePropertyName("variables");
            context.JsonTextWriter.WriteStartArray();
            foreach (MImportXMLFormatVariable listitem in Variables)
            {
                listitem.WriteToJSON(context, typeof(MImportXMLFormatVariable));
            }
            context.JsonTextWriter.WriteEndArray();
        }
        
        public override void ReadFromJSON(DeserializationContext context)
        {
            while(context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Only property names are dispatched. Unknown ones have their whole value skipped,
                // and other tokens are stepped over.
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            }
        }
        
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context)) return true;
            switch(context.JsonTextReader.Value.ToString())
            {
                case "xslt":
                    Xslt = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "xpath":
                    Xpath = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "variables":
                    // The JSON list helper receives the same item name and type as the XML path,
                    // so both formats fill Variables the same way.
                    ListTools<MImportXMLFormatVariable>.ReadListInJsonElement(Variables, context, "variable", typeof(MImportXMLFormatVariable));
                    return true;
            }
            return false;
        }
    }
}
