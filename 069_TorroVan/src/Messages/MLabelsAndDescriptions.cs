/*
 * Holds two lists, localized labels and localized descriptions, and serializes them to and from
 * XML and JSON. The entry methods open the element or object and dispatch each named child to the
 * Elem methods. On reading, the Elem methods match children by name and pass the whole wrapped
 * list to ListTools. On writing, each list becomes a "labels" or "descriptions" wrapper whose
 * items write themselves one by one. The class has no base class and its members are virtual, so
 * subclasses extend the Elem methods.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MLabelsAndDescriptions : IMessage
    {
        /// <summary>
        /// Both lists start empty rather than null, so an object that was never filled still writes
        /// two empty wrappers, and reading has an existing list to pass to ListTools.
        /// </summary>
        public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
        public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

        public MLabelsAndDescriptions()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// The copy gets its own lists, so adding or removing items leaves the source unchanged,
        /// but the label and description objects inside are shared between the two.
        /// </summary>
        public MLabelsAndDescriptions(MLabelsAndDescriptions toCopy)
        {
            this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
            this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
        }

        /// <summary>
        /// Subclasses override this and call it first, so these fields are set up after anything a
        /// subclass's base chain resets.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
            
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // The reader sits on this object's start element, so its direct children are exactly
            // one level deeper. For example, with the element at depth 1 the children are at depth
            // 2, and reaching depth 1 or less again means this element has ended.
            int encapsulatingDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so the loop would otherwise
            // read into the parent's content.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched; deeper nodes left behind by an
                // unknown tag, text and comments fall through without effect.
                if (context.XmlTextReader.Depth == encapsulatingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Pushing the tag name makes warnings raised while reading this child name the
                    // child, and popping it keeps the context stack balanced for the next sibling.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (ReadFromXMLElem(context) == false)
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < encapsulatingDepth)
                {
                    break;
                }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            string localName =  context.XmlTextReader.Name;

            {
                // The item tag name is passed along so the items inside the wrapper are recognised
                // as labels.
                if (localName == "labels")
                {
                    ListTools<MLocalizedLabel>.ReadListInElement(this.Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                }

                if (localName == "descriptions")
                {
                    ListTools<MLocalizedDescription>.ReadListInElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                }
            }

            return false;
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MLabelsAndDescriptions");
            }

            // The "sdstype" attribute appears only when the runtime type differs from the expected
            // one, for example when a subclass stands where MLabelsAndDescriptions was declared. A
            // null defaultType suppresses it.
            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            context.XmlTextWriter.WriteStartElement("labels");
            // Each entry is called directly, so the lists must not contain null items.
            foreach (MLocalizedLabel child in this.Labels)
            {
                child.WriteToXML(context, "label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();

            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach (MLocalizedDescription child in this.Descriptions)
            {
                child.WriteToXML(context, "description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object, for places such as array items where no property name precedes
        /// the value.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes this object as a named member of an enclosing object; the class name is the
        /// default property name.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MLabelsAndDescriptions");
            }

            context.JsonTextWriter.WriteStartObject();
                
            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();

        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {

            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedLabel child in this.Labels)
            {
                child.WriteToJSON(context, typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();

            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLocalizedDescription child in this.Descriptions)
            {
                child.WriteToJSON(context, typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Loops until this object's closing brace. An unrecognised property is skipped along
            // with its entire value, so the Read below moves on to the next property and not into
            // the skipped value.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (this.ReadFromJSONElem(context) == false)
                    {
                        context.JsonTextReader.Skip();
                    }
                }

                context.JsonTextReader.Read();
            }

        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token the reader's Value is the property's name.
            string localName =  context.JsonTextReader.Value.ToString();

            {
                if (localName == "labels")
                {
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(this.Labels, context, "label", typeof(MLocalizedLabel));
                    return true;
                }

                if (localName == "descriptions")
                {
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                }
            }

            return false;
        }
    }
}
