/*
 * Extends the report status from MReportInfo with a file's name, MIME type, optional size and
 * binary content, and converts it to and from XML and JSON. ReadFromXML and ReadFromJSON loop over
 * one object's children and hand each one to ReadFromXMLElem or ReadFromJSONElem. Those methods
 * try the base class first and then the four file fields. When writing, the public method opens
 * the element or object and adds an "sdstype" marker when the runtime type differs from the
 * expected one. The Elem methods then emit the base fields followed by fileName, mimeType, size
 * and binary.
 */
namespace TorroVan.Messages
{
	using global::System;
    using TorroVan.Types;

	[System.Serializable]
	public class MReportFullInfo : MReportInfo
	{
		public String FileName;
		public String MimeType;
		/// <summary>
		/// Nullable, so an absent size can be told apart from a size of zero; it goes through the
		/// optional long read and write helpers.
		/// </summary>
		public System.Nullable<long> Size;
		/// <summary>
		/// Created along with the object because the "binary" readers fill this existing instance
		/// rather than assigning a new one, so it must not be null when a report is read.
		/// </summary>
		public TorroVan.Types.BinaryData Binary = new TorroVan.Types.BinaryData();

		public MReportFullInfo() : base()
		{
			InitializeSpecificFields();
		}

		public MReportFullInfo(MReportFullInfo toCopy)
			: base(toCopy)
		{
			this.FileName = toCopy.FileName;
			this.MimeType = toCopy.MimeType;
			this.Size = toCopy.Size;
			this.Binary = toCopy.Binary;
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		public override void ReadFromXML(TorroVan.LowLevel.DeserializationContext context)
		{
			int rootDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag to stop on; reading further
			// would run into the following nodes.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true)
			{
				context.XmlTextReader.Read();
				// Only direct children at rootDepth are dispatched. Deeper nodes left over from a
				// handler are ignored, and the first shallower node is this element's own end tag.
				if (context.XmlTextReader.Depth == rootDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					bool unknownTag = !ReadFromXMLElem(context);
					if (unknownTag) context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < rootDepth)
				{
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context)
		{
			// Inherited names such as "code" and "phase" are claimed by MReportInfo before the
			// file fields are checked.
			if (base.ReadFromXMLElem(context)) return true;
			switch (context.XmlTextReader.Name)
			{
				case "fileName":
					FileName = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "mimeType":
					MimeType = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "size":
					Size = ZalmeZa.Tools.XMLTools.ReadOptionalLongInElement(context);
					return true;
				case "binary":
					// Unlike the other cases there is no assignment: the helper is given Binary
					// and fills it in place.
					ZalmeZa.Tools.XMLTools.ReadBinaryDataInElement(Binary, context);
					return true;
			}
			return false;
		}

		public override void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement((String)rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MReportFullInfo");
			// MReportFullInfoList passes typeof(MReportFullInfo) when writing its items. A plain
			// MReportFullInfo therefore gets no attribute, while a subclass item carries sdstype
			// set to its short class name.
			if (defaultType != null && defaultType != this.GetType())
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context)
		{
			// Base fields are written first, so code, phase, progress and error come before
			// fileName in the output.
			base.WriteToXMLElem(context);
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(FileName, context, "fileName");
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(MimeType, context, "mimeType");
			ZalmeZa.Tools.XMLTools.WriteOptionalLongInElement(Size, context, "size");
			ZalmeZa.Tools.XMLTools.WriteBinaryDataInElement(Binary, context, "binary");
		}

		/// <summary>
		/// This overload writes a bare object with no property name in front; MReportFullInfoList
		/// uses it for each item of its JSON array.
		/// </summary>
		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, global::System.Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && defaultType != this.GetType())
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(TorroVan.LowLevel.SerializationContext context, String rootTagOverride, System.Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName((String)rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MReportFullInfo");
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && defaultType != this.GetType())
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context)
		{
			base.WriteToJSONElem(context);
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(FileName, context, "fileName");
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(MimeType, context, "mimeType");
			ZalmeZa.Tools.JSONTools.WriteOptionalLongInElement(Size, context, "size");
			ZalmeZa.Tools.JSONTools.WriteBinaryDataInElement(Binary, context, "binary");
		}

		public override void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
				{
					// An unknown property is skipped along with its value, silently, whereas the
					// XML path records a warning.
					bool unknownTag = !ReadFromJSONElem(context);
					if (unknownTag) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context)
		{
			if (base.ReadFromJSONElem(context)) return true;
			// On a PropertyName token, the reader's Value is the property name, and that name
			// selects the case.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "fileName":
					FileName = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "mimeType":
					MimeType = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "size":
					Size = ZalmeZa.Tools.JSONTools.ReadOptionalLongInElement(context);
					return true;
				case "binary":
					ZalmeZa.Tools.JSONTools.ReadBinaryDataInElement(Binary, context);
					return true;
			}
			return false;
		}
	}
}
