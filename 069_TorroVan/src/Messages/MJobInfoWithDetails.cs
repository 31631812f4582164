/*
 * Adds an optional nested details object to the job information inherited from MJobInfo, and
 * carries it through copying and through XML and JSON serialization. For each format, an outer
 * method opens the element or object and passes each child to the matching Elem method. That Elem
 * method lets the base class claim its own fields first, and only then checks for "details".
 * Writing emits the base fields before "details". On reading, children are matched by name, so
 * their order does not matter.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    [Serializable]
    public class MJobInfoWithDetails : MJobInfo
    {
        public MJobDetails Details;

        public MJobInfoWithDetails()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Copies the base fields, then clones Details through a constructor of its runtime type
        /// that takes that instance, so a subclass of MJobDetails stays that subclass in the copy.
        /// That type must have such a constructor, or Activator throws MissingMethodException.
        /// </summary>
        public MJobInfoWithDetails(MJobInfoWithDetails toCopy)
            : base((MJobInfo)toCopy)
        {
            this.Details = toCopy.Details != null ? (MJobDetails)Activator.CreateInstance(toCopy.Details.GetType(), toCopy.Details) : null;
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
            // The reader sits on this object's start element, so direct children are one level
            // deeper. For an element at depth 2 the children are at depth 3, and any later node at
            // depth 2 or less is this element's end.
            int encapsulatingDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so reading on would step into
            // the parent's content.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched; text, comments and the descendants of
                // an unrecognised child pass through this loop without effect.
                if (context.XmlTextReader.Depth == encapsulatingDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed so that anything recorded while reading this child,
                    // including the warning below, is tied to it.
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
            // Base fields are tried first, so a base tag that shared a name with one here would be
            // taken by the base class.
            if (base.ReadFromXMLElem(context) == true)
            {
                return true;
            }

            string localName =  context.XmlTextReader.Name;

            {
                if (localName == "details")
                {
                    this.Details = (MJobDetails)XMLTools.ReadCompatibleObject(context, typeof(MJobDetails));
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
                context.XmlTextWriter.WriteStartElement("MJobInfoWithDetails");
            }

            // The "sdstype" attribute is written when the caller expected a different type, for
            // example when this object fills a slot declared as plain MJobInfo; with a null
            // defaultType it is never written.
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

            XMLTools.WriteMessageInElement(this.Details, context, "details", typeof(MJobDetails));
        }

        /// <summary>
        /// Writes an unnamed object, for places where no property name comes before the value, such
        /// as an array item.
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
        /// Writes this object as a named member of an enclosing object, using the class name unless
        /// an override is given.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MJobInfoWithDetails");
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


            JSONTools.WriteMessageInElement(this.Details, context, "details", typeof(MJobDetails));

        }

        public override void ReadFromJSON(DeserializationContext context)
        {
            // Runs until this object's closing brace. Unknown properties are skipped together with
            // their whole value, so the Read below lands on the next property.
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
                if (localName == "details")
                {
                    // Moves from the property name onto its value before the nested object is
                    // read.
                    context.JsonTextReader.Read();
                    this.Details = (MJobDetails)JSONTools.ReadCompatibleObject(context, typeof(MJobDetails));
                    return true;
                }
            }

            return false;
        }
    }
}
