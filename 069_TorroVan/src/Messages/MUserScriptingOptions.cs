/*
 * Holds a script path plus twelve boolean flags, a Before and an After flag for each of six user
 * operations (create, update, delete, activate, inactivate, password update), and converts them to
 * and from XML and JSON. ReadFromXML and ReadFromJSON walk the child elements or properties and
 * pass each one to ReadFromXMLElem or ReadFromJSONElem, which match it by exact name and set one
 * field. WriteToXML and WriteToJSON open the element or object, add an sdstype marker when the
 * runtime class differs from the expected one, and let WriteToXMLElem or WriteToJSONElem emit
 * every field. A subclass can override the protected virtual Elem methods to handle more names.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;


namespace TorroVan.Messages {
	[Serializable]
	public class MUserScriptingOptions : IMessage 
	{
		
		/// <summary>
		/// Each field appears in five places (copy constructor, both read switches, both write
		/// methods), so a new field must be added to all of them or it will be dropped on copy or
		/// round trip.
		/// </summary>
		public string RelativeScriptPath;
		public bool BeforeCreate;
		public bool AfterCreate;
		public bool BeforeUpdate;
		public bool AfterUpdate;
		public bool BeforeDelete;
		public bool AfterDelete;
		public bool BeforeActivate;
		public bool AfterActivate;
		public bool BeforeInactivate;
		public bool AfterInactivate;
		public bool BeforePasswordUpdate;
		public bool AfterPasswordUpdate;

		/// <summary>
		/// InitializeSpecificFields has an empty body, so a new instance keeps the CLR defaults:
		/// RelativeScriptPath is null and every flag is false.
		/// </summary>
		public MUserScriptingOptions()
			: base()
		{
			
			InitializeSpecificFields();
		}
		
		// Copy constructor
		public MUserScriptingOptions ( MUserScriptingOptions toCopy ) 
		: base()
		{
			// All thirteen fields are copied; the string is immutable and the rest are bools, so
			// the copy shares no mutable state with toCopy, and a null toCopy throws
			// NullReferenceException here.
			RelativeScriptPath = toCopy.RelativeScriptPath;
			BeforeCreate = toCopy.BeforeCreate;
			AfterCreate = toCopy.AfterCreate;
			BeforeUpdate = toCopy.BeforeUpdate;
			AfterUpdate = toCopy.AfterUpdate;
			BeforeDelete = toCopy.BeforeDelete;
			AfterDelete = toCopy.AfterDelete;
			BeforeActivate = toCopy.BeforeActivate;
			AfterActivate = toCopy.AfterActivate;
			BeforeInactivate = toCopy.BeforeInactivate;
			AfterInactivate = toCopy.AfterInactivate;
			BeforePasswordUpdate = toCopy.BeforePasswordUpdate;
			AfterPasswordUpdate = toCopy.AfterPasswordUpdate;
		}
		
		public virtual void Initialize ()
		{
			InitializeSpecificFields();
		}
		
		void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Expects the reader to be on this object's start element; it returns with the reader on
		/// that element's end tag, or still on the start tag if the element is empty.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Direct children sit one level below the start tag; for example, a start tag at depth
			// 2 gives initDepth 3, and its end tag at depth 2 stops the loop.
			int initDepth = context.XmlTextReader.Depth + 1;

			// A self-closing element has no end tag, so without this return the loop would read
			// past it and consume the next sibling node before noticing that the depth had
			// dropped.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			
			while(true)
			{
				context.XmlTextReader.Read();
				// Only elements at exactly initDepth are dispatched, so text, end tags and any
				// deeper nodes inside a child (including those of an unknown tag) are passed over
				// by the loop.
				if (context.XmlTextReader.Depth == initDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The push and pop wrap each child, so any warning logged while reading it
					// carries the element name, and the context stack stays balanced even for
					// unknown tags.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < initDepth)
					break;
			}
		}
		
		/// <summary>
		/// Returns true when the name matched a field, and false sends the caller's warning;
		/// matching is case-sensitive, and when an element repeats, the last one read wins.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "relativeScriptPath":
					// The path is the only field read with the optional string helper; every flag
					// is read with the mandatory bool helper.
					RelativeScriptPath = XMLTools.ReadOptionalStringInElement(context);
					return true;
					
				case "beforeCreate":
					BeforeCreate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterCreate":
					AfterCreate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeUpdate":
					BeforeUpdate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterUpdate":
					AfterUpdate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeDelete":
					BeforeDelete = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterDelete":
					AfterDelete = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeActivate":
					BeforeActivate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterActivate":
					AfterActivate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeInactivate":
					BeforeInactivate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterInactivate":
					AfterInactivate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforePasswordUpdate":
					BeforePasswordUpdate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterPasswordUpdate":
					AfterPasswordUpdate = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
			}
			return false;
		}
		
		/// <summary>
		/// Writes the whole element; rootTagOverride replaces the default tag name
		/// "MUserScriptingOptions" when non-null.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MUserScriptingOptions");
			// The attribute is written only when a defaultType is given and differs from the
			// runtime type, and it holds the short class name; a null defaultType writes no
			// marker.
			if (defaultType != null && !defaultType.Equals(GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			// The attribute must be written before any child content, so WriteToXMLElem follows
			// it.
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
			
		/// <summary>
		/// Element order here does not matter to ReadFromXMLElem, which dispatches by name.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteOptionalStringInElement(RelativeScriptPath, context, "relativeScriptPath");
			XMLTools.WriteMandatoryBoolInElement(BeforeCreate, context, "beforeCreate");
			XMLTools.WriteMandatoryBoolInElement(AfterCreate, context, "afterCreate");
			XMLTools.WriteMandatoryBoolInElement(BeforeUpdate, context, "beforeUpdate");
			XMLTools.WriteMandatoryBoolInElement(AfterUpdate, context, "afterUpdate");
			XMLTools.WriteMandatoryBoolInElement(BeforeDelete, context, "beforeDelete");
			XMLTools.WriteMandatoryBoolInElement(AfterDelete, context, "afterDelete");
			XMLTools.WriteMandatoryBoolInElement(BeforeActivate, context, "beforeActivate");
			XMLTools.WriteMandatoryBoolInElement(AfterActivate, context, "afterActivate");
			XMLTools.WriteMandatoryBoolInElement(BeforeInactivate, context, "beforeInactivate");
			XMLTools.WriteMandatoryBoolInElement(AfterInactivate, context, "afterInactivate");
			XMLTools.WriteMandatoryBoolInElement(BeforePasswordUpdate, context, "beforePasswordUpdate");
			XMLTools.WriteMandatoryBoolInElement(AfterPasswordUpdate, context, "afterPasswordUpdate");
		}
		
		/// <summary>
		/// Writes an unnamed object, for use where the writer expects a value such as an array
		/// item; sdstype is its first property when present.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Writes the property name before the object, so the writer must already be inside an
		/// enclosing JSON object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MUserScriptingOptions");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteOptionalStringInElement(RelativeScriptPath, context, "relativeScriptPath");
			JSONTools.WriteMandatoryBoolInElement(BeforeCreate, context, "beforeCreate");
			JSONTools.WriteMandatoryBoolInElement(AfterCreate, context, "afterCreate");
			JSONTools.WriteMandatoryBoolInElement(BeforeUpdate, context, "beforeUpdate");
			JSONTools.WriteMandatoryBoolInElement(AfterUpdate, context, "afterUpdate");
			JSONTools.WriteMandatoryBoolInElement(BeforeDelete, context, "beforeDelete");
			JSONTools.WriteMandatoryBoolInElement(AfterDelete, context, "afterDelete");
			JSONTools.WriteMandatoryBoolInElement(BeforeActivate, context, "beforeActivate");
			JSONTools.WriteMandatoryBoolInElement(AfterActivate, context, "afterActivate");
			JSONTools.WriteMandatoryBoolInElement(BeforeInactivate, context, "beforeInactivate");
			JSONTools.WriteMandatoryBoolInElement(AfterInactivate, context, "afterInactivate");
			JSONTools.WriteMandatoryBoolInElement(BeforePasswordUpdate, context, "beforePasswordUpdate");
			JSONTools.WriteMandatoryBoolInElement(AfterPasswordUpdate, context, "afterPasswordUpdate");
		}
		
		/// <summary>
		/// Loops until the current token is an EndObject; a StartObject token is simply stepped
		/// over, and unknown properties are dropped with no ErrorBag warning, unlike the XML path.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Skip moves past the value of an unmatched property, so its tokens are not
				// mistaken for later property names.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName && !ReadFromJSONElem(context))
					context.JsonTextReader.Skip();

				// Advances once per pass; after a matched property the read helper decides where
				// the reader stands before this step.
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// Called with the reader on a PropertyName token, whose Value is the name; the value
		/// itself is left for the JSON helpers to read.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
				case "relativeScriptPath":
					RelativeScriptPath = JSONTools.ReadOptionalStringInElement(context);
					return true;
					
				case "beforeCreate":
					BeforeCreate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterCreate":
					AfterCreate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeUpdate":
					BeforeUpdate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterUpdate":
					AfterUpdate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeDelete":
					BeforeDelete = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterDelete":
					AfterDelete = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeActivate":
					BeforeActivate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterActivate":
					AfterActivate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforeInactivate":
					BeforeInactivate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterInactivate":
					AfterInactivate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "beforePasswordUpdate":
					BeforePasswordUpdate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
					
				case "afterPasswordUpdate":
					AfterPasswordUpdate = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
			}
			return false;
		}
	}
}
