/*
 * Extends MLoggingDetail with a list of diffused task codes and carries it through XML and JSON
 * alongside the base class's fields. Reading walks the children of the current element, or the
 * properties of the current object, and offers each to the base class first, falling back to the
 * diffusedTasks case here. Writing emits the base fields and then the diffusedTasks container. The
 * public read and write methods replace the base versions without calling them, while the Elem
 * methods extend theirs, so one loop and one sdstype check cover both base and derived fields.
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
    public class MTaskDiffusionLogInfo: MLoggingDetail
    {
        /// <summary>
        /// Starts empty, and is then written as an empty container.
        /// </summary>
        public IList<MCode> DiffusedTasks = new List<MCode>();

    	public MTaskDiffusionLogInfo()
        {
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// The base copy constructor copies the inherited fields. The list is new, but its MCode
        /// entries are shared with the source.
        /// </summary>
        public MTaskDiffusionLogInfo(MTaskDiffusionLogInfo toCopy) : base(toCopy)
        {
            this.DiffusedTasks = new List<MCode>(toCopy.DiffusedTasks);
        }

        /// <summary>
        /// Runs the base initialisation first, then this class's own step, which does nothing here.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
            this.InitializeSpecificFields();
        }

        void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Depth of the direct children; a diffusedTasks element one level below this one is
            // dispatched, and its items one level further down are not.
            int initialDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has nothing to read and no end tag to stop on, so fields keep
            // their values.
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
                    // Records the child's name so that warnings raised while reading it point at
                    // the tag; popped after the child is read.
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
                    // This element's end tag, or a shallower node, ends the read; the reader is
                    // left there.
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base tags are tried first, so a tag the base class recognises is consumed there and
            // never reaches the switch. A new tag here must not reuse a base tag name.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }

            switch (context.XmlTextReader.Name)
            {
                case "diffusedTasks":
                    // The item name diffusedTask matches the name WriteToXMLElem writes, so the
                    // two must change together.
                    ListTools<MCode>.ReadListInElement(this.DiffusedTasks, context, "diffusedTask", typeof(MCode));
                    return true;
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
                context.XmlTextWriter.WriteStartElement("MTaskDiffusionLogInfo");
            }

            // Adds the runtime type name only when an expected type is given and differs from this
            // object's type.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields are written first, then diffusedTasks. The reader dispatches by name, so
            // this order is not needed when the message is read back here.
            base.WriteToXMLElem(context);
            // The container is written even when the list is empty. Entries are called directly,
            // so a null entry throws.
            context.XmlTextWriter.WriteStartElement("diffusedTasks");

            foreach (MCode listItem in this.DiffusedTasks)
            {
                listItem.WriteToXML(context, "diffusedTask", typeof(MCode));
            }

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Unnamed-object form for array items or a top-level value; the named overload below
        /// writes a property name first.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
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

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MTaskDiffusionLogInfo");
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

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            context.JsonTextWriter.WritePropertyName("diffusedTasks");
            context.JsonTextWriter.WriteStartArray();

            foreach(MCode listItem in this.DiffusedTasks)
            {
                listItem.WriteToJSON(context, typeof(MCode));
            }

            context.JsonTextWriter.WriteEndArray();
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Ends at the first EndObject that becomes current, so every field reader, including
            // the base class's, must leave the reader on the last token of its value. Unknown
            // properties are skipped whole.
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

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // As with XML, a property the base class recognises never reaches the switch below.
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }

            switch (context.JsonTextReader.Value.ToString())
            {
                case "diffusedTasks":
                    // The list helper receives the reader still on the diffusedTasks property
                    // name.
                    ListTools<MCode>.ReadListInJsonElement(this.DiffusedTasks, context, "diffusedTask", typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }

    }
}
