/*
 * Holds one optional integer, PageLimit, and converts it to and from XML and JSON under the name
 * "pageLimit". The write methods open an element or object, add an sdstype marker when a subclass
 * is written in place of the expected type, and call the *Elem method for the field. The read
 * methods walk the children and pass each one by name to the field reader. They warn on unknown
 * XML tags and skip unknown JSON properties.
 */
using TorroVan.LowLevel;
using System;
using Newtonsoft.Json;
using System.Xml;
using TorroVan.Messages;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MDatabasePdfGenerationOptions : IMessage
    {
        /// <summary>
        /// Being nullable, an unset value (null) stays distinct from 0. Null is the value after
        /// construction, and both formats use the Optional helpers for it.
        /// </summary>
        public Nullable<Int32> PageLimit;

        public MDatabasePdfGenerationOptions()
        {
            InitializeSpecificFields();
        }

        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Nullable&lt;Int32&gt; is a value type, so assignment copies both the number and whether
        /// it is set.
        /// </summary>
        public MDatabasePdfGenerationOptions(MDatabasePdfGenerationOptions toCopy)
        {
            this.PageLimit = toCopy.PageLimit;
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Only elements exactly one level below this one are read. For example, at depth 3 the
            // pageLimit child is read at depth 4, and the loop ends at the first node back at
            // depth 3.
            var minDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so the method returns before
            // reading.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == minDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag produces a warning inside its own error context. Its inner
                    // nodes are deeper than minDepth and are not read.
                    if (!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < minDepth)
                    break;
            }
        }

        protected virtual Boolean ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "pageLimit":
                    PageLimit = XMLTools.ReadOptionalIntInElement(context);
                    return true;
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MDatabasePdfGenerationOptions");

            // The type name is recorded only when the runtime type differs from a non-null
            // defaultType.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteOptionalIntInElement(PageLimit, context, "pageLimit");
        }
        #region JSON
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
        /// Unlike the overload above, this one writes a property name and so needs an enclosing
        /// object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MDatabasePdfGenerationOptions");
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
            JSONTools.WriteOptionalIntInElement(PageLimit, context, "pageLimit");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {

            // The loop ends at the first EndObject token, so the pageLimit reader must not stop on
            // a nested closing token.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {

                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Skip passes over an unknown property's value so that the next Read does not
                    // treat it as a property.
                    if (!this.ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                }

                context.JsonTextReader.Read();
            }
        }
        protected virtual Boolean ReadFromJSONElem(DeserializationContext context)
        {
            // Property names are compared case-sensitively, so only "pageLimit" fills the field.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "pageLimit":
                    PageLimit = JSONTools.ReadOptionalIntInElement(context);
                    return true;
                default:
                    return false;
            }
        }
        #endregion JSON

    }
}
