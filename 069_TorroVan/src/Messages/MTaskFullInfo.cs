/*
 * Adds one MDCObjectInfo value to the inherited task information and converts the whole object to
 * and from XML and JSON. The constructors and Initialize both run a per-class setup hook. Reading
 * walks the children of one XML element or JSON object and hands each name to ReadFromXMLElem or
 * ReadFromJSONElem, which let the base class try the name before matching objectInfo. Writing
 * opens the node, adds an sdstype marker when the runtime type differs from the expected one, then
 * lets the Elem writer emit base fields followed by objectInfo.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MTaskFullInfo : MTaskInfo
    {
        /// <summary>
        /// Optional. The copy constructor keeps a null value as null, and reading sets it only when
        /// an objectInfo element or property is present.
        /// </summary>
        public MDCObjectInfo ObjectInfo;


        //MTaskFullInfo
        public MTaskFullInfo() : base()
        {
            InitializeSpecificFields();
        }

        public MTaskFullInfo(MTaskFullInfo toCopy)
            : base(toCopy)
        {
            // Activator calls the one-argument constructor of ObjectInfo's runtime type. The copy
            // is a new instance of that subclass rather than an MDCObjectInfo, and it is not the
            // reference held by toCopy.
            ObjectInfo = (toCopy.ObjectInfo != null ? (MDCObjectInfo)Activator.CreateInstance(toCopy.ObjectInfo.GetType(), toCopy.ObjectInfo) : null);
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        /// <summary>
        /// Sets nothing, so Initialize leaves ObjectInfo with whatever value it already held.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields sit one level below the current element. For an element at depth 2, fields
            // are matched at depth 3, nodes nested inside them are passed over, and the end tag
            // back at depth 2 stops the loop.
            int localDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag, so without this return the loop would read on
            // into the following siblings.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == localDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Warnings raised while reading this child are reported under its tag name.
                    // The matching PopContext keeps the context stack balanced for the next child.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < localDepth)
                    break;
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base class gets the first chance at each tag. Only names it rejects reach the
            // switch, and returning false marks the tag as unknown.
            if (base.ReadFromXMLElem(context))
                return true;
            string lName = context.XmlTextReader.Name;
            switch (lName)
            {
                case "objectInfo":
                    ObjectInfo = (MDCObjectInfo)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectInfo));
                    break;
                default:
                    return false;
            }
            return true;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MTaskFullInfo");
            }
            // The attribute is written only when the runtime type differs from the expected type,
            // for example a subclass written where MTaskFullInfo is the default. A null
            // defaultType writes no attribute.
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(ObjectInfo, context, "objectInfo", typeof(MDCObjectInfo));

        }

        /// <summary>
        /// Writes an unnamed object, such as an array item. The overload below writes a property
        /// name first.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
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

        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MTaskFullInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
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
            JSONTools.WriteMessageInElement(ObjectInfo, context, "objectInfo", typeof(MDCObjectInfo));

        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop stops at the first EndObject it lands on. Any nested value therefore has to
            // be consumed completely by ReadFromJSONElem or Skip, or an inner closing brace would
            // end this object early.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
                    context.JsonTextReader.Skip();
                context.JsonTextReader.Read();
            } //end of while
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context))
                return true;
            string name = context.JsonTextReader.Value.ToString();
            switch (name)
            {
                case "objectInfo":
                    // Moves the reader from the property name onto its value before the object
                    // reader starts.
                    context.JsonTextReader.Read();
                    ObjectInfo = (MDCObjectInfo)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectInfo));
                    break;
                default:
                    return false;
            }
            return true;
        }
    }
}
