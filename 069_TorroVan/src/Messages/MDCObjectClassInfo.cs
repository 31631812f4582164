using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Encapsulation of TorroVan Message
    /// Element for a document class infor.
	/// </summary>
    
    [System.Serializable]
	public  partial class MDCObjectClassInfo : TorroVan.Messages.MDCObjectClassCreateData
	{

		// fields management
		/// FIELD: State
		public MState State;
		/// <summary>
		/// Default constructor.
		/// All properties are initialized to their default value.
		/// </summary>
		public MDCObjectClassInfo()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// Copy constructor.
		/// All properties are initialized to the same value as the one of the parameter.
		/// </summary>
		/// <param name="toCopy">Message to copy</param>
		public MDCObjectClassInfo(MDCObjectClassInfo toCopy)
		: base(toCopy)
		{
			// The state is copied through its runtime type's one-argument copy constructor, so a
			// subclass of MState stays that subclass in the copy.
			this.State=toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), new object[]{toCopy.State}) : null;
		}



		/// <summary>
		/// Initialize all message's properties to their default value.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Deserialize object from XML using the provided parser's context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextReader to use for deserialization</param>
		/// <remarks>
		/// The Reader must be positionned on the tag that represents this message on input.
		/// If the message is properly processed the Reader will be positionned on the XmlNodeType.EndElement
		/// corresponding to this message on exit.
		/// </remarks>
		public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// Only elements one level below this tag are dispatched, and reading stops on this
			// message's end element; a self-closing tag returns at once.
			int rootDepth=context.XmlTextReader.Depth+1;
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while (true)
			{
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == rootDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context))
					{
						// An unrecognised tag, after the base chain has also refused it, is
						// reported as a warning and its content is passed over by the depth check.
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Deserialize child element for this message from XML using the provided parser's context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextReader to use for deserialization</param>
		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// The whole base chain is consulted first, so "code" and the base update fields are
			// handled before "state".
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch(context.XmlTextReader.Name)
			{
			case "state":
				this.State = (MState) XMLTools.ReadCompatibleObject(context, typeof(MState));				
				return true;
			default:
				return false;
			}
		}

		/// <summary>
		/// Serialize this message into an XML text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextWriter to use for serialization</param>
		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{ 
				context.XmlTextWriter.WriteStartElement("MDCObjectClassInfo");
			}
			// The "sdstype" attribute appears only when the instance is a subclass of the expected
			// type.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Serialize the child element for this messages in an XML text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextWriter to use for serialization</param>
		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			// Inherited fields come first and "state" last, so the output extends that of the base
			// class.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
		}

		/// <summary>
		/// Serialize this message into a JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Serialize this message into a JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		/// <param name="defaultType">If the object is a subclass of defaultType, it will be named accordingly.</param>
		/// <param name="rootTagOverride">Replace the default element name to 'rootTagOverride'.</param>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Emits a named property rather than a bare object, so it must be called while an
			// enclosing object is open.
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{ 
				context.JsonTextWriter.WritePropertyName("MDCObjectClassInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Serialize the child element for this messages in an JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
		}

		/// <summary>
		/// Deserialize the message from a JSON stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextReader to use for serialization</param>
		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{  
			// Consumes properties until this object's EndObject and leaves the reader on it;
			// unmatched properties are skipped whole.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Deserialize a child element of the message from a JSON stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextReader to use for serialization</param>
		protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			switch(context.JsonTextReader.Value.ToString())
			{
			case "state":
				// Step from the property name onto its value before reading the nested message.
				context.JsonTextReader.Read();
				this.State = (MState) JSONTools.ReadCompatibleObject(context, typeof(MState));
				return true;
			default:
				return false;
			}
		}
	} // End of class
} // End of namespace
