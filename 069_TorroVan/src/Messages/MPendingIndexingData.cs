/*
 * Carries one queued indexing request, a code object and its queue priority, and converts it to
 * and from XML and JSON through the XMLTools and JSONTools helpers. To write, WriteToXML or
 * WriteToJSON opens the element or object and adds an sdstype marker when needed, then the virtual
 * WriteTo*Elem adds the fields. To read, ReadFromXML or ReadFromJSON walks the children and hands
 * each name to the virtual ReadFrom*Elem. A derived message that calls these *Elem methods first
 * writes the base fields before its own and matches incoming names against them first.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
namespace TorroVan.Messages
{
    [Serializable]
    public class MPendingIndexingData : IMessage
    {
        /// <summary>
        /// Code object to be indexed.
        /// </summary>
        public MCode Object;
        /// <summary>
        /// The priority of the operation in the pending indexing waiting queue.
        /// </summary>
        public int Priority;

        public MPendingIndexingData()
        {
            InitializeSpecificFields();
        }

        public MPendingIndexingData(
            MPendingIndexingData toCopy
        ) {
            // Object is rebuilt through the constructor of its runtime type that takes the source
            // instance, so a subclass of MCode stays that subclass. Activator throws
            // MissingMethodException if that type has no such constructor. A null source stays
            // null.
            Object = toCopy.Object != null ?
                (MCode)Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) :
                null;
            Priority = toCopy.Priority;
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
            // Children sit one level deeper than the current element. Example: on
            // <MPendingIndexingData> at depth 1, level is 2, so <object> and <priority> at depth 2
            // are dispatched, and the closing tag at depth 1 ends the loop.
            int level = context.XmlTextReader.Depth + 1;
            // A self-closing element has no children and no end tag to wait for, so the method
            // returns and the fields keep their current values.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (
                    context.XmlTextReader.Depth == level &&
                    context.XmlTextReader.NodeType == XmlNodeType.Element
                )
                {
                    // The tag name is pushed before dispatch and popped after it, on both the
                    // handled and the unknown path, so every push has its pop.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < level)
                    break;
            }
        }

        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "object":
                    Object = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "priority":
                    Priority = XMLTools.ReadMandatoryIntInElement(context);
                    return true;
            }
            return false;
        }

        public virtual void WriteToXML(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType
        ) {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MPendingIndexingData");
            // sdstype is written only when the caller passes an expected type that differs from
            // the runtime type. With defaultType null or equal to GetType(), the element carries
            // no type marker.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(Object, context, "object", typeof(MCode));
            XMLTools.WriteMandatoryIntInElement(Priority, context, "priority");
        }

        public virtual void WriteToJSON(
            SerializationContext context,
            Type defaultType
        ) {
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        public virtual void WriteToJSON(
            SerializationContext context,
            string rootTagOverride,
            Type defaultType
        ) {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MPendingIndexingData");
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
            JSONTools.WriteMessageInElement(Object, context, "object", typeof(MCode));
            JSONTools.WriteMandatoryIntInElement(Priority, context, "priority");
        }

        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // Entered on the StartObject token or on a property, the loop stops on this object's
            // EndObject and does not consume it. An empty object {} ends after one Read. Unknown
            // properties are skipped silently, unlike XML, where they add a warning.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (
                    context.JsonTextReader.TokenType == JsonToken.PropertyName &&
                    !ReadFromJSONElem(context)
                )
                {
                    // Skip on a property name passes over that property's whole value, so the
                    // EndObject of an unknown nested object cannot end this loop early.
                    context.JsonTextReader.Skip();
                }
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                case "object":
                    context.JsonTextReader.Read();
                    Object = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "priority":
                    Priority = JSONTools.ReadMandatoryIntInElement(context);
                    return true;
            }
            return false;
        }
    }
}
