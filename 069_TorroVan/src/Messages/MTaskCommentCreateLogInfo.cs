using System;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
    /// <summary>
    /// MTaskCommentCreateLogInfo.
    /// </summary>
    [Serializable]
    public class MTaskCommentCreateLogInfo : MLoggingDetail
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
        /// Text.
        /// </summary>
        public string Text;

        /// <summary>
        /// Constructs a MTaskCommentCreateLogInfo, initializing mandatory fields and collections.
        /// </summary>
        public MTaskCommentCreateLogInfo()
        {
            // The constructor and Initialize both go through this private method, so field
            // defaults are set in one place and a subclass's own private method of the same name
            // does not hide it.
            InitializeSpecificFields();
        }

        /// <summary>
        /// Constructs a MTaskCommentCreateLogInfo by copying another.
        /// </summary>
        /// <param name="toCopy">MTaskCommentCreateLogInfo to copy.</param>
        public MTaskCommentCreateLogInfo(MTaskCommentCreateLogInfo toCopy) : base(toCopy)
        {
            // Copies the MCode through its own runtime type's copy constructor, so a subclass of
            // MCode stays a subclass and the copy shares no reference with the source; a null Task
            // stays null.
            Task = toCopy.Task != null ? (MCode)Activator.CreateInstance(toCopy.Task.GetType(), toCopy.Task) : null;
            // Same runtime-type copy as Task, so the two copies never share an Author object.
            Author = toCopy.Author != null ? (MCode)Activator.CreateInstance(toCopy.Author.GetType(), toCopy.Author) : null;
            CreationDate = toCopy.CreationDate;
            // Strings are immutable, so sharing the reference is enough for an independent copy.
            Text = toCopy.Text;
        }

        /// <summary>
        /// Initializes a MTaskCommentCreateLogInfo, initializing mandatory fields and collections.
        /// </summary>
        public override void Initialize()
        {
            // The base runs first so the fields this class sets can depend on the base state being
            // in place.
            base.Initialize();
            InitializeSpecificFields();
        }

        /// <summary>
        /// Nothing to set here; every field keeps its default (null references, DateTime.MinValue)
        /// until read or assigned.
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
            // Direct children sit one level below the current element, so only nodes at exactly
            // this depth are taken as fields.
            int elementDepth = context.XmlTextReader.Depth + 1; // To identify unknown tags read

            // A self-closing element has no end tag, so reading on would run into the parent's
            // content.
            if (context.XmlTextReader.IsEmptyElement)
                return; // That's all we have to do here

            // While not at the end of THIS element
            while (context.XmlTextReader.Read())
            {
                // Deeper nodes are children of a field already consumed or skipped by the element
                // reader, so they are ignored here.
                if (context.XmlTextReader.Depth == elementDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // 1st degree Element (so, a direct field of the object)
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    // An unknown tag only adds a warning, so extra fields sent by a newer peer do
                    // not fail the read.
                    if (!ReadFromXMLElem(context))
                    {
                        // Not handled by this message class, maybe by derived class?
                        context.ErrorBag.AddEntry(LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    // Pushed per field so that any error entry names the tag it came from; the
                    // push and pop must stay paired even when the tag is unknown.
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
            // Base fields are tried first, so a tag defined in both classes is always taken by the
            // base.
            if (base.ReadFromXMLElem(context))
                return true;

            string tagName = context.XmlTextReader.Name;
            switch (tagName)
            {
                case "task": // Mandatory MCode<MTask>
                    // ReadCompatibleObject is given MCode as the expected type, so an element
                    // carrying an sdstype for a subclass can still be read as an MCode.
                    Task = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "author": // Mandatory MCode<MUser>
                    Author = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "creationDate": // Mandatory DateTime
                    CreationDate = ZalmeZa.Tools.XMLTools.ReadMandatoryDateTimeInElement(context);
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
        public override void WriteToXML(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // The caller can nest this object under its own field name; without an override the
            // element is named after this class.
            if (rootTagOverride != null)
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            else
                context.XmlTextWriter.WriteStartElement("MTaskCommentCreateLogInfo");

            // The type tag is written only when the runtime type differs from the type the reader
            // expects, so a reader knows to build the subclass; a null defaultType never writes
            // it.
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
            // Base fields are written before this class's fields, the same order the reader tries
            // them.
            base.WriteToXMLElem(context);

            // Passing MCode as the default type means an MCode subclass gets an sdstype on this
            // element.
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(Task, context, "task", typeof(MCode));

            ZalmeZa.Tools.XMLTools.WriteMessageInElement(Author, context, "author", typeof(MCode));

            ZalmeZa.Tools.XMLTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");

            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Text, context, "text");
        }

        /// <summary>
        /// Writes this object to a comment in a JSON object using the JsonTextWriter (of the SerializationContext) using the default type (omitting the sdstype attribute).
        /// </summary>
        /// <param name="context">Context of serialization.</param>
        /// <param name="defaultType">The default type, for which to omit the sdstype attribute, or null to never write it.</param>
        public override void WriteToJSON(LowLevel.SerializationContext context, Type defaultType)
        {
            // This overload writes a bare object with no property name, for use as an array item
            // or a root value.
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
        public override void WriteToJSON(LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Inside an enclosing JSON object a property name has to come before the value object.
            if (rootTagOverride != null)
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            else
                context.JsonTextWriter.WritePropertyName("MTaskCommentCreateLogInfo");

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
            // Base members come first, which keeps the member order the same as the XML element
            // order.
            base.WriteToJSONElem(context);

            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Task, context, "task", typeof(MCode));

            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Author, context, "author", typeof(MCode));

            ZalmeZa.Tools.JSONTools.WriteMandatoryDateTimeInElement(CreationDate, context, "creationDate");

            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Text, context, "text");
        }

        /// <summary>
        /// Extracts the content of the comment read by the JsonTextReader (of the DeserializationContext) to initialize this object's fields.
        /// </summary>
        /// <param name="context">Context of deserialization.</param>
        public override void ReadFromJSON(LowLevel.DeserializationContext context)
        {
            // The reader is expected to be inside the object on entry; the loop stops at its
            // closing brace. A stream that ends before EndObject is not checked for here.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    // Unknown properties are skipped together with their whole value, so nested
                    // objects or arrays do not derail the loop.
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
            // Base properties are tried first, as in the XML path.
            if (base.ReadFromJSONElem(context))
                return true;

            // Value is the property name only because the caller calls this on PropertyName
            // tokens; on any other token Value could be null.
            string tagName = context.JsonTextReader.Value.ToString();
            switch (tagName)
            {
                case "task": // Mandatory MCode<MTask>
                    // Moves from the property name onto the value token before
                    // ReadCompatibleObject reads the object.
                    context.JsonTextReader.Read();
                    Task = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "author": // Mandatory MCode<MUser>
                    context.JsonTextReader.Read();
                    Author = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

                case "creationDate": // Mandatory DateTime
                    // No Read here, unlike the object fields; the date helper reads the value
                    // itself.
                    CreationDate = ZalmeZa.Tools.JSONTools.ReadMandatoryDateTimeInElement(context);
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
