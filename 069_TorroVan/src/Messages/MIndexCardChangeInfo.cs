/*
 * Carries three lists of group log entries, named created, updated and deleted, and moves them to
 * and from XML and JSON. Each list is written as a wrapper element or property holding one item
 * per entry. Reading dispatches on the wrapper name to ListTools, which fills the matching list.
 * There is no base class, so the virtual read and write methods stand alone, and a subclass
 * extends them by overriding the Elem methods. The item tag for the updated list is spelled the
 * same way in writing and reading, so the two must change together.
 */
using System;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages {
	[Serializable]
	public class MIndexCardChangeInfo : TorroVan.LowLevel.IMessage {

		#region Public member fields

		public System.Collections.Generic.IList<TorroVan.Messages.MIndexCardCreatedGroupLogInfo> CreatedGroups = new System.Collections.Generic.List<TorroVan.Messages.MIndexCardCreatedGroupLogInfo>();

		public System.Collections.Generic.IList<TorroVan.Messages.MIndexCardUpdatedGroupLogInfo> UpdatedGroups = new System.Collections.Generic.List<TorroVan.Messages.MIndexCardUpdatedGroupLogInfo>();

		public System.Collections.Generic.IList<TorroVan.Messages.MIndexCardDeletedGroupLogInfo> DeletedGroups = new System.Collections.Generic.List<TorroVan.Messages.MIndexCardDeletedGroupLogInfo>();

		
		#endregion

			
		#region Constructors

		public MIndexCardChangeInfo() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Each list is new, but the entries are the same instances, so changing an entry through
		/// the copy also changes the original.
		/// </summary>
		public MIndexCardChangeInfo(MIndexCardChangeInfo toCopy) {
			this.CreatedGroups = new System.Collections.Generic.List<TorroVan.Messages.MIndexCardCreatedGroupLogInfo>(toCopy.CreatedGroups);
			this.UpdatedGroups = new System.Collections.Generic.List<TorroVan.Messages.MIndexCardUpdatedGroupLogInfo>(toCopy.UpdatedGroups);
			this.DeletedGroups = new System.Collections.Generic.List<TorroVan.Messages.MIndexCardDeletedGroupLogInfo>(toCopy.DeletedGroups);
		}
		
		#endregion

			
		#region Initializers

		/// <summary>
		/// The initializer is empty, so the three lists keep their current contents.
		/// </summary>
		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		void InitializeSpecificFields() {
		}
		
		#endregion

			
		#region XML reading helpers

		/// <summary>
		/// Only elements one level below the current one are dispatched. Reading stops at the first
		/// node above that level, which is this element's end tag. An empty element returns at once
		/// because it has no end tag to wait for.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context) {
			int parentTagDepth = context.XmlTextReader.Depth+1;
			if(context.XmlTextReader.IsEmptyElement)
				return;
			while(true) {
				context.XmlTextReader.Read();
				if((context.XmlTextReader.Depth==parentTagDepth)&&(context.XmlTextReader.NodeType==System.Xml.XmlNodeType.Element)) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// A name that no case claims yields a warning under the pushed element name,
					// and reading then moves on.
					if(!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(TorroVan.LowLevel.ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else if(context.XmlTextReader.Depth<parentTagDepth)
					break;
			}
		}

		/// <summary>
		/// A false return tells ReadFromXML the tag was not recognised. A subclass override can
		/// call this and handle its own names afterwards.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch(context.XmlTextReader.Name) {
				case "createdGroups":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexCardCreatedGroupLogInfo>.ReadListInElement(this.CreatedGroups, context, "createdGroup", typeof(TorroVan.Messages.MIndexCardCreatedGroupLogInfo));
					return true;
				case "updatedGroups":
					// The item name here must match the one WriteToXMLElem uses for updated
					// groups, or read-back entries would not be found.
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexCardUpdatedGroupLogInfo>.ReadListInElement(this.UpdatedGroups, context, "updateddGroup", typeof(TorroVan.Messages.MIndexCardUpdatedGroupLogInfo));
					return true;
				case "deletedGroups":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexCardDeletedGroupLogInfo>.ReadListInElement(this.DeletedGroups, context, "deletedGroup", typeof(TorroVan.Messages.MIndexCardDeletedGroupLogInfo));
					return true;
			}
			return false;
		}
		#endregion

			
		#region XML writing helpers

		/// <summary>
		/// The element name falls back to the class name. An sdstype attribute is written only when
		/// the runtime type differs from defaultType.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, System.Type defaultType) {
			if(null!=rootTagOverride)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MIndexCardChangeInfo");
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// All three wrappers are always written, even when a list is empty, so the output keeps a
		/// fixed shape. Each item is written with its own element type, which suppresses sdstype
		/// for plain entries.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context) {
			context.XmlTextWriter.WriteStartElement("createdGroups");
			foreach(TorroVan.Messages.MIndexCardCreatedGroupLogInfo it_elem in this.CreatedGroups) {
				it_elem.WriteToXML(context, "createdGroup", typeof(TorroVan.Messages.MIndexCardCreatedGroupLogInfo));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("updatedGroups");
			foreach(TorroVan.Messages.MIndexCardUpdatedGroupLogInfo it_elem in this.UpdatedGroups) {
				it_elem.WriteToXML(context, "updateddGroup", typeof(TorroVan.Messages.MIndexCardUpdatedGroupLogInfo));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("deletedGroups");
			foreach(TorroVan.Messages.MIndexCardDeletedGroupLogInfo it_elem in this.DeletedGroups) {
				it_elem.WriteToXML(context, "deletedGroup", typeof(TorroVan.Messages.MIndexCardDeletedGroupLogInfo));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		#endregion

			
		#region JSON writing helpers

		/// <summary>
		/// This form writes an unnamed object for use as an array item; the named-property form
		/// follows.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// The property name falls back to the class name before the object value starts.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if(null!=rootTagOverride)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MIndexCardChangeInfo");
			context.JsonTextWriter.WriteStartObject();
			if((null!=defaultType)&&(!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/// <summary>
		/// The three arrays are written in a fixed order (created, updated, deleted), and each
		/// array is always present, even when empty.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context) {
			context.JsonTextWriter.WritePropertyName("createdGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach(TorroVan.Messages.MIndexCardCreatedGroupLogInfo it_elem in this.CreatedGroups) {
				it_elem.WriteToJSON(context, typeof(TorroVan.Messages.MIndexCardCreatedGroupLogInfo));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("updatedGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach(TorroVan.Messages.MIndexCardUpdatedGroupLogInfo it_elem in this.UpdatedGroups) {
				it_elem.WriteToJSON(context, typeof(TorroVan.Messages.MIndexCardUpdatedGroupLogInfo));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("deletedGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach(TorroVan.Messages.MIndexCardDeletedGroupLogInfo it_elem in this.DeletedGroups) {
				it_elem.WriteToJSON(context, typeof(TorroVan.Messages.MIndexCardDeletedGroupLogInfo));
			}
			context.JsonTextWriter.WriteEndArray();
		}
		#endregion

			
		#region JSON reading helpers

		/// <summary>
		/// The reader must already be inside the object. A property that no handler claims is
		/// skipped together with its value, and the loop ends with the reader on EndObject.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context) {
			while(context.JsonTextReader.TokenType!=Newtonsoft.Json.JsonToken.EndObject) {
				if((context.JsonTextReader.TokenType==Newtonsoft.Json.JsonToken.PropertyName)&&(!ReadFromJSONElem(context)))
					context.JsonTextReader.Skip();
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// The property name is taken from the reader's current value; an unknown name returns
		/// false so the caller skips it.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			switch(context.JsonTextReader.Value.ToString()) {
				case "createdGroups":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexCardCreatedGroupLogInfo>.ReadListInJsonElement(this.CreatedGroups, context, "createdGroup", typeof(TorroVan.Messages.MIndexCardCreatedGroupLogInfo));
					return true;
				case "updatedGroups":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexCardUpdatedGroupLogInfo>.ReadListInJsonElement(this.UpdatedGroups, context, "updateddGroup", typeof(TorroVan.Messages.MIndexCardUpdatedGroupLogInfo));
					return true;
				case "deletedGroups":
					ZalmeZa.Tools.ListTools<TorroVan.Messages.MIndexCardDeletedGroupLogInfo>.ReadListInJsonElement(this.DeletedGroups, context, "deletedGroup", typeof(TorroVan.Messages.MIndexCardDeletedGroupLogInfo));
					return true;
			}
			return false;
		}
		#endregion

			
	}
}
