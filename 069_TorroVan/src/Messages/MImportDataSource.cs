/*
 * Records what kind of source an import reads from, as one string Type whose known values are
 * collected in ALL_TYPE. The virtual methods form a template. ReadFromXML and ReadFromJSON walk
 * the children and hand each name to a protected hook. WriteToXML and WriteToJSON open an element
 * or object and call the write hook, then close it. A subclass can add fields by overriding the
 * hooks and calling the base first, as the format classes here do.
 */
using System;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Bson;
using ZalmeZa.Tools;
using TorroVan.LowLevel;


namespace TorroVan.Messages {
	[Serializable]
	public class MImportDataSource : IMessage {
		
		public static readonly string TYPE_VFS = "VFS";
		public static readonly string TYPE_DB = "DB";
		public static readonly string TYPE_POP3 = "POP3";
		public static readonly string TYPE_IMAP4 = "IMAP4";
		public static readonly string TYPE_STD = "STD";
		
		/// <summary>
		/// Holds the five known source types in the order VFS, DB, POP3, IMAP4, STD.
		/// </summary>
		public static readonly string[] ALL_TYPE = new string[] { TYPE_VFS,TYPE_DB,TYPE_POP3,TYPE_IMAP4,TYPE_STD};
		/// <summary>
		/// Holds the kind of source; one of ALL_TYPE is expected, but the readers store whatever
		/// string they read.
		/// </summary>
		public string Type;
		public MImportDataSource() {
			InitializeSpecificFields();
		}
		/// <summary>
		/// Copies Type, null included; this constructor runs no field setup.
		/// </summary>
		public MImportDataSource(MImportDataSource toCopy) {
			if (toCopy.Type!=null) {
				Type=toCopy.Type;
			} else {
				Type=null;
			}
		}
		/// <summary>
		/// Virtual so a subclass can override it and call this one before setting up its own
		/// fields.
		/// </summary>
		public virtual void Initialize() {
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields() {
		}
		public virtual void ReadFromXML(DeserializationContext context) {
			// The children are matched one level below the current element; e.g. a type child at
			// depth 2 under an element at depth 1.
			int parentNodeDepth = context.XmlTextReader.Depth+1;
			// A self-closing element has no children and no end tag, so nothing is read.
			if (context.XmlTextReader.IsEmptyElement) {
				return;
			}
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth==parentNodeDepth&&context.XmlTextReader.NodeType==XmlNodeType.Element) {
					// The tag name is pushed on the error context before the hook runs and popped
					// after it, so any warning is recorded under that tag.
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
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			// There is no lower level to consult here; a duplicate "type" simply overwrites the
			// earlier value.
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
				context.XmlTextWriter.WriteStartElement("MImportDataSource");
			}
			// sdstype is written only when a non-null defaultType differs from the runtime type,
			// so a reader can tell which subclass was written.
			if ((defaultType!=null)&&(!defaultType.Equals(this.GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/// <summary>
		/// Subclasses call this first, so "type" leads the element's content.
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
		/// Writes a named property holding the object; the two-argument overload writes an unnamed
		/// object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride!=null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MImportDataSource");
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
			// Unrecognised properties are skipped with their whole value; the loop stops at this
			// object's closing token.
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
			// Value is the property name, because ReadFromJSON only dispatches PropertyName tokens
			// here.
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
