/*
 * Carries an object's retention settings: a retention definition code and two optional flags, held
 * and retVerStarted, with conversion to and from XML and JSON. The public methods handle the
 * enclosing element or object and the protected Elem methods read or write the individual fields,
 * so a subclass can extend the field set by overriding the Elem methods and calling the base
 * versions. The flags are nullable, so a copy or a read can keep them unset, and the copy
 * constructor rebuilds the code through its runtime type.
 */
using System;
using TorroVan.LowLevel;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MDCObjectRetentionData : IMessage
	{
		//
		// Message Properties
		//
		public MCode RetentionDefinition;
		/// <summary>
		/// Nullable, so null can mark a flag that was never set, which is different from false;
		/// both flags are read and written with the Optional bool helpers.
		/// </summary>
		public Boolean? Held;
		public Boolean? RetVerStarted;
	
		//
		// Environment constructors
		//
		public MDCObjectRetentionData()
		{
			InitializeSpecificFields();
		}
		public MDCObjectRetentionData(MDCObjectRetentionData toCopy)
		{
			// Rebuilt through the runtime type's one-argument constructor, so the copy does not
			// share the code object with the source.
			RetentionDefinition = ((toCopy.RetentionDefinition  != null) ? (MCode)Activator.CreateInstance(toCopy.RetentionDefinition.GetType(), new Object[] { toCopy.RetentionDefinition }) : null);
			// A nullable bool is a value type, so assigning it copies the value, null included.
			Held = toCopy.Held;
			RetVerStarted = toCopy.RetVerStarted;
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
			// The depth of direct children: an element at depth 0 has its fields at depth 1.
			int initialDepth = context.XmlTextReader.Depth + 1;
                       
			if (context.XmlTextReader.IsEmptyElement) return;
	    
			while (true)
			{
				context.XmlTextReader.Read();
				
				// Nested elements deeper than one level are not dispatched here; they are left to
				// whichever handler reads their parent field.
				if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) 
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					// A false return adds a warning for the unknown tag and reading goes on with
					// the next node.
					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < initialDepth) break;
			}
		}
	
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Returns false without reading when the name is unknown, so
			// MDCObjectRetentionDataUpdate can test its own names on the same element.
			switch (context.XmlTextReader.Name)
			{
				case "retentionDefinition":
					RetentionDefinition = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "held":
					Held = XMLTools.ReadOptionalBoolInElement(context);
					return(true);
				case "retVerStarted":
					RetVerStarted = XMLTools.ReadOptionalBoolInElement(context);
					return(true);
				default:
					return(false);
			}
		}
	
		public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MDCObjectRetentionData");
	        
			// For a plain MDCObjectRetentionData written with defaultType
			// typeof(MDCObjectRetentionData) no attribute is written; a subclass instance gets its
			// class name.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
	
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// The code is written first and the two flags after it; overrides add their fields
			// after these.
			XMLTools.WriteMessageInElement(RetentionDefinition, context, "retentionDefinition", typeof(MCode));
			XMLTools.WriteOptionalBoolInElement(Held, context, "held");
			XMLTools.WriteOptionalBoolInElement(RetVerStarted, context, "retVerStarted");
		}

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
				context.JsonTextWriter.WritePropertyName("MDCObjectRetentionData");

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
			JSONTools.WriteMessageInElement(RetentionDefinition, context, "retentionDefinition", typeof(MCode));
			JSONTools.WriteOptionalBoolInElement(Held, context, "held");
			JSONTools.WriteOptionalBoolInElement(RetVerStarted, context, "retVerStarted");
		}

		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Stops at the first EndObject token seen at this level, so each handler must consume
			// its whole value, nested objects included.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					// Skip passes over an unknown property's value, however deeply nested.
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
				case "retentionDefinition":
					// Only the object-valued field steps onto its value before the helper runs;
					// the flag helpers below get the reader still on the property name.
					context.JsonTextReader.Read();
					RetentionDefinition = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "held":
					Held = JSONTools.ReadOptionalBoolInElement(context);
					return(true);
				case "retVerStarted":
					RetVerStarted = JSONTools.ReadOptionalBoolInElement(context);
					return(true);
			}
			return(false);
		}
	}
}
