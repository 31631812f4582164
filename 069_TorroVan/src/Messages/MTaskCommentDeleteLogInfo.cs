using System;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// MTaskCommentDeleteLogInfo.
    /// </summary>
    [Serializable]
    public class MTaskCommentDeleteLogInfo : MTaskCommentCreateLogInfo
    {
        /// <summary>
        /// Constructs a MTaskCommentDeleteLogInfo, initializing mandatory fields and collections.
        /// </summary>
        public MTaskCommentDeleteLogInfo()
        {
            // This class has no fields of its own, so the call changes nothing; it keeps the same
            // pattern as every other message.
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructs a MTaskCommentDeleteLogInfo by copying another.
        /// </summary>
        /// <param name="toCopy">MTaskCommentDeleteLogInfo to copy.</param>
        public MTaskCommentDeleteLogInfo(MTaskCommentDeleteLogInfo toCopy) : base(toCopy)
        {
        }

        /// <summary>
        /// Initializes a MTaskCommentDeleteLogInfo, initializing mandatory fields and collections.
        /// </summary>
        public override void Initialize()
        {
            // All state lives in the create log info, so the base does all the initialization.
            base.Initialize();
            InitializeSpecificFields();
        }

        /// <summary>
        /// Empty, because a delete entry carries exactly the fields of a create entry.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Extracts the node content read by the XmlTextReader (of the DeserializationContext) to initialize this object's fields.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        public override void ReadFromXML(LowLevel.DeserializationContext context)
        {
            // This repeats the base loop on purpose; depth one below the current element marks a
            // direct field.
            int elementDepth = context.XmlTextReader.Depth + 1; // To identify unknown tags read

            // A self-closing element has no end tag, so there is nothing to read.
            if (context.XmlTextReader.IsEmptyElement)
                return; // That's all we have to do here

            // While not at the end of THIS element
            while (context.XmlTextReader.Read())
            {
                // All recognized tags come from the base through the virtual ReadFromXMLElem; this
                // class adds none.
                if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // 1st degree Element (so, a direct field of the object)
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // Unknown tags only add warnings and never stop the read.
                    if (!ReadFromXMLElem(context))
                    {
                        // Not handled by this message class, maybe by derived class?
                        context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    // Balances PushContext for every field, whether it was recognized or not.
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < elementDepth)
                {
                    // We have to stop, we are on the parent's closing tag
                    break;
                }
                // Else, 2nd degree Element, Attribute, Comment, Text, etc., continue loop
            }
        }

        /// <summary>
        /// Extracts the content of the element read by the XmlTextReader (of the DeserializationContext) to initialize this object's field if it was handled by the method.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        /// <returns>true if the field was handled, false otherwise.</returns>
        protected override bool ReadFromXMLElem(LowLevel.DeserializationContext context)
        {
            // Every known field is handled by the base; this override exists only to keep the
            // pattern.
            if (base.ReadFromXMLElem(context))
                return true;

            string tagName = context.XmlTextReader.Name;
            switch (tagName)
            {
                // With no cases of its own, anything the base rejects is reported as unknown.
                default: // Unknown tag for this message
                    return false;
            }
        }

        /// <summary>
        /// Writes this object to an XML tag using the XmlTextWriter (of the SerializationContext), overriding the name of the tag or using the default type.
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        /// <param name="rootTagOverride">Overrides the default name of the tag for this object, or null to use the default.</param>
        /// <param name="defaultType">The default type, for which to omit the sdstype attribute, or null to never write it.</param>
        public override void WriteToXML(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The default element name is the only thing that tells a delete entry apart from a
            // create entry with the same fields, unless an sdstype is written.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MTaskCommentDeleteLogInfo");

            // With a create-log default type, this writes sdstype so the reader builds a delete
            // entry.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes the content of this object's fields to XML elements using the XmlTextWriter (of the SerializationContext).
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        protected override void WriteToXMLElem(LowLevel.SerializationContext context)
        {
            // The element content is exactly the base's; only the wrapper name and type tag
            // differ.
            base.WriteToXMLElem(context);

        }

        /// <summary>
        /// Writes this object to a comment in a JSON object using the JsonTextWriter (of the SerializationContext) using the default type (omitting the sdstype attribute).
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        /// <param name="defaultType">The default type, for which to omit the sdstype attribute, or null to never write it.</param>
        public override void WriteToJSON(LowLevel.SerializationContext context, Type defaultType)
        {
            // Writes an unnamed object, for array or root position.
            context.JsonTextWriter.WriteStartObject();

            // Without the sdstype, a reader expecting the base type would build a create entry
            // instead.
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes this object to a named member in a JSON object using the JsonTextWriter (of the SerializationContext), overriding the name of the object or using the default type.
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        /// <param name="rootTagOverride">Overrides the default name of the tag for this object, or null to use the default.</param>
        /// <param name="defaultType">The default type, for which to omit the sdstype attribute, or null to never write it.</param>
        public override void WriteToJSON(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The property name is written before the object because this is a member of an
            // enclosing object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MTaskCommentDeleteLogInfo");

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
        /// Writes the content of this object's fields to JSON members using the JsonTextWriter (of the SerializationContext).
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        protected override void WriteToJSONElem(LowLevel.SerializationContext context)
        {
            // The same members as a create entry, in the same order.
            base.WriteToJSONElem(context);

        }

        /// <summary>
        /// Extracts the content of the comment read by the JsonTextReader (of the DeserializationContext) to initialize this object's fields.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        public override void ReadFromJSON(LowLevel.DeserializationContext context)
        {
            // Walks tokens until this object's closing brace; the base handles all recognized
            // properties.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Unknown properties are skipped with their whole value so the token walk
                    // stays in step.
                    if (!ReadFromJSONElem(context))
                        context.JsonTextReader.Skip();
                    // Else, next element has already been read
                }
                // Else, let's just skip this token
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Extracts the content of a JSON field read by the JsonTextReader (of the DeserializationContext) to initialize this object's field if it was handled by the method.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        /// <returns>true if the field was handled, false otherwise.</returns>
        protected override bool ReadFromJSONElem(LowLevel.DeserializationContext context)
        {
            // All properties belong to the base; this class adds no names.
            if (base.ReadFromJSONElem(context))
                return true;

            // Value is the property name, since the caller only dispatches on PropertyName tokens.
            string tagName = context.JsonTextReader.Value.ToString();
            switch (tagName)
            {
                default: // Unknown tag for this message
                    return false;
            }
        }

    }
}
