using System;
using System.Collections.Generic;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// An object with a code, possibly a subtype, plus lists of localized labels and descriptions.
	/// </summary>
	[Serializable]
	public class MCodedObject : IMessage
	{
		// This is the identifier of a (semantic) type (Real in [-0.1;0.88[, ...) or a process
		public MCode Code;
		// This is a label among other labels of this element
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
		// This is a description among other descriptions of this element
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

		public MCodedObject()
		{
			InitializeSpecificFields();
		}


		/// <summary>
		/// Code is rebuilt through its runtime type's copy constructor, so a subtype is kept and a
		/// null stays null.
		/// </summary>
		public MCodedObject(MCodedObject toCopy)
		{
			Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			// These are new lists, but they hold the same label and description instances as the
			// source, so changing an item shows in both objects.
			Labels = new List<MLocalizedLabel> (toCopy.Labels);
			Descriptions = new List<MLocalizedDescription> (toCopy.Descriptions);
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
		// Only direct children, one level down, are fields: code, labels and descriptions.
		int level = context.XmlTextReader.Depth + 1;			// The level of all the elements to read
			// A self-closing element has nothing to read, and looping would run into the parent's
			// siblings.
			if (!context.XmlTextReader.IsEmptyElement)			// To return, if element is empty... ok
				while (true)									// Read and search all the sub-elements to read
				{
					context.XmlTextReader.Read();				// Go to the next element - it's a new element you have not parsed yet.
					// For each element of the level corresponding exactly to the one you are expected to parse
					if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						// Any other child name is logged as a warning and ignored.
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
		/// Returns false for names it doesn't handle, so the caller can report them.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "code" :
					// The code may be a subtype of MCode, chosen by its sdstype attribute.
					Code = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "labels" :
					// Items are added to the existing list, so any entries already in Labels stay
					// and the read ones follow them.
					ZalmeZa.Tools.ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
					break;
				case "descriptions" :
					ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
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
				context.XmlTextWriter.WriteStartElement("MCodedObject");

			// sdstype is written only when the runtime type differs from the expected one.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
	
			WriteToXMLElem (context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			// The labels wrapper is always written, even when it is empty, with each item as a
			// "label" child.
			context.XmlTextWriter.WriteStartElement("labels");
			foreach(MLocalizedLabel tmpElement in Labels)
			{
				tmpElement.WriteToXML(context, "label", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			// The descriptions wrapper is always written in the same way, with "description"
			// children.
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach(MLocalizedDescription tmpElement in Descriptions)
			{
				tmpElement.WriteToXML(context, "description", typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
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
				context.JsonTextWriter.WritePropertyName("MCodedObject");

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
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			// Labels become a JSON array of unnamed objects. Each item gets sdstype only when it
			// is a subtype.
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray ();
			foreach(MLocalizedLabel tmpElement in Labels)
			{
				tmpElement.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray ();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray ();
			foreach(MLocalizedDescription tmpElement in Descriptions)
			{
				tmpElement.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray ();
		}


		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Reads until this object's EndObject. Skip() consumes an unknown property's whole
			// value so nested ends are not taken for this one.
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
					// Steps from the property name onto the start of the object that
					// ReadCompatibleObject reads.
					context.JsonTextReader.Read();
					Code = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "labels" :
					// The array items are appended to the existing Labels list.
					ZalmeZa.Tools.ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
					break;
				case "descriptions" :
					ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					break;
				default : return false;
			}
			return true;
		}
	}
}
