/*
 * Adds a single code-valued target node to the MAction fields and converts it to and from XML and
 * JSON. Each Elem method defers to its base version first, so the target node follows the base
 * fields on output and is looked up only for names the base does not take. The copy constructor
 * rebuilds the target by its runtime type, and both readers ask ReadCompatibleObject for an MCode.
 */
using TorroVan.LowLevel;
using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [Serializable]
    public class MActionBacktrack : MAction
    {
        public MCode TargetNode;

        public MActionBacktrack()
        {
            InitializeSpecificFields();
        }

        public MActionBacktrack(MActionBacktrack toCopy) :
             base(toCopy)
        {
            // The copy constructor of the target's runtime type is invoked, so a subclass is kept
            // and the copy is not shared; a null target stays null.
            TargetNode = (toCopy.TargetNode == null) ? null : (MCode)Activator.CreateInstance(toCopy.TargetNode.GetType(), toCopy.TargetNode);
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Example: with the start element at depth 0, only depth-1 elements are fields, and the
        /// first node back at depth 0, the end tag, ends the loop.
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            Int32 readUntilDepth = context.XmlTextReader.Depth + 1;
            // A self-closing element has no end tag to stop at, so the method returns before
            // reading.
            if (context.XmlTextReader.IsEmptyElement)
                return;

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == readUntilDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    
                    if (!ReadFromXMLElem(context))
                    {
                        // Unknown tags are logged, not read; their nested nodes lie deeper than
                        // readUntilDepth and are passed over.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else
                {
                    if (context.XmlTextReader.Depth < readUntilDepth)
                        break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // A tag handled by MAction returns here, before the switch below.
            if (base.ReadFromXMLElem(context))
                return true;
            
            switch (context.XmlTextReader.Name)
            {
                case "targetNode":
                    // A result that is not an MCode makes this cast throw; null is stored as null.
                    TargetNode = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
            }
            return false;
        }

        public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MActionBacktrack");

            // The attribute appears only when a default type is given and differs from the
            // instance's runtime type.
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(TargetNode, context, "targetNode", typeof(MCode));
        }

        /// <summary>
        /// Nameless object for a value position; the next overload writes a property name first and
        /// needs an enclosing open object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MActionBacktrack");

            context.JsonTextWriter.WriteStartObject();
            if ((defaultType != null) && (!(defaultType.Equals(GetType()))))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(TargetNode, context, "targetNode", typeof(MCode));
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Requires the reader inside this object or on its StartObject; the loop ends on its
            // EndObject.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                    
                context.JsonTextReader.Read();
            }
        }

        protected override Boolean ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context) == true)
                return true;

            switch (context.JsonTextReader.Value.ToString())
            {
                case "targetNode":
                    // The reader is moved from the property name onto the value before
                    // ReadCompatibleObject.
                    context.JsonTextReader.Read();
                    TargetNode = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
            }
            return false;
        }
    }
}
