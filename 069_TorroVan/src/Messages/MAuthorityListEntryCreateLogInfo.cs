/*
 * Describes an authority list entry as it was when it was created: its code, its state, localized
 * labels and descriptions, and the notifications sent for it. It converts this to and from XML and
 * JSON. Unlike the list classes it stands alone and implements IMessage directly. Public read and
 * write methods handle the enclosing element or object and pass the fields to protected virtual
 * *Elem methods, which subclasses can extend. Fields are written in the order code, labels,
 * descriptions, state, notifications, which differs from the order in which they are declared.
 */
namespace TorroVan.Messages {
	using System;
	using System.Collections.Generic;
	using System.Xml;
	using Newtonsoft.Json;
	using ZalmeZa.Tools;
	using TorroVan.LowLevel;

	/// <summary>
    /// Class <c>MAuthorityListEntryCreateLogInfo</c>
    /// This data type represents a landmark in the log that indicates that an authority list
    /// entry was created.
    /// It also contains the authority list entry's values at the time when the entry was created.
    /// The authority list to which the entry belongs can be identified by requesting the preceding
    /// authority list create landmark.
    /// </summary>
    [System.Serializable]
	public class MAuthorityListEntryCreateLogInfo : IMessage {

		/// <summary>
		/// State codes for the State field: "A" means active and "I" means inactive. ALL_STATE
		/// lists both, in that order.
		/// </summary>
		public static readonly string STATE_ACTIVE = "A";
		public static readonly string STATE_INACTIVE = "I";
		public static readonly String[] ALL_STATE = { STATE_ACTIVE, STATE_INACTIVE };

		/* Constructors & Initializers */

		public MAuthorityListEntryCreateLogInfo() {
			InitializeSpecificFields();
		}
	
		// Full copy constructor
		public MAuthorityListEntryCreateLogInfo(MAuthorityListEntryCreateLogInfo toCopy) {
			// Code and State are strings and are shared as they are. The three lists are rebuilt
			// as new lists holding the source's elements, so changing which elements the copy's
			// lists hold leaves the source's lists alone.
			this.Code = toCopy.Code;
			this.Labels = new List<MLocalizedDescription>(toCopy.Labels);
			this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			this.State = toCopy.State;
			this.Notifications = new List<MAuthorityListEntryNotificationLogInfo>(toCopy.Notifications);
		}

		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Has no body, so both the default constructor and Initialize leave only the empty lists
		/// set by the field initializers.
		/// </summary>
		private void InitializeSpecificFields() {
		}

		/* Properties */

		/// <summary>
		/// The code is used to access the entry.
		/// Mandatory!
		/// </summary>
		public string Code;

		/// <summary>
		/// The state indicated whether the entry is retired.
		/// Mandatory!
		/// </summary>
		public string State;

		/// <summary>
		/// The name (first) of the entry.
		/// </summary>
		public IList<MLocalizedDescription> Labels = new List<MLocalizedDescription>();

		/// <summary>
		/// A multilingual description of the entry.
		/// </summary>
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

		/// <summary>
		/// List of subscribe and unsubscribe notifications, which were sent to the custodians of this authority list entry.
		/// </summary>
		public IList<MAuthorityListEntryNotificationLogInfo> Notifications = new List<MAuthorityListEntryNotificationLogInfo>();
		/* Readers */
		public virtual void ReadFromXML(DeserializationContext context) {
			// Only direct children are dispatched. For this element at depth 1, the fields are at
			// depth 2, and the loop stops on the end tag at depth 1. A self-closing element
			// returns before any read, since reading on would step past it.
			int outerDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == outerDepth && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
					// Each child's tag name is pushed as error context while it is dispatched. An
					// unknown tag only adds a warning, so the rest of the element is still read.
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
		/// Returns false for any name not listed, which the caller turns into a warning. Names are
		/// matched case-sensitively.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch (context.XmlTextReader.Name) {
				case "code":
					Code = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "labels":
					// Labels holds MLocalizedDescription items tagged "label", so the item type
					// here and in both writers must stay MLocalizedDescription.
					ListTools<MLocalizedDescription>.ReadListInElement(Labels, context, "label", typeof (MLocalizedDescription));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof (MLocalizedDescription));
					return true;
				case "state":
					State = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "notifications":
					// Items inside the "notifications" wrapper also use the tag "notifications".
					// WriteToXMLElem writes the same name, so reading and writing must change
					// together.
					ListTools<MAuthorityListEntryNotificationLogInfo>.ReadListInElement(Notifications, context, "notifications", typeof (MAuthorityListEntryNotificationLogInfo));
					return true;
			}
			return false;
		}

		/* Writters */
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MAuthorityListEntryCreateLogInfo");
			// The sdstype attribute is added only when the caller passes an expected type that
			// differs from the runtime type. It comes before the child elements because attributes
			// can only follow an open start tag.
			if ((defaultType != null) && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype",this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Lists are always written with their wrappers, so an entry without notifications still
		/// produces an empty notifications element.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteMandatoryStringInElement(Code, context, "code");
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (var val in Labels) {
				val.WriteToXML(context, "label", typeof (MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();

			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (var val in Descriptions) {
				val.WriteToXML(context, "description", typeof (MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
			// State is written after descriptions even though it is declared before Labels.
			// Readers match tags by name, so this order does not affect reading here.
			XMLTools.WriteMandatoryStringInElement(State, context, "state");
			context.XmlTextWriter.WriteStartElement("notifications");
			foreach (var val in Notifications) {
				val.WriteToXML(context, "notifications", typeof (MAuthorityListEntryNotificationLogInfo));
			}
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Unnamed object form, for use as an array item. The next overload writes a property name
		/// first, for use as a named member.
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
				context.JsonTextWriter.WritePropertyName("MAuthorityListEntryCreateLogInfo");
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// The JSON property order mirrors the XML child order, and an empty list becomes an empty
		/// array.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context) {
			JSONTools.WriteMandatoryStringInElement(Code, context, "code");
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach (var val in Labels) {
				val.WriteToJSON(context, typeof (MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();

			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (var val in Descriptions) {
				val.WriteToJSON(context, typeof (MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryStringInElement(State, context, "state");
			context.JsonTextWriter.WritePropertyName("notifications");
			context.JsonTextWriter.WriteStartArray();
			foreach (var val in Notifications) {
				val.WriteToJSON(context, typeof (MAuthorityListEntryNotificationLogInfo));
			}
			context.JsonTextWriter.WriteEndArray();
		}

		public virtual void ReadFromJSON(DeserializationContext context) {
			// Steps through tokens until the object's end, passing over tokens that are not
			// property names. For an unrecognized property, Skip moves past its whole value, so
			// the next Read reaches the following property.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if ((context.JsonTextReader.TokenType == JsonToken.PropertyName) && (!this.ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			// While the reader is on a PropertyName token, Value holds the property's name.
			switch (context.JsonTextReader.Value.ToString()) {
				case "code":
					Code = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "labels":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Labels, context, "label", typeof (MLocalizedDescription));
					return true;
				case "descriptions":
					ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof (MLocalizedDescription));
					return true;
				case "state":
					State = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "notifications":
					// JSON uses "notifications" as the item name too, matching the XML form.
					ListTools<MAuthorityListEntryNotificationLogInfo>.ReadListInJsonElement(Notifications, context, "notifications", typeof (MAuthorityListEntryNotificationLogInfo));
					return true;
			}
			return false;
		}

	} // class MAuthorityListEntryCreateLogInfo
} // namespace TorroVan.Messages
