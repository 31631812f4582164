using TorroVan.LowLevel;
using ZalmeZa.Tools;
using System.Linq;

namespace TorroVan.Messages
{
    /// <summary>
    /// Represents an control flow state mahcine that links the external information from forms and
    /// controls the user navigation inside a procedure.
    /// The state machine is triggered by events.
    /// </summary>
    [System.Serializable]
    public class MFSM : MCodedObject
    {
        /// <summary>
        /// Relative path to the correspond python file that containts the
        /// methods for the functions.
        /// </summary>
        public string RelativeScriptPath;
        /// <summary>
        /// The states of the state machine
        /// </summary>
        public System.Collections.Generic.IList<MFSMState> States = new
            System.Collections.Generic.List<MFSMState>();
        /// <summary>
        /// The events of the state machine
        /// </summary>
        public System.Collections.Generic.IList<MFSMEvent> Events = new
            System.Collections.Generic.List<MFSMEvent>();
        /// <summary>
        /// The transitions of the state machine
        /// </summary>
        public System.Collections.Generic.IList<MFSMTransition> Transitions = new
            System.Collections.Generic.List<MFSMTransition>();
        /// <summary>
        /// The possible layout information related to the state machine
        /// </summary>
        public MFSMLayoutInfo LayoutInfo;

        /// <summary>
        /// Build an empty object
        /// </summary>
        public MFSM()
        {
            InitializeSpecificFields(); 
        }

        /// <summary>
        /// Build a copy from the parameter.
        /// </summary>
        /// <param name="toCopy">The object to copy from.</param>
        public MFSM(MFSM toCopy) : base(toCopy)
        {
            // The copy reuses the source's script path and its state, event and transition
            // objects, and only the three lists themselves are new.
            RelativeScriptPath = toCopy.RelativeScriptPath;
            States = new System.Collections.Generic.List<MFSMState>(
                toCopy.States);
            Events = new System.Collections.Generic.List<MFSMEvent>(
                toCopy.Events);
            Transitions = new System.Collections.Generic.List<MFSMTransition>(
                toCopy.Transitions);
            // The layout info is cloned through its runtime type, so a subclass stays a subclass;
            // this requires every such type to have a constructor that takes one instance of
            // itself.
            LayoutInfo = (toCopy.LayoutInfo == null ? null : 
                (MFSMLayoutInfo)System.Activator.CreateInstance(
                toCopy.LayoutInfo.GetType(),
                    new object[] { toCopy.LayoutInfo }));

        }
        
        /// <summary>
        /// Initialize an existing object
        /// </summary>
        public override void Initialize()
        {
            // Base fields are initialised before this class's own fields, so the own defaults may
            // rely on the base ones.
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
            // Children of this element are one level deeper than the start tag, for example depth
            // 3 for a machine whose tag sits at depth 2.
            var currentDepth = context.XmlTextReader.Depth + 1;

            // A self-closing tag has no content to read, and reading further would step into the
            // next sibling.
            if (context.XmlTextReader.IsEmptyElement)
            {
                return;
            }

            do
            {
                context.XmlTextReader.Read();
                // Only direct child elements are dispatched, and the nested content of states and
                // other children is never handled at this level.
                if (context.XmlTextReader.Depth == currentDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // The child's name is pushed so that errors raised by the list or object
                    // readers are reported with their location; the pop below keeps the stack
                    // balanced.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < currentDepth)
                {
                    // The depth dropped below the children, so this element's end tag has been
                    // reached and the loop stops there.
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
            // Base-class tags are tried first, so a tag the base already handles can never reach
            // the cases below.
            if (base.ReadFromXMLElem(context))
            {
                return true;
            }
            switch (context.XmlTextReader.Name)
            {
                case "relativeScriptPath":
                    // An absent or empty script element is handled by the optional-string reader,
                    // and no exception is raised here for it.
                    RelativeScriptPath = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "states":
                    // States, events and transitions are appended to the current lists, so reading
                    // into an object that already holds entries adds to them rather than replacing
                    // them.
                    ListTools<MFSMState>.ReadListInElement(States, context, "state", 
                        typeof(MFSMState));
                    return true;
                case "events":
                    ListTools<MFSMEvent>.ReadListInElement(Events, context, "event", 
                        typeof(MFSMEvent));
                    return true;
                case "transitions":
                    ListTools<MFSMTransition>.ReadListInElement(Transitions, context, "transition", 
                        typeof(MFSMTransition));
                    return true;
                case "layoutInfo":
                    // The layout element may name a subclass through its type attribute, and the
                    // compatible-object reader builds that subclass.
                    LayoutInfo = (MFSMLayoutInfo) XMLTools.ReadCompatibleObject(context, typeof(MFSMLayoutInfo));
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
                context.XmlTextWriter.WriteStartElement("MFSM");
            }
            // A type attribute is added only when the object is a subclass of the expected type,
            // so that reading can restore the exact type.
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
            // Base elements are written first, in the same order that ReadFromXMLElem checks them.
            base.WriteToXMLElem(context);
            XMLTools.WriteOptionalStringInElement(RelativeScriptPath,
                context, "relativeScriptPath");
            
            // The three list containers are always written, even when they are empty.
            context.XmlTextWriter.WriteStartElement("states");
            foreach (var elem in States)
            {
                elem.WriteToXML(context, "state", typeof(MFSMState));
            }
            context.XmlTextWriter.WriteEndElement();
            
            context.XmlTextWriter.WriteStartElement("events");
            foreach (var elem in Events)
            {
                elem.WriteToXML(context, "event", typeof(MFSMEvent));
            }
            context.XmlTextWriter.WriteEndElement();
            
            context.XmlTextWriter.WriteStartElement("transitions");
            foreach (var elem in Transitions)
            {
                elem.WriteToXML(context, "transition", typeof(MFSMTransition));
            }
            context.XmlTextWriter.WriteEndElement();
            
            // The layout info is written as a nested message under "layoutInfo" with
            // MFSMLayoutInfo as the expected type, so a subclass gets the type attribute.
            XMLTools.WriteMessageInElement(LayoutInfo, context, "layoutInfo", typeof(MFSMLayoutInfo));

        }
        /// <summary>
        /// Write the object on a SerializationContext in JSON format
        /// </summary>
        /// <param name="context">The SerializationContext to write into.</param>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the writing of the buffer</exception>
        public override void WriteToJSON(SerializationContext context, System.Type defaultType)
        {
            // This overload writes an unnamed object, as needed for array items.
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
            // This overload writes a property name before the object, as needed for a field inside
            // an enclosing object.
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
               context.JsonTextWriter.WritePropertyName("MFSM");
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
            // The base properties come first, so the JSON property order matches the XML element
            // order.
            base.WriteToJSONElem(context);
            JSONTools.WriteOptionalStringInElement(RelativeScriptPath,
                context, "relativeScriptPath");
            
            context.JsonTextWriter.WritePropertyName("states");
            context.JsonTextWriter.WriteStartArray();
            foreach (var elem in States)
            {
                elem.WriteToJSON(context, typeof(MFSMState));
            }
            context.JsonTextWriter.WriteEndArray();
            
            context.JsonTextWriter.WritePropertyName("events");
            context.JsonTextWriter.WriteStartArray();
            foreach (var elem in Events)
            {
                elem.WriteToJSON(context, typeof(MFSMEvent));
            }
            context.JsonTextWriter.WriteEndArray();
            
            context.JsonTextWriter.WritePropertyName("transitions");
            context.JsonTextWriter.WriteStartArray();
            foreach (var elem in Transitions)
            {
                elem.WriteToJSON(context, typeof(MFSMTransition));
            }
            context.JsonTextWriter.WriteEndArray();
            
            JSONTools.WriteMessageInElement(LayoutInfo, context, "layoutInfo", typeof(MFSMLayoutInfo));
        }

        /// <summary>
        /// Read the object from a DeserializationContext in JSON format
        /// </summary>
        /// <exception cref="System.Exception">
        /// Thrown when there is a problem during the reading of the context</exception>
        public override void ReadFromJSON(DeserializationContext context)
        {
            // The loop starts inside the object and stops on its closing brace, which the caller
            // then moves past.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    if (!ReadFromJSONElem(context))
                    {
                        // An unknown property is skipped together with its value, so unknown
                        // nested structures do not disturb the loop.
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
            // As in XML, base property names take precedence over the ones below.
            if (base.ReadFromJSONElem(context))
            {
                return true;
            }
            // The reader sits on a property name, so its Value is the property's name.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "relativeScriptPath":
                    RelativeScriptPath = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "states":
                    ListTools<MFSMState>.ReadListInJsonElement(States, context, "state", 
                        typeof(MFSMState));
                    return true;
                case "events":
                    ListTools<MFSMEvent>.ReadListInJsonElement(Events, context, "event", 
                        typeof(MFSMEvent));
                    return true;
                case "transitions":
                    ListTools<MFSMTransition>.ReadListInJsonElement(Transitions, context, "transition", 
                        typeof(MFSMTransition));
                    return true;
                case "layoutInfo":
                    // The reader is moved from the property name onto the value's start token
                    // before the object is read, unlike the list and string cases, which are
                    // handed the reader still on the name.
                    context.JsonTextReader.Read();
                    LayoutInfo = (MFSMLayoutInfo) JSONTools.ReadCompatibleObject(context, typeof(MFSMLayoutInfo));
                    return true;
            }
            return false;
        }
}
}
