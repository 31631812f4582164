namespace TorroVan.Messages
{
    using System;
    using System.Xml;
    using TorroVan.LowLevel;
    using ZalmeZa.Tools;
    using Newtonsoft.Json;

    /// <summary>
    /// The action launch a the execution of a worklows with the mechanism of import job. 
    /// The workflow params can be set with assignments, it uses the same expression langage.
    /// <br/>
    /// It also create a variable called ImportParameter of type WorkflowParameter that contained the meta data the tio configure a worflow execution. 
    /// The execution context define the action that are uesd to send back the response to object designer.
    /// </summary>
	[Serializable]
    public class MActionLaunchWorkflow : MAction
	{
		
		/////////////////////////////////////////////////
        /// Constants
        /////////////////////////////////////////////////

		// Serializable fields

        /// <summary>
        /// Worflow defined in object designer
        /// </summary>
		public MCode Workflow;

        /// <summary>
        /// Expression to evaluate in context to find the object used as object depend on the workflow, if the workflow uses object
        /// </summary>
		public string ObjectExpression = null;
        
        /// <summary>
        /// Flag to defined if BRAROZO wait for the end of workflow for continue mapping progression
        /// </summary>
		public bool SynchronizeWorkflow;

        /// <summary>
        /// Variable name to store the results of the workflow.<br/>
        /// The results are store in ResultWorkflow, the InvokingObject, and the Response of workflow execution is store in a variable named Result + WorkflowName 
        /// if the variable is not defined in context<br/>
        /// If the workflow is not Synchronous, there is no guarantee that the variable is set.
        /// </summary>
		public string ResultVariableName = null;


        // Non serializable fields


        /////////////////////////////////////////////////
        /// Constructors
        /////////////////////////////////////////////////
        public MActionLaunchWorkflow()
        {
            // Initialize non serializable fields
            InitializeSpecificFields();
         }


        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="toCopy">Object to copy</param>
        public MActionLaunchWorkflow(MActionLaunchWorkflow toCopy) : base(toCopy)
        {
            // A new instance of the same runtime type is created through its copy constructor, so
            // a subclass of MCode keeps its type; this needs every such type to have a public
            // constructor taking its own type.
            this.Workflow = toCopy.Workflow != null ? (MCode) Activator.CreateInstance(toCopy.Workflow.GetType(), toCopy.Workflow) : null;
            // The string and bool fields are plain values or immutable strings, so assigning them
            // directly gives an independent copy.
            this.ObjectExpression = toCopy.ObjectExpression;
            this.SynchronizeWorkflow = toCopy.SynchronizeWorkflow;
            this.ResultVariableName = toCopy.ResultVariableName;
        }

        /// <summary>
        /// Reinitialize the object as it was after the basic constructor
        /// </summary>
        override public void Initialize()
        {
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
            // Only elements exactly one level deeper than the current element are read as fields.
            int depth = context.XmlTextReader.Depth + 1;

            // A self-closing element has no children to read and no end tag.
            if (context.XmlTextReader.IsEmptyElement == true) {
                return;
            }

            while (true)
            {
                // The loop ends at this element's end tag, when the reader returns to a depth
                // below the child level.
                context.XmlTextReader.Read();
                if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
						// The child tag is pushed as error context and popped again once that
						// child is handled.
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
                        if (ReadFromXMLElem(context) == false) {
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						}
						context.ErrorBag.PopContext();
               }
               else if (context.XmlTextReader.Depth < depth) {
                    break;
               }
            }
        }

        protected override bool ReadFromXMLElem(DeserializationContext context)
        {
            // Inherited MAction tags take precedence over the ones handled here.
            if (base.ReadFromXMLElem(context) == true) {
                return true;
            }

            switch (context.XmlTextReader.Name) {
                case "workflow":
                    // Reads the workflow as MCode or a compatible subclass; if the result is not
                    // an MCode, the as-cast leaves Workflow null.
                    this.Workflow = XMLTools.ReadCompatibleObject(context, typeof (MCode)
                    ) as MCode;
                    return true;
                case "objectExpression":
                    // The optional readers allow the element to be absent, so ObjectExpression and
                    // ResultVariableName stay null when it is.
                    this.ObjectExpression = XMLTools.ReadOptionalStringInElement(context);
                    return true;
                case "synchronizeWorkflow":
                    // synchronizeWorkflow is read as mandatory, matching the writer, which always
                    // emits it.
                    this.SynchronizeWorkflow = XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "resultVariableName":
                    this.ResultVariableName = XMLTools.ReadOptionalStringInElement(context);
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
                context.XmlTextWriter.WriteStartElement("MActionLaunchWorkflow");
            }

            // The sdstype attribute is added only for subclasses, so the matching subclass can be
            // created on reading.
            if (defaultType != null && this.GetType().Equals(defaultType) == false) {
                context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
            }

            this.WriteToXMLElem(context);

            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Write order is base fields, then workflow, object expression, synchronize flag and
        /// result variable name.
        /// </summary>
        protected override void WriteToXMLElem(SerializationContext context)
        {
            base.WriteToXMLElem(context);

            // The expected type is passed so an MCode subclass is tagged with its type name.
            XMLTools.WriteMessageInElement(this.Workflow, context, "workflow", typeof (MCode));
            XMLTools.WriteOptionalStringInElement(this.ObjectExpression, context, "objectExpression");
            XMLTools.WriteMandatoryBoolInElement(this.SynchronizeWorkflow, context, "synchronizeWorkflow");
            XMLTools.WriteOptionalStringInElement(this.ResultVariableName, context, "resultVariableName");

        }


        /// <summary>
        /// Writes an unnamed object, used when the action is an element of an array.
        /// </summary>
        override public void WriteToJSON(SerializationContext context, Type defaultType)
        {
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
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else {
                context.JsonTextWriter.WritePropertyName("MActionLaunchWorkflow");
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

            JSONTools.WriteMessageInElement(this.Workflow, context, "workflow", typeof (MCode));
            JSONTools.WriteOptionalStringInElement(this.ObjectExpression, context, "objectExpression");
            JSONTools.WriteMandatoryBoolInElement(this.SynchronizeWorkflow, context, "synchronizeWorkflow");
            JSONTools.WriteOptionalStringInElement(this.ResultVariableName, context, "resultVariableName");

        }

        
        /// <summary>
        /// Stops on the object's closing brace and leaves it for the caller to consume.
        /// </summary>
        override public void ReadFromJSON(DeserializationContext context)
        {
            while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
                if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
                    if (ReadFromJSONElem(context) == false) {
						// Skip discards the value of an unknown property, including any nested
						// structure.
						context.JsonTextReader.Skip();
					}
                }
                context.JsonTextReader.Read();
            }
        }

        protected override bool ReadFromJSONElem(DeserializationContext context)
        {
            // Base MAction properties are tried first.
            if (base.ReadFromJSONElem(context) == true) {
                return true;
            }

            string field = context.JsonTextReader.Value.ToString();
            switch (field) {
                case "workflow":
                    // Moves from the property name to the start of the value, since
                    // ReadCompatibleObject reads from the value itself.
                    context.JsonTextReader.Read();
                    // If the result is not an MCode, the as-cast leaves Workflow null.
                    this.Workflow = JSONTools.ReadCompatibleObject(context, typeof (MCode)
                    ) as MCode;
                    return true;
                case "objectExpression":
                    this.ObjectExpression = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                case "synchronizeWorkflow":
                    this.SynchronizeWorkflow = JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "resultVariableName":
                    this.ResultVariableName = JSONTools.ReadOptionalStringInElement(context);
                    return true;
                default:
                    return false;
            }
        }
                
   }
}
