namespace TorroVan.Messages {
	// GENERATED FILE: Do not edit, will be overwritten
	using TorroVan.Types;
	using System;
	using TorroVan.LowLevel;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;

	/// <summary>
	///  Information about an import batch document, including file content
	/// </summary>
	[Serializable]
	public class MImportBatchDocumentFullInfo	: MImportBatchDocumentInfo {
		/// <summary>
		/// Binary data
		/// </summary>
		public BinaryData Binary = new BinaryData();

		// ------------------------------------------------------------------------
		#region Constructors
		/// <summary>
		/// Constructor - Create initialized instance
		/// </summary>
		public MImportBatchDocumentFullInfo() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Constructor - Copy an instance
		/// </summary>
		/// <param name="toCopy">instance to copy</param>
		public MImportBatchDocumentFullInfo(MImportBatchDocumentFullInfo toCopy) : base(toCopy) {
			Binary = toCopy.Binary;
		}

		#region Initialise Methods
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}
		#endregion // Initialise Methods

		#endregion // Constructors


		#region ReadFromXML
		public override void ReadFromXML(DeserializationContext context) {
			int parentDepthP1 = context.XmlTextReader.Depth + 1;

			if (context.XmlTextReader.IsEmptyElement) {
				// no child nodes here
				return;
			}
			while (true) {
				context.XmlTextReader.Read();

				if (context.XmlTextReader.Depth == parentDepthP1) {
					if (context.XmlTextReader.NodeType == XmlNodeType.Element) {
						context.ErrorBag.PushContext(context.XmlTextReader.Name);

						if (!ReadFromXMLElem(context)) {
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						}

						context.ErrorBag.PopContext();
					}
				} else if (context.XmlTextReader.Depth < parentDepthP1) {
					//  -> It's now a level higher than the starting level
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			if (base.ReadFromXMLElem(context)) {
				return true;
			}
			switch (context.XmlTextReader.Name) {
				case "binary":

						XMLTools.ReadBinaryDataInElement(Binary, context);
					return true;
				default:
					return false;
			}

		}
		#endregion // ReadFromXML

		#region WriteToXML
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			// Write the root
			// -------------------------------------
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MImportBatchDocumentFullInfo");
				}

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		// Write all sub elements
		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
			XMLTools.WriteBinaryDataInElement(Binary, context, "binary");
		}
		#endregion // WriteToXML

		#region WriteToJSON
		// Write object into JSON stream as plain object
		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		// Write object into JSON stream as property
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MImportBatchDocumentFullInfo");
			}

			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			JSONTools.WriteBinaryDataInElement(Binary, context, "binary");
		}
		#endregion // WriteToJSON

		#region ReadFromJSON
		public override void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}

				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if (base.ReadFromJSONElem(context)) {
				return true;
			}
			switch (context.JsonTextReader.Value.ToString()) {
				case "binary":

					JSONTools.ReadBinaryDataInElement(Binary, context);
					return true;
				default:
					return false;
			}
		}

		#endregion // ReadFromJSON
	}
}
