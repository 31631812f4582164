using System;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message carrying an optional delay for checking chunks.
	/// </summary>
	[Serializable]
	public class MChunkVerification : IMessage
	{
		/// <summary>
		/// Null means no delay was given. The optional read and write helpers keep that apart from
		/// zero.
		/// </summary>
		public int? CheckDelay;

		public MChunkVerification()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// The nullable int is a value type, so a plain assignment is a full copy.
		/// </summary>
		public MChunkVerification(MChunkVerification toCopy)
		{
			CheckDelay = toCopy.CheckDelay;
		}

		public virtual void Initialize()
		{
			// Calls all the "InitializeSpecificFields()" through the full class hierarchy
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{

		}

		public virtual void ReadFromXML(DeserializationContext context)
		{
		// Only direct children of the current element, at depth + 1, are read as fields.
		int level = context.XmlTextReader.Depth + 1;			// The level of all the elements to read
			// An empty element has no children and no end tag, so the loop must not run.
			if (!context.XmlTextReader.IsEmptyElement)			// To return, if element is empty... ok
				while (true)									// Read and search all the sub-elements to read
				{
					context.XmlTextReader.Read();				// Go to the next element - it's a new element you have not parsed yet.
					// For each element of the level corresponding exactly to the one you are expected to parse
					if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						// Names not handled by ReadFromXMLElem become warnings instead of errors,
						// so newer documents still load.
						if (!ReadFromXMLElem(context))			// ... but only if you haven't parsed it successfully
							context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
						context.ErrorBag.PopContext();
					}
					// The condition of exiting the method is when you are back to the original level or past it
					else if (context.XmlTextReader.Depth < level)
						break;
				}
		}
		
		/// <summary>
		/// Returns true only for names this class handles, which lets subclasses chain on top of
		/// it.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "checkDelay" :
					CheckDelay = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
					break;
				default : return false;
			}
			return true;
		}

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MChunkVerification");

			// sdstype is written only when the runtime type differs from the expected type, so a
			// reader can build the subtype.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	
			WriteToXMLElem (context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(CheckDelay, context, "checkDelay");
		}


		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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
	
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MChunkVerification");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
	
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(CheckDelay, context, "checkDelay");
		}


		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Stops at this object's EndObject. Skip() consumes the whole value of an unknown
			// property so nested ends are not mistaken for this one.
			while(context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)  //Reference: https://stackoverflow.com/questions/11137157/how-to-loop-through-each-property-in-a-json-string-with-c-sharp //reference deserialization json dotnet http://www.newtonsoft.com/json/help/html/DeserializeObject.htm
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
				case "checkDelay" :
					CheckDelay = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
					break;
				default : return false;
			}
			return true;
		}
	}
}
