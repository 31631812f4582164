using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using Newtonsoft.Json.Converters;

namespace TorroVan.Messages
{
	/// <summary>
	/// Request to add a database language. It carries a label and description, and it can carry an
	/// optional language to copy from.
	/// </summary>
	[Serializable()]
	public class MDatabaseLanguageToAdd : MDatabaseLocalizedInfo
	{								
		public MDatabaseLanguage SourceLanguage;
	
		/// <summary>
		/// Default ctor
		/// </summary>
		public MDatabaseLanguageToAdd() : base()
		{
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Copy ctor
		/// </summary>
		public MDatabaseLanguageToAdd(MDatabaseLanguageToAdd toCopy) : base(toCopy)
		{
			// The copy is built from the runtime type of the source language, so a subclass stays
			// a subclass; that type must have a public ctor that takes its own type, or creation
			// throws.
			SourceLanguage = toCopy.SourceLanguage == null ? null : (MDatabaseLanguage)Activator.CreateInstance(toCopy.SourceLanguage.GetType(), toCopy.SourceLanguage);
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
				// ReadCompatibleObject takes the declared type, so an element marked with sdstype
				// can be read as a subclass of MDatabaseLanguage.
				case "sourceLanguage": SourceLanguage = (MDatabaseLanguage)XMLTools.ReadCompatibleObject(context, typeof(MDatabaseLanguage)); break;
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
				context.XmlTextWriter.WriteStartElement("MDatabaseLanguageToAdd");
			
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

			// The declared type is given so that sdstype is written only when SourceLanguage is a
			// subclass.
			XMLTools.WriteMessageInElement(SourceLanguage, context, "sourceLanguage", typeof(MDatabaseLanguage));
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
				context.JsonTextWriter.WritePropertyName("MDatabaseLanguageToAdd");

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
			JSONTools.WriteMessageInElement(SourceLanguage, context, "sourceLanguage", typeof(MDatabaseLanguage));

		}
		/// <summary>
		/// Read contents of this message from JSON
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// This stops at the EndObject of this level, since nested values are consumed by the
			// field readers or by Skip.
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
				// The reader is moved from the property name onto the StartObject token before the
				// nested object is read.
				case "sourceLanguage": context.JsonTextReader.Read(); SourceLanguage = (MDatabaseLanguage)JSONTools.ReadCompatibleObject(context, typeof(MDatabaseLanguage)); break;
				default:
					return false;
			}			
			// Field found and read
			return true;
		}
	}
}
