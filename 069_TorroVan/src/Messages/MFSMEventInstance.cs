using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// Represents a triggered event and the associated form data if required.
    /// A new call of the procedure always starts with an event (non-user initiated).
    /// </summary>
    [System.Serializable]
    public class MFSMEventInstance : IMessage
    {
        /// <summary>
        /// The event code that was triggered
        /// </summary>
        public MCode EventCode;
        /// <summary>
        /// The form data if a possible form is opened by the event.
        /// </summary>
        public MIndexCard FormData;

        /// <summary>
        /// Build an empty object
        /// </summary>
        public MFSMEventInstance()
        {
            // The constructor and Initialize share one place for defaults; a new instance has no
            // event code and no form data.
            InitializeSpecificFields(); 
        }

        /// <summary>
        /// Build a copy from the parameter.
        /// </summary>
        /// <param name="toCopy">The object to copy from.</param>
        public MFSMEventInstance(MFSMEventInstance toCopy)
        {
            // The event code is cloned through its runtime type, so a subclass is kept; this
            // requires each such type to have a constructor that takes one instance of itself.
            EventCode = (toCopy.EventCode == null ? null : 
                (MCode)System.Activator.CreateInstance(
                toCopy.EventCode.GetType(),
                    new object[] { toCopy.EventCode }));
            // The form data is cloned the same way, which gives the copy its own MIndexCard object
            // instead of sharing the source's.
            FormData = (toCopy.FormData == null ? null : 
                (MIndexCard)System.Activator.CreateInstance(
                toCopy.FormData.GetType(),
                    new object[] { toCopy.FormData }));

        }
        
        /// <summary>
        /// Initialize an existing object
        /// </summary>
        public virtual void Initialize()
        {
            // This class has no base message, so only its own fields are reset.
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
            EventCode = null;
            FormData = null;
        }

        /// <summary>
        /// Read the object from a DeserializationContext
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the reading of the context</exception>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // Children sit one level below this element, for example depth 1 when the instance is
            // the root at depth 0.
            var currentDepth = context.XmlTextReader.Depth + 1;

            // A self-closing instance leaves both fields unchanged, so they stay null for a new
            // object.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched, so the content nested inside the form
                // data is left to its own reader.
                if (context.XmlTextReader.Depth == currentDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The child tag is pushed for error reporting and popped after the child has
                    // been handled.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < currentDepth)
                {
                    // Moving above the child depth means the end tag was reached, and the reader
                    // stays on it.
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
                case "eventCode":
                    // The event code element may carry a type attribute, so that a subclass of
                    // MCode can be read back as that subclass.
                    EventCode = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "formData":
                    // The form data is read as a full nested message of type MIndexCard or a
                    // subclass of it.
                    FormData = (MIndexCard) XMLTools.ReadCompatibleObject(context, typeof(MIndexCard));
                    return true;
            }

            // An unmatched tag leads to a warning, and reading goes on with the next child.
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
                context.XmlTextWriter.WriteStartElement("MFSMEventInstance");
            }
            // The type attribute is written only for subclasses of the expected type.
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
            // The event code comes before the form data; the reader accepts the two in any order.
            XMLTools.WriteMessageInElement(EventCode, context, "eventCode", typeof(MCode));
            XMLTools.WriteMessageInElement(FormData, context, "formData", typeof(MIndexCard));
        }
        /// <summary>
        /// Write the object on a SerializationContext in JSON format
        /// </summary>
        /// <param name="context">The SerializationContext to write into.</param>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the writing of the buffer</exception>
        public virtual void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // This overload writes an unnamed object, as used for array items or a root value.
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
            // This overload writes the object as a named property.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
               context.JsonTextWriter.WritePropertyName("MFSMEventInstance");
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

        /// <summary>
        /// Write an element of the object on a SerializationContext in JSON format
        /// </summary>
        /// <param name="context">The SerializationContext to write into.</param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            JSONTools.WriteMessageInElement(EventCode, context, "eventCode", typeof(MCode));
            JSONTools.WriteMessageInElement(FormData, context, "formData", typeof(MIndexCard));
        }

        /// <summary>
        /// Read the object from a DeserializationContext in JSON format
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the reading of the context</exception>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The reader must already be inside the object; the loop stops on its closing brace.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // An unknown property is skipped along with its whole value.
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
            // The reader is on a property name, so Value is that name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "eventCode":
                    // Both nested objects need the reader moved from the name onto the value's
                    // start before they are read.
                    context.JsonTextReader.Read();
                    EventCode = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "formData":
                    context.JsonTextReader.Read();
                    FormData = (MIndexCard) JSONTools.ReadCompatibleObject(context, typeof(MIndexCard));
                    return true;
            }
            return false;
        }
}
}
