namespace TorroVan.Messages {
	// GENERATED FILE: Do not edit, will be overwritten
	using TorroVan.Types;
	using System;
	using TorroVan.LowLevel;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;

	/// <summary>
	///  Parameter for updating an import batch document
	/// </summary>
	[Serializable]
	public class MImportBatchDocumentUpdateData	: TorroVan.LowLevel.IMessage {
		/// <summary>
		/// Variables
		/// </summary>
		public System.String Variables;

		// ------------------------------------------------------------------------
		#region Constructors
		/// <summary>
		/// Constructor - Create initialized instance
		/// </summary>
		public MImportBatchDocumentUpdateData() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Constructor - Copy an instance
		/// </summary>
		/// <param name="toCopy">instance to copy</param>
		public MImportBatchDocumentUpdateData(MImportBatchDocumentUpdateData toCopy) {
			Variables = toCopy.Variables;
		}

		#region Initialise Methods
		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}
		#endregion // Initialise Methods

		#endregion // Constructors


		#region ReadFromXML
		public virtual void ReadFromXML(DeserializationContext context) {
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

		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch (context.XmlTextReader.Name) {
				case "variables":
						 
						Variables = XMLTools.ReadOptionalStringInElement(context);
					return true;
				default:
					return false;
			}

		}
		#endregion // ReadFromXML

		#region WriteToXML
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			// Write the root
			// -------------------------------------
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MImportBatchDocumentUpdateData");
				}

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
			}
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		// Write all sub elements
		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteOptionalStringInElement(Variables, context, "variables");
		}
		#endregion // WriteToXML

		#region WriteToJSON
		// Write object into JSON stream as plain object
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		// Write object into JSON stream as property
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MImportBatchDocumentUpdateData");
			}

			context.JsonTextWriter.WriteStartObject();

			if ((defaultType != null) && (!defaultType.Equals(GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context) {
			JSONTools.WriteOptionalStringInElement(Variables, context, "variables");
		}
		#endregion // WriteToJSON

		#region ReadFromJSON
		public virtual void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}

				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			switch (context.JsonTextReader.Value.ToString()) {
				case "variables":

						Variables = JSONTools.ReadOptionalStringInElement(context);
					return true;
				default:
					return false;
			}
		}

		#endregion // ReadFromJSON
	}
}
