/*
 * Holds the shared header of an authority list, made of an autoid flag plus localized languages,
 * labels and descriptions, and converts it to and from XML and JSON. Each format has public
 * methods that open and close the enclosing element or object, and protected virtual *Elem methods
 * that handle the fields. Subclasses extend serialization by overriding the *Elem methods and
 * calling the base version first. Readers dispatch on child tag or property names, and writers
 * emit fields in a fixed order.
 */
namespace TorroVan.Messages {
	using System;
	using System.Collections.Generic;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;

	/// <summary>
    /// Class <c>MAuthorityListBaseData</c>
    /// </summary>
    [System.Serializable]
	public class MAuthorityListBaseData : IMessage {

		/* Constructors & Initializers */

		public MAuthorityListBaseData() {
			// InitializeSpecificFields has no body here, so a new instance keeps only what the
			// field initializers set: false for Autoid and empty lists.
			InitializeSpecificFields();
		}
	
		// Full copy constructor
		public MAuthorityListBaseData(MAuthorityListBaseData toCopy) {
			// Field initializers run first, and these lines then replace the empty lists with new
			// lists filled from the source. Adding to or removing from the copy's lists therefore
			// leaves the source's lists unchanged. Elements are handed to the List constructor as
			// they are, not copied one by one.
			this.Autoid = toCopy.Autoid;
			this.Languages = new List<string>(toCopy.Languages);
			this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
			this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
		}

		/// <summary>
		/// Virtual so subclasses can chain to base.Initialize and then set up their own fields;
		/// here it only runs the empty field setup.
		/// </summary>
		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

		/* Properties */

		/// <summary>
		/// Autoid (bool) flags an SDT managed authority list
		/// Mandatory!
		/// </summary>
		public bool Autoid;

		/// <summary>
		/// List of all languages in which the name and description of each Authority List Entry is localized.
		/// </summary>
		public IList<String> Languages = new List<string>();

		/// <summary>
		/// Name in varius languages
		/// </summary>
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();

		/// <summary>
		///  Description in various languages
		/// </summary>
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

		/* Readers */
		public virtual void ReadFromXML(DeserializationContext context) {
			// Children of the current element sit one level deeper. For a root at depth 0 the
			// fields are at depth 1, and the root's end tag brings the depth back to 0, which ends
			// the loop.
			int outerDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no end tag, so reading on would consume nodes that lie
			// past it.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (true) {
				context.XmlTextReader.Read();
				// Only direct child elements are dispatched. Text, end tags and deeper nodes,
				// including the contents of an unrecognized child, fall through both branches and
				// are passed over by the next Read.
				if (context.XmlTextReader.Depth == outerDepth && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
					// The child's tag name is pushed before dispatch and popped after it, so the
					// push and the pop stay paired whether or not the tag is known.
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

		/// <summary>
		/// Returns true when the tag name matches one of this level's fields and false otherwise,
		/// which lets a subclass override try the base first and then its own names. The comparison
		/// is case-sensitive.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch (context.XmlTextReader.Name) {
				case "autoid":
					Autoid = XMLTools.ReadMandatoryBoolInElement(context);
					return true;
				case "languages":
					// Each list helper is given the item tag name, which must match the name
					// WriteToXMLElem uses for the same list.
					XMLTools.ReadStringListInElement(Languages, context, "language");
					return true;
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInElement(Labels, context, "label", typeof (MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof (MLocalizedDescription));
					return true;
			}
			return false;
		}

		/* Writters */
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			// rootTagOverride lets a container choose the element name, as WriteToXMLElem does
			// with "label" for each label item.
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MAuthorityListBaseData");
			// Example: an MAuthorityListData written where MAuthorityListBaseData is expected gets
			// sdstype="MAuthorityListData". A null defaultType, or one equal to the runtime type,
			// writes no attribute. The attribute has to come before WriteToXMLElem opens any
			// child, because attributes can only follow an open start tag.
			if ((defaultType != null) && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype",this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Fields are written in the order autoid, languages, labels, descriptions. Each list gets
		/// its wrapper element even when it is empty.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteMandatoryBoolInElement(Autoid, context, "autoid");
			context.XmlTextWriter.WriteStartElement("languages");
			foreach (var val in Languages) {
				XMLTools.WriteMandatoryStringInElement(val, context, "language");
			}
			context.XmlTextWriter.WriteEndElement();

			context.XmlTextWriter.WriteStartElement("labels");
			foreach (var val in Labels) {
				// Each item gets its declared type as defaultType, so sdstype appears only on
				// items whose runtime type is a subclass.
				val.WriteToXML(context, "label", typeof (MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();

			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (var val in Descriptions) {
				val.WriteToXML(context, "description", typeof (MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Writes an unnamed object, the form used for array items such as the labels below. The
		/// next overload writes a property name first, for use as a named member.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MAuthorityListBaseData");
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context) {
			JSONTools.WriteMandatoryBoolInElement(Autoid, context, "autoid");
			context.JsonTextWriter.WritePropertyName("languages");
			context.JsonTextWriter.WriteStartArray();
			foreach (var val in Languages) {
				// Null entries are left out of the JSON array, so the array can be shorter than
				// Languages.
				if (val != null)
					context.JsonTextWriter.WriteValue(val);
			}
			context.JsonTextWriter.WriteEndArray();

			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (var val in Labels) {
				val.WriteToJSON(context, typeof (MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();

			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var val in Descriptions) {
				val.WriteToJSON(context, typeof (MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public virtual void ReadFromJSON(DeserializationContext context) {
			// Steps token by token until the end of the current object. Any token that is not a
			// property name, such as the opening brace, is simply passed over by Read.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!this.ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			// While the reader is on a PropertyName token, Value holds the property's name.
			switch (context.JsonTextReader.Value.ToString()) {
				case "autoid":
					Autoid = JSONTools.ReadMandatoryBoolInElement(context);
					return true;
				case "languages":
					JSONTools.ReadStringListInElement(Languages, context, "language");
					return true;
				case "labels":
					ListTools<MLocalizedLabel>.ReadListInJsonElement(Labels, context, "label", typeof (MLocalizedLabel));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof (MLocalizedDescription));
					return true;
			}
			return false;
		}

	} // class MAuthorityListBaseData
} // namespace TorroVan.Messages
