/*
 * Holds one BRAROZO code's identity, state, print text, creation data and the object and version
 * it belongs to, and moves these fields to and from the XML or JSON readers and writers held by a
 * DeserializationContext or SerializationContext. Reading runs an outer loop (ReadFromXML,
 * ReadFromJSON) that walks child elements or properties and hands each name to a virtual
 * per-element method. Writing opens the element or object, tags the concrete type when needed,
 * then calls a virtual method that emits the fields in a fixed order. Subclasses extend the
 * per-element methods, not the loops, so each switch must stay in step with its writer.
 */
namespace TorroVan.Messages
{
    // Class: TorroVan.Messages.MBarcodeInfo (MBarcodeInfo)
    using System;
    using System.Xml;
    using Newtonsoft.Json;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;

    /// <summary>
    /// Message with the details of one BRAROZO code; every field round-trips through XML and JSON
    /// under the lowercase names used in the element switches below.
    /// </summary>
    [Serializable]
    public class MBarcodeInfo : IMessage
    {
        // Identifica el código BRAROZO
        public MCode Id;

        // Estado del código BRAROZO
        public MState State;

        // Texto asociado al código BRAROZO al imprimirlo
        public string Text;

        // Fecha de creación del código BRAROZO
        public DateTime CreateDate;

        // Usuario que ha creado el código BRAROZO
        public MCode CreateUser;

        // Identifica el objeto que lleva asociado el código BRAROZO
        public MCode ObjectId;

        // Identifica la versionObjeto que lleva asociado el código BRAROZO
        public MCode VersionId;



        // constructor
        public MBarcodeInfo()
        {
            // initialize fields
            InitializeSpecificFields();
        }
        // constructor
        public MBarcodeInfo(MBarcodeInfo toCopy)
        {
            // copy fields
            this.Id = null == toCopy.Id ? null : (MCode)Activator.CreateInstance(toCopy.Id.GetType(), toCopy.Id);
            // Nested messages, here and for Id above, are cloned with Activator.CreateInstance on
            // their runtime type, so a subclass of MCode or MState is copied as that subclass.
            // That type needs a public constructor taking one argument of its own type, or the
            // call throws MissingMethodException. A null field stays null.
            this.State = null == toCopy.State ? null : (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State);
            // Strings are immutable and DateTime is a value type, so plain assignment gives an
            // independent copy.
            this.Text = toCopy.Text;
            this.CreateDate = toCopy.CreateDate;
            this.CreateUser = null == toCopy.CreateUser ? null : (MCode)Activator.CreateInstance(toCopy.CreateUser.GetType(), toCopy.CreateUser);
            this.ObjectId = null == toCopy.ObjectId ? null : (MCode)Activator.CreateInstance(toCopy.ObjectId.GetType(), toCopy.ObjectId);
            this.VersionId = null == toCopy.VersionId ? null : (MCode)Activator.CreateInstance(toCopy.VersionId.GetType(), toCopy.VersionId);

        }

        /// <summary>
        /// Virtual so subclasses can chain it; the subclasses in these files call base.Initialize
        /// before their own step.
        /// </summary>
        public virtual void Initialize()
        {
            // initialize fields
            this.InitializeSpecificFields();
        }


        /// <summary>
        /// Has no statements, so the default constructor and Initialize change no field; fields
        /// keep their C# defaults, for example CreateDate is DateTime.MinValue until set or read.
        /// </summary>
        void InitializeSpecificFields()
        {
            // initialize fields

        }
        /// <summary>
        /// Expects the XmlTextReader on this message's own start element. It returns with the
        /// reader on that element's end tag, or still on the element when it is empty.
        /// </summary>
        public virtual void ReadFromXML(DeserializationContext context)
        {

            // Direct children sit one level below the current element; for a start tag at depth 2,
            // fields are read only from elements at depth 3.
            int depth = context.XmlTextReader.Depth + 1;
            // An empty element such as <MBarcodeInfo/> has no end tag, so reading on would walk
            // into the parent's content; all fields keep their current values.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            bool found;
            //read until empty (Depth change and in an element)
            while (context.XmlTextReader.Read())
            {

                // Only element nodes at exactly child depth are dispatched. Text, whitespace and
                // deeper nodes, including the content of an unknown tag, fall through to the next
                // Read.
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The push before and the pop after bracket each child, so any entry logged
                    // while reading it, by the helpers or the warning below, carries the tag name
                    // as context.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    found = this.ReadFromXMLElem(context);
                    if (!found)
                    {
                        // An unknown tag is only a warning, so extra elements do not stop the
                        // read.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < depth)
                {
                    // The first node above child depth is this element's end tag. For example,
                    // with the start tag at depth 2, a node at depth 2 ends the loop.
                    break;
                }
            }
        }

        /// <summary>
        /// Returns true when the current element name is one of this class's fields. Matching is
        /// case-sensitive, so "ID" is reported as unknown.
        /// </summary>
        protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
        {
            switch (context.XmlTextReader.Name)
            {
                case "id":
                    // ReadCompatibleObject is given the declared type MCode, and the result is
                    // cast back, so it has to be an MCode or a subclass.
                    this.Id = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "text":
                    this.Text = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "createDate":
                    this.CreateDate = XMLTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "createUser":
                    this.CreateUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "objectId":
                    this.ObjectId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "versionId":
                    this.VersionId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            }
            return false;
        }


        /// <summary>
        /// rootTagOverride lets a containing message name this element after its own field; null
        /// falls back to the class name.
        /// </summary>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MBarcodeInfo");
            }

            // The sdstype attribute carries the runtime class name only when it differs from
            // defaultType; a null defaultType never writes it.
            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            // WriteToXMLElem is virtual, so a subclass's extra fields land inside this same
            // element before it is closed.
            this.WriteToXMLElem(context);
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// The reader dispatches by name, so this order does not matter for reading back.
        /// </summary>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            XMLTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
            XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            XMLTools.WriteMandatoryStringInElement(this.Text, context, "text");
            XMLTools.WriteMandatoryDateTimeInElement(this.CreateDate, context, "createDate");
            XMLTools.WriteMessageInElement(this.CreateUser, context, "createUser", typeof(MCode));
            XMLTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
            XMLTools.WriteMessageInElement(this.VersionId, context, "versionId", typeof(MCode));

        }


        /// <summary>
        /// Writes an unnamed object for value positions such as an array element or the top level.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            context.JsonTextWriter.WriteStartObject();

            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Writes a property name first, so it can only be called while an enclosing JSON object is
        /// open.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {

            if (null != rootTagOverride)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                context.JsonTextWriter.WritePropertyName("MBarcodeInfo");
            }

            context.JsonTextWriter.WriteStartObject();

            if (null != defaultType && !defaultType.Equals(this.GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            this.WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Uses the same field names as the XML writer, so both formats share one naming.
        /// </summary>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {

            JSONTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
            JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
            JSONTools.WriteMandatoryStringInElement(this.Text, context, "text");
            JSONTools.WriteMandatoryDateTimeInElement(this.CreateDate, context, "createDate");
            JSONTools.WriteMessageInElement(this.CreateUser, context, "createUser", typeof(MCode));
            JSONTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
            JSONTools.WriteMessageInElement(this.VersionId, context, "versionId", typeof(MCode));

        }

        /// <summary>
        /// Loops until the reader stands on an EndObject token and leaves it there for the caller.
        /// If it starts on StartObject, the first pass only advances.
        /// </summary>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // Skip on a PropertyName moves past that property's whole value, nested
                        // objects and arrays included, so an unknown property is dropped without
                        // the warning the XML path logs.
                        context.JsonTextReader.Skip();
                    }
                }
                // Runs after every token, handled or not, so each handler has to leave the reader
                // on the last token of its value or the next property name would be passed over.
                context.JsonTextReader.Read();
            }
        }

        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // On a PropertyName token, Value holds the property name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "id":
                    // Moves from the property name onto its value token before the nested message
                    // is read.
                    context.JsonTextReader.Read();
                    this.Id = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "state":
                    context.JsonTextReader.Read();
                    this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
                    return true;
                case "text":
                    // Unlike the message fields, this helper is entered while the reader is still
                    // on the property name token.
                    this.Text = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "createDate":
                    // Also entered on the property name token, like text above.
                    this.CreateDate = JSONTools.ReadMandatoryDateTimeInElement(context);
                    return true;
                case "createUser":
                    context.JsonTextReader.Read();
                    this.CreateUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "objectId":
                    context.JsonTextReader.Read();
                    this.ObjectId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "versionId":
                    context.JsonTextReader.Read();
                    this.VersionId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;

            }
            // False sends the caller to Skip, which discards the property's value.
            return false;
        }

    }
}
