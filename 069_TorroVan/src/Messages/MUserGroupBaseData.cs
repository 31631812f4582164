/*
 * Holds localized labels and localized descriptions in two lists and reads and writes them as XML
 * and JSON. Each list is written as a wrapper element or named array, and every item is produced
 * by that item's own writer. On reading, the wrapper is handed to ListTools together with the item
 * tag name. Readers match children by name, so order does not matter, and they warn on or skip
 * unknown names.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{

	[System.Serializable]
	public class MUserGroupBaseData : IMessage
	{

		/// <summary>
		/// Both lists start empty, so the writers can iterate them and the readers have a list to
		/// fill.
		/// </summary>
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public MUserGroupBaseData()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Builds new lists holding the source's elements. Unlike the single-value fields of the
		/// other messages, the items are not passed through their copy constructors.
		/// </summary>
		public MUserGroupBaseData(MUserGroupBaseData toCopy)
		{
			Labels = new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
		}

		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Example: this element at depth 0 gives childDepth 1. The labels and descriptions
		/// wrappers at depth 1 are dispatched, while the label items at depth 2 are left to
		/// ListTools or passed over.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Read all children in this element
			int childDepth = context.XmlTextReader.Depth + 1;
			// Returning here keeps the loop from reading past a self-closing element into its
			// siblings.
			if (context.XmlTextReader.IsEmptyElement) return;
			
			while (true)
			{
				context.XmlTextReader.Read();
				// If we found a child node
				if (context.XmlTextReader.Depth == childDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < childDepth)
				{
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				case "labels":
					// Passes the existing Labels list to be filled, with "label" naming each item
					// element inside the wrapper.
					ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
			}
			return false;
		}

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MUserGroupBaseData");
			}

			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// The wrappers are written even for empty lists, so an empty list still produces a
			// labels element.
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (MLocalizedLabel el in Labels)
			{
				// defaultType equals the item's declared type, so only an instance of a subclass
				// gets an sdstype attribute.
				el.WriteToXML(context, "label", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (MLocalizedDescription el in Descriptions)
			{
				el.WriteToXML(context, "description", typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		public virtual void WriteToJSON(SerializationContext context, Type defaultType )
		{
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MUserGroupBaseData");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			// In JSON each list becomes a named array, and each item uses the unnamed overload
			// because array items carry no property name.
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedLabel el in Labels)
			{
				el.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedDescription el in Descriptions)
			{
				el.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
		}
		/// <summary>
		/// Runs until the current token is EndObject. Skip consumes the full value of an
		/// unrecognised property, so its nested tokens cannot stop the loop.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// go inside
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					// if we get here, then the current element was not processed
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				case "labels": 
					// ListTools is called while the reader is still on the property name, not on
					// the array.
					ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedLabel));
					return true;
				case "descriptions": 
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
					return true;
			}
			return false;
		}
	}
}
