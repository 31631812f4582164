/*
 * Extends the LTA request data with a state, creation, start and error dates and an error text,
 * and moves all of it to and from XML and JSON. Public read and write methods handle the enclosing
 * element or object and hand each field to a protected per-element method that calls the base
 * class first. As a result, inherited fields are written first and are matched first on input.
 * Readers fill an existing instance in place.
 */
using System;

using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages
{
	[Serializable]
	public class MLTARequestInfo : MLTARequestData
	{
		#region Internal Data
		// The central state of the LTA Request.
		public MState State; 
		// The creation date of the LTA Request (used for sorting).
		public DateTime CreationDate; 
		// The start date of the LTA Request.
		public DateTime? StartDate; 
		// The error date of the LTA Request
		public DateTime? ErrorDate; 
		// The error text of the LTA Request
		public string ErrorText; 
		#endregion
		
		#region Constructors
		public MLTARequestInfo()
			: base()
		{
			InitializeSpecificFields();
		}
		
		public MLTARequestInfo(MLTARequestInfo toCopy)
			: base(toCopy)
		{
			// Clones State by its runtime type, so a subclass of MState survives the copy; that
			// type needs a constructor taking the source state, or Activator.CreateInstance
			// throws. The dates are value types and the text is an immutable string, so plain
			// assignment is enough for them.
			this.State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
			this.CreationDate = toCopy.CreationDate;
			this.StartDate = toCopy.StartDate;
			this.ErrorDate = toCopy.ErrorDate;
			this.ErrorText = toCopy.ErrorText;
		}
		#endregion

		#region Initialization
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}
		#endregion

		#region XML Methods
		public override void ReadFromXML(DeserializationContext context)
		{
			// Direct children sit one level below the current element: with the element at depth
			// 2, child tags are at depth 3, and the loop ends when the reader returns to depth 2
			// at the closing tag. An empty element has no closing tag, so returning at once stops
			// the loop from reading into the nodes that follow it.
			int elemDepth = context.XmlTextReader.Depth+1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == elemDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					// Warnings raised while reading this child are recorded under its tag name; an
					// unknown tag only adds a warning, and reading goes on with the next child.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < elemDepth)
					break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Inherited tags are tried first, so a name the base class claims never reaches the
			// cases below.
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name)
			{
				case "state":
					this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "creationDate":
					this.CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "startDate":
					this.StartDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "errorDate":
					this.ErrorDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "errorText":
					this.ErrorText = XMLTools.ReadOptionalStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLTARequestInfo");
				
			// Adds the runtime class name as sdstype only when it differs from a non-null declared
			// type, such as a subclass written where MLTARequestInfo is expected.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
			XMLTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
			XMLTools.WriteOptionalDateTimeInElement(this.StartDate, context, "startDate");
			XMLTools.WriteOptionalDateTimeInElement(this.ErrorDate, context, "errorDate");
			XMLTools.WriteOptionalStringInElement(this.ErrorText, context, "errorText");
		}
		#endregion
		
		#region JSON Methods
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
	
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Unlike the overload above, this one writes a property name before the object, so it
			// can only be used while an enclosing JSON object is open.
			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLTARequestInfo");
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
			JSONTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
			JSONTools.WriteOptionalDateTimeInElement(this.StartDate, context, "startDate");
			JSONTools.WriteOptionalDateTimeInElement(this.ErrorDate, context, "errorDate");
			JSONTools.WriteOptionalStringInElement(this.ErrorText, context, "errorText");
		}
		
		public override void ReadFromJSON(DeserializationContext context)
		{
			// Stops at the first EndObject token it sees, so any nested object value must be
			// consumed either by ReadFromJSONElem or by Skip, which passes over the whole value of
			// an unrecognised property.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString())
			{
				case "state":
					// Moves from the property name onto its value before the object reader runs;
					// the scalar cases below are called while the reader still sits on the name.
					context.JsonTextReader.Read();
					this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "creationDate":
					this.CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "startDate":
					this.StartDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "errorDate":
					this.ErrorDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "errorText":
					this.ErrorText = JSONTools.ReadOptionalStringInElement(context);
					return true;
				default:
					return false;
			}
		}
		#endregion
	}
}
