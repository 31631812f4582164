/*
 * Adds a list of authority list entries to the header fields of MAuthorityListBaseData. The list
 * is serialized as an "entries" wrapper with one "entry" item per element. The XML and JSON
 * readers and writers follow the base pattern: the *Elem overrides let the base fields be handled
 * first and then look for "entries", and the writers append the list after the inherited fields.
 * MAuthorityListCreateData in turn builds on this class.
 */
namespace TorroVan.Messages {
	using System;
	using System.Collections.Generic;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;

	/// <summary>
    /// Class <c>MAuthorityListData</c>
    /// </summary>
    [System.Serializable]
	public class MAuthorityListData : MAuthorityListBaseData {

		/* Constructors & Initializers */

		public MAuthorityListData() {
			// Entries already holds an empty list from its initializer before this body runs.
			InitializeSpecificFields();
		}
	
		// Full copy constructor
		public MAuthorityListData(MAuthorityListData toCopy) : base(toCopy) {
			// base(toCopy) copies the header fields first. Entries then gets a new list holding
			// the source's elements, so changing which elements one list holds does not affect the
			// other.
			this.Entries = new List<MAuthorityListEntryData>(toCopy.Entries);
		}

		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

		/* Properties */

		public IList<MAuthorityListEntryData> Entries = new List<MAuthorityListEntryData>();

		/* Readers */
		public override void ReadFromXML(DeserializationContext context) {
			// Reads only direct children. For an element at depth 2, the fields are at depth 3,
			// and the loop ends on the end tag back at depth 2. A self-closing element returns at
			// once and leaves every field as it was.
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
			// Base header tags are checked before entries. Any other name returns false, and the
			// caller then logs an unknown-tag warning.
			if (base.ReadFromXMLElem(context))
				return true;
			switch (context.XmlTextReader.Name) {
				case "entries":
					ListTools<MAuthorityListEntryData>.ReadListInElement(Entries, context, "entry", typeof (MAuthorityListEntryData));
					return true;
			}
			return false;
		}

		/* Writters */
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MAuthorityListData");
			// Example: written with defaultType MAuthorityListBaseData, this object gets
			// sdstype="MAuthorityListData".
			if ((defaultType != null) && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype",this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			// Header fields are written first and entries last. The entries wrapper is written
			// even when the list is empty.
			base.WriteToXMLElem(context);
			context.XmlTextWriter.WriteStartElement("entries");
			foreach (var val in Entries) {
				// Passing MAuthorityListEntryData as defaultType means only entries of a subclass
				// carry an sdstype attribute.
				val.WriteToXML(context, "entry", typeof (MAuthorityListEntryData));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes an unnamed object, the form used when this object is an array item.
		/// </summary>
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
				context.JsonTextWriter.WritePropertyName("MAuthorityListData");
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
			context.JsonTextWriter.WritePropertyName("entries");
			context.JsonTextWriter.WriteStartArray();
			foreach (var val in Entries) {
				val.WriteToJSON(context, typeof (MAuthorityListEntryData));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public override void ReadFromJSON(DeserializationContext context) {
			// Runs until the object's closing brace, and unknown properties are skipped together
			// with their whole value.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!this.ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			// Same order as in XML: inherited properties first, then entries.
			if (base.ReadFromJSONElem(context))
				return true;
			switch (context.JsonTextReader.Value.ToString()) {
				case "entries":
					ListTools<MAuthorityListEntryData>.ReadListInJsonElement(Entries, context, "entry", typeof (MAuthorityListEntryData));
					return true;
			}
			return false;
		}

	} // class MAuthorityListData
} // namespace TorroVan.Messages
