using System;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message holding a code string. Two codes are equal when their runtime types and Code strings
	/// match.
	/// </summary>
	[Serializable]
	public class MCode : IMessage
	{
		public string Code;

		public MCode()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// Copy constructor, also called through Activator by the classes that hold an MCode, so it
		/// must keep this exact signature.
		/// </summary>
		public MCode(MCode toCopy)
		{
			Code = toCopy.Code;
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
		// Direct children are exactly one level deeper than the current element.
		int level = context.XmlTextReader.Depth + 1;			// The level of all the elements to read
			// A self-closing element has no children, so the method returns at once.
			if (!context.XmlTextReader.IsEmptyElement)			// To return, if element is empty... ok
				while (true)									// Read and search all the sub-elements to read
				{
					context.XmlTextReader.Read();				// Go to the next element - it's a new element you have not parsed yet.
					// For each element of the level corresponding exactly to the one you are expected to parse
					if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						// Unknown tags are reported as warnings under their own name and do not
						// stop the read.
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
		/// Returns false for names it doesn't handle, which lets MCodeAndType try its own fields
		/// next.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "code" :
					Code = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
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
				context.XmlTextWriter.WriteStartElement("MCode");

			// The runtime type name is added only when it differs from the expected type, for
			// example when an MCodeAndType is written where an MCode is expected.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	
			WriteToXMLElem (context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(Code, context, "code");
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
				context.JsonTextWriter.WritePropertyName("MCode");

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
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(Code, context, "code");
		}


		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Runs until this object's EndObject. Unknown properties are skipped with their whole
			// value.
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
				case "code" :
					Code = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					break;
				default : return false;
			}
			return true;
		}

		/// <summary>
		/// Constructeur avec donnees
		/// </summary>
		public MCode(string code)
		{
			Code = code;
		}

		/// <summary>
		/// Equalite de valeur
		/// </summary>
		public override bool Equals(Object obj)
		{
			// A different runtime type is never equal, so an MCode and an MCodeAndType with the
			// same Code are not equal.
			if (obj == null || GetType() != obj.GetType())
			{
				return false;
			}
			MCode other = (MCode)obj;
			return this.Code == other.Code;
		}

		/// <summary>
		/// GetHashCode
		/// </summary>
		public override int GetHashCode()
		{
			// A constant hash fits Equals, since equal objects get equal hashes, but every
			// instance falls into the same hash bucket.
			return 0;
		}

	}
}
