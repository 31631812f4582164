/*
 * Holds three optional text filters, for code, label and description, on top of the inherited
 * search criteria, and moves them to and from XML and JSON. Each format has a public entry point
 * that handles the enclosing element or object, and a protected per-field hook. Every hook calls
 * the inherited one first. As a result, inherited fields are written before these three, and
 * inherited tag names are matched first when reading. Unknown XML tags produce a warning and
 * unknown JSON properties are skipped.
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
	MDatabaseSearchCriteria : MSearchCriteria
	{
		/// <summary>
		/// Sort column names, each declared beside the filter field for the same column.
		/// </summary>
		public const string	SORTING_SORTCOLUMN_CODE = "CODE";
		public string		CodeContaining;
		public const string	SORTING_SORTCOLUMN_LABEL = "LABEL";
		public string		LabelContaining;
		public const string	SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";
		public string		DescriptionContaining;
		/// <summary>
		/// Lists the three sort column constants in code, label, description order.
		/// </summary>
		public string[]	ALL_SORTING_SORTCOLUMN =
			new string[]
			{
				SORTING_SORTCOLUMN_CODE,
				SORTING_SORTCOLUMN_LABEL,
				SORTING_SORTCOLUMN_DESCRIPTION,
			};
		public
		MDatabaseSearchCriteria() : base()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// The base copy constructor copies the inherited fields, then the three filters are
		/// copied; strings are immutable, so the copy stays independent of the source.
		/// </summary>
		public
		MDatabaseSearchCriteria(MDatabaseSearchCriteria toCopy) : base(toCopy)
		{
			CodeContaining = toCopy.CodeContaining;
			LabelContaining = toCopy.LabelContaining;
			DescriptionContaining = toCopy.DescriptionContaining;
		}
		public override void
		Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		void
		InitializeSpecificFields()
		{
		}

		// ------------------------
		//	XML Deserialization
		// ------------------------

		public override void
		ReadFromXML(DeserializationContext	context)
		{
			// Child elements sit one level below the current element. For example, with the reader
			// on the root at depth 0, filters are read at depth 1.
			int	curdepth = context.XmlTextReader.Depth+1;

			// A self-closing element has no children and no end tag, so reading on would run past
			// it.
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			// Reads node by node until the depth falls below the child level, which happens at
			// this element's end tag; the reader is left on that end tag.
			while(true)
			{
				context.XmlTextReader.Read();

				// Only direct child elements are dispatched. Text, end tags and anything nested
				// inside a child that the hook did not consume are at other depths or node types
				// and are passed over.
				if (context.XmlTextReader.Depth == curdepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					// The push and pop bracket each child so that an entry recorded while it is
					// handled carries its tag name, and the stack stays balanced even for unknown
					// tags.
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
		protected override bool
		ReadFromXMLElem(DeserializationContext context)
		{
			// Inherited tags are tried first; true means the base consumed the element.
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch (context.XmlTextReader.Name)
			{
			case "codeContaining":
				CodeContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "labelContaining":
				LabelContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "descriptionContaining":
				DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			}
			// False makes ReadFromXML record an unknown-tag warning.
			return false;
		}

		// ------------------------
		//	XML Serialization
		// ------------------------

		public override void
		WriteToXML(SerializationContext context, [Optional] string rootTagOverride, [Optional] Type defaultType)
		{
			// Without an override the tag is this class's name, so a subclass that does not
			// override this method is written under the same tag.
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MDatabaseSearchCriteria");
			}

			// The sdstype attribute carries the short runtime type name only when the caller names
			// an expected type and the object is of a different type, such as a subclass.
			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype",  this.GetType().Name);
			}

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected override void
		WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools	.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			XMLTools	.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			XMLTools	.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
		}

		// -------------------------
		//	JSON Serialization
		// -------------------------

		public override void
		WriteToJSON(SerializationContext context, [Optional] Type defaultType)
		{
			// This overload writes a bare object, for use as a top-level value or an array item.
			// The other overload writes a property name first, so it must be called inside an open
			// object.
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void
		WriteToJSON(SerializationContext context, string rootTagOverride, [Optional] Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MDatabaseSearchCriteria");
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
		
		protected override void
		WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools	.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			JSONTools	.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			JSONTools	.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
		}

		// ------------------------
		//	JSON Deserialization
		// ------------------------

		public override void
		ReadFromJSON(DeserializationContext context)
		{
			// Expects the reader at the object's start or inside it. Property names go to the
			// hook, and other tokens are stepped past by Read until the closing brace.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if (! ReadFromJSONElem(context))
					{
						// Skip on a property name moves over its whole value, including nested
						// objects and arrays, so the following Read lands on the next property or
						// the end.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool
		ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			// On a PropertyName token, the reader's value is the property name.
			switch (context.JsonTextReader.Value.ToString())
			{
			case "codeContaining":
				CodeContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "labelContaining":
				LabelContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "descriptionContaining":
				DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			}
			return false;
		}
	}	// MDatabaseSearchCriteria

}
