/*
 * Holds the MWFFieldDefinition entries of one field-group definition and converts them to and from
 * XML and JSON, adding a "fields" list to whatever the base class writes and reads. The read and
 * write methods share one pattern: the public entry point handles the enclosing element or object
 * and the type marker, then delegates to the matching Elem method, which lets the base class go
 * first.
 */
namespace TorroVan.Messages
{
	using System;
	using System.Collections.Generic;
	using System.Xml;
	using System.Security.Cryptography.X509Certificates;
	using System.Runtime.Serialization.Formatters;
	using System.Runtime.Serialization.Formatters.Binary;
	using System.Security;
	using System.Collections;
	using Newtonsoft.Json;
	using TorroVan.LowLevel;
	using ZalmeZa.Tools;
	
	[Serializable]
	public class MWFFieldGroupDefinition : MFormFieldGroupInfo
	{
		/// <summary>
		/// Serialized in list order under "fields", with each entry written as a "field" element or
		/// as an item of a JSON array.
		/// </summary>
		public IList<MWFFieldDefinition> Fields = new List<MWFFieldDefinition>() ;

		public MWFFieldGroupDefinition()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Shallow copy: the list is new, but its MWFFieldDefinition objects are shared with
		/// toCopy.
		/// </summary>
		public MWFFieldGroupDefinition(MWFFieldGroupDefinition toCopy) : base(toCopy)
		{
			Fields = new List<MWFFieldDefinition>(toCopy.Fields);
		}
		
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields()
		{
			
		}

		public override void ReadFromXML(DeserializationContext context)
		{
			// Children of this element are one level deeper than the reader's current position;
			// reaching a node shallower than that ends the loop.
			int myDepth = context.XmlTextReader.Depth + 1;
			
			// An empty element has no end tag, so without this check the loop would keep reading
			// past it.
			if(context.XmlTextReader.IsEmptyElement)
				return;
			while(true)
			{
				context.XmlTextReader.Read();
				if(context.XmlTextReader.Depth == myDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					bool knownTag = ReadFromXMLElem(context);
					// Unknown tags are logged as warnings and reading goes on; their nested nodes
					// are passed over because they lie deeper than myDepth.
					if(!knownTag)
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if(context.XmlTextReader.Depth < myDepth)
					break;
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if(base.ReadFromXMLElem(context))
				return true;
			switch(context.XmlTextReader.Name)
			{
				case "fields":
					ListTools<MWFFieldDefinition>.ReadListInElement(Fields, context, "field", typeof(MWFFieldDefinition));
					break;
				default:
					return false;
			}
			return true;
		}

		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFFieldGroupDefinition");
			
			// sdstype is written only when the object's runtime type differs from the expected
			// one.
			if(defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
				context.XmlTextWriter.WriteStartElement("fields");
				foreach(MWFFieldDefinition item in Fields)
					item.WriteToXML(context, "field", typeof(MWFFieldDefinition));
				context.XmlTextWriter.WriteEndElement();

		}
		
		/// <summary>
		/// Used for array items, where no property name precedes the object.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			
			// The property name is written first and the object after it, since this overload
			// writes a named member of an enclosing object.
			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFFieldGroupDefinition");

			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
				context.JsonTextWriter.WritePropertyName("fields");
				context.JsonTextWriter.WriteStartArray();
				foreach(MWFFieldDefinition item in Fields)
					item.WriteToJSON(context, typeof(MWFFieldDefinition));
				context.JsonTextWriter.WriteEndArray();
		}

		public override void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Only property-name tokens are handled; anything else, including the opening
				// brace, is passed over by the Read below.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					bool knownTag = ReadFromJSONElem(context);
					if(!knownTag)
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if(base.ReadFromJSONElem(context))
				return true;
			// Value is the current property name, since ReadFromJSON calls this only on
			// PropertyName tokens.
			switch(context.JsonTextReader.Value.ToString())
			{
				case "fields":
					ListTools<MWFFieldDefinition>.ReadListInJsonElement(Fields, context, "field", typeof(MWFFieldDefinition));
					break;
				default:
					return false;
			}
			return true;
		}
	}
}
