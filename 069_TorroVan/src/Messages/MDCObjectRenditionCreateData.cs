/*
 * Holds a rendition request made of a version code, a one-letter rendition type and binary
 * content, and converts it to and from XML and JSON. The public read and write methods handle the
 * enclosing element or object and hand each field to the protected Elem methods, which a subclass
 * overrides to add its own fields. Readers match fields by name, so input order does not matter,
 * while writers emit version, type and data in that order. The copy constructor rebuilds nested
 * messages through their own runtime types.
 */
using System;
using TorroVan.LowLevel;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MDCObjectRenditionCreateData : IMessage
	{
		//
		// Values for the rendition type
		//

		public static readonly String TYPE_PDF = "P";
		public static readonly String TYPE_THUMBNAILS = "T";
		public static readonly String[] ALL_TYPE = new String[] { TYPE_PDF, TYPE_THUMBNAILS };

		//
		// Message Properties
		//
		public MCode Version;
		public String Type;
		public MBinaryContentCreateData Data;
	
		//
		// Environment constructors
		//
		public MDCObjectRenditionCreateData()
		{
			// Calls the private initializer, not the virtual Initialize, so no subclass override
			// runs before that subclass's constructor body.
			InitializeSpecificFields();
		}
		public MDCObjectRenditionCreateData(MDCObjectRenditionCreateData toCopy)
		{
			// Activator.CreateInstance calls the one-argument constructor of the source's runtime
			// type, so a subclass of MCode stays that subclass in the copy; a type with no such
			// constructor makes the call throw MissingMethodException.
			Version = ((toCopy.Version  != null) ? (MCode)Activator.CreateInstance(toCopy.Version.GetType(), new Object[] { toCopy.Version }) : null);
			// Strings are immutable, so sharing the reference is enough here.
			Type = toCopy.Type;
			Data = ((toCopy.Data  != null) ? (MBinaryContentCreateData)Activator.CreateInstance(toCopy.Data.GetType(), new Object[] { toCopy.Data }) : null);
		}
	
		//
		// Services
		//
	
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}
	
		// These are the specific fields, please initialize those yourself
		private void InitializeSpecificFields()
		{
		}
	
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Fields are the direct children, one level below this element: with this element at
			// depth 2, fields are read at depth 3, and the loop ends when the reader gets back to
			// depth 2 on the closing tag.
			int initialDepth = context.XmlTextReader.Depth + 1;
                       
			// A self-closing element has no closing tag for the loop to stop on, so it is handled
			// here.
			if (context.XmlTextReader.IsEmptyElement) return;
	    
			while (true)
			{
				context.XmlTextReader.Read();
				
				// Only direct children are dispatched; nodes inside an unrecognized child lie
				// deeper and are read past one at a time.
				if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) 
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					// An unknown name only adds a warning, so extra elements do not stop the read;
					// the push and pop around it must stay paired.
					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < initialDepth) break;
			}
		}
	
		/// <summary>
		/// Returns false without moving the reader when the name is unknown, which lets an override
		/// try its own names on the same element.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "version":
					Version = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "type":
					Type = XMLTools.ReadMandatoryStringInElement(context);
					return(true);
				case "data":
					Data = (MBinaryContentCreateData)XMLTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
					return(true);
				default:
					return(false);
			}
		}
	
		public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MDCObjectRenditionCreateData");
	        
			// Writes the runtime class name only when it differs from the type the caller expects,
			// so a subclass written in a base-typed slot keeps its name; a null defaultType writes
			// nothing.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
	
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
			XMLTools.WriteMandatoryStringInElement(Type, context, "type");
			XMLTools.WriteMessageInElement(Data, context, "data", typeof(MBinaryContentCreateData));
		}

		/// <summary>
		/// Writes an unnamed object, for callers that have already written the property name or are
		/// inside an array; the next overload writes the name too.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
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
		public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectRenditionCreateData");

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(Version, context, "version", typeof(MCode));
			JSONTools.WriteMandatoryStringInElement(Type, context, "type");
			JSONTools.WriteMessageInElement(Data, context, "data", typeof(MBinaryContentCreateData));
		}

		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Each handler must leave the reader on the last token of its value; the Read below
			// then moves to the next property or to this object's EndObject, where the loop stops.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// For an unknown property, Skip passes over its value, including a nested
					// object or array, so that value's tokens are not mistaken for this object's
					// properties.
					if (!this.ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "version":
					// Object-valued fields step from the property name onto the value before the
					// helper is called, while the string field below is handed over with the
					// reader still on the name.
					context.JsonTextReader.Read();
					Version = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "type":
					Type = JSONTools.ReadMandatoryStringInElement(context);
					return(true);
				case "data":
					context.JsonTextReader.Read();
					Data = (MBinaryContentCreateData)JSONTools.ReadCompatibleObject(context, typeof(MBinaryContentCreateData));
					return(true);
			}
			return(false);
		}
	}
}
