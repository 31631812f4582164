/*
 * Holds an LtaId, a TransferId and an optional TransferDate, and converts them to and from XML and
 * JSON as a root message type with no base class. Writing emits the three fields in a fixed order
 * under a tag named after the class unless a name is given. Reading dispatches each child element
 * or property by name through the virtual ReadFromXMLElem or ReadFromJSONElem, so a subclass
 * override can take part. Unknown XML tags raise a warning through the error bag, while unknown
 * JSON properties are skipped without one.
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

<b>MDCObjectLTAInfo</b>

Information about the LTA with which a specimen is stored.

]
*
* End of MIdoc - Class documentation @AUTO-P */

	[Serializable()]
	public class MDCObjectLTAInfo: IMessage {

		/* @MIdoc - Field documentation
		 *
[@AUTOFLD:

<b>Lta ID</b>
ID of the LTA that contains the specimen.

]
		 * End of MIdoc - Field documentation @AUTO-P */

		public MLTAID LtaId;

		/* @MIdoc - Field documentation
		 *
[@AUTOFLD:

<b>Transfer ID</b>

Identifier of the LTA transfer of a specimen (i.e. a specimen in case tubes are transferred) when requested.

]
		 * End of MIdoc - Field documentation @AUTO-P */

		public MLTATransferID TransferId;

		/* @MIdoc - Field documentation
		 *
[@AUTOFLD:

<b>Transfer date</b>

The transfer date of a specimen when requested.

]
		 * End of MIdoc - Field documentation @AUTO-P */

		public DateTime? TransferDate;
		public MDCObjectLTAInfo() {
			InitializeSpecificFields();
		}
		/// <summary>
		/// Each identifier is cloned by constructing its runtime type with the source object as the
		/// only argument, so a subclass keeps its type; a null stays null.
		/// </summary>
		public MDCObjectLTAInfo(MDCObjectLTAInfo toCopy) {
			LtaId = toCopy.LtaId != null ? (MLTAID)Activator.CreateInstance(toCopy.LtaId.GetType(), new object[] { toCopy.LtaId }) : null;
			TransferId = toCopy.TransferId != null ? (MLTATransferID)Activator.CreateInstance(toCopy.TransferId.GetType(), new object[] { toCopy.TransferId }) : null;
			// A nullable DateTime is a value type, so plain assignment gives an independent copy,
			// null included.
			TransferDate = toCopy.TransferDate;
		}

		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

/* ReadFromXML/ReadFromXMLElem section */

		public virtual void ReadFromXML(DeserializationContext context) {
			// Child elements are read one level below this element. An end tag back at this
			// element's depth ends the loop, and a self-closed element returns at once because it
			// has no end tag.
			int insideStackLevel = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement) return;
			while (true) {
				context.XmlTextReader.Read();

				if ((context.XmlTextReader.Depth == insideStackLevel) && (context.XmlTextReader.NodeType == XmlNodeType.Element)) {
					// The tag name is pushed as context for any error entry made while handling
					// this child, and it is popped afterwards so the stack stays balanced.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// After the warning the loop keeps reading. The unknown tag's content lies
					// deeper than the child level, so it is passed over.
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
				case "ltaId":
					LtaId = (MLTAID)XMLTools.ReadCompatibleObject(context, typeof(MLTAID));
					break;
				case "transferId":
					TransferId = (MLTATransferID)XMLTools.ReadCompatibleObject(context, typeof(MLTATransferID));
					break;
				case "transferDate":
					TransferDate = XMLTools.ReadOptionalDateTimeInElement(context);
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
			else tagName = "MDCObjectLTAInfo";

			context.XmlTextWriter.WriteStartElement(tagName);
			
			// The attribute is written only when a defaultType is given and differs exactly from
			// the runtime type, so an instance of a subclass records its own class name.
			if (defaultType != null && ! defaultType.Equals(this.GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);

			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteMessageInElement(LtaId, context, "ltaId", typeof(MLTAID));
			XMLTools.WriteMessageInElement(TransferId, context, "transferId", typeof(MLTATransferID));
			XMLTools.WriteOptionalDateTimeInElement(TransferDate, context, "transferDate");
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

		/// <summary>
		/// When defaultType is left at null, the sdstype member is never written.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType = null) {
			string tagName;
			if (rootTagOverride != null) tagName = rootTagOverride;
			else tagName = "MDCObjectLTAInfo";
			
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
			JSONTools.WriteMessageInElement(LtaId, context, "ltaId", typeof(MLTAID));
			JSONTools.WriteMessageInElement(TransferId, context, "transferId", typeof(MLTATransferID));
			JSONTools.WriteOptionalDateTimeInElement(TransferDate, context, "transferDate");
		}

/* ReadFromJSON/ReadFromJSONElem section */

		public virtual void ReadFromJSON(DeserializationContext context) {
			// The loop runs until the current token is an EndObject, so the reader must already be
			// inside this object; a StartObject token is simply read past.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					// Skip on a property name passes over its whole value, nested objects
					// included.
					if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			string elementReceived = context.JsonTextReader.Value.ToString();
			switch (elementReceived) {
				case "ltaId":
					// Reads onto the property value before the helper parses the identifier
					// object.
					context.JsonTextReader.Read();
					LtaId = (MLTAID)JSONTools.ReadCompatibleObject(context, typeof(MLTAID));
					break;
				case "transferId":
					context.JsonTextReader.Read();
					TransferId = (MLTATransferID)JSONTools.ReadCompatibleObject(context, typeof(MLTATransferID));
					break;
				case "transferDate":
					// Unlike the identifier cases, the helper is called while the reader is still
					// on the property name.
					TransferDate = JSONTools.ReadOptionalDateTimeInElement(context);
					break;
				default:
					return false;
			}
			return true;
		}
	}
}
