/*
 * Records a replacement as a code, the replacing user's code and the replacement time, and
 * converts it to and from XML and JSON. Reading walks the child elements or properties and hands
 * each name to a protected switch, while writing opens the element or object and writes the three
 * fields in a fixed order. Unknown names add a warning in XML and are skipped in JSON. Both codes
 * are copied through their own runtime types, while the date is a value type and is copied
 * directly.
 */
using System;
using TorroVan.LowLevel;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MDCObjectReplaceInfo : IMessage
	{
		//
		// Message Properties
		//
		public MCode Code;
		public MCode ReplaceUser;
		/// <summary>
		/// A DateTime, not nullable, so a message read without a replaceDate field keeps
		/// default(DateTime), which is DateTime.MinValue.
		/// </summary>
		public DateTime ReplaceDate;
	
		//
		// Environment constructors
		//
		public MDCObjectReplaceInfo()
		{
			InitializeSpecificFields();
		}
		public MDCObjectReplaceInfo(MDCObjectReplaceInfo toCopy)
		{
			// Each code is rebuilt through the one-argument constructor of its runtime type; a
			// null code in the source stays null in the copy.
			Code = ((toCopy.Code  != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), new Object[] { toCopy.Code }) : null);
			ReplaceUser = ((toCopy.ReplaceUser  != null) ? (MCode)Activator.CreateInstance(toCopy.ReplaceUser.GetType(), new Object[] { toCopy.ReplaceUser }) : null);
			// A value copy, so the new message never shares date state with the source.
			ReplaceDate = toCopy.ReplaceDate;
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
			// With this element at depth 1, fields are looked for at depth 2, and a node back at
			// depth 1 or shallower, such as the closing tag, ends the loop.
			int initialDepth = context.XmlTextReader.Depth + 1;
                       
			// An empty element such as a self-closing tag has no children and no end tag, so
			// reading stops here with all fields untouched.
			if (context.XmlTextReader.IsEmptyElement) return;
	    
			while (true)
			{
				context.XmlTextReader.Read();
				
				if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) 
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					// The handler runs with the element name pushed on the error bag's context,
					// and the context is popped whether or not the name was known.
					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < initialDepth) break;
			}
		}
	
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "code":
					// Both codes are read through the same helper with MCode as the expected type;
					// only the element name tells them apart.
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "replaceUser":
					ReplaceUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "replaceDate":
					ReplaceDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return(true);
				default:
					return(false);
			}
		}
	
		public virtual void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else context.XmlTextWriter.WriteStartElement("MDCObjectReplaceInfo");
	        
			// Example: written where typeof(MDCObjectReplaceInfo) is expected, no attribute
			// appears; written where a base type is expected, the attribute carries the runtime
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
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			XMLTools.WriteMessageInElement(ReplaceUser, context, "replaceUser", typeof(MCode));
			XMLTools.WriteMandatoryDateTimeInElement(ReplaceDate, context, "replaceDate");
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
		/// <summary>
		/// Writes the property name first, for use inside a parent object; rootTagOverride replaces
		/// the default name.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MDCObjectReplaceInfo");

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
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMessageInElement(ReplaceUser, context, "replaceUser", typeof(MCode));
			JSONTools.WriteMandatoryDateTimeInElement(ReplaceDate, context, "replaceDate");
		}

		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Entered on the StartObject token, the first Read moves to the first property; an
			// empty object reaches EndObject right away and leaves every field unchanged.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (!this.ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// On a PropertyName token, Value holds the property's name.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "code":
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "replaceUser":
					context.JsonTextReader.Read();
					ReplaceUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return(true);
				case "replaceDate":
					// Unlike the code fields, the date helper is handed the reader still on the
					// property name.
					ReplaceDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return(true);
			}
			return(false);
		}
	}
}
