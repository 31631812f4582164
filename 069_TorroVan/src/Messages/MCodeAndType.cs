using System;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// A code with an added Type string, written and read as the base fields followed by "type".
	/// </summary>
	[Serializable]
	public class MCodeAndType : MCode
	{
		public string Type;

		public MCodeAndType()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// The base copy constructor copies Code first, so only Type is copied here.
		/// </summary>
		public MCodeAndType(MCodeAndType toCopy) : base (toCopy)
		{
			Type = toCopy.Type;
		}

		public override void Initialize()
		{
			// Base first, so each level's private InitializeSpecificFields runs from the root
			// down.
			base.Initialize();
			// Calls all the "InitializeSpecificFields()" through the full class hierarchy
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{

		}

		public override void ReadFromXML(DeserializationContext context)
		{
		// This repeats the base loop so that dispatch reaches the overridden ReadFromXMLElem,
		// which handles both code and type.
		int level = context.XmlTextReader.Depth + 1;			// The level of all the elements to read
			if (!context.XmlTextReader.IsEmptyElement)			// To return, if element is empty... ok
				while (true)									// Read and search all the sub-elements to read
				{
					context.XmlTextReader.Read();				// Go to the next element - it's a new element you have not parsed yet.
					// For each element of the level corresponding exactly to the one you are expected to parse
					if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						// An element is only unknown after both the base and this class have
						// turned it down.
						if (!ReadFromXMLElem(context))			// ... but only if you haven't parsed it successfully
							context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
						context.ErrorBag.PopContext();
					}
					// The condition of exiting the method is when you are back to the original level or past it
					else if (context.XmlTextReader.Depth < level)
						break;
				}
		}
		
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// Base names are tried first. A "code" element is taken by MCode and never reaches
			// this switch.
			if (base.ReadFromXMLElem(context))
				return true;

			switch(context.XmlTextReader.Name)
			{
				case "type" :
					Type = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					break;
				default : return false;
			}
			return true;
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MCodeAndType");

			// sdstype lets a reader that expects an MCode rebuild this subtype.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	
			WriteToXMLElem (context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base fields come first, so the order is code then type, in XML as well as in JSON.
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Type, context, "type");
		}


		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject ();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
				
			
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject ();
		}
	
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MCodeAndType");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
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
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Type, context, "type");
		}


		public override void ReadFromJSON(DeserializationContext context)
		{
			// Reads properties until this object's EndObject, skipping unknown ones whole.
			while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)  //Reference: https://stackoverflow.com/questions/11137157/how-to-loop-through-each-property-in-a-json-string-with-c-sharp //reference deserialization json dotnet http://www.newtonsoft.com/json/help/html/DeserializeObject.htm
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			// As with XML, a property counts as unknown only when both the base and this class
			// reject it.
			if (base.ReadFromJSONElem(context))
				return true;

			switch(context.JsonTextReader.Value.ToString())
			{
				case "type" :
					Type = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				default : return false;
			}
			return true;
		}
	}
}
