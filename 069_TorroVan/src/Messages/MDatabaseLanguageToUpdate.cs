using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using Newtonsoft.Json.Converters;

namespace TorroVan.Messages
{
	/// <summary>
	/// Request to update a database language. It adds no fields of its own, so it reads and writes
	/// the same fields as MDatabaseLocalizedInfo under its own root name.
	/// </summary>
	[Serializable()]
	public class MDatabaseLanguageToUpdate : MDatabaseLocalizedInfo
	{								
		
		/// <summary>
		/// Default ctor
		/// </summary>
		public MDatabaseLanguageToUpdate() : base()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Copy ctor
		/// </summary>
		public MDatabaseLanguageToUpdate(MDatabaseLanguageToUpdate toCopy) : base(toCopy)
		{
		}
		
		/// <summary>
		/// Intialize this message to default content
		/// </summary>
		public override void Initialize()  
		{
			// Call base class's Initialize function
			base.Initialize();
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
				
				if (context.XmlTextReader.Depth == nodeDepth)
				{
					// We found a node at the correct depth... Is it an element?
					if (context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
						// The tag name is pushed so that warnings name the field being read; the
						// pop below keeps the stack balanced.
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
			
			String tagName = context.XmlTextReader.Name;
			
			switch (tagName)
			{
				// No tag belongs to this class alone, so any tag the base classes do not know is
				// reported as unknown.
				default: return false;
			}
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
				context.XmlTextWriter.WriteStartElement("MDatabaseLanguageToUpdate");
			
			// The sdstype attribute is written only when the real type differs from the expected
			// one.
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

		}	
		/// <summary>
		/// Writes this message as JSON
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// This overload writes an unnamed object; the overload below writes it as a named
			// property.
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
				context.JsonTextWriter.WritePropertyName("MDatabaseLanguageToUpdate");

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
		}
		/// <summary>
		/// Read contents of this message from JSON
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// This stops at the EndObject of this level, and unknown properties are skipped whole.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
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
			
			String tagName = context.JsonTextReader.Value.ToString();
			
			switch (tagName)
			{
				// No property belongs to this class alone, so any name the base classes do not
				// know is skipped by the caller.
				default:
					return false;
			}
		}
	}
}
