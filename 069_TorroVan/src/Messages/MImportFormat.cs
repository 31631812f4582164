/*
 * Describes an import's data format as one string Type, with the known codes listed in ALL_TYPE.
 * MImportBINFormat and MImportCSVFormat derive from it and extend its protected read and write
 * hooks by calling these first. The public methods walk the children of an XML element or JSON
 * object and hand each name to the read hook. Unknown XML tags are reported as warnings, and
 * unknown JSON properties are skipped.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Bson;
using ZalmeZa.Tools;
using TorroVan.LowLevel;


namespace TorroVan.Messages {
	[Serializable]
	public class MImportFormat : IMessage {
		
		/// <summary>
		/// The constant's value is "BIN", which is what appears in serialized data.
		/// </summary>
		public static readonly string TYPE_BINARY = "BIN";
		public static readonly string TYPE_CSV = "CSV";
		public static readonly string TYPE_XML = "XML";
		
		/// <summary>
		/// Holds the three known format codes in the order BIN, CSV, XML.
		/// </summary>
		public static readonly string[] ALL_TYPE = new string[] { TYPE_BINARY,TYPE_CSV,TYPE_XML};
		public string Type;
		public MImportFormat() {
			InitializeSpecificFields();
		}
		/// <summary>
		/// Derived copy constructors chain here so that Type is copied, null included.
		/// </summary>
		public MImportFormat(MImportFormat toCopy) {
			if (toCopy.Type!=null) {
				Type=toCopy.Type;
			} else {
				Type=null;
			}
		}
		/// <summary>
		/// Derived classes override this and call it before setting up their own fields.
		/// </summary>
		public virtual void Initialize() {
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields() {
		}
		public virtual void ReadFromXML(DeserializationContext context) {
			// The children are matched one level below the current element; e.g. with the opening
			// tag at depth 1, children are matched at depth 2.
			int parentNodeDepth = context.XmlTextReader.Depth+1;
			// A self-closing element has no children and no end tag, so nothing further is read.
			if (context.XmlTextReader.IsEmptyElement) {
				return;
			}
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth==parentNodeDepth&&context.XmlTextReader.NodeType==XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context)) {
						// The warning is recorded under the pushed tag name, and reading goes on
						// with the next child.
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
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			// Derived hooks reach this only through base calls, so "type" is recognised at every
			// level.
			string currElemName = context.XmlTextReader.Name;
			switch (currElemName) {
				case "type" : {
					Type = XMLTools.ReadMandatoryStringInElement(context);
					return true;
				}
				default : {
					return false;
				}
			}
		}
		#pragma warning restore
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MImportFormat");
			}
			// e.g. a CSV format written where MImportFormat is expected gets
			// sdstype="MImportCSVFormat"; a null or matching defaultType writes no marker.
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/// <summary>
		/// This runs first in every derived write hook, so "type" is the first child written.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteMandatoryStringInElement(Type, context, "type");
		}
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/// <summary>
		/// Writes a property name and then the object; the other overload writes an unnamed object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MImportFormat");
			}
			
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			
			context.JsonTextWriter.WriteEndObject();
		}
		protected virtual void WriteToJSONElem(SerializationContext context) {
			JSONTools.WriteMandatoryStringInElement(Type, context, "type");
		}
		public virtual void ReadFromJSON(DeserializationContext context) {
			// The loop ends at this object's closing token. An unknown property has its whole
			// value skipped, so a nested object's end is not taken as this one's.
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
		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			// Value holds the property name, because the caller only calls this on PropertyName
			// tokens.
			string currElemName = context.JsonTextReader.Value.ToString();
			switch (currElemName) {
				case "type" : {
					Type = JSONTools.ReadMandatoryStringInElement(context);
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
