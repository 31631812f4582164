/*
 * Holds a configuration file path and a list of MActionAssignment entries as an MAction subtype,
 * and converts them to and from XML and JSON. Each public Read or Write entry point handles the
 * element or object wrapper and the optional sdstype marker, then calls the matching Elem method.
 * That method lets the base MAction handle its own fields before this class handles
 * configurationFile and mapping. Readers dispatch by tag or property name, so field order in the
 * input does not matter, and names the base class claims never reach this class's switch.
 */
namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using System.Collections;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;
    using Newtonsoft.Json;
    using System.Collections.Generic;

    /// <summary>
    /// The action lauches a connection between BRAROZO and Object Designer.
    /// </summary>
	[Serializable]
    public class MActionDrareNo : MAction
	{
	
		/////////////////////////////////////////////////
        /// Constants
        /////////////////////////////////////////////////

		// Serializable fields

        /// <summary>configuration file path.</summary>
		public System.String ConfigurationFile;

        /// <summary>Mapping of Variables to export from source database</summary>
		public IList<MActionAssignment> Mapping = new List<MActionAssignment>();


		// Non serializable fields


        /////////////////////////////////////////////////
        /// Constructors
        /////////////////////////////////////////////////
        public MActionDrareNo()
        {
            // Initialize non serializable fields
            InitializeSpecificFields();
         }


        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">Object to copy</param>
        public MActionDrareNo(MActionDrareNo toCopy) : base(toCopy)
        {
            this.ConfigurationFile = toCopy.ConfigurationFile;
            // A new list holds the same MActionAssignment references, so adding or removing
            // entries on the copy leaves the source list alone, while editing a shared entry
            // changes both; a null source list makes the List constructor throw
            // ArgumentNullException.
            this.Mapping = new List<MActionAssignment>(toCopy.Mapping);
        }

        /// <summary>
        /// Reinitialize the object as it was after the basic constructor
        /// </summary>
        override public void Initialize()
        {
            // Base fields are reset before this class's own, the same order the default
            // constructor follows.
            base.Initialize();
            this.InitializeSpecificFields();
        }

        /// <summary>
        /// Reinitialize the specific and non serializable fields. The value of serializable fields are keep as it is.
        /// </summary>
        private void InitializeSpecificFields()
        {

        }

        /////////////////////////////////////////////////
        /// Serialization Methods
        /////////////////////////////////////////////////
        override public void ReadFromXML(DeserializationContext context)
        {
            // Direct children sit one level below the current element; for an element read at
            // depth 2, only elements at depth 3 are dispatched, and deeper nodes are passed over
            // by the loop.
            int depth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children and no end tag, so reading on would step past
            // it into the parent's content.
            if (context.XmlTextReader.IsEmptyElement == true) {
                return;
            }

            while (true)
            {
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
						// The tag name is pushed so any error or warning raised while reading this
						// child is reported under it, and it is popped whatever the outcome.
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (ReadFromXMLElem(context) == false) {
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						}
						context.ErrorBag.PopContext();
               }
               else if (context.XmlTextReader.Depth < depth) {
                    // A shallower depth means this element's end tag has just been read, and the
                    // reader is left on it for the caller.
                    break;
               }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Base tags are checked first, so a case here with the same name as a base tag would
            // never be reached.
            if (base.ReadFromXMLElem(context) == true) {
                return true;
            }

            switch (context.XmlTextReader.Name) {
                case "configurationFile":
                    this.ConfigurationFile = XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "mapping":
                    // Items are read into the existing Mapping list, with "mapping" as the item
                    // tag to match what WriteToXMLElem emits.
                    ListTools<MActionAssignment>.ReadListInElement(this.Mapping, context, "mapping", typeof (MActionAssignment));
                    return true;
                default:
                    return false;
            }
        }
        
        override public void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null) {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else {
                context.XmlTextWriter.WriteStartElement("MActionDrareNo");
            }

            // sdstype is written only when the runtime type differs from the type the caller
            // expects, so the concrete subclass is named; it has to come before WriteToXMLElem
            // because attributes cannot follow child content.
            if (defaultType != null && this.GetType().Equals(defaultType) == false) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);

            XMLTools.WriteMandatoryStringInElement(this.ConfigurationFile, context, "configurationFile");

            // The list is wrapped in one mapping element holding one mapping element per item, and
            // an empty list yields an empty wrapper.
            context.XmlTextWriter.WriteStartElement("mapping");
            foreach (MActionAssignment e1 in this.Mapping) {
		        e1.WriteToXML(context, "mapping", typeof(MActionAssignment));
            }
            context.XmlTextWriter.WriteEndElement();
        }


        override public void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes an unnamed object, the form used for array items such as the
            // Mapping entries below.
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && this.GetType().Equals(defaultType) == false) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }
            
            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        override public void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null) {
                // This overload writes a named property, so the writer must already be inside an
                // enclosing object.
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MActionDrareNo");
            }
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && this.GetType().Equals(defaultType) == false) {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(this.GetType().Name);
            }

            WriteToJSONElem(context);
            context.JsonTextWriter.WriteEndObject();
        }

        protected override void WriteToJSONElem(SerializationContext context)
        {
            base.WriteToJSONElem(context);

            JSONTools.WriteMandatoryStringInElement(this.ConfigurationFile, context, "configurationFile");

            context.JsonTextWriter.WritePropertyName("mapping");
            context.JsonTextWriter.WriteStartArray();
            foreach (MActionAssignment e1 in this.Mapping) {
		        e1.WriteToJSON(context, typeof(MActionAssignment));
            }
            context.JsonTextWriter.WriteEndArray();
        }

        override public void ReadFromJSON(DeserializationContext context)
        {
            // Walks tokens until this object's closing brace; a property that no reader claims has
            // its value skipped, so the loop resumes at the next property.
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                    if (ReadFromJSONElem(context) == false) {
						context.JsonTextReader.Skip();
					}
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            if (base.ReadFromJSONElem(context) == true) {
                return true;
            }

            // When called from ReadFromJSON the current token is a property name, so Value holds
            // that name.
            switch (context.JsonTextReader.Value.ToString()) {
                case "configurationFile":
                    this.ConfigurationFile = JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "mapping":
                    ListTools<MActionAssignment>.ReadListInJsonElement(this.Mapping, context, "mapping", typeof (MActionAssignment));
                    return true;
                default:
                    return false;
            }
        }
        
   }

}
