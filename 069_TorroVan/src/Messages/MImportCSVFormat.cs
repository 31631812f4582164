/*
 * Describes the CSV import format, which adds a separator string and an encoding string to the
 * inherited type value. Reading and writing extend MImportFormat's hooks. Each element hook calls
 * the base first and then handles "separator" and "encoding", so XML and JSON both carry the keys
 * type, separator and encoding. The public frame methods walk the children and open or close the
 * element or object. They add sdstype when the runtime type differs from the expected type.
 */
using System;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using Newtonsoft.Json.Bson;


namespace TorroVan.Messages {
	[Serializable]
	public class MImportCSVFormat : MImportFormat {
		
		public static readonly string SEPARATOR_SEMICOLON = ";";
		public static readonly string SEPARATOR_COMMA = ",";
		
		/// <summary>
		/// Lists the two known separators, semicolon first then comma.
		/// </summary>
		public static readonly string[] ALL_SEPARATOR = new string[] { SEPARATOR_SEMICOLON,SEPARATOR_COMMA};
		/// <summary>
		/// Stored as read from XML or JSON and written back under "separator"; the readers shown do
		/// not compare it with ALL_SEPARATOR.
		/// </summary>
		public string Separator;
		/// <summary>
		/// Written back under "encoding" and stored as read, in the same way as Separator.
		/// </summary>
		public string Encoding;
		public MImportCSVFormat() {
			InitializeSpecificFields();
		}
		/// <summary>
		/// Type is copied by the base constructor; the two strings below are copied here.
		/// </summary>
		public MImportCSVFormat(MImportCSVFormat toCopy) : base(toCopy) {
			// Either branch leaves the field equal to the source's value, null included.
			if (toCopy.Separator!=null) {
				Separator=toCopy.Separator;
			} else {
				Separator=null;
			}
			if (toCopy.Encoding!=null) {
				Encoding=toCopy.Encoding;
			} else {
				Encoding=null;
			}
		}
		/// <summary>
		/// Base fields are set up before this class's own fields.
		/// </summary>
		public override void Initialize() {
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields() {
		}
		public override void ReadFromXML(DeserializationContext context) {
			// The children are matched one level below the current element; e.g. an opening tag at
			// depth 1 has its separator and encoding children at depth 2.
			int parentNodeDepth = context.XmlTextReader.Depth+1;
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
			// "type" is handled by MImportFormat before the names below are tried.
			if (base.ReadFromXMLElem(context)) {
				return true;
			}
			string currElemName = context.XmlTextReader.Name;
			switch (currElemName) {
				// Duplicate tags are not rejected: a later separator element overwrites an earlier
				// one, and the same holds for encoding.
				case "separator" : {
					Separator = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "encoding" : {
					Encoding = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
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
				context.XmlTextWriter.WriteStartElement("MImportCSVFormat");
			}
			// e.g. a CSV format written where MImportFormat is expected gets
			// sdstype="MImportCSVFormat".
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		protected override void WriteToXMLElem(SerializationContext context) {
			// Output order is type, then separator, then encoding. Readers match by name, so input
			// order does not matter.
			base.WriteToXMLElem(context);
			XMLTools.WriteMandatoryStringInElement(Separator, context, "separator");
			XMLTools.WriteMandatoryStringInElement(Encoding, context, "encoding");
		}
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
				context.JsonTextWriter.WritePropertyName("MImportCSVFormat");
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
			JSONTools.WriteMandatoryStringInElement(Separator, context, "separator");
			JSONTools.WriteMandatoryStringInElement(Encoding, context, "encoding");
		}
		/// <summary>
		/// An unknown property has its value skipped whole, and the loop ends at this object's
		/// closing token.
		/// </summary>
		public override void ReadFromJSON(DeserializationContext context) {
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
			// Value holds the property name, because ReadFromJSON only calls this hook on
			// PropertyName tokens.
			string currElemName = context.JsonTextReader.Value.ToString();
			switch (currElemName) {
				case "separator" : {
					Separator = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				case "encoding" : {
					Encoding = JSONTools.ReadMandatoryStringInElement(context);
					return true;
				}
				default : {
					return false;
				}
			}
		}
		#pragma warning restore
	}
}
