/*
 * Pairs a viewer name with a list of file extensions and moves both to and from XML and JSON. The
 * list is always written, even when empty: in XML as an extensions element holding one extension
 * element per item, and in JSON as an array. Reading hands the existing list to helper routines
 * rather than assigning a new one. The public entry points handle the enclosing element or object
 * around the virtual per-field hooks.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;


namespace TorroVan.Messages
{

	[System.SerializableAttribute()]
	public class
	MDatabaseViewerExtensionsOptions : IMessage
	{
		public string		ViewerName;
		/// <summary>
		/// Starts as an empty list, so writing does not meet a null list unless one is assigned;
		/// the copy constructor replaces it.
		/// </summary>
		public IList<string>	Extensions = new List<string>();
		public
		MDatabaseViewerExtensionsOptions() : base()
		{
			InitializeSpecificFields();
		}
		public
		MDatabaseViewerExtensionsOptions(MDatabaseViewerExtensionsOptions toCopy) : base()
		{
			ViewerName = toCopy.ViewerName;
			// A new list holding the same strings, so adding to or removing from one object's list
			// does not change the other's.
			Extensions = new List<string>(toCopy.Extensions);
		}
		public virtual void
		Initialize()
		{
			InitializeSpecificFields();
		}
		void
		InitializeSpecificFields()
		{
		}

		// ------------------------
		//	XML Deserialization
		// ------------------------

		public virtual void
		ReadFromXML(DeserializationContext	context)
		{
			// Children sit one level deeper. The loop ends on this element's end tag, and a
			// self-closing element returns at once.
			int	curdepth = context.XmlTextReader.Depth+1;

			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while(true)
			{
				context.XmlTextReader.Read();

				// Extension items inside the wrapper are one level deeper still, so only the
				// wrapper is dispatched here and its items are never taken as unknown tags.
				if (context.XmlTextReader.Depth == curdepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < curdepth)
				{
					break;
				}
			}
		}
		protected virtual bool
		ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
			case "viewerName":
				ViewerName = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "extensions":
				// The existing list instance is passed along with the item tag name; the field
				// itself is not reassigned.
				XMLTools.ReadStringListInElement(Extensions, context, "extension");
				return true;
			}
			return false;
		}

		// ------------------------
		//	XML Serialization
		// ------------------------

		public virtual void
		WriteToXML(SerializationContext context, [Optional] string rootTagOverride, [Optional] Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDatabaseViewerExtensionsOptions");
			}

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype",  this.GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void
		WriteToXMLElem(SerializationContext context)
		{
			XMLTools	.WriteOptionalStringInElement(ViewerName, context, "viewerName");
			// The wrapper is written even for an empty list, so the output always has an
			// extensions element.
			context.XmlTextWriter.WriteStartElement("extensions");
			foreach (string aextensions in Extensions)
			{
				// Each item becomes its own extension element inside the wrapper.
				XMLTools	.WriteMandatoryStringInElement(aextensions, context, "extension");
			}
			context.XmlTextWriter.WriteEndElement();
		}

		// -------------------------
		//	JSON Serialization
		// -------------------------

		public virtual void
		WriteToJSON(SerializationContext context, [Optional] Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void
		WriteToJSON(SerializationContext context, string rootTagOverride, [Optional] Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDatabaseViewerExtensionsOptions");
			}

			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void
		WriteToJSONElem(SerializationContext context)
		{
			JSONTools	.WriteOptionalStringInElement(ViewerName, context, "viewerName");
			// The array is written even when empty. For example, three items with one null give a
			// two-value array.
			context.JsonTextWriter.WritePropertyName("extensions");
			context.JsonTextWriter.WriteStartArray();
			foreach (string aextensions in Extensions)
			{
				// Null entries are left out, so the array can have fewer values than the list.
				if (aextensions != null)
				{
					context.JsonTextWriter.WriteValue(aextensions);
				}
			}
			context.JsonTextWriter.WriteEndArray();
		}

		// ------------------------
		//	JSON Deserialization
		// ------------------------

		public virtual void
		ReadFromJSON(DeserializationContext context)
		{
			// Stops at the first EndObject it sees. Unknown properties are skipped whole, and the
			// extensions array is handed to the hook.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (! ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool
		ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
			case "viewerName":
				ViewerName = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "extensions":
				// Uses the same list-passing form as the XML read, with the same item name.
				JSONTools.ReadStringListInElement(Extensions, context, "extension");
				return true;
			}
			return false;
		}
	}	// MDatabaseViewerExtensionsOptions

}
