/*
 * Adds a current state to the finite-state-machine data inherited from MFSM, and carries it
 * through copying and through XML and JSON serialization. For each format, an outer method opens
 * the element or object and passes each child to the Elem methods. The base class gets the first
 * chance to handle each child, and only then is "state" checked. Writing emits the base fields
 * first and then "state". Reading matches children by name, so their order in the input does not
 * matter.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MLifeCycleInfo : MFSM
    {
        public MState State;

        public MLifeCycleInfo()
        {
            InitializeSpecificFields();
        }

        public MLifeCycleInfo(MLifeCycleInfo toCopy)
            : base((MFSM)toCopy)
        {
            // The state is cloned through a constructor of its runtime type that takes that
            // instance, so a subclass of MState is kept. A type without such a constructor makes
            // Activator throw MissingMethodException.
            this.State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
        }

        public override void Initialize()
        {
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
            
        }

        public override void ReadFromXML(DeserializationContext context)
        {
            // Direct children sit one level below the start element the reader is on. With that
            // element at depth 0, children are at depth 1, and returning to depth 0 marks its end
            // tag.
            int encapsulatingDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has nothing inside it, and continuing to read would consume
            // the parent's nodes.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            
            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == encapsulatingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // Entries recorded while reading this child, including the unknown-tag
                    // warning, are filed under its name until it is popped.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (ReadFromXMLElem(context) == false)
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < encapsulatingDepth)
                {
                    break;
                }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // The base class is asked first, so this class only sees children the base did not
            // recognise.
            if (base.ReadFromXMLElem(context) == true)
            {
                return true;
            }

            string localName =  context.XmlTextReader.Name;

            {
                if (localName == "state")
                {
                    this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                }
            }

            return false;
        }

        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MLifeCycleInfo");
            }

            // Marks the runtime type with "sdstype" when it is not the type the caller expected,
            // for instance a subclass written where MLifeCycleInfo was declared.
            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);

            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
        }

        /// <summary>
        /// Writes an unnamed object, as needed for array items or other unnamed values.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes this object as a named member of the surrounding object; "MLifeCycleInfo" is the
        /// default name.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MLifeCycleInfo");
            }

            context.JsonTextWriter.WriteStartObject();
                
            if (defaultType != null && defaultType.Equals(this.GetType()) == false)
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


            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));

        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Stops at this object's closing brace. Unknown properties are skipped together with
            // their value before the reader advances.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (this.ReadFromJSONElem(context) == false)
                    {
                        context.JsonTextReader.Skip();
                    }
                }

                context.JsonTextReader.Read();
            }

        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context) == true)
            {
                return true;
            }

            string localName =  context.JsonTextReader.Value.ToString();

            {
                if (localName == "state")
                {
                    // Steps from the property name to the value token so the nested state object
                    // starts where it expects.
                    context.JsonTextReader.Read();
                    this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                }
            }

            return false;
        }
    }
}
