/*
 * Describes the binary import format, which carries only the inherited type value and adds no
 * fields of its own. The XML and JSON readers walk the children of the current element or object
 * and pass each name to the element hook. That hook asks MImportFormat first and recognises
 * nothing more here. The writers open an element or object, let the base write "type", then close
 * it. They add an sdstype marker when the runtime type differs from the type the caller expects.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Bson;
using ZalmeZa.Tools;
using TorroVan.LowLevel;


namespace TorroVan.Messages {
	[Serializable]
	public class MImportBINFormat : MImportFormat {
		/// <summary>
		/// The implicit base constructor has already run MImportFormat's own setup, so only this
		/// class's setup is left to run.
		/// </summary>
		public MImportBINFormat() {
			InitializeSpecificFields();
		}
		/// <summary>
		/// Type is copied by the MImportFormat copy constructor; there is nothing further to copy
		/// at this level.
		/// </summary>
		public MImportBINFormat(MImportBINFormat toCopy) : base(toCopy) {
		}
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields() {
		}
		public override void ReadFromXML(DeserializationContext context) {
			// Children of the current element sit one level deeper; with the reader on the opening
			// tag at depth 1, children are matched at depth 2.
			int parentNodeDepth = context.XmlTextReader.Depth+1;
			// A self-closing element has no children and no end tag, so entering the loop would
			// read on past it into the following content.
			if (context.XmlTextReader.IsEmptyElement) {
				return;
			}
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth==parentNodeDepth&&context.XmlTextReader.NodeType==XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context)) {
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth<parentNodeDepth) {
					break;
				}
			}
		}
		/**
		* @return true if the tag has been successfully interpreted by the method
		*/
		#pragma warning disable CS1026
		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// The base is tried first, so "type" is always taken by MImportFormat, and a false
			// result here means no level knew the tag.
			if (base.ReadFromXMLElem(context)) {
				return true;
			}
			string currElemName = context.XmlTextReader.Name;
			switch (currElemName) {
				default : {
					return false;
				}
			}
		}
		#pragma warning restore
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MImportBINFormat");
			}
			// e.g. when this object is written where MImportFormat is expected,
			// sdstype="MImportBINFormat" is added; a null or equal defaultType adds nothing.
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		protected override void WriteToXMLElem(SerializationContext context) {
			base.WriteToXMLElem(context);
		}
		/// <summary>
		/// Writes an unnamed object, as for an array item or a root value; the other overload first
		/// writes a property name.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MImportBINFormat");
			}
			
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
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
			// The loop runs until the object's closing token. For an unknown property, Skip passes
			// over the whole value, so the end of a nested object is not mistaken for this one's.
			while (context.JsonTextReader.TokenType!=JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType==JsonToken.PropertyName&&((bool)(!ReadFromJSONElem(context))))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		/**
		* @return true if the tag has been successfully interpreted by the method
		*/
		#pragma warning disable CS1026
		protected override bool ReadFromJSONElem(DeserializationContext context) {
			if (base.ReadFromJSONElem(context)) {
				return true;
			}
			string currElemName = context.JsonTextReader.Value.ToString();
			switch (currElemName) {
				default : {
					return false;
				}
			}
		}
		#pragma warning restore
	}
}
