using System;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Options for producing renditions of a document: whether to try PDF and thumbnail generation,
	/// and an optional priority.
	/// </summary>
	[Serializable]
	public class MRenditionOptions : IMessage
	{
		#region Constants

		/// <summary>
		/// PDF modes are single-letter codes; any value outside ALL_PDFMODE is not one of these
		/// modes.
		/// </summary>
		public static readonly string PDFMODE_DO_NOT_TRY = "N";

		public static readonly string PDFMODE_TRY_AND_ADD = "A";

		public static readonly string PDFMODE_TRY_AND_REPLACE = "R";

		/// <summary>
		/// Lists every defined PDF mode, so a value can be checked against it.
		/// </summary>
		public static readonly string[] ALL_PDFMODE = new string[] { PDFMODE_DO_NOT_TRY, PDFMODE_TRY_AND_ADD, PDFMODE_TRY_AND_REPLACE };

		/// <summary>
		/// Thumbnail modes share the letters of the PDF modes but have no replace option.
		/// </summary>
		public static readonly string THUMBNAILSMODE_DO_NOT_TRY = "N";

		public static readonly string THUMBNAILSMODE_TRY_AND_ADD = "A";

		public static readonly string[] ALL_THUMBNAILSMODE = new string[] { THUMBNAILSMODE_DO_NOT_TRY, THUMBNAILSMODE_TRY_AND_ADD };

		#endregion

		public string PdfMode;

		public string ThumbnailsMode;

		/// <summary>
		/// Nullable, so a missing priority stays null instead of becoming zero.
		/// </summary>
		public int? Priority;

		/// <summary>
		/// Constructor
		/// </summary>
		public MRenditionOptions() : base() 
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Object to copy</param>
		public MRenditionOptions(MRenditionOptions toCopy) 
		{
			// All fields are strings or a nullable int, so plain assignment gives a full copy.
			this.PdfMode = toCopy.PdfMode;
			this.ThumbnailsMode = toCopy.ThumbnailsMode;
			this.Priority = toCopy.Priority;
		}

		/// <summary>
		/// Field default value setting
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// XML deserialization
		/// </summary>
		/// <param name="context">XML deserialization context</param>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Fields are read from the direct children of the current element only.
			int idx_element = context.XmlTextReader.Depth + 1;

			// If the current element is Empty, just goes to the next element
			if (context.XmlTextReader.IsEmptyElement)
			{
				// An empty element leaves every field unchanged.
				return;
			}

			while (true)
			{
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == idx_element && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					// The tag is pushed so warnings name the element being read, then popped
					// whatever happened.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);

					if (!ReadFromXMLElem(context))
                    {
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }

					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < idx_element)
				{
					// Leaving the child depth means this element's end tag was reached.
					break;
				}
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch (context.XmlTextReader.Name)
			{
				// Reading field PdfMode
				case "pdfMode":
				{
					// Both modes are read as mandatory strings, while the priority is optional and
					// may be left null.
					PdfMode = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				
				// Reading field ThumbnailsMode
				case "thumbnailsMode":
				{
					ThumbnailsMode = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				
				// Reading field Priority
				case "priority":
				{
					// A missing or empty priority yields null rather than a default number.
					Priority = XMLTools.ReadOptionalIntInElement(context);
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else
			{
				context.XmlTextWriter.WriteStartElement("MRenditionOptions");
			}

			// The runtime type name is written only when it differs from the type the reader will
			// expect.
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}

			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes the current element in XML
		/// </summary>
		/// <param name="context">XML serialization context</param>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// Writing field PdfMode
			XMLTools.WriteMandatoryStringInElement(PdfMode, context, "pdfMode");

			// Writing field ThumbnailsMode
			XMLTools.WriteMandatoryStringInElement(ThumbnailsMode, context, "thumbnailsMode");

			// Writing field Priority
			XMLTools.WriteOptionalIntInElement(Priority, context, "priority");
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			
			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
			{
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else
			{
				context.JsonTextWriter.WritePropertyName("MRenditionOptions");
			}
			
			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes the current element in JSON
		/// </summary>
		/// <param name="context">JSON serialization context</param>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			// Writing field PdfMode
			JSONTools.WriteMandatoryStringInElement(PdfMode, context, "pdfMode");

			// Writing field ThumbnailsMode
			JSONTools.WriteMandatoryStringInElement(ThumbnailsMode, context, "thumbnailsMode");

			// Writing field Priority
			JSONTools.WriteOptionalIntInElement(Priority, context, "priority");
		}

		/// <summary>
		/// JSON deserialization
		/// </summary>
		/// <param name="context">JSON deserialization context</param>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Reads properties until the closing brace of this object; each unknown property is
			// skipped with its value.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!ReadFromJSONElem(context)))
				{
					context.JsonTextReader.Skip();
				}

				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch (context.JsonTextReader.Value.ToString())
			{
				// Reading field PdfMode
				case "pdfMode":
				{
					PdfMode = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				// Reading field ThumbnailsMode
				case "thumbnailsMode":
				{
					ThumbnailsMode = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				// Reading field Priority
				case "priority":
				{
					// Null is allowed here, matching the nullable field.
					Priority = JSONTools.ReadOptionalIntInElement(context);
					return true;
				}
			}

			return false;
		}
	}
}
