/*
 * Holds a boolean flag and a list of MInteger page entries, and moves them to and from XML and
 * JSON through the serialization contexts. Reading starts at ReadFromXML or ReadFromJSON. Each
 * walks the current element or object and passes every named child to ReadFromXMLElem or
 * ReadFromJSONElem. Writing starts at a WriteToXML or WriteToJSON overload, which opens the
 * wrapper, adds an sdstype marker when the runtime type differs from the expected one, and hands
 * the fields to the matching Elem method. The Elem methods are protected virtual, so a derived
 * message can add fields and tags while reusing the walking loops. The context's reader or writer
 * is shared state: each method expects it at a known position and leaves it where the caller can
 * continue.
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
    /// Both the XML and the JSON forms use the same names: updateSource, and pageNumbers with
    /// entries named page.
    /// </summary>
    [Serializable()]
    public class MDCObjectCutOptions : TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// Read and written as a mandatory boolean. If the updateSource tag is absent, the current
        /// value stays, which is false on a new instance.
        /// </summary>
        public bool UpdateSource;
        /// <summary>
        /// Created empty at construction, so a new instance writes an empty pageNumbers wrapper
        /// rather than enumerating a null list.
        /// </summary>
        public IList<MInteger> PageNumbers=new List<MInteger>();
        #region Contructors
        public MDCObjectCutOptions()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copy-constructor
        /// </summary>
        public MDCObjectCutOptions(MDCObjectCutOptions toCopy)
        {
            UpdateSource=toCopy.UpdateSource;
            // The new list holds the same MInteger references. Adding to or removing from the
            // copy's list leaves the source list alone, but changing an MInteger through either
            // object affects both.
            PageNumbers=new List<MInteger>(toCopy.PageNumbers);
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
        /// Expects the reader on this message's start element. Fields sit exactly one level deeper,
        /// which is what topElemDepth marks; deeper nodes belong inside a field and are passed
        /// over. The first node shallower than a field is this element's end tag and ends the loop.
        /// A self-closing element has no end tag to stop on, so the method returns at once with the
        /// fields unchanged.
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

                        // An unknown tag only raises a warning, logged while its name is pushed.
                        // Its content is then walked past by the depth test, and reading continues
                        // with the next field.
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
        /// Dispatches on the exact, case-sensitive tag name. A repeated updateSource tag overwrites
        /// the earlier value. Any other name returns false, so the caller can warn.
        /// </summary>
        protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "updateSource":
                    {
                        UpdateSource = XMLTools.ReadMandatoryBoolInElement(context);
                        return true;
                    }
                case "pageNumbers" :
                {
                    ListTools<MInteger>.ReadListInElement(PageNumbers, context, "page", typeof(MInteger));
                    return true;
                }
            default:
                    return false;
            }
        }
        /// <summary>
        /// rootTagOverride lets an enclosing message name this element after its own field;
        /// otherwise the class name is used. sdstype holds the runtime type's simple name, without
        /// namespace. It appears only when a non-null expected type differs from the runtime type,
        /// so a null defaultType never emits it.
        /// </summary>
        public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDCObjectCutOptions");

            if (defaultType != null && !defaultType.Equals(this.GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes the fields in a fixed order; reading does not depend on that order because it
        /// dispatches by name. Each page passes MInteger as its expected type, so a plain MInteger
        /// entry gets no sdstype attribute.
        /// </summary>
        protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
        {
            XMLTools.WriteMandatoryBoolInElement(this.UpdateSource, context, "updateSource");
            context.XmlTextWriter.WriteStartElement("pageNumbers");
            {
                foreach (TorroVan.Messages.MInteger elem in this.PageNumbers)
                {
                    elem.WriteToXML(context, "page", typeof(TorroVan.Messages.MInteger));
                }
            }
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Writes a bare object, for places with no preceding property name, such as the array
        /// entries written in WriteToJSONElem.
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
        /// Form for use inside an enclosing JSON object. The property name has to be written before
        /// WriteStartObject, which is why this overload differs from the bare one.
        /// </summary>
        public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDCObjectCutOptions");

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
        /// An empty PageNumbers list still produces a pageNumbers property holding an empty array.
        /// </summary>
        protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
        {
            JSONTools.WriteMandatoryBoolInElement(this.UpdateSource, context, "updateSource");
            context.JsonTextWriter.WritePropertyName("pageNumbers");
            context.JsonTextWriter.WriteStartArray();
            {
                foreach (TorroVan.Messages.MInteger elem in this.PageNumbers)
                {
                    elem.WriteToJSON(context, typeof(TorroVan.Messages.MInteger));
                }
            }
            context.JsonTextWriter.WriteEndArray();
        }
        /// <summary>
        /// Loops until an EndObject token and leaves the reader on it. A field handler must
        /// therefore stop on the last token of its value; stopping on a nested object's EndObject
        /// would end this loop early. Unknown properties are skipped together with their value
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
        /// Called with the reader on a property name. Both helpers here receive the reader while it
        /// is still on that name.
        /// </summary>
        protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "updateSource":
                    {
                        this.UpdateSource = JSONTools.ReadMandatoryBoolInElement(context);
                        return true;
                    }
                case "pageNumbers":
                    {
                        ListTools<MInteger>.ReadListInJsonElement(PageNumbers, context, "page", typeof(MInteger));
                        return true;
                    }
                default:
                    return false;
            }
        }
    }
}
