using System;
using System.Xml;
using ZalmeZa.Tools;
using Newtonsoft.Json;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// Encapsulation of TorroVan Message
    /// Search Criteria for MDCObjectClasses
	/// </summary>
    
    [System.Serializable]
	public  partial class MDCObjectClassSearchCriteria : TorroVan.Messages.MSearchCriteria
	{
		/// <summary> ALL_SORTING_SORTCOLUMN <summary>
		public string [] ALL_SORTING_SORTCOLUMN = new string[3]{"CODE", "LABEL", "DESCRIPTION" };
		public const string SORTING_SORTCOLUMN_CODE = "CODE";
		public const string SORTING_SORTCOLUMN_LABEL = "LABEL";
		public const string SORTING_SORTCOLUMN_DESCRIPTION = "DESCRIPTION";

		// fields management
		/// FIELD: CodeContaining
		public string CodeContaining;
		/// FIELD: LabelContaining
		public string LabelContaining;
		/// FIELD: DescriptionContaining
		public string DescriptionContaining;
		/// <summary>
		/// Default constructor.
		/// All properties are initialized to their default value.
		/// </summary>
		public MDCObjectClassSearchCriteria()
		{
			InitializeSpecificFields();
		}
		/// <summary>
		/// Copy constructor.
		/// All properties are initialized to the same value as the one of the parameter.
		/// </summary>
		/// <param name="toCopy">Message to copy</param>
		public MDCObjectClassSearchCriteria(MDCObjectClassSearchCriteria toCopy)
		: base(toCopy)
		{
			// Strings are immutable, so assigning the references gives an independent copy.
			this.CodeContaining=toCopy.CodeContaining;
			this.LabelContaining=toCopy.LabelContaining;
			this.DescriptionContaining=toCopy.DescriptionContaining;
		}



		/// <summary>
		/// Initialize all message's properties to their default value.
		/// </summary>
		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// Deserialize object from XML using the provided parser's context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextReader to use for deserialization</param>
		/// <remarks>
		/// The Reader must be positionned on the tag that represents this message on input.
		/// If the message is properly processed the Reader will be positionned on the XmlNodeType.EndElement
		/// corresponding to this message on exit.
		/// </remarks>
		public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			// Only direct children of this tag are dispatched; an empty element returns at once,
			// and reading ends on this message's end element.
			int rootDepth=context.XmlTextReader.Depth+1;
			if (context.XmlTextReader.IsEmptyElement)
			{
				return;
			}
			while (true)
			{
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == rootDepth) && (context.XmlTextReader.NodeType == XmlNodeType.Element))
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context))
					{
						// Unrecognised criteria tags give a warning instead of an error, so the
						// remaining criteria are still read.
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Deserialize child element for this message from XML using the provided parser's context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextReader to use for deserialization</param>
		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// Base search criteria are matched first; only tags they refuse reach the filter
			// fields below.
			if (base.ReadFromXMLElem(context))
			{
				return true;
			}
			switch(context.XmlTextReader.Name)
			{
			case "codeContaining":
				// A missing or empty element can leave the filter null, which is then read as no
				// restriction on that column.
				this.CodeContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "labelContaining":
				this.LabelContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			case "descriptionContaining":
				this.DescriptionContaining = XMLTools.ReadOptionalStringInElement(context);
				return true;
			default:
				return false;
			}
		}

		/// <summary>
		/// Serialize this message into an XML text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextWriter to use for serialization</param>
		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{ 
				context.XmlTextWriter.WriteStartElement("MDCObjectClassSearchCriteria");
			}
			// The type attribute is written only for a subclass of the expected type, so the
			// reader can build that subclass.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Serialize the child element for this messages in an XML text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the XmlTextWriter to use for serialization</param>
		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			// Base criteria are written first, then the three filters in the same order the reader
			// checks them.
			base.WriteToXMLElem(context);
			// A filter is only optionally written, so a null filter may produce no element and
			// read back as null.
			XMLTools.WriteOptionalStringInElement(this.CodeContaining, context,"codeContaining");
			XMLTools.WriteOptionalStringInElement(this.LabelContaining, context,"labelContaining");
			XMLTools.WriteOptionalStringInElement(this.DescriptionContaining, context,"descriptionContaining");
		}

		/// <summary>
		/// Serialize this message into a JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, Type defaultType)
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
		/// Serialize this message into a JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		/// <param name="defaultType">If the object is a subclass of defaultType, it will be named accordingly.</param>
		/// <param name="rootTagOverride">Replace the default element name to 'rootTagOverride'.</param>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// Writes a property name before the object, so an enclosing JSON object must already
			// be open.
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{ 
				context.JsonTextWriter.WritePropertyName("MDCObjectClassSearchCriteria");
			}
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
		/// Serialize the child element for this messages in an JSON text stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextWriter to use for serialization</param>
		protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteOptionalStringInElement(this.CodeContaining, context,"codeContaining");
			JSONTools.WriteOptionalStringInElement(this.LabelContaining, context,"labelContaining");
			JSONTools.WriteOptionalStringInElement(this.DescriptionContaining, context,"descriptionContaining");
		}

		/// <summary>
		/// Deserialize the message from a JSON stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextReader to use for serialization</param>
		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{  
			// Loops until this object's EndObject and leaves the reader on it; properties with
			// unknown names are skipped along with their values.
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Deserialize a child element of the message from a JSON stream through the given Context.
		/// </summary>
		/// <param name="context">Context containing the JsonTextReader to use for serialization</param>
		protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context))
			{
				return true;
			}
			// At this point the token is a property name, so Value holds the key being matched.
			switch(context.JsonTextReader.Value.ToString())
			{
			case "codeContaining":
				// The filter string is read here without an explicit Read first, unlike the nested
				// messages in the other classes.
				this.CodeContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "labelContaining":
				this.LabelContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			case "descriptionContaining":
				this.DescriptionContaining = JSONTools.ReadOptionalStringInElement(context);
				return true;
			default:
				return false;
			}
		}
	} // End of class
} // End of namespace
