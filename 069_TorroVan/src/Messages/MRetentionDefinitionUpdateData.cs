/*
 * Holds an action code and two lists, of localized labels and localized descriptions, and converts
 * them to and from XML and JSON; MRetentionDefinitionCreateData and MRetentionDefinitionInfo build
 * on it. Lists go inside wrapper elements in XML and into arrays in JSON, and each item writes
 * itself through its own WriteToXML or WriteToJSON. Reading dispatches by name through the virtual
 * ReadFromXMLElem and ReadFromJSONElem, which subclasses extend by calling this version first.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using System.Collections.Generic;

namespace TorroVan.Messages
{
	[Serializable]
	public class MRetentionDefinitionUpdateData : IMessage
	{
		public      string	                        Action;
		/// <summary>
		/// The list is created at declaration, so every new instance starts with empty lists; the
		/// copy constructor replaces them with its own.
		/// </summary>
		public      IList<MLocalizedLabel>          Labels      = new List<MLocalizedLabel>();
		public      IList<MLocalizedDescription>    Descriptions = new List<MLocalizedDescription>();
		/// <summary>
		/// Action is written and read as any string, and these codes are not checked against it
		/// here.
		/// </summary>
		public    static readonly string	ACTION_PERMITTED_DELETION = "P";
		public    static readonly string	ACTION_FORCED_DELETION = "F";
		/// <summary>
		/// Static initializers run in textual order, so this array must stay below the two
		/// constants it lists, or it would capture nulls.
		/// </summary>
		public    static readonly string[]	ALL_ACTION = new string[]{ACTION_PERMITTED_DELETION,ACTION_FORCED_DELETION};



        public 							MRetentionDefinitionUpdateData()
		{
			InitializeSpecificFields();
		}
		
		
		public 							MRetentionDefinitionUpdateData(MRetentionDefinitionUpdateData toCopy)
		{
			
			// This builds a new List from the source, so adding or removing entries on one object
			// leaves the other's list unchanged. A null toCopy.Labels makes the List constructor
			// throw ArgumentNullException.
			Labels                               = new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions                         = new List<MLocalizedDescription>(toCopy.Descriptions);
			Action		                          = toCopy.Action;
		}

		public virtual void				Initialize()
		{
			InitializeSpecificFields();
		}
		
		
		private void					InitializeSpecificFields()
		{
		}
		
		public virtual void				ReadFromXML(DeserializationContext context)
		{
			int                 limitDepth         = context.XmlTextReader.Depth+1;
			if (true == context.XmlTextReader.IsEmptyElement)
				return;

			while (true)
			{
				context.XmlTextReader.Read();
				if (true == ((context.XmlTextReader.Depth == limitDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element)))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (false == ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (true == (context.XmlTextReader.Depth < limitDepth))
					break;
			}
		}
		
		protected virtual bool 			ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				// The helper receives the existing Labels list object and the tag name of each
				// child; the field itself keeps pointing to that same list.
				case "labels": 	ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel)); return true;
				case "descriptions": 	ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription)); return true;
				case "action":		Action	= XMLTools.ReadMandatoryStringInElement(context); return true;

			}

			return false;
		}
	

		public virtual void				WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (null != rootTagOverride)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MRetentionDefinitionUpdateData");

			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
					context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);


			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void			WriteToXMLElem(SerializationContext context)
		{
			// The wrapper element is always written, so an empty list still produces an empty
			// labels element. Each item gets label as its tag and MLocalizedLabel as the expected
			// type.
			context.XmlTextWriter.WriteStartElement("labels");
			// Labels and each item in it must be non-null, or this loop throws
			// NullReferenceException.
			foreach (var item in Labels)
				item.WriteToXML(context, "label", typeof(MLocalizedLabel));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (var item in Descriptions)
				item.WriteToXML(context, "description", typeof(MLocalizedDescription));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryStringInElement(Action, context, "action");
		}

		public virtual void 			WriteToJSON(SerializationContext context, System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(GetType().Name);
				}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// This overload writes a property name first, so it must be called while an enclosing JSON
		/// object is open.
		/// </summary>
		public virtual void				WriteToJSON(SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (null != rootTagOverride)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MRetentionDefinitionUpdateData");

			context.JsonTextWriter.WriteStartObject();

			if (null != defaultType)
				if (false == defaultType.Equals(GetType()))
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(GetType().Name);
				}


			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void			WriteToJSONElem(SerializationContext context)
		{

			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			// Array entries have no names, so items use the overload that opens an object without
			// a property name. The output looks like
			// {"labels":[...],"descriptions":[...],"action":"P"}.
			foreach (var item in Labels)
				item.WriteToJSON(context, typeof(MLocalizedLabel));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var item in Descriptions)
				item.WriteToJSON(context, typeof(MLocalizedDescription));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryStringInElement(Action, context, "action");
		}

		public virtual void				ReadFromJSON(DeserializationContext context)
		{
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (JsonToken.PropertyName == context.JsonTextReader.TokenType)
					if (false == ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool 			ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
				// The array is handed to ListTools with the reader still on the property name,
				// unlike the subclasses' object-valued fields, which call Read first.
				case "labels":	ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel)); return true;
				case "descriptions":	ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription)); return true;
				case "action":		Action	= JSONTools.ReadMandatoryStringInElement(context); return true;

			}

			return false;
		}
	}
}
