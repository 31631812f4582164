/*
 * Carries three MCode values, role, user and group, and converts them to and from XML and JSON
 * through the context's readers and writers. Each reader walks the current element or object and
 * hands every child, by name, to a dispatcher that fills the matching field. Unknown names become
 * XML warnings or skipped JSON values. Each writer opens an element or object, adds an sdstype
 * marker when the runtime type is not the expected one, then emits the three fields under the
 * names the dispatchers match.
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
	public class MLTAACLRoleInstanceData : TorroVan.LowLevel.IMessage {
		public MCode Role;
		public MCode User;
		public MCode Group;
		
		public MLTAACLRoleInstanceData() {
			this.InitializeSpecificFields();
		}
		
		public MLTAACLRoleInstanceData(MLTAACLRoleInstanceData toCopy) {
			// Each non-null field is rebuilt with Activator from the source value's own runtime
			// type, with the value as the sole argument, so a subclass of MCode stays that
			// subclass; that type needs a constructor taking it. Null fields stay null.
			this.Role = ((toCopy.Role == null) ? null : ((TorroVan.Messages.MCode)(System.Activator.CreateInstance(toCopy.Role.GetType(), new object[] {
								(toCopy.Role as TorroVan.Messages.MCode)}))));
			this.User = ((toCopy.User == null) ? null : ((TorroVan.Messages.MCode)(System.Activator.CreateInstance(toCopy.User.GetType(), new object[] {
								(toCopy.User as TorroVan.Messages.MCode)}))));
			this.Group = ((toCopy.Group == null) ? null : ((TorroVan.Messages.MCode)(System.Activator.CreateInstance(toCopy.Group.GetType(), new object[] {
								(toCopy.Group as TorroVan.Messages.MCode)}))));
		}
		
		public virtual void Initialize() {
			this.InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields() {
		}
		
		public virtual void ReadFromXML(TorroVan.LowLevel.DeserializationContext context) {
			// Children sit one level below the current start tag. For a start tag at depth 2,
			// fields are read at depth 3, and the loop stops at the first node back at depth 2,
			// this element's end tag.
			int parentDepth = (context.XmlTextReader.Depth + 1);
			// A self-closing element has no content or end tag, so reading on would consume the
			// parent's nodes.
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
					// Nodes inside a child, such as an unknown one, are deeper than parentDepth
					// and fail both tests, so they are passed over without an explicit skip.
					if ((context.XmlTextReader.Depth < parentDepth)) {
						break;
					}
				}
			}
		}
		
		/// <summary>
		/// Called with the reader on a child start tag. Returns false for an unknown name so the
		/// caller logs a warning; the names must match those the write methods emit.
		/// </summary>
		protected virtual bool ReadFromXMLElem(TorroVan.LowLevel.DeserializationContext context) {
			string __unsortedstr1 = context.XmlTextReader.Name;
			switch (__unsortedstr1) {
				case "role":
					this.Role = ((MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
				case "user":
					this.User = ((MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
				case "group":
					this.Group = ((MCode)(ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
			}
			return false;
		}
		
		public virtual void WriteToXML(TorroVan.LowLevel.SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if ((rootTagOverride != null)) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else {
				context.XmlTextWriter.WriteStartElement("MLTAACLRoleInstanceData");
			}
			// The test only means the two types differ. With null defaultType no attribute is
			// written. The attribute must come before WriteToXMLElem, since attributes have to
			// precede child content.
			if (((defaultType != null) 
						&& (defaultType.Equals(this.GetType()).Equals(false) == true))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected virtual void WriteToXMLElem(TorroVan.LowLevel.SerializationContext context) {
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Role, context, "role", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.User, context, "user", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Group, context, "group", typeof(MCode));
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
				context.JsonTextWriter.WritePropertyName("MLTAACLRoleInstanceData");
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
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Role, context, "role", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.User, context, "user", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Group, context, "group", typeof(MCode));
		}
		
		public virtual void ReadFromJSON(TorroVan.LowLevel.DeserializationContext context) {
			// Runs until this object's EndObject. Each handler must leave the reader on the last
			// token of its value, or the Read below could land on a nested EndObject and end the
			// loop early.
			while ((context.JsonTextReader.TokenType != JsonToken.EndObject)) {
				if (((context.JsonTextReader.TokenType == JsonToken.PropertyName) 
							&& (this.ReadFromJSONElem(context) == false))) {
					// On a property name, Skip passes over that property's whole value, including
					// nested objects or arrays.
					context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		protected virtual bool ReadFromJSONElem(TorroVan.LowLevel.DeserializationContext context) {
			// While the reader is on a PropertyName token, Value holds the name. Each case then
			// reads once to reach the value token before ReadCompatibleObject.
			string __unsortedstr2 = context.JsonTextReader.Value.ToString();
			switch (__unsortedstr2) {
				case "role":
					context.JsonTextReader.Read();
					this.Role = ((MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
				case "user":
					context.JsonTextReader.Read();
					this.User = ((MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
				case "group":
					context.JsonTextReader.Read();
					this.Group = ((MCode)(ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode))));
					return true;
			}
			return false;
		}
	}
}
