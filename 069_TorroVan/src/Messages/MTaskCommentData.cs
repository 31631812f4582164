using System;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// MTaskCommentData.
    /// </summary>
    [Serializable]
    public class MTaskCommentData : LowLevel.IMessage
    {
        /// <summary>
        /// Task.
        /// </summary>
        public MCode Task;

        /// <summary>
        /// Author.
        /// </summary>
        public MCode Author;

        /// <summary>
        /// CreationDate.
        /// </summary>
        public DateTime CreationDate;

        /// <summary>
        /// LastUpdateDate.
        /// </summary>
        public DateTime? LastUpdateDate;

        /// <summary>
        /// Text.
        /// </summary>
        public string Text;

        /// <summary>
        /// Constructs a MTaskCommentData, initializing mandatory fields and collections.
        /// </summary>
        public MTaskCommentData()
        {
            // The constructor and Initialize both use this private helper; a subclass's method of
            // the same name does not override it, so each level sets only its own fields.
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructs a MTaskCommentData by copying another.
        /// </summary>
        /// <param name="toCopy">MTaskCommentData to copy.</param>
        public MTaskCommentData(MTaskCommentData toCopy)
        {
            // Copies each MCode through its own runtime type's copy constructor, so subclasses
            // survive and the copies are independent of the source.
            Task = toCopy.Task != null ? (MCode)Activator.CreateInstance(toCopy.Task.GetType(), toCopy.Task) : null;
            Author = toCopy.Author != null ? (MCode)Activator.CreateInstance(toCopy.Author.GetType(), toCopy.Author) : null;
            CreationDate = toCopy.CreationDate;
            // A nullable value type copies by value, so a null date stays null.
            LastUpdateDate = toCopy.LastUpdateDate;
            Text = toCopy.Text;
        }

        /// <summary>
        /// Initializes a MTaskCommentData, initializing mandatory fields and collections.
        /// </summary>
        public virtual void Initialize()
        {
            // This is the root of the hierarchy, so there is no base to call, unlike the
            // subclasses.
            InitializeSpecificFields();
        }

        /// <summary>
        /// Nothing to set; LastUpdateDate stays null and CreationDate stays DateTime.MinValue until
        /// read.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Extracts the node content read by the XmlTextReader (of the DeserializationContext) to initialize this object's fields.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        public virtual void ReadFromXML(LowLevel.DeserializationContext context)
        {
            // Only nodes exactly one level below this element are its fields; deeper nodes belong
            // to a field's own content.
            int elementDepth = context.XmlTextReader.Depth + 1; // To identify unknown tags read

            // A self-closing element has no content and no end tag, so any further Read would
            // consume sibling or parent nodes.
            if (context.XmlTextReader.IsEmptyElement)
                return; // That's all we have to do here

            // While not at the end of THIS element
            while (context.XmlTextReader.Read())
            {
                // A field element is handed to ReadFromXMLElem, which reaches the overrides of
                // derived classes through virtual dispatch.
                if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // 1st degree Element (so, a direct field of the object)
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // Unknown tags are logged as warnings and not treated as errors, so extra
                    // fields sent by a newer peer still deserialize.
                    if (!ReadFromXMLElem(context))
                    {
                        // Not handled by this message class, maybe by derived class?
                        context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    // Must mirror the PushContext above on every path so the error context stack
                    // stays balanced.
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
        protected virtual bool ReadFromXMLElem(LowLevel.DeserializationContext context)
        {
            // The switch matches names exactly and case-sensitively, so a tag differing only in
            // case falls to default.
            string tagName = context.XmlTextReader.Name;
            switch (tagName)
            {
                case "task": // Mandatory MCode<MTask>
                    // Any MCode subclass named by the element's sdstype can be read here because
                    // MCode is given as the compatible base.
                    Task = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "author": // Mandatory MCode<MUser>
                    Author = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "creationDate": // Mandatory DateTime
                    CreationDate = ZalmeZa.Tools.XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;

                // The only optional date: an absent or empty element leaves it null, where
                // CreationDate must be present.
                case "lastUpdateDate": // DateTime
                    LastUpdateDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
                    return true;

                case "text": // Mandatory String
                    Text = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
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
        public virtual void WriteToXML(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Without an override the element takes this class's name; the caller overrides it
            // when the object is a named field.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MTaskCommentData");

            // Type tag only for polymorphism: written when the actual type differs from what the
            // reader will expect.
            if (defaultType != null && !defaultType.Equals(GetType()))
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

            WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Writes the content of this object's fields to XML elements using the XmlTextWriter (of the SerializationContext).
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        protected virtual void WriteToXMLElem(LowLevel.SerializationContext context)
        {
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(Task, context, "task", typeof(MCode));

            ZalmeZa.Tools.XMLTools.WriteMessageInElement(Author, context, "author", typeof(MCode));

            ZalmeZa.Tools.XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");

            // Written through the optional helper, so a null date can be left out or marked empty,
            // unlike the mandatory fields.
            ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(LastUpdateDate, context, "lastUpdateDate");

            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Text, context, "text");
        }

        /// <summary>
        /// Writes this object to a comment in a JSON object using the JsonTextWriter (of the SerializationContext) using the default type (omitting the sdstype attribute).
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        /// <param name="defaultType">The default type, for which to omit the sdstype attribute, or null to never write it.</param>
        public virtual void WriteToJSON(LowLevel.SerializationContext context, Type defaultType)
        {
            // Writes an unnamed object; the caller must be in array or root position, where a
            // property name is not allowed.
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
        /// Writes this object to a named member in a JSON object using the JsonTextWriter (of the SerializationContext), overriding the name of the object or using the default type.
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        /// <param name="rootTagOverride">Overrides the default name of the tag for this object, or null to use the default.</param>
        /// <param name="defaultType">The default type, for which to omit the sdstype attribute, or null to never write it.</param>
        public virtual void WriteToJSON(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The property name has to come first because the object is written as a member of an
            // enclosing JSON object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MTaskCommentData");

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
        protected virtual void WriteToJSONElem(LowLevel.SerializationContext context)
        {
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Task, context, "task", typeof(MCode));

            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Author, context, "author", typeof(MCode));

            ZalmeZa.Tools.JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");

            // Same optional handling as in XML, so the two formats agree on when LastUpdateDate is
            // absent.
            ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(LastUpdateDate, context, "lastUpdateDate");

            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Text, context, "text");
        }

        /// <summary>
        /// Extracts the content of the comment read by the JsonTextReader (of the DeserializationContext) to initialize this object's fields.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        public virtual void ReadFromJSON(LowLevel.DeserializationContext context)
        {
            // Called with the reader inside the object; each turn moves one token until the
            // object's closing brace.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Skip drops an unknown property's value, even a nested object or array, and
                    // the Read below then steps past it.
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
        protected virtual bool ReadFromJSONElem(LowLevel.DeserializationContext context)
        {
            // Value holds the property name here; the loop in ReadFromJSON calls this only on
            // PropertyName tokens.
            string tagName = context.JsonTextReader.Value.ToString();
            switch (tagName)
            {
                case "task": // Mandatory MCode<MTask>
                    // Moves off the property name so ReadCompatibleObject starts on the value's
                    // StartObject token.
                    context.JsonTextReader.Read();
                    Task = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "author": // Mandatory MCode<MUser>
                    context.JsonTextReader.Read();
                    Author = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "creationDate": // Mandatory DateTime
                    CreationDate = ZalmeZa.Tools.JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;

                case "lastUpdateDate": // DateTime
                    // A JSON null or a missing property leaves the date null; no Read is needed
                    // because the date helper reads the value itself.
                    LastUpdateDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
                    return true;

                case "text": // Mandatory String
                    Text = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;

                default: // Unknown tag for this message
                    return false;
            }
        }

    }
}
