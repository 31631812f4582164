/*
 * Copies, initializes and converts an action message to and from XML and JSON; this is a root
 * message class with no base to defer to. ReadFromXML and ReadFromJSON loop over one object's
 * children and hand each name to the protected ReadFromXMLElem or ReadFromJSONElem. These set
 * ExecutionConditionExpression, Order or Type and return false for names they do not know. The
 * write methods open the object, optionally tag it with its runtime type, let the protected Elem
 * methods emit the three fields, and close it. Subclasses can extend either direction by
 * overriding the protected methods and calling them first.
 */
using System;

using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

using System.Xml;
using Newtonsoft.Json;
namespace TorroVan.Messages {
	[Serializable]
	public partial class MAction : IMessage{
		public MAction()
			{
				InitializeSpecificFields();
			}

		/// <summary>
		/// Every field is a string or a nullable int, so plain assignment already gives an
		/// independent copy.
		/// </summary>
		public MAction(MAction toCopy)
			{
				ExecutionConditionExpression = toCopy.ExecutionConditionExpression;
				Order = toCopy.Order;
				Type = toCopy.Type;
			}

		public virtual void Initialize()
			{
				InitializeSpecificFields();
			}
		private void InitializeSpecificFields()
			{
				
			}
		/// <summary>
		/// Expects the reader on the action's start element. Children one level below it are
		/// dispatched, and the loop ends when the reader climbs back to the start element's depth,
		/// at its end tag.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
			{
				int depth = context.XmlTextReader.Depth + 1;
				if (context.XmlTextReader.IsEmptyElement) return;

				while (true)
					{
						context.XmlTextReader.Read();
						
						if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
							{
								context.ErrorBag.PushContext(context.XmlTextReader.Name);
								// Unknown child elements are recorded as warnings and reading
								// continues, so extra tags do not stop deserialization.
								if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
								context.ErrorBag.PopContext();
							} else if (context.XmlTextReader.Depth < depth) break;
					} // while
			}
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
			{
				// The switch matches on the element's local tag name as written in the document.
				switch(context.XmlTextReader.Name)
					{
						case "executionConditionExpression":
							ExecutionConditionExpression = XMLTools.ReadOptionalStringInElement(context);
							return true;
						case "order":
							// Order is nullable, so an element read here can leave it null.
							Order = XMLTools.ReadOptionalIntInElement(context);
							return true;
						case "type":
							// type is read as a mandatory string, unlike the two optional fields
							// above.
							Type = XMLTools.ReadMandatoryStringInElement(context);
							return true;
					}
				return false;
			}
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) 
			{
				if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride); 
				else context.XmlTextWriter.WriteStartElement("MAction");

				// The sdstype attribute is added only when the actual class differs from the
				// expected defaultType; with a null defaultType it is never written.
				if (defaultType != null && !defaultType.Equals(GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				WriteToXMLElem(context);
				context.XmlTextWriter.WriteEndElement();
			}
		protected virtual void WriteToXMLElem(SerializationContext context)
			{
				
				XMLTools.WriteOptionalStringInElement(ExecutionConditionExpression, context, "executionConditionExpression");
				XMLTools.WriteOptionalIntInElement(Order, context, "order");
				// Field order here is the order the elements appear in the output, and it matches
				// the JSON writer below.
				XMLTools.WriteMandatoryStringInElement(Type, context, "type");
			}
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
			{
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
		/// Used when the object is the value of a named property: the name is written, then the
		/// object. rootTagOverride replaces the default name.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
			{
				if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride); 
				else context.JsonTextWriter.WritePropertyName("MAction");

				context.JsonTextWriter.WriteStartObject();
				if (defaultType != null && !defaultType.Equals(GetType()))
					{
						context.JsonTextWriter.WritePropertyName("sdstype");
						context.JsonTextWriter.WriteValue(GetType().Name);
					}
				WriteToJSONElem(context);
				context.JsonTextWriter.WriteEndObject();
			}
		protected virtual void WriteToJSONElem(SerializationContext context)
			{
				
				JSONTools.WriteOptionalStringInElement(ExecutionConditionExpression, context, "executionConditionExpression");
				JSONTools.WriteOptionalIntInElement(Order, context, "order");
				JSONTools.WriteMandatoryStringInElement(Type, context, "type");
			}
		/// <summary>
		/// Unknown JSON properties are skipped without any warning, unlike unknown XML tags.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context) 
			{
				while (context.JsonTextReader.TokenType != JsonToken.EndObject) 
					{
						if (context.JsonTextReader.TokenType == JsonToken.PropertyName) 
							{
								if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
							}
						context.JsonTextReader.Read();
					}
			}
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
			{
				switch(context.JsonTextReader.Value.ToString())
					{
						case "executionConditionExpression":
							ExecutionConditionExpression = JSONTools.ReadOptionalStringInElement(context);
							return true;
						case "order":
							Order = JSONTools.ReadOptionalIntInElement(context);
							return true;
						case "type":
							Type = JSONTools.ReadMandatoryStringInElement(context);
							return true;
					}
				return false;
			}
	}
}
