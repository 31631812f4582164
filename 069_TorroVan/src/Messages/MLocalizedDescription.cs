/*
 * Represents a localized string tagged as a description. It adds no fields of its own, so all
 * content is read and written by MLocalizedString and the classes above it. The differences are
 * the default root name, used when no override is given, and the runtime type written into sdstype
 * when a caller's default type differs. The Elem overrides pass each name down to the base first
 * and return false for anything it rejects. The outer loops then turn those names into warnings
 * for XML or skip them for JSON.
 */
using System;
using System.Xml;
using ZalmeZa;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using ZalmeZa.Tools;
using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MLocalizedDescription : MLocalizedString
    {
        public MLocalizedDescription()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copying is left entirely to MLocalizedString, which copies Value after its own base has
        /// copied the rest.
        /// </summary>
        public MLocalizedDescription(MLocalizedDescription toCopy)
            : base((MLocalizedString)toCopy)
        {
        }

        /// <summary>
        /// Sets the inherited Language and Value directly; this path does not call
        /// InitializeSpecificFields, which sets nothing here.
        /// </summary>
        public MLocalizedDescription(string language, string description)
        {
            Language = language;
            Value = description;
        }

        public override void Initialize()
        {
            // Resets the inherited fields through the base chain before this class's empty step.
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Child tags sit one level below the current element; for example, an element at depth
            // 1 has its fields at depth 2.
            int depth = context.XmlTextReader.Depth + 1;

            // An empty element has no children and no end tag to read up to.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == depth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!ReadFromXMLElem(context))
                    {
                        // Any tag the base classes reject is logged as unknown, and its inner
                        // nodes are passed over.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // Returning to the starting depth marks this element's end tag.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Every known tag, such as "value", is resolved by the base classes; this class adds
            // no names.
            if (base.ReadFromXMLElem(context)) { return true; }

            switch (context.XmlTextReader.Name)
            {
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
                // Without an override, the element is named after this class rather than
                // MLocalizedString.
                context.XmlTextWriter.WriteStartElement("MLocalizedDescription");
            }
            // For example, with MLocalizedString as the default type this writes
            // sdstype="MLocalizedDescription". With a null default type or this class's own type,
            // nothing is added.
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Only the inherited fields are written, in the base order.
            base.WriteToXMLElem(context);
        }

        /// <summary>
        /// Writes a bare object for array entries; the overload below writes a property name first.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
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
                context.JsonTextWriter.WritePropertyName("MLocalizedDescription");
            }
            context.JsonTextWriter.WriteStartObject();
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Ends on the object's EndObject token; properties no class in the chain accepts are
            // skipped with their values.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // All property names are left to the base chain; a rejected name returns false and is
            // skipped by the loop.
            if (base.ReadFromJSONElem(context)) { return true; }

            switch (context.JsonTextReader.Value.ToString())
            {
                default:
                    return false;
            }
        }
    }
}
