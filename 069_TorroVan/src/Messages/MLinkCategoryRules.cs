/*
 * Holds an ordered list of link-category rules and converts it to and from XML and JSON. On
 * reading, a loop walks the direct children of the current element, or the properties of the
 * current object, and passes each name to a switch. The only name that switch recognises is
 * "rules", and ListTools fills Rules from its contents. On writing, the outer methods open the
 * root element or object and then call the Elem methods. Those emit the list, and each rule is
 * written by its own serializer under the name "rule".
 */
using System;
using System.Xml;
using ZalmeZa;
using Newtonsoft.Json;
using System.Collections.Generic;
using Newtonsoft.Json.Linq;
using ZalmeZa.Tools;
using TorroVan;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    [Serializable]
    public class MLinkCategoryRules : IMessage
    {
        // Parameters

        public IList<MLinkCategoryRule> Rules = new List<MLinkCategoryRule>();

        // Constructors

        public MLinkCategoryRules()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// The copy gets its own list, so adding or removing rules on it leaves the source list
        /// unchanged. Both lists still refer to the same rule objects.
        /// </summary>
        public MLinkCategoryRules(MLinkCategoryRules toCopy)
        {
            Rules = new List<MLinkCategoryRule>(toCopy.Rules);
        }

        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Fields are the direct children of the current element and sit one level deeper. For
            // example, if this element is at depth 2, its fields are read at depth 3, and anything
            // at depth 4 or below is passed over by the loop.
            int depth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no end tag. Without this return, the loop would read past
            // it into the elements that follow.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                // Only element starts at the child depth are dispatched. Text, whitespace and the
                // inner nodes of an unrecognised child fall through and are stepped over by the
                // next Read.
                if (context.XmlTextReader.Depth == depth &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    // An unknown child only produces a warning, and reading carries on with the
                    // next sibling.
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // Reaching this element's own closing tag, which is back at the starting
                    // depth, ends the read with the reader resting on that end tag.
                    break;
                }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "rules":
                    // The list items are expected under "rule" elements, the same name the writer
                    // uses.
                    ListTools<MLinkCategoryRule>.ReadListInElement(Rules, context, "rule", typeof(MLinkCategoryRule));
                    return true;
                default:
                    return false;
            }
        }

        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MLinkCategoryRules");
            }
            // The sdstype attribute is written only when a default type is given and the runtime
            // type differs from it. An example is a subclass written where MLinkCategoryRules is
            // expected.
            if (!(defaultType == null || defaultType.Equals(GetType())))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // The wrapper element is written even when Rules is empty.
            context.XmlTextWriter.WriteStartElement("rules");
            foreach (MLinkCategoryRule tmpObject in Rules)
            {
                tmpObject.WriteToXML(context, "rule", typeof(MLinkCategoryRule));
            }
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes a bare object, as needed for an array entry or a top-level value. The overload
        /// below writes a property name first, for use inside an enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MLinkCategoryRules");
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

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            context.JsonTextWriter.WritePropertyName("rules");
            context.JsonTextWriter.WriteStartArray();
            foreach (MLinkCategoryRule tmpObject in Rules)
            {
                // Each rule becomes a bare object in the array, with MLinkCategoryRule as the
                // default type, so only subclass instances carry sdstype.
                tmpObject.WriteToJSON(context, typeof(MLinkCategoryRule));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Runs until the end of the current object and leaves the reader on its EndObject
            // token. A property name that no handler accepts has its whole value skipped, so the
            // next Read lands on the following property.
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

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // Reached only while the reader rests on a PropertyName token, so Value holds the
            // property name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "rules":
                    ListTools<MLinkCategoryRule>.ReadListInJsonElement(Rules, context, "rule", typeof(MLinkCategoryRule));
                    return true;
                default:
                    return false;
            }
        }
    }
}
