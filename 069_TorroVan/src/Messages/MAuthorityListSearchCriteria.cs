/*
 * Holds search criteria for authority lists: substring patterns for code, label and description on
 * top of the base criteria, plus the accepted sort column names as constants. The three patterns
 * are plain strings. They are copied, written and read as optional elements or JSON properties
 * after the base members. Reading dispatches on names, so input order does not matter, and names
 * the base class recognises are taken by it before this class checks its own.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	///<summary>
	/// Authority list search criteria.
	/// 
	/// Results can be sorted by code, label, description and creation date.
	/// </summary>
	[Serializable]
	public class MAuthorityListSearchCriteria : MSearchCriteria
	{
		#region Specific members

		/// <summary>
		/// Sort column value for the code. This constant and the three below are the values
		/// gathered in ALL_SORTING_SORTCOLUMN.
		/// </summary>
		public const string SORTING_SORTCOLUMN_CODE = "CODE";

		public const string SORTING_SORTCOLUMN_LABEL = "LABEL";

		public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";

		/// <summary>
		/// The stored value differs from the constant's name, so compare against the constant
		/// rather than a spelled-out name.
		/// </summary>
		public const string SORTING_SORTCOLUMN_CREATION_DATE = "CRDATE";

		/// <summary>
		/// This is an instance field, so every object gets its own four-item array from this
		/// initializer. The copy constructor does not copy it, and the XML and JSON methods neither
		/// write nor read it.
		/// </summary>
		public string[] ALL_SORTING_SORTCOLUMN = { SORTING_SORTCOLUMN_CODE, SORTING_SORTCOLUMN_LABEL,
												SORTING_SORTCOLUMN_DESCRIPTION, SORTING_SORTCOLUMN_CREATION_DATE };

		///<summary>
		/// The pattern string which should be contained in the code.
		/// </summary>
		public string CodeContaining;

		///<summary>
		/// The pattern string which should be contained in the label.
		/// </summary>
		public string LabelContaining;

		///<summary>
		/// The pattern string which should be contained in the description.
		/// </summary>
		public string DescriptionContaining;

		#endregion


		#region Constructors

		/// <summary>
		/// InitializeSpecificFields is empty, so the three patterns start null.
		/// </summary>
		public MAuthorityListSearchCriteria()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Strings are immutable, so sharing the source's references gives the copy patterns that
		/// cannot change through the source.
		/// </summary>
		public MAuthorityListSearchCriteria(MAuthorityListSearchCriteria toCopy) : base(toCopy)
		{
			CodeContaining = toCopy.CodeContaining;
			LabelContaining = toCopy.LabelContaining;
			DescriptionContaining = toCopy.DescriptionContaining;
		}

		/// <summary>
		/// The base reset runs first, and the three patterns are left unchanged.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}

		#endregion


		#region Accessors

		#endregion


		#region Xml read/write

		/// <summary>
		/// Uses the same direct-child walk as the sibling messages: it returns at once on an empty
		/// element, stops at this element's end tag and logs a warning for unknown tags.
		/// </summary>
		public override void ReadFromXML(DeserializationContext context)
		{
			int startDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
			{
				
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == startDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if ( ! ReadFromXMLElem(context))
					{
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
					continue;
				}

				if (context.XmlTextReader.Depth < startDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Returns true when the base or one of the three pattern names consumed the tag.
		/// </summary>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			if (base.ReadFromXMLElem(context))
				return true;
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
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MAuthorityListSearchCriteria");
			}

			if (defaultType != null && ! defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// The base members come first, then the three patterns in the order code, label,
		/// description.
		/// </summary>
		protected override void WriteToXMLElem(SerializationContext context)
		{
			base.WriteToXMLElem(context);
			XMLTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			XMLTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			XMLTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
		}

		#endregion


		#region Json read/write

		/// <summary>
		/// Nameless object variant, for an array item or for a value whose property name the caller
		/// has already written.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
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

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MAuthorityListSearchCriteria");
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

		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteOptionalStringInElement(CodeContaining, context, "codeContaining");
			JSONTools.WriteOptionalStringInElement(LabelContaining, context, "labelContaining");
			JSONTools.WriteOptionalStringInElement(DescriptionContaining, context, "descriptionContaining");
		}

		/// <summary>
		/// Reads until this object's closing brace. Unknown property values are skipped, and the
		/// loop moves one token on after each property.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
				{
					if ( ! ReadFromJSONElem(context))
					{
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// No Read precedes the string helpers here, whereas the message-valued cases in the
		/// sibling classes first step onto the value. The helper is called with the reader still on
		/// the property name.
		/// </summary>
		protected override bool ReadFromJSONElem(DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
				return true;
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
				default:
					return false;
			}
		}

		#endregion
	}
}
