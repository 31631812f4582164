/*
 * Extends the retention data with two required flags, recursive and strict, reusing the base class
 * for the definition code and the optional flags. Every read and write override works through the
 * base: reading tries the base field names first and then its own, and writing emits the base
 * fields before recursive and strict. The element or object name and the sdstype check use this
 * class's own name and runtime type. Construction and Initialize run the base's set-up before this
 * class's own.
 */
using System;
using TorroVan.LowLevel;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MDCObjectRetentionDataUpdate : MDCObjectRetentionData
	{
		//
		// Message Properties
		//
		public Boolean Recursive;
		/// <summary>
		/// Plain bools, so both are false when never set and are written even if never assigned.
		/// </summary>
		public Boolean Strict;
	
		//
		// Environment constructors
		//
		public MDCObjectRetentionDataUpdate() : base()
		{
			// base() has already run the base's private initializer, so this call covers only this
			// class's fields.
			InitializeSpecificFields();
		}
		/// <summary>
		/// The base copy constructor copies the definition code and the flags, so this body copies
		/// only the two fields added here.
		/// </summary>
		public MDCObjectRetentionDataUpdate(MDCObjectRetentionDataUpdate toCopy) : base(toCopy)
		{
			Recursive = toCopy.Recursive;
			Strict = toCopy.Strict;
		}
	
		//
		// Services
		//
	
		public override void Initialize()
		{
			// Base first, then this class, so the base's set-up finishes before this class's own
			// fields are set up.
			base.Initialize();
			InitializeSpecificFields();
		}
	
		// These are the specific fields, please initialize those yourself
		private void InitializeSpecificFields()
		{
		}
	
		/// <summary>
		/// Same walk as the base's, but its ReadFromXMLElem calls reach this class's override, so
		/// both sets of field names are recognized.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int initialDepth = context.XmlTextReader.Depth + 1;
                       
			if (context.XmlTextReader.IsEmptyElement) return;
	    
			while (true)
			{
				context.XmlTextReader.Read();
				
				if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) 
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < initialDepth) break;
			}
		}
	
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// The base returns false without moving the reader on names it does not know, so the
			// switch below sees the same element; a name the base knows is never checked here.
			if(base.ReadFromXMLElem(context)) return(true);

			switch (context.XmlTextReader.Name)
			{
				case "recursive":
					Recursive = XMLTools.ReadMandatoryBoolInElement(context);
					return(true);
				case "strict":
					Strict = XMLTools.ReadMandatoryBoolInElement(context);
					return(true);
				default:
					return(false);
			}
		}
	
		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MDCObjectRetentionDataUpdate");
	        
			// Example: written where typeof(MDCObjectRetentionData) is expected, this adds
			// sdstype="MDCObjectRetentionDataUpdate", since the types differ.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
	
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base fields are written first, so recursive and strict always come after the
			// definition code and the optional flags.
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryBoolInElement(Recursive, context, "recursive");
			XMLTools.WriteMandatoryBoolInElement(Strict, context, "strict");
		}

		public override void WriteToJSON(SerializationContext context, Type defaultType)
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
		/// Writes the property name before the object, for use inside a parent object; the other
		/// overload writes only the object.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectRetentionDataUpdate");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMandatoryBoolInElement(Recursive, context, "recursive");
			JSONTools.WriteMandatoryBoolInElement(Strict, context, "strict");
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			// Same loop as the base; unknown names fall through both switches and their values are
			// skipped.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!this.ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// Base lookup comes first, mirroring the XML reader, and a false return leaves the
			// reader on the same property name.
			if(base.ReadFromJSONElem(context)) return(true);

			switch (context.JsonTextReader.Value.ToString())
			{
				case "recursive":
					// Both flags are read with the Mandatory bool helpers, with the reader still
					// on the property name, as with the base's scalar fields.
					Recursive = JSONTools.ReadMandatoryBoolInElement(context);
					return(true);
				case "strict":
					Strict = JSONTools.ReadMandatoryBoolInElement(context);
					return(true);
			}
			return(false);
		}
	}
}
