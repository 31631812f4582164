using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Encapsulation of TorroVan Message
    /// Data for a document creation.
	/// </summary>
    
    [System.Serializable]
	public  partial class MDCObjectCreateData : TorroVan.LowLevel.IMessage
	{

		// fields management
		/// FIELD: Properties
		public MDCObjectBaseProperties Properties;
		/// FIELD: IndexCard
		public MIndexCard IndexCard;
		/// FIELD: BinaryContent
		public MDCObjectVersionCreateData BinaryContent;
		/// FIELD: SavedQueryData
		public MDCObjectUnifiedSearchCriteria SavedQueryData;
		/// FIELD: SecurityData
		public MDCObjectSecurityData SecurityData;
		/// FIELD: RetentionData
		public MDCObjectRetentionData RetentionData;
		/// FIELD: ShortcutData
		public MCode ShortcutData;
		/// <summary>
		/// Default constructor.
		/// All properties are initialized to their default value.
		/// </summary>
		public MDCObjectCreateData()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// Copy constructor.
		/// All properties are initialized to the same value as the one of the parameter.
		/// </summary>
		/// <param name="toCopy">Message to copy</param>
		public MDCObjectCreateData(MDCObjectCreateData toCopy)
		: base()
		{
			// A subclass of MDCObjectBaseProperties keeps its own type in the copy, which works
			// only if that type has a public copy constructor.
			this.Properties=toCopy.Properties != null ? (MDCObjectBaseProperties)Activator.CreateInstance(toCopy.Properties.GetType(), new object[]{toCopy.Properties}) : null;
			this.IndexCard=toCopy.IndexCard != null ? (MIndexCard)Activator.CreateInstance(toCopy.IndexCard.GetType(), new object[]{toCopy.IndexCard}) : null;
			this.BinaryContent=toCopy.BinaryContent != null ? (MDCObjectVersionCreateData)Activator.CreateInstance(toCopy.BinaryContent.GetType(), new object[]{toCopy.BinaryContent}) : null;
			this.SavedQueryData=toCopy.SavedQueryData != null ? (MDCObjectUnifiedSearchCriteria)Activator.CreateInstance(toCopy.SavedQueryData.GetType(), new object[]{toCopy.SavedQueryData}) : null;
			this.SecurityData=toCopy.SecurityData != null ? (MDCObjectSecurityData)Activator.CreateInstance(toCopy.SecurityData.GetType(), new object[]{toCopy.SecurityData}) : null;
			this.RetentionData=toCopy.RetentionData != null ? (MDCObjectRetentionData)Activator.CreateInstance(toCopy.RetentionData.GetType(), new object[]{toCopy.RetentionData}) : null;
			this.ShortcutData=toCopy.ShortcutData != null ? (MCode)Activator.CreateInstance(toCopy.ShortcutData.GetType(), new object[]{toCopy.ShortcutData}) : null;
		}



		/// <summary>
		/// Initialize all message's properties to their default value.
		/// </summary>
		public virtual void Initialize()
		{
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
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// Only elements one level below this tag are dispatched; an empty element returns at
			// once, and reading stops on this message's end element.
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
						// Unknown tags give a warning and the rest of the message is still read.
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
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// With no base class to ask, this switch alone decides which tags belong to the
			// message; returning false marks the tag as unknown.
			switch(context.XmlTextReader.Name)
			{
			case "properties":
				this.Properties = (MDCObjectBaseProperties) XMLTools.ReadCompatibleObject(context, typeof(MDCObjectBaseProperties));				
				return true;
			case "indexCard":
				this.IndexCard = (MIndexCard) XMLTools.ReadCompatibleObject(context, typeof(MIndexCard));				
				return true;
			case "binaryContent":
				this.BinaryContent = (MDCObjectVersionCreateData) XMLTools.ReadCompatibleObject(context, typeof(MDCObjectVersionCreateData));				
				return true;
			case "savedQueryData":
				this.SavedQueryData = (MDCObjectUnifiedSearchCriteria) XMLTools.ReadCompatibleObject(context, typeof(MDCObjectUnifiedSearchCriteria));				
				return true;
			case "securityData":
				this.SecurityData = (MDCObjectSecurityData) XMLTools.ReadCompatibleObject(context, typeof(MDCObjectSecurityData));				
				return true;
			case "retentionData":
				this.RetentionData = (MDCObjectRetentionData) XMLTools.ReadCompatibleObject(context, typeof(MDCObjectRetentionData));				
				return true;
			case "shortcutData":
				this.ShortcutData = (MCode) XMLTools.ReadCompatibleObject(context, typeof(MCode));				
				return true;
			default:
				return false;
			}
		}

		/// <summary>
		/// Serialize this message into an XML text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextWriter to use for serialization</param>
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{ 
				context.XmlTextWriter.WriteStartElement("MDCObjectCreateData");
			}
			// The "sdstype" attribute is written only when the instance is a subclass of
			// defaultType; with a null defaultType it is never written.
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
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			// Each nested part is written under its own element name with its declared type, so a
			// subclass instance carries its own type marker.
			XMLTools.WriteMessageInElement(this.Properties, context, "properties", typeof(MDCObjectBaseProperties));
			XMLTools.WriteMessageInElement(this.IndexCard, context, "indexCard", typeof(MIndexCard));
			XMLTools.WriteMessageInElement(this.BinaryContent, context, "binaryContent", typeof(MDCObjectVersionCreateData));
			XMLTools.WriteMessageInElement(this.SavedQueryData, context, "savedQueryData", typeof(MDCObjectUnifiedSearchCriteria));
			XMLTools.WriteMessageInElement(this.SecurityData, context, "securityData", typeof(MDCObjectSecurityData));
			XMLTools.WriteMessageInElement(this.RetentionData, context, "retentionData", typeof(MDCObjectRetentionData));
			XMLTools.WriteMessageInElement(this.ShortcutData, context, "shortcutData", typeof(MCode));
		}

		/// <summary>
		/// Serialize this message into a JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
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
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Writes a named property and then an object, so it must be called while an enclosing
			// object is open; the other overload writes a bare object.
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{ 
				context.JsonTextWriter.WritePropertyName("MDCObjectCreateData");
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
		protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			JSONTools.WriteMessageInElement(this.Properties, context, "properties", typeof(MDCObjectBaseProperties));
			JSONTools.WriteMessageInElement(this.IndexCard, context, "indexCard", typeof(MIndexCard));
			JSONTools.WriteMessageInElement(this.BinaryContent, context, "binaryContent", typeof(MDCObjectVersionCreateData));
			JSONTools.WriteMessageInElement(this.SavedQueryData, context, "savedQueryData", typeof(MDCObjectUnifiedSearchCriteria));
			JSONTools.WriteMessageInElement(this.SecurityData, context, "securityData", typeof(MDCObjectSecurityData));
			JSONTools.WriteMessageInElement(this.RetentionData, context, "retentionData", typeof(MDCObjectRetentionData));
			JSONTools.WriteMessageInElement(this.ShortcutData, context, "shortcutData", typeof(MCode));
		}

		/// <summary>
		/// Deserialize the message from a JSON stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextReader to use for serialization</param>
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{  
			// Reading stops on the first EndObject at this level; the reader is left on it for the
			// caller.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						// Skip passes over the whole value of an unknown property, including
						// nested objects, so its inner keys are not read as fields of this
						// message.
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
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// The token here is a property name, so Value is its key; every case moves onto the
			// value before reading the nested message.
			switch(context.JsonTextReader.Value.ToString())
			{
			case "properties":
				// Without this Read the nested reader would start on the property name instead of
				// the value.
				context.JsonTextReader.Read();
				this.Properties = (MDCObjectBaseProperties) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectBaseProperties));
				return true;
			case "indexCard":
				context.JsonTextReader.Read();
				this.IndexCard = (MIndexCard) JSONTools.ReadCompatibleObject(context, typeof(MIndexCard));
				return true;
			case "binaryContent":
				context.JsonTextReader.Read();
				this.BinaryContent = (MDCObjectVersionCreateData) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectVersionCreateData));
				return true;
			case "savedQueryData":
				context.JsonTextReader.Read();
				this.SavedQueryData = (MDCObjectUnifiedSearchCriteria) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectUnifiedSearchCriteria));
				return true;
			case "securityData":
				context.JsonTextReader.Read();
				this.SecurityData = (MDCObjectSecurityData) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectSecurityData));
				return true;
			case "retentionData":
				context.JsonTextReader.Read();
				this.RetentionData = (MDCObjectRetentionData) JSONTools.ReadCompatibleObject(context, typeof(MDCObjectRetentionData));
				return true;
			case "shortcutData":
				context.JsonTextReader.Read();
				this.ShortcutData = (MCode) JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			default:
				return false;
			}
		}
	} // End of class
} // End of namespace
