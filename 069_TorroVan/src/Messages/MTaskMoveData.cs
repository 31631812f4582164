/*
 * Adds two optional MCode values, operator and newBasket, to the inherited task data and converts
 * the object to and from XML and JSON. The copy constructor rebuilds each code as a new instance
 * of its runtime type. The readers loop over the children of one element or object and pass each
 * name to ReadFromXMLElem or ReadFromJSONElem; these defer to the base class before matching the
 * two codes. The writers open the node, add sdstype when the instance is not of the expected type,
 * and emit the base fields followed by operator and newBasket.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MTaskMoveData : MTaskData
    {
        /// <summary>
        /// Both codes may be null, and the copy constructor carries null across unchanged.
        /// </summary>
        public MCode Operator;
        public MCode NewBasket;

        //MTaskMoveData
        public MTaskMoveData() : base()
        {
            InitializeSpecificFields();
        }

        public MTaskMoveData(MTaskMoveData toCopy)
            : base(toCopy)
        {
            // Each code is rebuilt through the one-argument constructor of its runtime type. The
            // copy therefore keeps any MCode subclass and does not hold the same instances as
            // toCopy.
            Operator = (toCopy.Operator != null ? (MCode)Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator) : null);
            NewBasket = (toCopy.NewBasket != null ? (MCode)Activator.CreateInstance(toCopy.NewBasket.GetType(), toCopy.NewBasket) : null);
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        /// <summary>
        /// Sets nothing, so Initialize resets only what base.Initialize resets and leaves Operator
        /// and NewBasket untouched.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields are children exactly one level deeper than this element. Reading stops when
            // the reader climbs back above that level, which happens at this element's own end
            // tag.
            int localDepth = context.XmlTextReader.Depth + 1;
            // An empty element has no children and no end tag, so the method returns without
            // moving the reader.
            if (context.XmlTextReader.IsEmptyElement)
                return;
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == localDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // A tag that neither this class nor the base recognises produces only a
                    // warning, and reading continues with the next child.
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
            if (base.ReadFromXMLElem(context))
                return true;
            string lName = context.XmlTextReader.Name;
            switch (lName)
            {
                case "operator":
                    // The result is cast to MCode. If ReadCompatibleObject returns any other type,
                    // the cast throws InvalidCastException.
                    Operator = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    break;
                case "newBasket":
                    NewBasket = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
                context.XmlTextWriter.WriteStartElement("MTaskMoveData");
            }
            // Writes sdstype only when a defaultType is given and the instance is of a different,
            // more specific type.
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
            // These calls fix the output order: base fields, then operator, then newBasket. The
            // readers match by name, so they accept the elements in any order.
            XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            XMLTools.WriteMessageInElement(NewBasket, context, "newBasket", typeof(MCode));
        }

        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            // Used when the object is written without a property name in front of it; the overload
            // below writes a name first.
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
                context.JsonTextWriter.WritePropertyName("MTaskMoveData");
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
            JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            JSONTools.WriteMessageInElement(NewBasket, context, "newBasket", typeof(MCode));
        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Reads until this object's closing brace. It relies on every handled or skipped
            // property consuming its whole value.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                // Properties rejected by both this class and the base are skipped together with
                // their values.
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
                case "operator":
                    // Steps from the property name onto its value, which the object reader starts
                    // from. The same step is repeated for newBasket.
                    context.JsonTextReader.Read();
                    Operator = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    break;
                case "newBasket":
                    context.JsonTextReader.Read();
                    NewBasket = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    break;
                default:
                    return false;
            }
            return true;
        }
    }
}
