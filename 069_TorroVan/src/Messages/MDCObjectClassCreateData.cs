using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Encapsulation of TorroVan Message
    /// Creation data for a document class.
	/// </summary>
    
    [System.Serializable]
	public  partial class MDCObjectClassCreateData : TorroVan.Messages.MDCObjectClassUpdateData
	{

		// fields management
		/// FIELD: Code
		public MCode Code;
		/// <summary>
		/// Default constructor.
		/// All properties are initialized to their default value.
		/// </summary>
		public MDCObjectClassCreateData()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// Copy constructor.
		/// All properties are initialized to the same value as the one of the parameter.
		/// </summary>
		/// <param name="toCopy">Message to copy</param>
		public MDCObjectClassCreateData(MDCObjectClassCreateData toCopy)
		: base(toCopy)
		{
			// Each nested message is copied through its own runtime type's copy constructor, so a
			// subclass instance stays a subclass in the copy; that type must therefore expose a
			// public constructor taking one argument of its own type, or the copy throws.
			this.Code=toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new object[]{toCopy.Code}) : null;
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
			// Child elements of this message sit one level below the current tag, so only elements
			// at exactly this depth are dispatched; deeper nodes belong to a child being read.
			int rootDepth=context.XmlTextReader.Depth+1;
			// A self-closing tag has no children and no end element, so reading on would consume
			// the siblings that follow it.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while (true)
			{
				context.XmlTextReader.Read();
				// Reads continue until the reader climbs above the child depth, which happens on
				// this message's own end element and leaves the reader positioned there.
				if ((context.XmlTextReader.Depth == rootDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					// The tag name is pushed so that any warning raised while reading the child is
					// reported under its path; the pop must follow on every path through the
					// block.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context))
					{
						// Unknown tags are only recorded as warnings, so extra elements from a
						// newer sender do not stop reading.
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
			// Base fields are tried first, so a tag that the base class also handles is never read
			// as "code" here.
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch(context.XmlTextReader.Name)
			{
			case "code":
				this.Code = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));				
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
				context.XmlTextWriter.WriteStartElement("MDCObjectClassCreateData");
			}
			// The type attribute is written only when the runtime type differs from the expected
			// one, so a reader can rebuild the exact subclass; with a null defaultType it is never
			// written.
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
			// Base fields are written before "code", matching the order in which the reader tries
			// them.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
		}

		/// <summary>
		/// Serialize this message into a JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			// The "sdstype" property comes first in the object so it is available before any field
			// is read.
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
			// This overload writes a property name before the object, so it is only valid inside
			// an enclosing JSON object; the other overload writes a bare object.
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{ 
				context.JsonTextWriter.WritePropertyName("MDCObjectClassCreateData");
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
			JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
		}

		/// <summary>
		/// Deserialize the message from a JSON stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextReader to use for serialization</param>
		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{  
			// The reader is expected to be inside the object; the loop stops on the first
			// EndObject it meets at this level and leaves the reader on it.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						// Skip moves past the value of an unknown property, including a whole
						// nested object or array, so its inner tokens are not taken as fields of
						// this message.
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
			// The current token is a property name here, so Value holds that name.
			switch(context.JsonTextReader.Value.ToString())
			{
			case "code":
				// Moves from the property name to its value before the nested message is read.
				context.JsonTextReader.Read();
				this.Code = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			default:
				return false;
			}
		}
	} // End of class
} // End of namespace
