/*
 * Pairs a sequence marker with a block of binary data and converts both to and from XML and JSON.
 * Readers and writers follow the same dispatch-by-name scheme as the other messages. The binary
 * field is filled in place: its read helpers receive the existing BinaryData object rather than
 * returning a new one, so that object must exist before any read.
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
	public class MLTABinaryData : TorroVan.LowLevel.IMessage {
		public MLTASEQ Seq;
		/// <summary>
		/// Created at construction so the read helpers, which are handed this instance and whose
		/// result is not assigned, always have an object to fill.
		/// </summary>
		public BinaryData Binary = new BinaryData();
		
		public MLTABinaryData() {
			this.InitializeSpecificFields();
		}
		
		public MLTABinaryData(MLTABinaryData toCopy) {
			// The copy rebuilds the sequence marker and takes the source's binary content.
			this.Seq = ((toCopy.Seq == null) ? null : ((TorroVan.Messages.MLTASEQ)(System.Activator.CreateInstance(toCopy.Seq.GetType(), new object[] {
								(toCopy.Seq as TorroVan.Messages.MLTASEQ)}))));
			// This is the same object as the source's, not a copy, so a change made to it through
			// either message is seen through both.
			this.Binary = toCopy.Binary;
		}
		
		public virtual void Initialize() {
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields() {
		}
		
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
			int parentDepth = (context.XmlTextReader.Depth + 1);
			// An empty element leaves Binary as it was, which for a new message is the object
			// created at construction.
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
		
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
			string __unsortedstr7 = context.XmlTextReader.Name;
			switch (__unsortedstr7) {
				case "seq":
					this.Seq = ((MLTASEQ)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MLTASEQ))));
					return true;
				case "binary":
					// The existing Binary object is passed in and kept. A repeated binary tag
					// therefore goes into the same instance rather than replacing it.
					ZalmeZa.Tools.XMLTools.ReadBinaryDataInElement(this.Binary, context);
					return true;
			}
			return false;
		}
		
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if ((rootTagOverride != null)) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else {
				context.XmlTextWriter.WriteStartElement("MLTABinaryData");
			}
			if (((defaultType != null) 
						&& (defaultType.Equals(this.GetType()).Equals(false) == true))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Seq, context, "seq", typeof(MLTASEQ));
			ZalmeZa.Tools.XMLTools.WriteBinaryDataInElement(this.Binary, context, "binary");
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
			// rootTagOverride lets a container name this object after its field. Null uses the
			// class name.
			if ((rootTagOverride != null)) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else {
				context.JsonTextWriter.WritePropertyName("MLTABinaryData");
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
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Seq, context, "seq", typeof(MLTASEQ));
			ZalmeZa.Tools.JSONTools.WriteBinaryDataInElement(this.Binary, context, "binary");
		}
		
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
			while ((context.JsonTextReader.TokenType != JsonToken.EndObject)) {
				if (((context.JsonTextReader.TokenType == JsonToken.PropertyName) 
							&& (this.ReadFromJSONElem(context) == false))) {
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// seq reads once to reach the value token before ReadCompatibleObject. binary does not, so
		/// its helper receives the reader on the PropertyName token and writes into the existing
		/// Binary object.
		/// </summary>
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
			string __unsortedstr8 = context.JsonTextReader.Value.ToString();
			switch (__unsortedstr8) {
				case "seq":
					context.JsonTextReader.Read();
					this.Seq = ((MLTASEQ)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MLTASEQ))));
					return true;
				case "binary":
					ZalmeZa.Tools.JSONTools.ReadBinaryDataInElement(this.Binary, context);
					return true;
			}
			return false;
		}
	}
}
