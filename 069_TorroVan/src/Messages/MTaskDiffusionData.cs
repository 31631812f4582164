/*
 * Wraps a list of MTaskDiffusionCreateData messages and serialises it to and from XML and JSON,
 * with each item using that class's own reader and writer. The read loops pass each direct child
 * element or property to the matching Elem method; unknown XML tags become warnings and unknown
 * JSON properties are skipped. The write methods open the element or object, add an sdstype marker
 * for a runtime subclass, and emit the data list through the Elem methods.
 */
namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using System.Collections;
    using System.Collections.Generic;
    using ZalmeZa.Tools;

    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;

    using TorroVan.LowLevel;

    [Serializable]
    public class MTaskDiffusionData: TorroVan.LowLevel.IMessage
    {
        /// <summary>
        /// Starts empty, so a message read without a data container still holds a usable empty
        /// list.
        /// </summary>
        public IList<MTaskDiffusionCreateData> Data = new List<MTaskDiffusionCreateData>();

    	public MTaskDiffusionData()
        {
            this.InitializeSpecificFields();
        }

        public MTaskDiffusionData(MTaskDiffusionData toCopy)
        {
            // Only the list is new. The entries are the same MTaskDiffusionCreateData objects as
            // in the source and are not cloned with that class's copy constructor, so editing an
            // entry shows through both messages.
            this.Data = new List<MTaskDiffusionCreateData>(toCopy.Data);
        }

        public virtual void Initialize()
        {
            this.InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Depth of the direct children. With this element at depth 2, data sits at 3 and is
            // dispatched, while creadeData items at 4 are never dispatched by this loop.
            int initialDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag to stop on, so Data is left as
            // it is.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();

                if (context.XmlTextReader.Depth == initialDepth
                    && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Tags warnings raised while reading this child with its name; popped whether
                    // or not the tag matched.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);

                    if (!this.ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(
                            ErrorBag.EntryType.Warning,
                            "Unknown tag read");
                    }

                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    // Reached this element's end tag or a shallower node; the reader stays there
                    // for the caller.
                    break;
                }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "data":
                    // The item name creadeData is spelled the same here, in WriteToXMLElem and in
                    // ReadFromJSONElem, and all three must change together.
                    ListTools<MTaskDiffusionCreateData>.ReadListInElement(this.Data, context, "creadeData", typeof(MTaskDiffusionCreateData));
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
                context.XmlTextWriter.WriteStartElement("MTaskDiffusionData");
            }

            // Adds the runtime type name only when the caller gives an expected type and this
            // object is of another type; with a null defaultType nothing is added.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // The data container is written even when Data is empty. Entries are called directly,
            // so a null entry throws.
            context.XmlTextWriter.WriteStartElement("data");

            foreach (MTaskDiffusionCreateData listItem in this.Data)
            {
                // Each item writes its own creadeData element. Passing MTaskDiffusionCreateData as
                // the expected type means only subclass items carry sdstype.
                listItem.WriteToXML(context, "creadeData", typeof(MTaskDiffusionCreateData));
            }

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object for array items or a top-level value. The other overload writes
        /// a property name first and needs an open enclosing object.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            this.WriteToJSONElem(context);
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
                context.JsonTextWriter.WritePropertyName("MTaskDiffusionData");
            }

            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            context.JsonTextWriter.WritePropertyName("data");
            context.JsonTextWriter.WriteStartArray();

            foreach(MTaskDiffusionCreateData listItem in this.Data)
            {
                listItem.WriteToJSON(context, typeof(MTaskDiffusionCreateData));
            }

            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Stops at the first EndObject that becomes current, so the data list helper must
            // leave the reader on the array's last token. Unknown properties are skipped whole
            // before Read advances.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!this.ReadFromJSONElem(context))
                    {
                        context.JsonTextReader.Skip();
                    }
                }

                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "data":
                    // Unlike single-message properties, the list helper is called with the reader
                    // still on the "data" property name.
                    ListTools<MTaskDiffusionCreateData>.ReadListInJsonElement(this.Data, context, "creadeData", typeof(MTaskDiffusionCreateData));
                    return true;
                default:
                    return false;
            }
        }

    }
}
