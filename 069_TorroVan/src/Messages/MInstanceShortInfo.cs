/*
 * Carries a short description of an instance (a code, localized labels and descriptions, and a
 * state) and converts it to and from XML and JSON as a root IMessage with no base class. Reading
 * walks the children of one object and passes each by name to a virtual per-element method that a
 * subclass can extend. Writing opens the element or object and leaves the body to the per-element
 * writer. The two lists start empty and are serialized inside wrapper elements or arrays, one
 * entry per item.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	[ Serializable ]
	public class MInstanceShortInfo : IMessage
	{
		public MCode Code;
		/// <summary>
		/// Both lists must stay non-null, because the copy constructor and both writers enumerate
		/// them without checking.
		/// </summary>
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		public MState State;
		/* Constructors */
		public MInstanceShortInfo()
		{
			InitializeSpecificFields();
		}

		/* Copy constructor */
		public MInstanceShortInfo(MInstanceShortInfo toCopy)
		{
			Code = toCopy.Code != null ? (MCode)Activator.CreateInstance(toCopy.Code.GetType(), toCopy.Code) : null;
			// Only the list itself is new, and its entries are taken from the source list as they
			// are, whereas Code and State are rebuilt through their runtime type's constructor.
			Labels = new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			State = toCopy.State != null ? (MState)Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
		}
		/* Initialize the content of the object (important with regards to sub-objects) */
		public virtual void Initialize()
		{
			// Initialize does not clear Labels or Descriptions, so entries present before the call
			// remain.
			InitializeSpecificFields();
		}
		/* Initialize fields of this class */
		private void InitializeSpecificFields()
		{
		}
		/* Reads all fields in this object from XML */
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Children sit one level below the current element; reaching a shallower node means
			// this element has closed and the loop ends.
			int curDepth = context.XmlTextReader.Depth + 1;
			if (context.XmlTextReader.IsEmptyElement)
				return; /* No attributes to read */
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == curDepth && context.XmlTextReader.NodeType == XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!this.ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < curDepth) {
					break;
				}
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			string currElemName = context.XmlTextReader.Name;
			switch(currElemName) {
			case "code":
				this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "labels":
				// The list helper receives the whole labels element, with "label" as the item tag
				// and MLocalizedLabel as the declared type, matching what WriteToXMLElem emits.
				ListTools<MLocalizedLabel>.ReadListInElement(this.Labels, context, "label", typeof(MLocalizedLabel));
				return true;
			case "descriptions":
				ListTools<MLocalizedDescription>.ReadListInElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "state":
				this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
				return true;
			default:
				return false;
			}
		}
		/* Writing in XML function */
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MInstanceShortInfo");
			}
			// sdstype is written only when the runtime type differs from a non-null defaultType.
			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		/* Write all internal values of the object as XML elements */
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
			// The wrapper is written even for an empty list, giving a labels element with no
			// children; each item uses "label" as its tag, and MLocalizedLabel as the default
			// type, so sdstype appears only for subclasses.
			context.XmlTextWriter.WriteStartElement("labels");
			foreach (MLocalizedLabel msg in this.Labels) {
				msg.WriteToXML(context, "label", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach (MLocalizedDescription msg in this.Descriptions) {
				msg.WriteToXML(context, "description", typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
		}
		/* Writing in JSON function */
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MInstanceShortInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		/* Write all internal values of the object as JSON properties */
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(this.Code, context, "code", typeof(MCode));
			context.JsonTextWriter.WritePropertyName("labels");
			// Arrays are always emitted, as [] when empty; items use the unnamed WriteToJSON
			// overload because array elements take no property name.
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedLabel msg in this.Labels) {
				msg.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach (MLocalizedDescription msg in this.Descriptions) {
				msg.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
		}
		/* Reads from JSON function */
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// Stops at the first EndObject that stays current after a Read, so every handler must
			// consume its whole value, nested objects included.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						// Skipping the unknown property's value keeps its inner tokens out of this
						// loop.
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}
		/* Read a specific tag (in element) - Return "true" if the element was read, false otherwise */
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			string currElemName = context.JsonTextReader.Value.ToString();
			switch(currElemName) {
			case "code":
				// Steps from the property name onto the value before the object reader runs.
				context.JsonTextReader.Read();
				this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "labels":
				// Unlike code and state, no Read is done first, so the list helper starts with the
				// reader still on the property name.
				ListTools<MLocalizedLabel>.ReadListInJsonElement(this.Labels, context, "label", typeof(MLocalizedLabel));
				return true;
			case "descriptions":
				ListTools<MLocalizedDescription>.ReadListInJsonElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "state":
				context.JsonTextReader.Read();
				this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
				return true;
			default:
				return false;
			}
		}
	}
}
