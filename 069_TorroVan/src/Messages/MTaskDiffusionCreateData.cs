/*
 * Holds one task-type code and a list of user codes, and converts them to and from XML and JSON
 * through the reader or writer carried in a serialization context. The read loops hand each direct
 * child element or property to ReadFromXMLElem or ReadFromJSONElem, which match its name and fill
 * the field. Unknown XML tags become warnings in the context's ErrorBag, and unknown JSON
 * properties are skipped. The write methods open the element or object, add an sdstype marker when
 * the runtime type differs from the expected one, and then emit the fields through the overridable
 * Elem methods.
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
    public class MTaskDiffusionCreateData: TorroVan.LowLevel.IMessage
    {
        public MCode TaskType;
        /// <summary>
        /// Starts empty, so the writers emit an empty users container instead of failing when no
        /// users were read.
        /// </summary>
        public IList<MCode> Users = new List<MCode>();

    	public MTaskDiffusionCreateData()
        {
            this.InitializeSpecificFields();
        }

        public MTaskDiffusionCreateData(MTaskDiffusionCreateData toCopy)
        {
            // Clones through the runtime type's constructor that takes an instance of that type,
            // so a subclass of MCode stays a subclass. If that constructor is missing,
            // CreateInstance throws at run time.
            this.TaskType = toCopy.TaskType != null ? (MCode)Activator.CreateInstance(toCopy.TaskType.GetType(), toCopy.TaskType) : null;
            // Only the list is new. Its entries are the same MCode objects as in the source, so
            // changing a user code through one message shows in the other.
            this.Users = new List<MCode>(toCopy.Users);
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
            // This is the depth of the direct children. For a root at depth 0 it is 1: a taskType
            // child at depth 1 is dispatched, its own content at depth 2 is passed over, and the
            // closing root tag at depth 0 ends the loop.
            int initialDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so reading on would land on
            // the following node. The fields keep their current values.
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
                    // Tags anything recorded while the child is read with the child's name, and is
                    // popped afterwards whether or not the tag was recognised.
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
                    // Children's end tags sit at initialDepth but are not elements, so they match
                    // neither branch. Only this element's own end tag, at a shallower depth, stops
                    // the loop, and the reader is left on it.
                    break;
                }
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "taskType":
                    this.TaskType = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "users":
                    // The item name "user" must match the one WriteToXMLElem writes, so the two
                    // change together.
                    ListTools<MCode>.ReadListInElement(this.Users, context, "user", typeof(MCode));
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
                context.XmlTextWriter.WriteStartElement("MTaskDiffusionCreateData");
            }

            // Adds the runtime type name only when the caller names an expected type and this
            // object is of another type, such as a subclass. With a null defaultType, no marker is
            // written.
            if (defaultType != null && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(this.TaskType, context, "taskType", typeof(MCode));
            // The users wrapper is written even for an empty list. Each entry is called directly,
            // so a null entry throws.
            context.XmlTextWriter.WriteStartElement("users");

            foreach (MCode listItem in this.Users)
            {
                listItem.WriteToXML(context, "user", typeof(MCode));
            }

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes an unnamed object, the form used for array items. The overload with
        /// rootTagOverride writes a property name first, so it needs an enclosing object already
        /// open.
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
                context.JsonTextWriter.WritePropertyName("MTaskDiffusionCreateData");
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
            JSONTools.WriteMessageInElement(this.TaskType, context, "taskType", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("users");
            context.JsonTextWriter.WriteStartArray();

            foreach(MCode listItem in this.Users)
            {
                listItem.WriteToJSON(context, typeof(MCode));
            }

            context.JsonTextWriter.WriteEndArray();
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Ends on the first EndObject that becomes current, so each field reader must leave
            // the reader on the last token of its value; otherwise a nested object's end would
            // stop this loop early. An unknown property is skipped whole before the Read below
            // moves on.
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
                case "taskType":
                    // Steps from the property name onto its value for ReadCompatibleObject. The
                    // users case below instead passes the list helper a reader still on the
                    // property name.
                    context.JsonTextReader.Read();
                    this.TaskType = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "users":
                    ListTools<MCode>.ReadListInJsonElement(this.Users, context, "user", typeof(MCode));
                    return true;
                default:
                    return false;
            }
        }

    }
}
