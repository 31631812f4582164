using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
    /// <summary>
    /// A event that represents available actions or user triggered activation of a form.
    /// </summary>
    [System.Serializable]
    public class MFSMEvent : MCodedObject
    {
        /// <summary>
        /// The possible form code that is opened when the event is triggered.
        /// If no form code is referenced, the event does only the availability 
        /// check.
        /// </summary>
        public MCode FormCode;
        /// <summary>
        /// True if the procedure needs to evaluate the event availability script
        /// to check if the event can be activated
        /// </summary>
        public bool HasAvailabilityScript;
        /// <summary>
        /// True if the procedure needs to evaluate event script on activation
        /// </summary>
        public bool TriggerScriptOnActivation;
        /// <summary>
        /// Absolute path to a image file representing the event icon.
        /// </summary>
        public string Icon;

        /// <summary>
        /// Build an empty object
        /// </summary>
        public MFSMEvent()
        {
            // Shares InitializeSpecificFields with Initialize, so new and reset events get the
            // same defaults for this class's fields.
            InitializeSpecificFields(); 
        }

        /// <summary>
        /// Build a copy from the parameter.
        /// </summary>
        /// <param name="toCopy">The object to copy from.</param>
        public MFSMEvent(MFSMEvent toCopy) : base(toCopy)
        {
            // The form code is cloned through its runtime type, so an MCode subclass survives the
            // copy; a null code stays null.
            FormCode = (toCopy.FormCode == null ? null : 
                (MCode)System.Activator.CreateInstance(
                toCopy.FormCode.GetType(),
                    new object[] { toCopy.FormCode }));
            // Booleans and the icon string are copied by value; strings cannot be changed in
            // place, so the source and the copy stay independent.
            HasAvailabilityScript = toCopy.HasAvailabilityScript;
            TriggerScriptOnActivation = toCopy.TriggerScriptOnActivation;
            Icon = toCopy.Icon;

        }
        
        /// <summary>
        /// Initialize an existing object
        /// </summary>
        public override void Initialize()
        {
            // The base class is initialised first, then this class's own fields.
            base.Initialize();
            InitializeSpecificFields();
        }

        private void InitializeSpecificFields()
        {
        }

        /// <summary>
        /// Read the object from a DeserializationContext
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the reading of the context</exception>
        public override void ReadFromXML(DeserializationContext context)
        {
            // Direct children are one level below this element, for example depth 4 when the event
            // tag is at depth 3.
            var currentDepth = context.XmlTextReader.Depth + 1;

            // An empty event element leaves every field at its current value.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched, so the nested content of the form
                // code is never read at this level.
                if (context.XmlTextReader.Depth == currentDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The pushed tag names the location for any error raised while reading the
                    // child, and it is popped afterwards in every case.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < currentDepth)
                {
                    // Leaving the child depth means this event's end tag was reached.
                    break;
                }
            }
            while (true);
        }

        /// <summary>
        /// Read an element of the object from a SerializationContext
        /// </summary>
        /// <returns>true iff the element was matched and read</returns>
        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base-class tags are matched before this class's own fields.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
                case "formCode":
                    FormCode = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "hasAvailabilityScript":
                    // A boolean element that is present must hold a value for the mandatory
                    // reader; a missing element simply leaves the current value, which is false
                    // for a new object.
                    HasAvailabilityScript = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "triggerScriptOnActivation":
                    TriggerScriptOnActivation = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "icon":
                    // The icon is optional, so an absent or empty element is accepted.
                    Icon = XMLTools.ReadOptionalStringInElement(context);
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Write the object on a SerializationContext
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the writing of the buffer</exception>
        public override void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                context.XmlTextWriter.WriteStartElement("MFSMEvent");
            }
            // The type attribute marks a subclass so that reading can rebuild the right type.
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
        protected override void WriteToXMLElem(SerializationContext context)
        {
            // Base elements are written first, followed by this class's fields in the order the
            // reader lists them.
            base.WriteToXMLElem(context);
            // A null form code goes to the element writer unchanged, and that writer decides how
            // it is written.
            XMLTools.WriteMessageInElement(FormCode, context, "formCode", typeof(MCode));
            // Both flags are always written, so a reader of this output never falls back to a
            // default for them.
            XMLTools.WriteMandatoryBoolInElement(HasAvailabilityScript, context, "hasAvailabilityScript");
            XMLTools.WriteMandatoryBoolInElement(TriggerScriptOnActivation, context, "triggerScriptOnActivation");
            XMLTools.WriteOptionalStringInElement(Icon, context, "icon");
        }
        /// <summary>
        /// Write the object on a SerializationContext in JSON format
        /// </summary>
        /// <param name="context">The SerializationContext to write into.</param>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the writing of the buffer</exception>
        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // This overload writes an unnamed object, used for the items of the events array.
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
        public override void WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
        {
            // This overload writes the object as a named property.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
               context.JsonTextWriter.WritePropertyName("MFSMEvent");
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
        protected override void WriteToJSONElem(SerializationContext context)
        {
            // The property order mirrors the XML element order.
            base.WriteToJSONElem(context);
            JSONTools.WriteMessageInElement(FormCode, context, "formCode", typeof(MCode));
            JSONTools.WriteMandatoryBoolInElement(HasAvailabilityScript, context, "hasAvailabilityScript");
            JSONTools.WriteMandatoryBoolInElement(TriggerScriptOnActivation, context, "triggerScriptOnActivation");
            JSONTools.WriteOptionalStringInElement(Icon, context, "icon");
        }

        /// <summary>
        /// Read the object from a DeserializationContext in JSON format
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the reading of the context</exception>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // The reader starts inside the event object and stops on its closing brace.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // An unknown property's value is skipped whole, including any nested
                        // structure.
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
        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // Base property names are matched first.
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            switch (context.JsonTextReader.Value.ToString())
            {
                case "formCode":
                    // The reader is advanced onto the value before the nested object is read,
                    // whereas the flags and icon are read with the reader still on the property
                    // name.
                    context.JsonTextReader.Read();
                    FormCode = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "hasAvailabilityScript":
                    HasAvailabilityScript = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "triggerScriptOnActivation":
                    TriggerScriptOnActivation = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "icon":
                    Icon = JSONTools.ReadOptionalStringInElement(context);
                    return true;
            }
            return false;
        }
}
}
