using System;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Wraps one int so it can travel as a message.
	/// </summary>
	[ Serializable ]
	public class MInteger : IMessage
	{
		/// <summary>
		/// Defaults to 0 when no value tag is read.
		/// </summary>
		public int Value;
		/* Constructors */
		public MInteger()
		{
			InitializeSpecificFields();
		}

		/* Copy constructor */
		public MInteger(MInteger toCopy)
		{
			// A value type, so a plain assignment makes an independent copy.
			Value = toCopy.Value;
		}
		/* Initialize the content of the object (important with regards to sub-objects) */
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
		/* Initialize fields of this class */
		private void InitializeSpecificFields()
		{
		}
		/* Reads all fields in this object from XML */
		public virtual void ReadFromXML(DeserializationContext context)
		{
			int curDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return; /* No attributes to read */
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == curDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < curDepth) {
					break;
				}
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			string currElemName = context.XmlTextReader.Name;
			switch(currElemName) {
			case "value":
				// The value is mandatory; how a missing or non-numeric value is reported is left
				// to the helper.
				this.Value = XMLTools.ReadMandatoryIntInElement(context);
				return true;
			default:
				return false;
			}
		}
		/* Writing in XML function */
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MInteger");
			}
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/* Write all internal values of the object as XML elements */
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Always written, including when it is 0, so output never leaves the value out.
			XMLTools.WriteMandatoryIntInElement(this.Value, context, "value");
		}
		/* Writing in JSON function */
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MInteger");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/* Write all internal values of the object as JSON properties */
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryIntInElement(this.Value, context, "value");
		}
		/* Reads from JSON function */
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Unknown properties are skipped whole, so any extra data the sender adds is ignored.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			string currElemName = context.JsonTextReader.Value.ToString();
			switch(currElemName) {
			case "value":
				this.Value = JSONTools.ReadMandatoryIntInElement(context);
				return true;
			default:
				return false;
			}
		}
	}
}
