using TorroVan.LowLevel;

using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// This class represents the external information about a form inside a 
    /// procedure
    /// </summary>
    [System.Serializable]
    public class MFormInfo : IMessage
    {
        /// <summary>
        /// The localized labels for the form to be displayed in a form cover
        /// page.
        /// They are used to generate a overview html page and they are used to
        /// present the form to a Data Manager.
        /// </summary>
        public System.Collections.Generic.IList<MLocalizedLabel> Labels = new
            System.Collections.Generic.List<MLocalizedLabel>();
        /// <summary>
        /// The localized description for the form to be displayed in a form cover
        /// page.
        /// They are used to generate a overview html page and they are used to
        /// present the form to a Data Manager.
        /// </summary>
        public System.Collections.Generic.IList<MLocalizedDescription> Descriptions =
            new System.Collections.Generic.List<MLocalizedDescription>();

        /// <summary>
        /// Build an empty object
        /// </summary>
        public MFormInfo()
        {
            // The constructor and Initialize both route through InitializeSpecificFields, so a
            // field default added there applies to new objects and to reset ones alike.
            InitializeSpecificFields(); 
        }

        /// <summary>
        /// Build a copy from the parameter.
        /// </summary>
        /// <param name="toCopy">The object to copy from.</param>
        public MFormInfo(MFormInfo toCopy)
        {
            // The copy gets its own lists, so adding or removing entries does not affect the
            // source, but the new lists hold the same label objects as the source.
            Labels = new System.Collections.Generic.List<MLocalizedLabel>(toCopy.Labels);
            // Descriptions are copied the same way: a separate list that shares its description
            // objects with the source.
            Descriptions = new System.Collections.Generic.List<MLocalizedDescription>
                (toCopy.Descriptions);
        }
        
        /// <summary>
        /// Initialize an existing object
        /// </summary>
        public virtual void Initialize()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Left empty; it is the single place where defaults for this class's own fields would be
        /// set, and it is not called by the copy constructor.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Read the object from a DeserializationContext
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the reading of the context</exception>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Direct children of this element sit one level deeper than the reader's current
            // position, for example depth 2 when this element's start tag is at depth 1.
            var currentDepth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so reading on would consume
            // the following sibling's nodes; the lists keep whatever they already held.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do
            {
                context.XmlTextReader.Read();
                // Only elements at exactly the child depth are dispatched; text, comments and the
                // content of deeper nodes fall through and are passed over by the next Read.
                if (context.XmlTextReader.Depth == currentDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Pushing the tag name lets any error recorded while reading this child be
                    // reported under its path; every push is paired with the pop below.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unrecognised child only produces a warning and reading continues, so
                        // newer or foreign tags do not abort the whole message.
                        context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < currentDepth)
                {
                    // Reaching a depth above the children means this element's end tag was read,
                    // so the reader is left on it for the caller.
                    break;
                }
            }
            while (true);
        }

        /// <summary>
        /// Read an element of the object from a SerializationContext
        /// </summary>
        /// <returns>true iff the element was matched and read</returns>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                // Entries are appended to the existing list rather than replacing it, and each one
                // is expected under a "label" tag.
                case "labels":
                    ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", 
                        typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", 
                        typeof(MLocalizedDescription));
                    return true;
            }

            // Returning false tells ReadFromXML to record an unknown-tag warning; overrides should
            // test their own tags only after the base ones.
            return false;
        }

        /// <summary>
        /// Write the object on a SerializationContext
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the writing of the buffer</exception>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MFormInfo");
            }
            // The type attribute is written only when the runtime type differs from the type the
            // reader will assume, so that a subclass can be rebuilt as the subclass on reading.
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype",
                        GetType().Name);
            }

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Write an element of the object on a SerializationContext
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            
            // The container elements are written even for empty lists, producing for example an
            // empty "labels" element rather than omitting it.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach (var elem in Labels)
            {
                elem.WriteToXML(context, "label", typeof(MLocalizedLabel));
            }
            context.XmlTextWriter.WriteEndElement();
            
            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach (var elem in Descriptions)
            {
                elem.WriteToXML(context, "description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
        }
        /// <summary>
        /// Write the object on a SerializationContext in JSON format
        /// </summary>
        /// <param name="context">The SerializationContext to write into.</param>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the writing of the buffer</exception>
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // This overload writes a bare object with no property name, as used for array items
            // such as the entries of a list.
            context.JsonTextWriter.WriteStartObject();
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write the object on a SerializationContext in JSON format
        /// </summary>
        /// <param name="context">The SerializationContext to write into.</param>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the writing of the buffer</exception>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            // This overload writes a named property followed by the object, for use inside an
            // enclosing object.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
               context.JsonTextWriter.WritePropertyName("MFormInfo");
            }
            context.JsonTextWriter.WriteStartObject();
            // As in XML, "sdstype" is emitted only for a subclass, and it is written before the
            // other properties.
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Write an element of the object on a SerializationContext in JSON format
        /// </summary>
        /// <param name="context">The SerializationContext to write into.</param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            
            // Arrays are always written, empty ones as "[]", which mirrors the always-present XML
            // container elements.
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (var elem in Labels)
            {
                elem.WriteToJSON(context, typeof(MLocalizedLabel));
            }
            context.JsonTextWriter.WriteEndArray();
            
            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (var elem in Descriptions)
            {
                elem.WriteToJSON(context, typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        /// <summary>
        /// Read the object from a DeserializationContext in JSON format
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the reading of the context</exception>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The reader must already be inside this object; the loop ends on its closing brace
            // and leaves the reader there.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // For an unmatched property, Skip moves past its whole value, including
                        // nested objects or arrays, so those values are never mistaken for this
                        // object's own properties.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Read an element of the object from a DeserializationContext in JSON format
        /// </summary>
        /// <returns>true iff the element was matched and read</returns>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // The reader is on a property-name token here, so Value holds the property name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "labels":
                    ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", 
                        typeof(MLocalizedLabel));
                    return true;
                case "descriptions":
                    ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", 
                        typeof(MLocalizedDescription));
                    return true;
            }
            return false;
        }
}
}
