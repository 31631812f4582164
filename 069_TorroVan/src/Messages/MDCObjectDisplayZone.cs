/*
 * Holds one MCode value, an ordered list of MCode panels and a second single MCode, and serializes
 * them to and from XML and JSON. The read entry points walk the current element or object and send
 * each named child to a protected virtual per-field method. The write entry points open the
 * wrapper, mark a differing runtime type with sdstype, and then write the fields in declaration
 * order. The single MCode fields go through the XMLTools and JSONTools compatible-object helpers
 * with MCode as the expected type, while list entries are written one by one. The copy constructor
 * builds fresh instances for the two single fields but shares the list's elements.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Collections;
using ZalmeZa.Tools;
using Messages = TorroVan.Messages;
using Newtonsoft.Json;
using System.Xml.Serialization;

namespace TorroVan.Messages
{
    /// <summary>
    /// The XML and JSON names are code, panelsToDisplay with entries named panelToDisplay, and
    /// panelToFocus.
    /// </summary>
    [Serializable()]
    public class MDCObjectDisplayZone : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// Null on a new instance and stays null when no code tag is read.
        /// </summary>
        public MCode Code;
        /// <summary>
        /// Created empty at construction, so a new instance writes an empty panelsToDisplay
        /// wrapper.
        /// </summary>
        public IList<MCode> PanelsToDisplay=new List<MCode>();
        /// <summary>
        /// Stored on its own, apart from PanelsToDisplay; nothing here checks that it appears in
        /// that list.
        /// </summary>
        public MCode PanelToFocus;
        #region Contructors
        public MDCObjectDisplayZone()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copy-constructor
        /// </summary>
        public MDCObjectDisplayZone(MDCObjectDisplayZone toCopy)
        {
            // Activator.CreateInstance calls the runtime type's constructor that accepts the
            // value, so a derived MCode stays the same derived type in the copy. Any MCode type
            // placed here needs such a constructor, or copying throws MissingMethodException.
            Code=(toCopy.Code!=null)?(MCode)System.Activator.CreateInstance(toCopy.Code.GetType(), new object[]{ toCopy.Code }):null;
            // Only the list itself is new: it holds the same MCode objects as the source, whereas
            // Code and PanelToFocus get fresh instances.
            PanelsToDisplay=new List<MCode>(toCopy.PanelsToDisplay);
            PanelToFocus=(toCopy.PanelToFocus!=null)?(MCode)System.Activator.CreateInstance(toCopy.PanelToFocus.GetType(), new object[]{ toCopy.PanelToFocus }):null;
        }
        #endregion

        /// <summary>
        /// Initialize the object to default values
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }
        /// <summary>
        /// Initialize the specific fields of the class
        /// </summary>
        private void InitializeSpecificFields()
        {
        }
        /// <summary>
        /// Needs the reader on this message's start element and returns at once for a self-closing
        /// one. Only elements exactly one level below count as fields. Anything deeper is passed
        /// over by the depth test, and the first node back at this element's own depth ends the
        /// loop.
        /// </summary>
        public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
        {
            int topElemDepth = context.XmlTextReader.Depth + 1;
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == topElemDepth)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element)
                    {
                        context.ErrorBag.PushContext(context.XmlTextReader.Name);

                        // An unknown tag gives a warning, logged under the name pushed just
                        // before. Its content is then skipped by the depth test.
                        bool someKnown = ReadFromXMLElem(context);
                        if (!someKnown)
                            context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");

                        context.ErrorBag.PopContext();
                    }

                } else if (context.XmlTextReader.Depth < topElemDepth)
                    break;
            }
        }
        /// <summary>
        /// code and panelToFocus are read through ReadCompatibleObject with MCode as the expected
        /// type, and the result is cast to MCode. A repeated single-value tag replaces the earlier
        /// value.
        /// </summary>
        protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "code":
                    {
                        Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "panelsToDisplay" :
                {
                    ListTools<MCode>.ReadListInElement(PanelsToDisplay, context, "panelToDisplay", typeof(MCode));
                    return true;
                }
                case "panelToFocus":
                    {
                        PanelToFocus = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
            default:
                    return false;
            }
        }
        /// <summary>
        /// The element name is rootTagOverride when given, otherwise the class name. sdstype, the
        /// runtime type's simple name, is written only when a non-null defaultType differs from the
        /// runtime type.
        /// </summary>
        public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDCObjectDisplayZone");

            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// The two single values and every list entry pass MCode as their expected type. A list
        /// entry of a derived MCode type can therefore be told apart by its own sdstype marker.
        /// </summary>
        protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
        {
            XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(TorroVan.Messages.MCode));
            context.XmlTextWriter.WriteStartElement("panelsToDisplay");
            {
                foreach (TorroVan.Messages.MCode elem in this.PanelsToDisplay)
                {
                    elem.WriteToXML(context, "panelToDisplay", typeof(TorroVan.Messages.MCode));
                }
            }
            context.XmlTextWriter.WriteEndElement();
            XMLTools.WriteMessageInElement(this.PanelToFocus, context, "panelToFocus", typeof(TorroVan.Messages.MCode));
        }
        /// <summary>
        /// Writes a bare object, as used for array entries and top-level values.
        /// </summary>
        public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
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
        /// The property name is written before the object starts, as an enclosing JSON object
        /// requires.
        /// </summary>
        public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDCObjectDisplayZone");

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
        /// Property order matches the XML form: code, then the panel array, then panelToFocus.
        /// </summary>
        protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
        {
            JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(TorroVan.Messages.MCode));
            context.JsonTextWriter.WritePropertyName("panelsToDisplay");
            context.JsonTextWriter.WriteStartArray();
            {
                foreach (TorroVan.Messages.MCode elem in this.PanelsToDisplay)
                {
                    elem.WriteToJSON(context, typeof(TorroVan.Messages.MCode));
                }
            }
            context.JsonTextWriter.WriteEndArray();
            JSONTools.WriteMessageInElement(this.PanelToFocus, context, "panelToFocus", typeof(TorroVan.Messages.MCode));
        }
        /// <summary>
        /// Stops on the first EndObject it sees, so every handler must leave the reader on the
        /// final token of its value. An unknown property is passed over along with its value
        /// through Skip.
        /// </summary>
        public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
        {
            while( context.JsonTextReader.TokenType != JsonToken.EndObject )
            {
                if( context.JsonTextReader.TokenType == JsonToken.PropertyName )
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();

                context.JsonTextReader.Read();
            }
        }
        /// <summary>
        /// For the object-valued fields, one Read first moves the reader from the property name
        /// onto the value before ReadCompatibleObject runs. The list helper is instead given the
        /// reader still on the property name.
        /// </summary>
        protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "code":
                    {
                        context.JsonTextReader.Read();
                        Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                case "panelsToDisplay":
                    {
                        ListTools<MCode>.ReadListInJsonElement(PanelsToDisplay, context, "panelToDisplay", typeof(MCode));
                        return true;
                    }
                case "panelToFocus":
                    {
                        context.JsonTextReader.Read();
                        PanelToFocus = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
                default:
                    return false;
            }
        }
    }
}
