using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using Newtonsoft.Json.Converters;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message that adds a required label and an optional description to the fields of
	/// MDatabaseLanguage; every read and write handles the base fields first.
	/// </summary>
	[Serializable()]
	public class MDatabaseLocalizedInfo : MDatabaseLanguage
	{								
		public String Label;
	
		public String Description;
	
		/// <summary>
		/// Default ctor
		/// </summary>
		public MDatabaseLocalizedInfo() : base()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Copy ctor
		/// </summary>
		public MDatabaseLocalizedInfo(MDatabaseLocalizedInfo toCopy) : base(toCopy)
		{
			// The copy shares the string references, which is enough because strings cannot be
			// changed in place.
			Label = toCopy.Label;
			Description = toCopy.Description;
		}
		
		/// <summary>
		/// Intialize this message to default content
		/// </summary>
		public override void Initialize()  
		{
			// Call base class's Initialize function
			base.Initialize();
			// The default ctor already ran this once; Initialize runs it again so a reused message
			// is reset to the same state as a new one.
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Initialize fields specific to this message
		/// </summary>
		private void InitializeSpecificFields()
		{

		}		
	
		
		/// <summary>
		/// Read contents of this message from an XML node
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{			
			// Child elements sit one level below the current element, so only nodes at this depth
			// are read as fields.
			int nodeDepth = context.XmlTextReader.Depth + 1;
			
			// A self-closing element has no end tag, so reading on would walk into the siblings of
			// this element.
			if (context.XmlTextReader.IsEmptyElement)
			{
				// Nothing to read.
				return;
			}
			
			// Loop until we find a node at the same depth as the one at enty
			while (true)
			{
				context.XmlTextReader.Read();
				
				// Nodes deeper than this depth belong to a field being read and are passed over.
				if (context.XmlTextReader.Depth == nodeDepth)
				{
					// We found a node at the correct depth... Is it an element?
					if (context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
						// The tag name is pushed so that any error or warning raised while reading
						// the field names where it happened; the pop below keeps the stack
						// balanced.
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						
						// Read known field
						if (!ReadFromXMLElem(context))
						{
							// If we can't find the element here then we might not know about it! Push a warning
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read" );
						}
						
						context.ErrorBag.PopContext();
					}
				}
				else if (context.XmlTextReader.Depth < nodeDepth)
				{
					// We went below our base depth. We are done.
					break;
				}
			}
		}

		/// <summary>
		/// Read contents of the element currently pointed at in the XmlTextReader
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// First try to read this field from base class
			if(base.ReadFromXMLElem(context))
				return true;
			
			// A tag reaches this switch only when the base class did not claim it, so a base tag
			// with the same name always wins.
			String tagName = context.XmlTextReader.Name;
			
			switch (tagName)
			{
				case "label": Label = XMLTools.ReadMandatoryStringInElement(context); break;
				case "description": Description = XMLTools.ReadOptionalStringInElement(context); break;
				// Returning false lets the caller log a warning for an unknown tag, and it lets a
				// subclass try the tag itself.
				default: return false;
			}
			
			// Field found and read
			return true;
		}
		
		/// <summary>
		/// Writes this message as XML
		/// </summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// In case the message name needs to be overriden
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDatabaseLocalizedInfo");
			
			// The sdstype attribute is written only when the real type differs from the one the
			// reader expects, so a subclass can be rebuilt as the right type.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			
			this.WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// Write contents of message in XML (as elements)
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Serialize base class 1st
			base.WriteToXMLElem(context);

			XMLTools.WriteMandatoryStringInElement(Label, context, "label");
			XMLTools.WriteOptionalStringInElement(Description, context, "description");
		}	
		/// <summary>
		/// Writes this message as JSON
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// This overload writes an unnamed object, for use as an array item or a root; the
			// overload below writes it as a named property.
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
		/// Writes this message as JSON
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// In case the message name needs to be overriden
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDatabaseLocalizedInfo");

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
		/// Write contents of message in JSON (as attributes)
		/// </summary>
		protected override void WriteToJSONElem(SerializationContext context)
		{
			// Serialize base class 1st
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryStringInElement(Label, context, "label");
			JSONTools.WriteOptionalStringInElement(Description, context, "description");

		}
		/// <summary>
		/// Read contents of this message from JSON
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// This expects the reader to be placed on or after the StartObject token, and it stops
			// at the first EndObject at this level because nested values are consumed by the field
			// readers or by Skip.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// Skip consumes the whole value of an unknown property, nested objects
					// included, so its tokens are never taken for fields of this message.
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Read contents of the element currently pointed at in the JsonTextReader
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// First try to read this field from base class
			if (base.ReadFromJSONElem(context))
				return true;
			
			// The reader is on a PropertyName token here, so Value holds the property name.
			String tagName = context.JsonTextReader.Value.ToString();
			
			switch (tagName)
			{				
				case "label": Label = JSONTools.ReadMandatoryStringInElement(context); break;
				case "description": Description = JSONTools.ReadOptionalStringInElement(context); break;
				default:
					return false;
			}			
			// Field found and read
			return true;
		}
	}
}
