using System;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message naming the code to transfer chunks to and the delay to apply; it can be copied and
	/// written to or read from XML and JSON.
	/// </summary>
	[Serializable]
	public class MChunkTransfer : IMessage
	{
		public int Delay;
		public MCode Target;

		public MChunkTransfer()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// Copy constructor. Target is rebuilt through its runtime type's copy constructor, so an
		/// MCodeAndType stays an MCodeAndType in the copy. That type must have a constructor taking
		/// its own type.
		/// </summary>
		public MChunkTransfer(MChunkTransfer toCopy)
		{
			Delay = toCopy.Delay;
			// A null Target stays null instead of failing in Activator.
			Target = toCopy.Target != null ? (MCode)Activator.CreateInstance(toCopy.Target.GetType(), toCopy.Target) : null;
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
		// Child elements sit one level below the element the reader is on now. For example, at
		// depth 2 only depth-3 elements are read as fields, and deeper nodes belong to those
		// fields.
		int level = context.XmlTextReader.Depth + 1;			// The level of all the elements to read
			// A self-closing element has no end tag, so looping here would read past it into the
			// parent's siblings.
			if (!context.XmlTextReader.IsEmptyElement)			// To return, if element is empty... ok
				while (true)									// Read and search all the sub-elements to read
				{
					context.XmlTextReader.Read();				// Go to the next element - it's a new element you have not parsed yet.
					// For each element of the level corresponding exactly to the one you are expected to parse
					if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						// Field readers return false for names they don't know. The element is
						// then reported as a warning under its own tag name and otherwise ignored.
						if (!ReadFromXMLElem(context))			// ... but only if you haven't parsed it successfully
							context.ErrorBag.AddEntry (ErrorBag.EntryType.Warning, "Unknown tag read");
						// Push and pop must stay paired so that later warnings are filed under the
						// right path.
						context.ErrorBag.PopContext();
					}
					// The condition of exiting the method is when you are back to the original level or past it
					else if (context.XmlTextReader.Depth < level)
						break;
				}
		}
		
		/// <summary>
		/// Returns true only when the current element name is a field of this class. Subclasses
		/// call this first and then try their own names.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "delay" :
					Delay = ZalmeZa.Tools.XMLTools.ReadMandatoryIntInElement(context);
					break;
				case "target" :
					// Target may be a subclass of MCode; the sdstype attribute written by
					// WriteMessageInElement is what lets it be read back as that type.
					Target = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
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
				context.XmlTextWriter.WriteStartElement("MChunkTransfer");

			// sdstype is written only when the actual type differs from the type the reader
			// expects, so plain instances stay free of the attribute.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	
			WriteToXMLElem (context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			ZalmeZa.Tools.XMLTools.WriteMandatoryIntInElement(Delay, context, "delay");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(Target, context, "target", typeof(MCode));
		}


		/// <summary>
		/// Writes an unnamed object, as used for array items. The overload below writes it as a
		/// named property.
		/// </summary>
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
				context.JsonTextWriter.WritePropertyName("MChunkTransfer");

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
			ZalmeZa.Tools.JSONTools.WriteMandatoryIntInElement(Delay, context, "delay");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(Target, context, "target", typeof(MCode));
		}


		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Loops until the EndObject of this object. Unknown properties are skipped whole,
			// including nested objects or arrays, so their own EndObject cannot end the loop
			// early.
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
				case "delay" :
					Delay = ZalmeZa.Tools.JSONTools.ReadMandatoryIntInElement(context);
					break;
				case "target" :
					// Moves from the property name to its value, which ReadCompatibleObject
					// expects to be the start of the object.
					context.JsonTextReader.Read();
					Target = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default : return false;
			}
			return true;
		}
	}
}
