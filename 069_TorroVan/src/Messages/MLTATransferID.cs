/*
 * Wraps a string transfer identifier as a message that converts to and from XML and JSON and
 * compares by value. The public read and write methods handle the enclosing element or object and
 * call protected virtual per-element methods for the single id field. Equals and GetHashCode make
 * two instances with the same Id count as equal, both in direct comparison and in hashed
 * collections.
 */
using System;

using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages
{
	[Serializable]
	public class MLTATransferID : IMessage
	{
		#region Internal Data

		public string Id;
		#endregion

		#region Constructors
		public MLTATransferID()
		{
			InitializeSpecificFields();
		}
		
		public MLTATransferID(MLTATransferID toCopy)
		{
			// Strings are immutable, so sharing the reference gives an independent copy of Id.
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
			// Dispatches only the direct child elements of the current element and breaks when the
			// depth falls back to the element's own level; an empty element returns at once.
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
			// id is the only recognised tag; anything else returns false and is reported as a
			// warning by the caller.
			switch (context.XmlTextReader.Name)
			{
				case "id":
					this.Id = XMLTools.ReadMandatoryStringInElement(context);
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
				context.XmlTextWriter.WriteStartElement("MLTATransferID");
				
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMandatoryStringInElement(this.Id, context, "id");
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
				context.JsonTextWriter.WritePropertyName("MLTATransferID");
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
			JSONTools.WriteMandatoryStringInElement(this.Id, context, "id");
		}
		
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Loops until the reader stands on the closing brace, reading or skipping one property
			// at a time.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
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
					this.Id = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				default:
					return false;
			}
		}
		#endregion
		#region Useful methods

		// Create a MLTATransferID from its id
		public MLTATransferID(string id)
		{
			// Sets Id directly; a null id is accepted as is.
			this.Id = id;
		}

		public override bool Equals(object obj)
        {
            // Requires the exact same runtime type, so a subclass instance never equals an
            // MLTATransferID with the same Id. Id is then compared with string equality, which is
            // ordinal and case-sensitive, and two null Ids count as equal.
            if (obj == null || (this.GetType() != obj.GetType()))
                return false;

            MLTATransferID mlta = (MLTATransferID)obj;
			return (this.Id == mlta.Id);
		}

		public override int GetHashCode()
        {
            // Returns 0 for every instance, which keeps it consistent with Equals whatever Id
            // holds; hashed collections then file all instances under one hash value.
            return 0;
        }

		#endregion
	}

}
