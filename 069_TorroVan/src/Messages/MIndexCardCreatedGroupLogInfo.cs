/*
 * Holds one group log entry, a code string plus a list of MIndexField values, and moves it to and
 * from XML and JSON. When writing, the code comes first, then a fields wrapper with one field item
 * each. When reading, each child element or property is dispatched by name inside a loop, so the
 * code and the fields wrapper may come in either order.
 */
using System;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages {
	[Serializable]
	public class MIndexCardCreatedGroupLogInfo : TorroVan.LowLevel.IMessage {

		#region Public member fields

		/// <summary>
		/// The group code is written and read through the mandatory-string helpers of XMLTools and
		/// JSONTools.
		/// </summary>
		public string Code;

		public System.Collections.Generic.IList<TorroVan.Messages.MIndexField> Fields = new System.Collections.Generic.List<TorroVan.Messages.MIndexField>();

		
		#endregion

			
		#region Constructors

		public MIndexCardCreatedGroupLogInfo() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// The code string and the field instances are shared with toCopy; only the list object
		/// itself is new.
		/// </summary>
		public MIndexCardCreatedGroupLogInfo(MIndexCardCreatedGroupLogInfo toCopy) {
			this.Code = toCopy.Code;
			this.Fields = new System.Collections.Generic.List<TorroVan.Messages.MIndexField>(toCopy.Fields);
		}
		
		#endregion

			
		#region Initializers

		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		void InitializeSpecificFields() {
		}
		
		#endregion

			
		#region XML reading helpers

		/// <summary>
		/// Children are handled one level below this element, and the loop ends at the first
		/// shallower node. An empty element returns early because it has no end tag.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context) {
			int parentTagDepth = context.XmlTextReader.Depth+1;
			if(context.XmlTextReader.IsEmptyElement)
				return;
			while(true) {
				context.XmlTextReader.Read();
				if((context.XmlTextReader.Depth==parentTagDepth)&&(context.XmlTextReader.NodeType==System.Xml.XmlNodeType.Element)) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else if(context.XmlTextReader.Depth<parentTagDepth)
					break;
			}
		}

		/// <summary>
		/// Only the names "code" and "fields" are recognised; any other name returns false and is
		/// reported as a warning by the caller.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch(context.XmlTextReader.Name) {
				case "code":
					this.Code = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "fields":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexField>.ReadListInElement(this.Fields, context, "field", typeof(TorroVan.Messages.MIndexField));
					return true;
			}
			return false;
		}
		#endregion

			
		#region XML writing helpers

		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if(null!=rootTagOverride)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MIndexCardCreatedGroupLogInfo");
			// The runtime class name is added only when it differs from defaultType, so a plain
			// entry carries no sdstype attribute.
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		protected virtual void WriteToXMLElem(SerializationContext context) {
			// The code is written before the fields wrapper, and the wrapper is written even when
			// Fields is empty.
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(this.Code, context, "code");
			context.XmlTextWriter.WriteStartElement("fields");
			foreach(TorroVan.Messages.MIndexField it_elem in this.Fields) {
				it_elem.WriteToXML(context, "field", typeof(TorroVan.Messages.MIndexField));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		#endregion

			
		#region JSON writing helpers

		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if(null!=rootTagOverride)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MIndexCardCreatedGroupLogInfo");
			context.JsonTextWriter.WriteStartObject();
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected virtual void WriteToJSONElem(SerializationContext context) {
			// The JSON layout mirrors the XML one: a code property, then a fields array with one
			// object per field.
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(this.Code, context, "code");
			context.JsonTextWriter.WritePropertyName("fields");
			context.JsonTextWriter.WriteStartArray();
			foreach(TorroVan.Messages.MIndexField it_elem in this.Fields) {
				it_elem.WriteToJSON(context, typeof(TorroVan.Messages.MIndexField));
			}
			context.JsonTextWriter.WriteEndArray();
		}
		#endregion

			
		#region JSON reading helpers

		/// <summary>
		/// The reader must already be inside the object. Unclaimed properties are skipped with
		/// their values, and the loop stops on EndObject.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context) {
			while(context.JsonTextReader.TokenType!=Newtonsoft.Json.JsonToken.EndObject) {
				if((context.JsonTextReader.TokenType==Newtonsoft.Json.JsonToken.PropertyName)&&(!ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			switch(context.JsonTextReader.Value.ToString()) {
				case "code":
					this.Code = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "fields":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexField>.ReadListInJsonElement(this.Fields, context, "field", typeof(TorroVan.Messages.MIndexField));
					return true;
			}
			return false;
		}
		#endregion

			
	}
}
