/*
 * Holds a single theme name and moves it to and from XML and JSON. It follows the same shape as
 * the other message classes: public entry points write or walk the enclosing element or object,
 * and virtual hooks handle the field.
 */
using System;
using System.Xml;
using System.Runtime.InteropServices;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;


namespace TorroVan.Messages
{
	[System.SerializableAttribute()]
	public class
	MDatabaseThemeConfiguration : IMessage
	{
		/// <summary>
		/// Null until it is set or read.
		/// </summary>
		public string		Theme;
		public
		MDatabaseThemeConfiguration() : base()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// Copies only Theme; the base call is the parameterless one, so nothing else is copied.
		/// </summary>
		public
		MDatabaseThemeConfiguration(MDatabaseThemeConfiguration toCopy) : base()
		{
			Theme = toCopy.Theme;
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
			// Children are one level deeper than the current element, and the loop below leaves
			// the reader on this element's end tag.
			int	curdepth = context.XmlTextReader.Depth+1;

			// An empty element leaves Theme unchanged, since no child is read.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while(true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == curdepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// Any tag other than theme is reported as a warning under its own tag name and
					// then passed over.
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
			case "theme":
				Theme = XMLTools.ReadOptionalStringInElement(context);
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
			// An override replaces the element name; otherwise the class name is used.
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDatabaseThemeConfiguration");
			}

			// The sdstype attribute appears only when an expected type is given and the runtime
			// type differs from it.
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
			XMLTools	.WriteOptionalStringInElement(Theme, context, "theme");
		}

		// -------------------------
		//	JSON Serialization
		// -------------------------

		public virtual void
		WriteToJSON(SerializationContext context, [Optional] Type defaultType)
		{
			// Writes an unnamed object; the other overload writes a property name first.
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
				context.JsonTextWriter.WritePropertyName("MDatabaseThemeConfiguration");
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
			JSONTools	.WriteOptionalStringInElement(Theme, context, "theme");
		}

		// ------------------------
		//	JSON Deserialization
		// ------------------------

		public virtual void
		ReadFromJSON(DeserializationContext context)
		{
			// The loop ends on EndObject. Tokens that are not property names, such as the opening
			// brace, are stepped past by Read.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (! ReadFromJSONElem(context))
					{
						// Skip moves past the unknown property's value so that value is not taken
						// for another property.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool
		ReadFromJSONElem(DeserializationContext context)
		{
			// Theme is the only property recognized here; any other returns false and is skipped
			// by the caller.
			switch (context.JsonTextReader.Value.ToString())
			{
			case "theme":
				Theme = JSONTools.ReadOptionalStringInElement(context);
				return true;
			}
			return false;
		}
	}	// MDatabaseThemeConfiguration

}
