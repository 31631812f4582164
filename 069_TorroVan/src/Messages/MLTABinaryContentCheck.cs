/*
 * Holds a check record of two strings, an algorithm name and a check key, that MLTABinaryContent
 * carries as its checkInfo field. Like the other messages, it reads XML by walking child elements
 * one level below its own tag, and JSON by looping over properties until the closing brace. Its
 * writers emit both fields under the names the dispatchers match. With no nested messages, every
 * field goes through plain string helpers.
 */
namespace TorroVan.Messages {
	using System;
	using System.Xml;
	using TorroVan.LowLevel;
	using TorroVan.Types;
	using ZalmeZa;
	using Newtonsoft.Json;
	using Newtonsoft.Json.Linq;
	
	
	[Serializable()]
	public class MLTABinaryContentCheck : TorroVan.LowLevel.IMessage {
		public string Algorithm;
		public string CheckKey;
		
		public MLTABinaryContentCheck() {
			this.InitializeSpecificFields();
		}
		
		/// <summary>
		/// Both fields are strings, so sharing the references gives an independent copy; nothing in
		/// this type can be changed in place.
		/// </summary>
		public MLTABinaryContentCheck(MLTABinaryContentCheck toCopy) {
			this.Algorithm = toCopy.Algorithm;
			this.CheckKey = toCopy.CheckKey;
		}
		
		public virtual void Initialize() {
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields() {
		}
		
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
			// Example: with this element's start tag at depth 3, parentDepth is 4. algorithm and
			// checkKey are handled at depth 4, text inside them at depth 5 is passed over, and the
			// end tag at depth 3 stops the loop.
			int parentDepth = (context.XmlTextReader.Depth + 1);
			if (context.XmlTextReader.IsEmptyElement) {
				return;
			}
			while (true) {
				context.XmlTextReader.Read();
				if (((context.XmlTextReader.Depth == parentDepth) 
							&& (context.XmlTextReader.NodeType == XmlNodeType.Element))) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if ((this.ReadFromXMLElem(context) == false)) {
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				}
				else {
					if ((context.XmlTextReader.Depth < parentDepth)) {
						break;
					}
				}
			}
		}
		
		/// <summary>
		/// Returns true only for algorithm and checkKey. Any other name returns false, which the
		/// XML caller records as an Unknown tag read warning.
		/// </summary>
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
			string __unsortedstr5 = context.XmlTextReader.Name;
			switch (__unsortedstr5) {
				case "algorithm":
					this.Algorithm = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "checkKey":
					this.CheckKey = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					return true;
			}
			return false;
		}
		
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
			// A container can write this record under its own field name. Null falls back to the
			// class name.
			if ((rootTagOverride != null)) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else {
				context.XmlTextWriter.WriteStartElement("MLTABinaryContentCheck");
			}
			if (((defaultType != null) 
						&& (defaultType.Equals(this.GetType()).Equals(false) == true))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(this.Algorithm, context, "algorithm");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.CheckKey, context, "checkKey");
		}
		
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, System.Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if (((defaultType != null) 
						&& (defaultType.Equals(this.GetType()).Equals(false) == true))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if ((rootTagOverride != null)) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else {
				context.JsonTextWriter.WritePropertyName("MLTABinaryContentCheck");
			}
			context.JsonTextWriter.WriteStartObject();
			if (((defaultType != null) 
						&& (defaultType.Equals(this.GetType()).Equals(false) == true))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected virtual void WriteToJSONElem(TorroVan.LowLevel.SerializationContext context) {
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(this.Algorithm, context, "algorithm");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.CheckKey, context, "checkKey");
		}
		
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
			// Assumes the reader starts at or inside this object's StartObject. If a handler left
			// the reader at the wrong place, an outer EndObject would be taken as this one's.
			while ((context.JsonTextReader.TokenType != JsonToken.EndObject)) {
				if (((context.JsonTextReader.TokenType == JsonToken.PropertyName) 
							&& (this.ReadFromJSONElem(context) == false))) {
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
			// Both fields are strings, so neither case advances past the property name before
			// calling its helper, unlike the message-typed fields in MLTABinaryContent.
			string __unsortedstr6 = context.JsonTextReader.Value.ToString();
			switch (__unsortedstr6) {
				case "algorithm":
					this.Algorithm = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "checkKey":
					this.CheckKey = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					return true;
			}
			return false;
		}
	}
}
