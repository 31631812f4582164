/*
 * Extends MWFNode with task settings: a task user and supervisors, scripting options, a
 * notification code, acceptance and override flags, and a data grid column layout. Every step
 * chains to MWFNode. The copy constructor and Initialize call the base first, the per-field
 * writers emit base fields before these, and the per-field readers offer each name to the base
 * before trying their own. The public XML and JSON entry methods repeat the wrapper logic so that
 * the default tag becomes MWFNodeUI. The NOTIFICATION constants at the end list the codes for
 * Notification, but nothing here checks the value against them.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Messages;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Xml;

namespace TorroVan.Messages
{
	[Serializable]
    public class MWFNodeUI : MWFNode
    {
		//////////////////////// FIELDS ////////////////////////
		public MWFTaskUser TaskUser;
		public MWFTaskScriptingOptions TaskScriptingOptions;
		public MWFTaskUser Supervisors;
		/// <summary>
		/// The bool fields are plain values, not nullable, so they are always written, as false
		/// when never set.
		/// </summary>
		public bool OverrideSupervisors;
		public String Notification;
		public bool AutoAccept;
		public bool OverrideOperators;
		public MDataGridConfiguration TaskColumnsConfiguration;
		//////////////////////// CONSTRUCTORS ////////////////////////
		public MWFNodeUI()	: base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// base(toCopy) copies the MWFNode fields first; this body then copies only the fields
		/// declared here.
		/// </summary>
		public MWFNodeUI(MWFNodeUI toCopy) : base( toCopy )
		{
			// Each message-typed field is rebuilt through the runtime type's constructor that
			// takes the source, keeping subclasses; null stays null. TaskUser and Supervisors each
			// get their own new object, so the copy never has them share one instance.
			TaskUser = toCopy.TaskUser==null ? null : (MWFTaskUser) Activator.CreateInstance(toCopy.TaskUser.GetType(), toCopy.TaskUser);
			TaskScriptingOptions = toCopy.TaskScriptingOptions==null ? null : (MWFTaskScriptingOptions) Activator.CreateInstance(toCopy.TaskScriptingOptions.GetType(), toCopy.TaskScriptingOptions);
			Supervisors = toCopy.Supervisors==null ? null : (MWFTaskUser) Activator.CreateInstance(toCopy.Supervisors.GetType(), toCopy.Supervisors);
			OverrideSupervisors = toCopy.OverrideSupervisors;
			Notification = toCopy.Notification;
			AutoAccept = toCopy.AutoAccept;
			OverrideOperators = toCopy.OverrideOperators;
			TaskColumnsConfiguration = toCopy.TaskColumnsConfiguration==null ? null : (MDataGridConfiguration) Activator.CreateInstance(toCopy.TaskColumnsConfiguration.GetType(), toCopy.TaskColumnsConfiguration);
		}

		/// <summary>
		/// Calls the base first, so this class's setup runs after MWFNode's.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}
		//////////////////////// SERIALIZATION ////////////////////////
		
		public override void ReadFromXML(DeserializationContext context)
		{
		    // Only direct children at this depth go to ReadFromXMLElem. Because that method is
		    // virtual, these children reach both the MWFNode fields and the fields declared here.
		    int originalDepth = context.XmlTextReader.Depth + 1;
		    if (context.XmlTextReader.IsEmptyElement)
		    {
				return;
		    }
		    while(true)
		    {
		        context.XmlTextReader.Read();
		        if (context.XmlTextReader.Depth == originalDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
		        {
		            context.ErrorBag.PushContext(context.XmlTextReader.Name);
		            if (!ReadFromXMLElem(context))
		                context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
		            context.ErrorBag.PopContext();
		        }
				else if (context.XmlTextReader.Depth < originalDepth)
					break;
		    }
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// The base gets each name first. If MWFNode handles a name, the matching case below
			// never runs, so a field name added here must not match one that MWFNode reads.
			if (base.ReadFromXMLElem(context))
				return true;
			
			switch (context.XmlTextReader.Name) 
			{
				case "taskUser":
					TaskUser = (MWFTaskUser) XMLTools.ReadCompatibleObject(context, typeof(MWFTaskUser));
					return true;
				case "taskScriptingOptions":
					TaskScriptingOptions = (MWFTaskScriptingOptions) XMLTools.ReadCompatibleObject(context, typeof(MWFTaskScriptingOptions));
					return true;
				case "supervisors":
					Supervisors = (MWFTaskUser) XMLTools.ReadCompatibleObject(context, typeof(MWFTaskUser));
					return true;
				case "overrideSupervisors":
					// A bool whose element is missing keeps false, its value after construction,
					// because only elements that are present reach this switch.
					OverrideSupervisors = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "notification":
					// Any string is accepted here; the NOTIFICATION codes are not enforced on
					// read.
					Notification = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "autoAccept":
					AutoAccept = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "overrideOperators":
					OverrideOperators = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "taskColumnsConfiguration":
					TaskColumnsConfiguration = (MDataGridConfiguration) XMLTools.ReadCompatibleObject(context, typeof(MDataGridConfiguration));
					return true;
				default:
					return false;
			}
		}
		
		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
		    // For example, WriteToXML(context, null, typeof(MWFNode)) opens a MWFNodeUI element
		    // with sdstype set to MWFNodeUI. WriteToXML(context, "node", typeof(MWFNodeUI)) opens
		    // a plain node element with no attribute.
		    if (rootTagOverride != null)
		        context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
		        context.XmlTextWriter.WriteStartElement("MWFNodeUI");
		    if (defaultType != null && !defaultType.Equals(GetType()))
		        context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				
		    WriteToXMLElem(context);

		    context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base fields are written first, so MWFNode's elements come before these in the
			// output; the reader accepts any order.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(TaskUser, context, "taskUser", typeof(MWFTaskUser));
			XMLTools.WriteMessageInElement(TaskScriptingOptions, context, "taskScriptingOptions", typeof(MWFTaskScriptingOptions));
			XMLTools.WriteMessageInElement(Supervisors, context, "supervisors", typeof(MWFTaskUser));
			XMLTools.WriteMandatoryBoolInElement(OverrideSupervisors, context, "overrideSupervisors");
			XMLTools.WriteMandatoryStringInElement(Notification, context, "notification");
			XMLTools.WriteMandatoryBoolInElement(AutoAccept, context, "autoAccept");
			XMLTools.WriteMandatoryBoolInElement(OverrideOperators, context, "overrideOperators");
			XMLTools.WriteMessageInElement(TaskColumnsConfiguration, context, "taskColumnsConfiguration", typeof(MDataGridConfiguration));
		}		

		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			// sdstype, when present, is the first property of the object, ahead of all fields
			// written by WriteToJSONElem.
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
			   	context.JsonTextWriter.WriteValue(GetType().Name);
			}

	  		WriteToJSONElem(context);

	  		context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the property name, defaulting to MWFNodeUI, before the object, so an enclosing
		/// object must already be open.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
		  	}
			else {
				context.JsonTextWriter.WritePropertyName("MWFNodeUI");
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

		protected override void WriteToJSONElem(SerializationContext context)
	    {
			// MWFNode's properties come first, followed by those declared here.
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(TaskUser, context, "taskUser", typeof(MWFTaskUser));
			JSONTools.WriteMessageInElement(TaskScriptingOptions, context, "taskScriptingOptions", typeof(MWFTaskScriptingOptions));
			JSONTools.WriteMessageInElement(Supervisors, context, "supervisors", typeof(MWFTaskUser));
			JSONTools.WriteMandatoryBoolInElement(OverrideSupervisors, context, "overrideSupervisors");
			JSONTools.WriteMandatoryStringInElement(Notification, context, "notification");
			JSONTools.WriteMandatoryBoolInElement(AutoAccept, context, "autoAccept");
			JSONTools.WriteMandatoryBoolInElement(OverrideOperators, context, "overrideOperators");
			JSONTools.WriteMessageInElement(TaskColumnsConfiguration, context, "taskColumnsConfiguration", typeof(MDataGridConfiguration));
	    }
		
		public override void ReadFromJSON(DeserializationContext context) {
			// Properties of the base and of this class may be mixed in any order; each is
			// dispatched by name through the virtual ReadFromJSONElem until the EndObject closing
			// this node.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
	        {
	            if (context.JsonTextReader.TokenType.Equals(JsonToken.PropertyName))
	            {
	                if (!ReadFromJSONElem(context))
	                    context.JsonTextReader.Skip();
	            }
				
	            context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// A property the base handles is consumed there and counts as handled; only names the
			// base rejects reach the switch below.
			if (base.ReadFromJSONElem(context))
				return true;
			
			switch (context.JsonTextReader.Value.ToString()) 
			{
				case "taskUser":
					// Message-valued properties are stepped onto their value first, while the bool
					// and string helpers receive the reader on the property name.
					context.JsonTextReader.Read();
					TaskUser = (MWFTaskUser) JSONTools.ReadCompatibleObject(context, typeof(MWFTaskUser));
					return true;
				case "taskScriptingOptions":
					context.JsonTextReader.Read();
					TaskScriptingOptions = (MWFTaskScriptingOptions) JSONTools.ReadCompatibleObject(context, typeof(MWFTaskScriptingOptions));
					return true;
				case "supervisors":
					context.JsonTextReader.Read();
					Supervisors = (MWFTaskUser) JSONTools.ReadCompatibleObject(context, typeof(MWFTaskUser));
					return true;
				case "overrideSupervisors":
					OverrideSupervisors = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "notification":
					Notification = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "autoAccept":
					AutoAccept = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "overrideOperators":
					OverrideOperators = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "taskColumnsConfiguration":
					context.JsonTextReader.Read();
					TaskColumnsConfiguration = (MDataGridConfiguration) JSONTools.ReadCompatibleObject(context, typeof(MDataGridConfiguration));
					return true;
				// Returning false makes ReadFromJSON skip the whole value of the unknown property.
				default:
					return false;
			}
		}		
		//////////////////////// SEMANTIC ELEMENTS ////////////////////////
		/// <summary>
		/// None		
		/// </summary>
		public static readonly String NOTIFICATION_NONE = "N";
		/// <summary>
		/// Immediate		
		/// </summary>
		public static readonly String NOTIFICATION_IMMEDIATE = "I";
		/// <summary>
		/// Delayed		
		/// </summary>
		public static readonly String NOTIFICATION_DELAYED = "D";
		/// <summary>
		/// The set of all Notification values.
		/// </summary>
		public static readonly String[] ALL_NOTIFICATION = { 
			NOTIFICATION_NONE, 
			NOTIFICATION_IMMEDIATE, 
			NOTIFICATION_DELAYED
		};
	}
}
