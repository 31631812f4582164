using System;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// MTaskCommentInfo.
    /// </summary>
    [Serializable]
    public class MTaskCommentInfo : MTaskCommentData
    {
        /// <summary>
        /// Code.
        /// </summary>
        public MCode Code;

        /// <summary>
        /// Constructs a MTaskCommentInfo, initializing mandatory fields and collections.
        /// </summary>
        public MTaskCommentInfo()
        {
            // No fields of its own need a default; Code stays null until read.
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructs a MTaskCommentInfo by copying another.
        /// </summary>
        /// <param name="toCopy">MTaskCommentInfo to copy.</param>
        public MTaskCommentInfo(MTaskCommentInfo toCopy) : base(toCopy)
        {
            // Code is copied through its runtime type like the inherited MCode fields; a null Code
            // stays null, which fits its optional status.
            Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
        }

        /// <summary>
        /// Initializes a MTaskCommentInfo, initializing mandatory fields and collections.
        /// </summary>
        public override void Initialize()
        {
            // The base sets the comment data fields; this class only adds Code.
            base.Initialize();
            InitializeSpecificFields();
        }

        /// <summary>
        /// Empty, so Code has no default and stays null.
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
            // A direct field is one level below this element; everything deeper belongs to a
            // field's own reader.
            int elementDepth = context.XmlTextReader.Depth + 1; // To identify unknown tags read

            // A self-closing element has no end tag, so return before a Read steps outside this
            // element.
            if (context.XmlTextReader.IsEmptyElement)
                return; // That's all we have to do here

            // While not at the end of THIS element
            while (context.XmlTextReader.Read())
            {
                // Fields at this depth go to the virtual dispatcher, which tries the base data
                // fields before Code.
                if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // 1st degree Element (so, a direct field of the object)
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // A tag that neither this class nor the base knows becomes a warning, not a
                    // failure.
                    if (!ReadFromXMLElem(context))
                    {
                        // Not handled by this message class, maybe by derived class?
                        context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    // Keeps the error context stack balanced after every field.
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
            // The base data fields are matched first, so "code" is looked at here only once the
            // base has rejected the tag.
            if (base.ReadFromXMLElem(context))
                return true;

            string tagName = context.XmlTextReader.Name;
            switch (tagName)
            {
                // Code is optional: when the element is absent the field stays null.
                case "code": // Optional MCode<MTaskComment>
                    Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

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
            // Without an override the element takes this class's name.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MTaskCommentInfo");

            // sdstype is added only when the expected type differs, so a reader of the data type
            // can rebuild the full info.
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
            // Code goes after all inherited fields, matching the order of the read dispatch.
            base.WriteToXMLElem(context);

            // An MCode subclass gets its own sdstype inside the code element.
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
        }

        /// <summary>
        /// Writes this object to a comment in a JSON object using the JsonTextWriter (of the SerializationContext) using the default type (omitting the sdstype attribute).
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        /// <param name="defaultType">The default type, for which to omit the sdstype attribute, or null to never write it.</param>
        public override void WriteToJSON(LowLevel.SerializationContext context, Type defaultType)
        {
            // An unnamed object for array or root position.
            context.JsonTextWriter.WriteStartObject();

            // Same polymorphism rule as in XML.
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
            // A named member inside an enclosing object needs its name first.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MTaskCommentInfo");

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
            // Inherited members first, then code.
            base.WriteToJSONElem(context);

            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
        }

        /// <summary>
        /// Extracts the content of the comment read by the JsonTextReader (of the DeserializationContext) to initialize this object's fields.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        public override void ReadFromJSON(LowLevel.DeserializationContext context)
        {
            // Token walk to this object's closing brace.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Unknown properties are skipped along with their full value.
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
            // The base's five properties are matched before code.
            if (base.ReadFromJSONElem(context))
                return true;

            // Value is a property name here, as in the base.
            string tagName = context.JsonTextReader.Value.ToString();
            switch (tagName)
            {
                case "code": // Optional MCode<MTaskComment>
                    // Steps onto the value's StartObject before the object reader takes over.
                    context.JsonTextReader.Read();
                    Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                default: // Unknown tag for this message
                    return false;
            }
        }

    }
}
