/*
 * Holds two boolean options, TouchLastUpdateDate and PerformReservation, and converts them to and
 * from XML and JSON as a root message type with no base class. Reading matches each child tag or
 * property against the two flag names and assigns the parsed bool. A flag absent from the input
 * keeps its current value, which is false on an object made by the default constructor.
 */
using System;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Xml;
using Newtonsoft.Json;

namespace TorroVan.Messages {
/* @MIdoc - Class documentation 
 *
[@AUTOFIL:
<b>MDCObjectLockOptions</b>
Locking options for non-API MDC Objects.
]
*
* End of MIdoc - Class documentation @AUTO-P */

	[Serializable()]
	public class MDCObjectLockOptions: IMessage {

		/* @MIdoc - Field documentation
		 *
[@AUTOFLD:
<b>Touch last update date</b> <<Data>>
]
		 * End of MIdoc - Field documentation @AUTO-P */

		public bool TouchLastUpdateDate;

		/* @MIdoc - Field documentation
		 *
[@AUTOFLD:
<b>Perform reservation</b> <<Data>>
]
		 * End of MIdoc - Field documentation @AUTO-P */

		public bool PerformReservation;

// Constructors:
		public MDCObjectLockOptions() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Both fields are bools, so plain assignment copies them fully.
		/// </summary>
		public MDCObjectLockOptions(MDCObjectLockOptions toCopy) {
			TouchLastUpdateDate = toCopy.TouchLastUpdateDate;
			PerformReservation = toCopy.PerformReservation;
		}

		/// <summary>
		/// InitializeSpecificFields has an empty body, so calling Initialize leaves both flags as
		/// they are.
		/// </summary>
		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

/* ReadFromXML/ReadFromXMLElem section */

		public virtual void ReadFromXML(DeserializationContext context) {
			// Children are expected one level below this element. Reaching a shallower node, which
			// is this element's end tag, ends the loop.
			int insideStackLevel = context.XmlTextReader.Depth + 1;
			// A self-closed element has no end tag, so the method returns before reading anything.
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true) {
				context.XmlTextReader.Read();

				if ((context.XmlTextReader.Depth == insideStackLevel) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
				// The tag name is pushed as context for any entry made while handling this child
				// and popped afterwards, keeping the context stack balanced.
				context.ErrorBag.PushContext(context.XmlTextReader.Name);
				if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
				context.ErrorBag.PopContext();
					continue;
				}

				if (context.XmlTextReader.Depth < insideStackLevel) break;
			}
		}

		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			string elementReceived = context.XmlTextReader.Name;
			switch (elementReceived) {
				case "touchLastUpdateDate":
					// Each flag element overwrites the field, so if a tag appears twice the later
					// value wins.
					TouchLastUpdateDate = XMLTools.ReadMandatoryBoolInElement(context);
					break;
				case "performReservation":
					PerformReservation = XMLTools.ReadMandatoryBoolInElement(context);
					break;
				default:
					return false;
			}
			return true;
		}

/* WriteToXML/WriteToXMLElem section */

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			string tagName;
			if (rootTagOverride != null) tagName = rootTagOverride;
			else tagName = "MDCObjectLockOptions";

			context.XmlTextWriter.WriteStartElement(tagName);
			
			// sdstype appears only when the runtime type differs from defaultType. A plain
			// MDCObjectLockOptions written with typeof(MDCObjectLockOptions) leaves it out.
			if (defaultType != null && ! defaultType.Equals(this.GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context) {
			// Both flags are written on every call, false included, in the order
			// touchLastUpdateDate and then performReservation.
			XMLTools.WriteMandatoryBoolInElement(TouchLastUpdateDate, context, "touchLastUpdateDate");
			XMLTools.WriteMandatoryBoolInElement(PerformReservation, context, "performReservation");
		}

/* WriteToJSON/WriteToJSONElem section */

		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && ! defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();


		}

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType = null) {
			string tagName;
			if (rootTagOverride != null) tagName = rootTagOverride;
			else tagName = "MDCObjectLockOptions";
			
			context.JsonTextWriter.WritePropertyName(tagName);
			context.JsonTextWriter.WriteStartObject();
			
			if (defaultType != null && ! defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);

			context.JsonTextWriter.WriteEndObject();
		}

		protected virtual void WriteToJSONElem(SerializationContext context) {
			JSONTools.WriteMandatoryBoolInElement(TouchLastUpdateDate, context, "touchLastUpdateDate");
			JSONTools.WriteMandatoryBoolInElement(PerformReservation, context, "performReservation");
		}

/* ReadFromJSON/ReadFromJSONElem section */

		public virtual void ReadFromJSON(DeserializationContext context) {
			// The loop stops at the first EndObject token the reader is on, so the reader must
			// start inside this object.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			string elementReceived = context.JsonTextReader.Value.ToString();
			switch (elementReceived) {
				case "touchLastUpdateDate":
					// No Read comes before this helper call, so the helper starts with the reader
					// on the property name.
					TouchLastUpdateDate = JSONTools.ReadMandatoryBoolInElement(context);
					break;
				case "performReservation":
					PerformReservation = JSONTools.ReadMandatoryBoolInElement(context);
					break;
				default:
					// False tells ReadFromJSON to skip this property's value.
					return false;
			}
			return true;
		}
	}
}
