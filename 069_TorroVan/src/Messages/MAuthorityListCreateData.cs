/*
 * Extends the authority list data with a Code object and adds it to both the XML and JSON forms,
 * after all inherited fields. Reading runs through the base ReadFromXMLElem and ReadFromJSONElem
 * first and checks for "code" only when no inherited field matched. Writing runs the base field
 * writer and then appends code. Code is read through ReadCompatibleObject with MCode as the
 * expected type, and written with MCode as its default type.
 */
namespace TorroVan.Messages {
	using System;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;

	/// <summary>
    /// Class <c>MAuthorityListCreateData</c>
    /// This data type represents an authority list when an authority list is to be
    /// created. It contains either the full authority list or the authority list header.
    /// </summary>
    [System.Serializable]
	public class MAuthorityListCreateData : MAuthorityListData {

		/* Constructors & Initializers */

		public MAuthorityListCreateData() {
			InitializeSpecificFields();
		}
	
		// Full copy constructor
		public MAuthorityListCreateData(MAuthorityListCreateData toCopy) : base(toCopy) {
			// Builds a new object of the source code's runtime type by passing the source to that
			// type's constructor. The concrete MCode subtype therefore needs a public constructor
			// that accepts it, or Activator.CreateInstance throws. A null Code stays null.
			this.Code = (toCopy.Code != null) ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
		}

		/// <summary>
		/// Base initialization runs before this class's own, following the chain down from
		/// MAuthorityListBaseData.
		/// </summary>
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

		/* Properties */

		public MCode Code;

		/* Readers */
		public override void ReadFromXML(DeserializationContext context) {
			// Same child loop as the base class. Because ReadFromXMLElem is virtual, the loop
			// reaches this class's dispatch either way.
			int outerDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == outerDepth && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context)) {
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < outerDepth) {
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// Inherited tags are tried first, so a name handled by a base class never reaches the
			// switch below.
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name) {
				case "code":
					Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
			}
			return false;
		}

		/* Writters */
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MAuthorityListCreateData");
			// With defaultType MAuthorityListData, for example, this writes
			// sdstype="MAuthorityListCreateData".
			if ((defaultType != null) && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype",this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			// Base fields come first, so code is the last child element, after entries.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(Code, context, "code", typeof (MCode));
		}

		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MAuthorityListCreateData");
			// The object opens right after the property name, and sdstype, when written, is its
			// first property.
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(Code, context, "code", typeof (MCode));
		}

		public override void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!this.ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString()) {
				case "code":
					// This case moves from the property name onto its value before calling
					// ReadCompatibleObject. The inherited cases hand their helpers the reader
					// while it is still on the name.
					context.JsonTextReader.Read();
					Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;
			}
			return false;
		}

	} // class MAuthorityListCreateData
} // namespace TorroVan.Messages
