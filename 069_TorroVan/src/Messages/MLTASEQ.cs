/*
 * Wraps a single 64-bit number as a message that can be written to and read from XML and JSON,
 * with no base class behind it. The public methods manage the enclosing element or object. They
 * leave the id field to the protected virtual per-element methods, which subclasses can override
 * to add fields of their own.
 */
using System;

using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages
{
	[Serializable]
	public class MLTASEQ : IMessage
	{
		#region Internal Data

		public Int64 Id;
		#endregion

		#region Constructors
		public MLTASEQ()
		{
			InitializeSpecificFields();
		}
		
		public MLTASEQ(MLTASEQ toCopy)
		{
			// Id is a value type, so the copy shares nothing with the source.
			this.Id = toCopy.Id;
		}
		#endregion

		#region Initialization
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}
		#endregion

		#region XML Methods
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Reads from the element the reader is positioned on, dispatching only its direct
			// children and stopping when the reader comes back up to the element's own depth; an
			// empty element returns at once.
			int elemDepth = context.XmlTextReader.Depth+1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while(true)
			{
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == elemDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < elemDepth)
					break;
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// No base class is consulted, so id is the only tag recognised here; any other tag
			// returns false, which the caller turns into a warning under that tag.
			switch (context.XmlTextReader.Name)
			{
				case "id":
					this.Id = XMLTools.ReadMandatoryLongInElement(context);
					return true;
				default:
					return false;
			}
		}

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MLTASEQ");
				
			// Adds sdstype only when a non-null declared type differs from the runtime class, such
			// as a subclass of MLTASEQ written under its base type.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryLongInElement(this.Id, context, "id");
		}
		#endregion
		
		#region JSON Methods
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
	
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if(rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MLTASEQ");
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMandatoryLongInElement(this.Id, context, "id");
		}
		
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// Unknown properties are skipped together with their value, so a nested object
					// under an unknown name cannot end the loop early with its own closing brace.
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "id":
					this.Id = JSONTools.ReadMandatoryLongInElement(context);
					return true;
				default:
					return false;
			}
		}
		#endregion
	}
}
