/*
 * Describes a piece of binary content: a sequence marker, an original file name, a MIME type, an
 * optional size and an optional check record, with XML and JSON conversion. The readers dispatch
 * child elements or properties by name to one method per format, and the writers emit the same
 * names in a fixed order. Two fields are themselves messages, so the copy constructor and the
 * readers build them through their own types. MLTABinaryContentCheck supplies the check record.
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
	public class MLTABinaryContent : TorroVan.LowLevel.IMessage {
		public MLTASEQ Seq;
		public string OriginalFileName;
		public string MimeType;
		/// <summary>
		/// Nullable, so an unset size stays distinct from a size of 0.
		/// </summary>
		public System.Nullable<long> FileSize;
		public MLTABinaryContentCheck CheckInfo;
		
		public MLTABinaryContent() {
			this.InitializeSpecificFields();
		}
		
		/// <summary>
		/// Seq and CheckInfo are rebuilt from each source value's runtime type. The strings are
		/// shared, which is harmless because strings are immutable, and FileSize is copied as a
		/// value.
		/// </summary>
		public MLTABinaryContent(MLTABinaryContent toCopy) {
			this.Seq = ((toCopy.Seq == null) ? null : ((TorroVan.Messages.MLTASEQ)(System.Activator.CreateInstance(toCopy.Seq.GetType(), new object[] {
								(toCopy.Seq as TorroVan.Messages.MLTASEQ)}))));
			this.OriginalFileName = toCopy.OriginalFileName;
			this.MimeType = toCopy.MimeType;
			this.FileSize = toCopy.FileSize;
			this.CheckInfo = ((toCopy.CheckInfo == null) ? null : ((TorroVan.Messages.MLTABinaryContentCheck)(System.Activator.CreateInstance(toCopy.CheckInfo.GetType(), new object[] {
								(toCopy.CheckInfo as TorroVan.Messages.MLTABinaryContentCheck)}))));
		}
		
		public virtual void Initialize() {
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields() {
		}
		
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
			// The depth arithmetic brackets this element: a start tag at depth 1 makes fields
			// depth 2, and the first node at depth 1 or less ends the read.
			int parentDepth = (context.XmlTextReader.Depth + 1);
			if (context.XmlTextReader.IsEmptyElement) {
				return;
			}
			while (true) {
				context.XmlTextReader.Read();
				if (((context.XmlTextReader.Depth == parentDepth) 
							&& (context.XmlTextReader.NodeType == XmlNodeType.Element))) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unknown tag is only reported; reading goes on with the next sibling.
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
		/// Matching is by name, so children may arrive in any order, and a repeated tag overwrites
		/// the field with the later value. Fields whose tags never appear keep their earlier
		/// values.
		/// </summary>
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
			string __unsortedstr3 = context.XmlTextReader.Name;
			switch (__unsortedstr3) {
				case "seq":
					this.Seq = ((MLTASEQ)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MLTASEQ))));
					return true;
				case "originalFileName":
					this.OriginalFileName = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
					return true;
				case "mimeType":
					this.MimeType = ZalmeZa.Tools.XMLTools.ReadOptionalStringInElement(context);
					return true;
				case "fileSize":
					this.FileSize = ZalmeZa.Tools.XMLTools.ReadOptionalLongInElement(context);
					return true;
				case "checkInfo":
					this.CheckInfo = ((MLTABinaryContentCheck)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MLTABinaryContentCheck))));
					return true;
			}
			return false;
		}
		
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if ((rootTagOverride != null)) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else {
				context.XmlTextWriter.WriteStartElement("MLTABinaryContent");
			}
			// For a subclass of MLTABinaryContent written with defaultType
			// typeof(MLTABinaryContent), the attribute holds the subclass's short Name, not its
			// namespace-qualified name.
			if (((defaultType != null) 
						&& (defaultType.Equals(this.GetType()).Equals(false) == true))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// The order here fixes the output order only; the readers do not depend on it.
		/// </summary>
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Seq, context, "seq", typeof(MLTASEQ));
			ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(this.OriginalFileName, context, "originalFileName");
			ZalmeZa.Tools.XMLTools.WriteOptionalStringInElement(this.MimeType, context, "mimeType");
			ZalmeZa.Tools.XMLTools.WriteOptionalLongInElement(this.FileSize, context, "fileSize");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.CheckInfo, context, "checkInfo", typeof(MLTABinaryContentCheck));
		}
		
		/// <summary>
		/// Writes an unnamed object, for use where a property name has already been written or none
		/// is needed.
		/// </summary>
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
		
		/// <summary>
		/// Writes the property name first, falling back to the class name when rootTagOverride is
		/// null, then the object.
		/// </summary>
		public virtual void WriteToJSON(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if ((rootTagOverride != null)) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else {
				context.JsonTextWriter.WritePropertyName("MLTABinaryContent");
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
			ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(this.OriginalFileName, context, "originalFileName");
			ZalmeZa.Tools.JSONTools.WriteOptionalStringInElement(this.MimeType, context, "mimeType");
			ZalmeZa.Tools.JSONTools.WriteOptionalLongInElement(this.FileSize, context, "fileSize");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.CheckInfo, context, "checkInfo", typeof(MLTABinaryContentCheck));
		}
		
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
			// Properties the dispatcher does not know are skipped without a warning, unlike the
			// XML path.
			while ((context.JsonTextReader.TokenType != JsonToken.EndObject)) {
				if (((context.JsonTextReader.TokenType == JsonToken.PropertyName) 
							&& (this.ReadFromJSONElem(context) == false))) {
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// Only the message-typed fields, seq and checkInfo, step to the value token before
		/// reading. The string and long cases hand their helpers the reader still on the
		/// PropertyName token, so moving a field between these kinds changes the reader position
		/// the helper sees.
		/// </summary>
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
			string __unsortedstr4 = context.JsonTextReader.Value.ToString();
			switch (__unsortedstr4) {
				case "seq":
					context.JsonTextReader.Read();
					this.Seq = ((MLTASEQ)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MLTASEQ))));
					return true;
				case "originalFileName":
					this.OriginalFileName = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
					return true;
				case "mimeType":
					this.MimeType = ZalmeZa.Tools.JSONTools.ReadOptionalStringInElement(context);
					return true;
				case "fileSize":
					this.FileSize = ZalmeZa.Tools.JSONTools.ReadOptionalLongInElement(context);
					return true;
				case "checkInfo":
					context.JsonTextReader.Read();
					this.CheckInfo = ((MLTABinaryContentCheck)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MLTABinaryContentCheck))));
					return true;
			}
			return false;
		}
	}
}
