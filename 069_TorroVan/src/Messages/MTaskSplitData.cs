/*
 * Carries a list of sub-task creation records and converts it to and from XML and JSON. The public
 * Write methods open the element or object, add the sdstype marker when a declared type is given
 * and differs from the runtime type, and delegate to the protected Elem methods. The Read methods
 * loop over direct children or properties and hand each to a dispatcher that knows only subTasks.
 * It has no base message class, so neither direction has base fields to handle first.
 */
using TorroVan.LowLevel;
using System;
using System.Collections.Generic;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// SubTasks starts as an empty list and must stay non-null, because the copy constructor and
    /// both writers enumerate it directly.
    /// </summary>
    [Serializable]
    public class MTaskSplitData: IMessage
    {
        // Fields
        public IList<MTaskCreateData> SubTasks = new List<MTaskCreateData>();

        public MTaskSplitData()
        {
            InitializeSpecificFields();
        }


        /// <summary>
        /// toCopy must not be null. The new list holds the same MTaskCreateData objects as toCopy,
        /// so changing an item shows in both copies.
        /// </summary>
        public MTaskSplitData(MTaskSplitData toCopy)
        {
            SubTasks = new List<MTaskCreateData>(toCopy.SubTasks);
        }


        /// <summary>
        /// Runs only the empty hook, so SubTasks keeps its items.
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Dispatches only direct children one level below the start element, passes over deeper
        /// nodes, and stops at the end tag; an unrecognised tag adds a warning under its own name
        /// in the error bag.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            int depth = context.XmlTextReader.Depth + 1;                     // Depth of the searched tags
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    bool read = ReadFromXMLElem(context);
                    if (!read)
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    context.ErrorBag.PopContext();
                }
                else
                    if (context.XmlTextReader.Depth < depth)
                        break;
            }
        }


        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch(context.XmlTextReader.Name)
            {

            // The list helper is given the existing list and the same subTask item tag that
            // WriteToXMLElem writes.
            case "subTasks":
                    ListTools<MTaskCreateData>.ReadListInElement(SubTasks, context,
                            "subTask", typeof(MTaskCreateData));
                        return true;

            default:
                    return false;
            }
        }


        /// <summary>
        /// Writes the element under rootTagOverride or MTaskSplitData, with sdstype only when
        /// defaultType is non-null and differs from the runtime type.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MTaskSplitData");

            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // subTasks is written even with no items, and each item is written under subTask with
            // MTaskCreateData as its declared type.
            context.XmlTextWriter.WriteStartElement("subTasks");
            foreach (var id in SubTasks)
            {
                id.WriteToXML(context, "subTask", typeof(MTaskCreateData));
            }
            context.XmlTextWriter.WriteEndElement();
        }


        /// <summary>
        /// Bare-object form used for array items; the three-argument overload writes a property
        /// name first, so it needs an enclosing object.
        /// </summary>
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

        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if( rootTagOverride != null )
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MTaskSplitData");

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
            context.JsonTextWriter.WritePropertyName("subTasks");
            context.JsonTextWriter.WriteStartArray();
            foreach (var id in SubTasks)
            {
                id.WriteToJSON(context, typeof(MTaskCreateData));
            }
            context.JsonTextWriter.WriteEndArray();
        }


        /// <summary>
        /// Stops on this object's EndObject; any property other than subTasks is skipped along with
        /// its value.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)           // Loop until end object
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    bool read = ReadFromJSONElem(context);
                    if (!read)
                        context.JsonTextReader.Skip();
                }

                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            switch (context.JsonTextReader.Value.ToString())
            {
                    
                // The list helper is called while the reader is still on the property name.
                case "subTasks":
                    ListTools<MTaskCreateData>.ReadListInJsonElement(SubTasks, context,
                        "subTask", typeof(MTaskCreateData));
                    return true;

                default:
                    return false;
            }
        }
    }
}
