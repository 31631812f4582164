/*
 * Adds a thesaurus code to a report whose other fields, and their XML and JSON handling, come from
 * MStatReport. Every hook extends the base: the copy constructor and Initialize run the base
 * first, WriteToXMLElem and WriteToJSONElem write the base fields before "thesaurus", and the read
 * dispatchers offer each name to the base before checking "thesaurus". WriteToXML, the two
 * WriteToJSON overloads, ReadFromXML and ReadFromJSON open, close and walk the element or object
 * and call these hooks. A name the base already handles never reaches this class's switch.
 */
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System;
using System.Xml;
using System.Xml.Schema;

namespace TorroVan.Messages
{
    [System.Serializable]
    public class MThesaurusConceptUsageReport : MStatReport
    {
        /// <summary>
        /// Optional. It is copied, written and read under "thesaurus" like the other object fields.
        /// </summary>
        public MCode Thesaurus;

        /// <summary>
        /// Standard initialization
        /// </summary>
        public MThesaurusConceptUsageReport()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Standard copy constructor
        /// </summary>
        public MThesaurusConceptUsageReport(MThesaurusConceptUsageReport toCopy)
:base(toCopy)       {
            // The base constructor has already copied the inherited fields. Thesaurus is cloned
            // through a constructor of its runtime type that takes the source, so that type must
            // have one.
            Thesaurus = toCopy.Thesaurus != null ? (MCode)Activator.CreateInstance(toCopy.Thesaurus.GetType(), toCopy.Thesaurus) : null;
        }

        /// <summary>
        /// Standard initialization
        /// </summary>
        public override void Initialize()
        {
            // Base setup runs before this class's empty helper, so inherited defaults apply first.
            base.Initialize();
            InitializeSpecificFields();
        }
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Standard xml deserialization
        /// </summary>
        public override void ReadFromXML(DeserializationContext context)
        {
            // Fields are direct children one level down. For example, an element at depth 1 has
            // its fields at depth 2, and the loop stops on the depth-1 end tag.
            int depth = context.XmlTextReader.Depth+1;
            // A self-closing element has no children, so every field, inherited ones included,
            // keeps its value.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }
            while (true)
            {
                context.XmlTextReader.Read();
                // Only direct children are dispatched, so unknown subtrees are stepped through
                // without effect.
                if ((context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
                {
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // The warning is raised only after both this class and MStatReport have
                        // rejected the name.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else
                {
                    if (context.XmlTextReader.Depth < depth)
                    {
                        break;
                    }
                }
            };
        }
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Inherited names are tried first, so a base field with the same name would take a
            // "thesaurus" element before this switch sees it.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            string tagName = context.XmlTextReader.Name;
            switch (tagName)
            {
                case "thesaurus":
                    {
                        Thesaurus = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
            }
            return false;
        }

        /// <summary>
        /// Standard xml serialization.
        /// </summary>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride!=null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MThesaurusConceptUsageReport");
            }
            if ((defaultType!=null) && (!defaultType.Equals(GetType())))
            {
                // The class name is recorded only when defaultType is given and differs from the
                // runtime type.
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }
            WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base fields come first and thesaurus last inside the element. Reading matches by
            // name, so the order does not matter when reading.
            base.WriteToXMLElem(context);
            XMLTools.WriteMessageInElement(Thesaurus, context, "thesaurus", typeof(MCode));
        }

        /// <summary>
        /// Standard Json serialization
        /// </summary>
        public override void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();
            if ((defaultType!=null) && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }
        /// <summary>
        /// Writes the object as the value of a property named by rootTagOverride or by the class
        /// name, so an enclosing object must be open. The other overload writes an unnamed object.
        /// </summary>
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride!=null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MThesaurusConceptUsageReport");
			}
			context.JsonTextWriter.WriteStartObject();
            if ((defaultType!=null) && (!defaultType.Equals(GetType())))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }
            WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

        protected override void WriteToJSONElem(SerializationContext context)
        {
            // Mirrors the XML order: inherited properties, then "thesaurus".
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(Thesaurus, context, "thesaurus", typeof(MCode));
        }

        /// <summary>
        /// Standard Json deserialization
        /// </summary>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // Stops on EndObject and leaves the reader there. Only PropertyName tokens are
            // dispatched.
            while (context.JsonTextReader.TokenType!=JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType==JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip consumes the unknown property's whole value.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            };
        }
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // Inherited properties are resolved first. Only names the base rejects reach the
            // "thesaurus" case.
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            string tagName = context.JsonTextReader.Value.ToString();
            switch (tagName)
            {
                case "thesaurus":
                    {
                        // Moves from the property name to its value before JSONTools reads the
                        // code.
                        context.JsonTextReader.Read();
                        Thesaurus = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                        return true;
                    }
            }
            return false;
        }
    }
}
