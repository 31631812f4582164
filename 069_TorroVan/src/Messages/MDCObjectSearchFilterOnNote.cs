/*
 * Defines a note filter with no fields of its own, so its read and write methods add only the
 * element wrapper, the optional sdstype marker and the base class content. ReadFromXMLElem and
 * ReadFromJSONElem accept only what the base class accepts. Any other XML tag therefore logs an
 * "Unknown tag read" warning, and any other JSON property is skipped. The linked-object filter's
 * computeSimplifiedCopy drops instances of this class.
 */
using System;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;

namespace TorroVan.Messages {

	[Serializable]
	public class MDCObjectSearchFilterOnNote: MDCObjectSearchFilterBase {

		public MDCObjectSearchFilterOnNote() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Only the base state is copied, since this class adds nothing.
		/// </summary>
		public MDCObjectSearchFilterOnNote(MDCObjectSearchFilterOnNote toCopy) : base(toCopy) {
		}

		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
			// Nothing special to do
		}

		public override void ReadFromXML(DeserializationContext context) {
			int depth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children, and reading on would consume the following
			// sibling.
			if(context.XmlTextReader.IsEmptyElement) return;
			while(context.XmlTextReader.Read()) {
				if(context.XmlTextReader.Depth == depth) {
					if(context.XmlTextReader.NodeType == XmlNodeType.Element) {
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						if(!ReadFromXMLElem(context))
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
						context.ErrorBag.PopContext();
					}
				} else if(context.XmlTextReader.Depth < depth) {
					break;
				}
			}
		}

		protected override bool ReadFromXMLElem(DeserializationContext context) {
			if(base.ReadFromXMLElem(context)) return true;
			// The switch has only a default, so every name the base rejects is reported as unknown
			// by the read loop.
			switch(context.XmlTextReader.Name) {
				default:
					return false;
			}
		}

		public override void WriteToXML(SerializationContext context, String rootTagOverride, System.Type defaultType) {
			if(rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnNote");
			if(defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
		}

		/// <summary>
		/// Writes a bare object; the overload below first writes a property name, which defaults to
		/// the class name.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, System.Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if( defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public override void WriteToJSON(SerializationContext context, String rootTagOverride, System.Type defaultType) {
			if( rootTagOverride != null ) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnNote");
			}
			context.JsonTextWriter.WriteStartObject();
			if(defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
		}

		public override void ReadFromJSON(DeserializationContext context) {
			// The reader must already be inside the object; the loop ends on its EndObject token.
			while(context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if(context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if(!ReadFromJSONElem(context)) {
						// Skip passes over the unknown property's entire value, so the following
						// Read reaches the next property.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if(base.ReadFromJSONElem(context)) return true;
			switch(context.JsonTextReader.Value.ToString()) {
				default:
					return false;
			}
		}
	}

} // TorroVan.Messages
