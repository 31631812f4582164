/*
 * Holds the data of an external table list message, a create variant that adds a code, and a
 * single list entry, and moves each of them to and from XML and JSON through the reader and writer
 * held by a serialization or deserialization context. Each class pairs public entry points that
 * handle the enclosing tag or object with protected virtual per-element methods that handle one
 * child. MExternalTableListCreateData calls the base per-element methods first and then handles
 * its extra "code" member. Writers emit members in a fixed order and readers dispatch on names, so
 * the names in matching write and read methods must stay in step.
 */
using System;
using ZalmeZa.Tools;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using TorroVan.LowLevel;

namespace TorroVan.Messages {
	#region MExternalTableListData

	/// <summary>A list of Interface reference/output values</summary>
	[System.Serializable()]
	public class MExternalTableListData : IMessage {
		
		/// <summary>
		/// Only this class's private hook runs here; the list fields already start as empty lists
		/// from their initializers, the two flags start false and ExternalConnection starts null.
		/// </summary>
		public MExternalTableListData() {
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// The copied lists are new List instances holding the same element references as the
		/// source, so adding or removing items on one side leaves the other alone, but the items
		/// themselves are shared.
		/// </summary>
		public MExternalTableListData(MExternalTableListData toCopy) {
			this.Labels = new List<MLocalizedLabel>(toCopy.Labels);
			this.Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
			this.UseCurrentDatabase = toCopy.UseCurrentDatabase;
			// The connection is cloned by having Activator run a constructor of its runtime type
			// that takes one argument, the source connection; a subclass without such a
			// constructor makes Activator throw, and a null connection stays null.
			this.ExternalConnection = (toCopy.ExternalConnection != null ? (MExternalTableListConnection) System.Activator.CreateInstance(toCopy.ExternalConnection.GetType(), new object[] { toCopy.ExternalConnection }) : null);
			this.Tables = new List<MLocalizedLabel>(toCopy.Tables);
			this.CodesColumn = new List<MLocalizedLabel>(toCopy.CodesColumn);
			this.CodesType = new List<MLocalizedLabel>(toCopy.CodesType);
			this.LabelsColumn = new List<MLocalizedLabel>(toCopy.LabelsColumn);
			this.DescriptionsColumn = new List<MLocalizedLabel>(toCopy.DescriptionsColumn);
			this.Conditions = new List<MLocalizedDescription>(toCopy.Conditions);
			this.UseAscendingOrder = toCopy.UseAscendingOrder;
			this.Values = new List<MExternalTableListValueData>(toCopy.Values);
		}
		
		/// <summary>Clean the type, the object is like aa new created one</summary>
		public virtual void Initialize() {
			// Calls this class's private hook by name; being private, it is not overridden by the
			// subclass's same-named method.
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Private, so the call is bound at compile time to this class, and the base constructor
		/// runs this version even while building a subclass instance.
		/// </summary>
		private void InitializeSpecificFields() {
		}		
		
		//---------------------------------------------------------------------------
		// Plain data members (types defined in IM)
		//---------------------------------------------------------------------------
		/// <summary>Labels</summary>
		public IList<MLocalizedLabel> Labels = new List<MLocalizedLabel>();
		/// <summary>Optional descriptions</summary>
		public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();
		/// <summary>useCurrentDatabase</summary>
		public bool UseCurrentDatabase;
		/// <summary>externalConnection</summary>
		public MExternalTableListConnection ExternalConnection;
		/// <summary>tables</summary>
		public IList<MLocalizedLabel> Tables = new List<MLocalizedLabel>();
		/// <summary>codesColumn</summary>
		public IList<MLocalizedLabel> CodesColumn = new List<MLocalizedLabel>();
		/// <summary>codesType</summary>
		public IList<MLocalizedLabel> CodesType = new List<MLocalizedLabel>();
		/// <summary>labelsColumn</summary>
		public IList<MLocalizedLabel> LabelsColumn = new List<MLocalizedLabel>();
		/// <summary>descriptionsColumn</summary>
		public IList<MLocalizedLabel> DescriptionsColumn = new List<MLocalizedLabel>();
		/// <summary>conditions</summary>
		public IList<MLocalizedDescription> Conditions = new List<MLocalizedDescription>();
		/// <summary>useAscendingOrder</summary>
		public bool UseAscendingOrder;
		/// <summary>values</summary>
		public IList<MExternalTableListValueData> Values = new List<MExternalTableListValueData>();
		
		/// <summary>Read from an XMLStream</summary>
		public virtual void ReadFromXML(DeserializationContext context) {
			//Start tag is oriented to skip children tag
			int level = context.XmlTextReader.Depth+1;
			// The level set above is the depth of this element's direct children; for a root tag
			// at depth 0 it is 1. A self-closing tag such as <MExternalTableListData/> has no
			// children and no end tag, so returning here keeps the loop from reading on into the
			// siblings.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			// The loop ends at the first node shallower than the children, which is this element's
			// end tag at depth level - 1.
			while (true) {
				// Each pass moves one node; only elements exactly at child depth are dispatched,
				// so deeper nodes a handler leaves unread are passed over by later passes.
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == XmlNodeType.Element) {
					// The child's tag name is pushed on the error bag while it is dispatched, so
					// entries added during its read are filed under it; every push is matched by
					// the pop below.
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// A child tag that no handler knows only yields a warning, and reading goes on
					// with the next node.
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < level)
					break;
			}
		}
		
		/// <summary>
		/// Dispatches on the current child's tag name and returns false for unknown names, so
		/// callers and subclasses can try their own. Each list case hands the field's existing list
		/// to ListTools with the item tag expected inside the wrapper, the singular form
		/// WriteToXMLElem writes; for example "codesColumn" holds "codeColumn" items.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			string localElementName;
			localElementName = context.XmlTextReader.Name;
			switch (localElementName) {
			default:
				return false;
			case "labels":
				ListTools<MLocalizedLabel>.ReadListInElement(this.Labels, context, "label", typeof(MLocalizedLabel));
				return true;
			case "descriptions":
				ListTools<MLocalizedDescription>.ReadListInElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "useCurrentDatabase":
				this.UseCurrentDatabase = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "externalConnection":
				// The connection is read as any type compatible with MExternalTableListConnection
				// and cast back to that base type.
				this.ExternalConnection = (MExternalTableListConnection)XMLTools.ReadCompatibleObject(context, typeof(MExternalTableListConnection));
				return true;
			case "tables":
				ListTools<MLocalizedLabel>.ReadListInElement(this.Tables, context, "table", typeof(MLocalizedLabel));
				return true;
			case "codesColumn":
				ListTools<MLocalizedLabel>.ReadListInElement(this.CodesColumn, context, "codeColumn", typeof(MLocalizedLabel));
				return true;
			case "codesType":
				ListTools<MLocalizedLabel>.ReadListInElement(this.CodesType, context, "codeType", typeof(MLocalizedLabel));
				return true;
			case "labelsColumn":
				ListTools<MLocalizedLabel>.ReadListInElement(this.LabelsColumn, context, "labelColumn", typeof(MLocalizedLabel));
				return true;
			case "descriptionsColumn":
				ListTools<MLocalizedLabel>.ReadListInElement(this.DescriptionsColumn, context, "descriptionColumn", typeof(MLocalizedLabel));
				return true;
			case "conditions":
				ListTools<MLocalizedDescription>.ReadListInElement(this.Conditions, context, "condition", typeof(MLocalizedDescription));
				return true;
			case "useAscendingOrder":
				this.UseAscendingOrder = XMLTools.ReadMandatoryBoolInElement(context);
				return true;
			case "values":
				ListTools<MExternalTableListValueData>.ReadListInElement(this.Values, context, "value", typeof(MExternalTableListValueData));
				return true;
			}
		}
		
		/// <summary>Write to an XMLStream</summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			// Without an override the tag is this class's fixed name; the subclass writes its own
			// name in its override.
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else {
				context.XmlTextWriter.WriteStartElement("MExternalTableListData");
			}
			// The sdstype attribute is written only when the runtime type differs from
			// defaultType; for example, a create message written where MExternalTableListData is
			// expected gets sdstype="MExternalTableListCreateData", and a null defaultType writes
			// no attribute.
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			// The per-element writer is virtual, so a subclass instance writes the base members
			// and then its own inside this one tag.
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// Writes every member in a fixed order, and each list gets its own wrapper element even
		/// when empty, so an empty Tables list still yields an empty tables element. No list field
		/// may be null, and no item either, because the foreach and the item calls would throw
		/// NullReferenceException.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context) {
			context.XmlTextWriter.WriteStartElement("labels");
			foreach( MLocalizedLabel iterator in  Labels) {
				// Each item is written under the singular tag with its declared type as
				// defaultType, so only items of a derived type carry sdstype.
				iterator.WriteToXML(context, "label", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptions");
			foreach( MLocalizedDescription iterator in  Descriptions) {
				iterator.WriteToXML(context, "description", typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryBoolInElement(UseCurrentDatabase, context, "useCurrentDatabase");
			// The connection goes through the shared message helper rather than a direct
			// WriteToXML call, so the null case is left to that helper.
			XMLTools.WriteMessageInElement(ExternalConnection, context, "externalConnection", typeof(MExternalTableListConnection));
			context.XmlTextWriter.WriteStartElement("tables");
			foreach( MLocalizedLabel iterator in  Tables) {
				iterator.WriteToXML(context, "table", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("codesColumn");
			foreach( MLocalizedLabel iterator in  CodesColumn) {
				iterator.WriteToXML(context, "codeColumn", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("codesType");
			foreach( MLocalizedLabel iterator in  CodesType) {
				iterator.WriteToXML(context, "codeType", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("labelsColumn");
			foreach( MLocalizedLabel iterator in  LabelsColumn) {
				iterator.WriteToXML(context, "labelColumn", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("descriptionsColumn");
			foreach( MLocalizedLabel iterator in  DescriptionsColumn) {
				iterator.WriteToXML(context, "descriptionColumn", typeof(MLocalizedLabel));
			}
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("conditions");
			foreach( MLocalizedDescription iterator in  Conditions) {
				iterator.WriteToXML(context, "condition", typeof(MLocalizedDescription));
			}
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryBoolInElement(UseAscendingOrder, context, "useAscendingOrder");
			context.XmlTextWriter.WriteStartElement("values");
			foreach( MExternalTableListValueData iterator in  Values) {
				iterator.WriteToXML(context, "value", typeof(MExternalTableListValueData));
			}
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>Write as an JSON element</summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			// Writes the message as a bare JSON object with no property name, the form used for
			// array items, as in the loops of WriteToJSONElem.
			context.JsonTextWriter.WriteStartObject();
			// Same sdstype rule as in XML, written as the first property so a reader meets it
			// before any member.
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Writes a named property holding the object, so it may be called only while the writer is
		/// inside an enclosing object; the name is the override or this class's name.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else {
				context.JsonTextWriter.WritePropertyName("MExternalTableListData");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Emits the same members in the same order as the XML writer, but list items go into JSON
		/// arrays with no per-item name, so the XML item tags have no counterpart here. The null
		/// rules of the XML writer hold for these lists and items too.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context) {
			context.JsonTextWriter.WritePropertyName("labels");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedLabel iterator in  Labels) {
				iterator.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptions");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedDescription iterator in  Descriptions) {
				iterator.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryBoolInElement(UseCurrentDatabase, context, "useCurrentDatabase");
			// As in XML, the connection is passed to the shared helper, which deals with the null
			// case.
			JSONTools.WriteMessageInElement(ExternalConnection, context, "externalConnection", typeof(MExternalTableListConnection));
			context.JsonTextWriter.WritePropertyName("tables");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedLabel iterator in  Tables) {
				iterator.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("codesColumn");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedLabel iterator in  CodesColumn) {
				iterator.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("codesType");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedLabel iterator in  CodesType) {
				iterator.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("labelsColumn");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedLabel iterator in  LabelsColumn) {
				iterator.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("descriptionsColumn");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedLabel iterator in  DescriptionsColumn) {
				iterator.WriteToJSON(context, typeof(MLocalizedLabel));
			}
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("conditions");
			context.JsonTextWriter.WriteStartArray();
			foreach( MLocalizedDescription iterator in  Conditions) {
				iterator.WriteToJSON(context, typeof(MLocalizedDescription));
			}
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryBoolInElement(UseAscendingOrder, context, "useAscendingOrder");
			context.JsonTextWriter.WritePropertyName("values");
			context.JsonTextWriter.WriteStartArray();
			foreach( MExternalTableListValueData iterator in  Values) {
				iterator.WriteToJSON(context, typeof(MExternalTableListValueData));
			}
			context.JsonTextWriter.WriteEndArray();
		}
		
		/// <summary>Read from a JSON stream</summary>
		public virtual void ReadFromJSON(DeserializationContext context) {
			//Read the element
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				// The loop stops at the first EndObject token it meets, so each handler must
				// consume a nested object or array in full before returning, or the loop would
				// stop inside it. Tokens other than property names, such as a StartObject the
				// caller may leave the reader on, are stepped over by the Read below.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					// For an unknown name Skip moves past the property's whole value, nested
					// objects and arrays included, so it is dropped without the warning the XML
					// reader gives.
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				// After a handled or skipped property this moves on to the next token, normally
				// the next property name or this object's EndObject.
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// The name comes from the reader's Value while it sits on a PropertyName token. Unknown
		/// names return false without moving the reader, so the caller's Skip still starts from the
		/// property name.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			string localElementName;
			localElementName = context.JsonTextReader.Value.ToString();
			switch (localElementName) {
			default:
				return false;
			case "labels":
				ListTools<MLocalizedLabel>.ReadListInJsonElement(this.Labels, context, "label", typeof(MLocalizedLabel));
				return true;
			case "descriptions":
				ListTools<MLocalizedDescription>.ReadListInJsonElement(this.Descriptions, context, "description", typeof(MLocalizedDescription));
				return true;
			case "useCurrentDatabase":
				this.UseCurrentDatabase = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "externalConnection":
				// The connection case first steps from the property name onto its value, for
				// example from "externalConnection" to the StartObject after it, before
				// ReadCompatibleObject; the other cases hand their helpers the reader still on the
				// property name.
				context.JsonTextReader.Read();
				this.ExternalConnection = (MExternalTableListConnection)JSONTools.ReadCompatibleObject(context, typeof(MExternalTableListConnection));
				return true;
			case "tables":
				ListTools<MLocalizedLabel>.ReadListInJsonElement(this.Tables, context, "table", typeof(MLocalizedLabel));
				return true;
			case "codesColumn":
				ListTools<MLocalizedLabel>.ReadListInJsonElement(this.CodesColumn, context, "codeColumn", typeof(MLocalizedLabel));
				return true;
			case "codesType":
				ListTools<MLocalizedLabel>.ReadListInJsonElement(this.CodesType, context, "codeType", typeof(MLocalizedLabel));
				return true;
			case "labelsColumn":
				ListTools<MLocalizedLabel>.ReadListInJsonElement(this.LabelsColumn, context, "labelColumn", typeof(MLocalizedLabel));
				return true;
			case "descriptionsColumn":
				ListTools<MLocalizedLabel>.ReadListInJsonElement(this.DescriptionsColumn, context, "descriptionColumn", typeof(MLocalizedLabel));
				return true;
			case "conditions":
				ListTools<MLocalizedDescription>.ReadListInJsonElement(this.Conditions, context, "condition", typeof(MLocalizedDescription));
				return true;
			case "useAscendingOrder":
				this.UseAscendingOrder = JSONTools.ReadMandatoryBoolInElement(context);
				return true;
			case "values":
				ListTools<MExternalTableListValueData>.ReadListInJsonElement(this.Values, context, "value", typeof(MExternalTableListValueData));
				return true;
			}
		}
	}
	
	#endregion
	#region MExternalTableListCreateData

	/// <summary>Create method for creating external list</summary>
	[System.Serializable()]
	public class MExternalTableListCreateData : MExternalTableListData {
		
		/// <summary>
		/// The base constructor runs first and calls the base's private hook; this line then runs
		/// this class's own hook.
		/// </summary>
		public MExternalTableListCreateData() {
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// All base members are copied by the base copy constructor; then Code is cloned like the
		/// connection, through a one-argument constructor of its runtime type found by Activator,
		/// with null kept as null.
		/// </summary>
		public MExternalTableListCreateData(MExternalTableListCreateData toCopy) : 
            base((MExternalTableListData) toCopy)
		{
			this.Code = (toCopy.Code != null ? (MCode) System.Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }) : null);
		}
		
		/// <summary>Clean the type, the object is like aa new created one</summary>
		public override void Initialize() {
			// Base members are handled first, then this class's own private hook runs.
			base.Initialize();
			InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields() {
		}		
		
		//---------------------------------------------------------------------------
		// Plain data members (types defined in IM)
		//---------------------------------------------------------------------------
		/// <summary>Code</summary>
		public MCode Code;
		
		/// <summary>Read from an XMLStream</summary>
		public override void ReadFromXML(DeserializationContext context) {
			//Start tag is oriented to skip children tag
			int level = context.XmlTextReader.Depth+1;
			// Same child loop as the base; because ReadFromXMLElem is virtual, the dispatch below
			// reaches this class's version, which tries the base tags first.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < level)
					break;
			}
		}
		
		protected override bool ReadFromXMLElem(DeserializationContext context) {
			// Base tags are tried first, so a base member name always wins; only when the base
			// returns false is "code" checked, and any other name is left for the caller to warn
			// about.
			if (base.ReadFromXMLElem(context))
				return true;
			string localElementName;
			localElementName = context.XmlTextReader.Name;
			switch (localElementName) {
			default:
				return false;
			case "code":
				// Code is read as any type compatible with MCode and cast back to MCode.
				this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
		}
		
		/// <summary>Write to an XMLStream</summary>
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			// Same as the base writer except for the default tag, this class's own name.
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else {
				context.XmlTextWriter.WriteStartElement("MExternalTableListCreateData");
			}
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		protected override void WriteToXMLElem(SerializationContext context) {
			// Base members come first and code last, so in both XML and JSON the code member
			// follows values.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}
		
		/// <summary>Write as an JSON element</summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType) {
			// Same bare object form as the base; the virtual WriteToJSONElem adds code after the
			// base members.
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Same named form as the base, with this class's name as the default property name.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else {
				context.JsonTextWriter.WritePropertyName("MExternalTableListCreateData");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		protected override void WriteToJSONElem(SerializationContext context) {
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
		}
		
		/// <summary>Read from a JSON stream</summary>
		public override void ReadFromJSON(DeserializationContext context) {
			//Read the element
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				// Same token loop as the base, with dispatch reaching this class's
				// ReadFromJSONElem.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		protected override bool ReadFromJSONElem(DeserializationContext context) {
			// The base returns false without moving the reader, so on a miss the reader still sits
			// on the property name when "code" is checked.
			if (base.ReadFromJSONElem(context))
				return true;
			string localElementName;
			localElementName = context.JsonTextReader.Value.ToString();
			switch (localElementName) {
			default:
				return false;
			case "code":
				// Steps onto the value of code before reading it, as the base does for the
				// connection.
				context.JsonTextReader.Read();
				this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			}
		}
	}
	
	#endregion
	#region MExternalTableListEntryData

	/// <summary>An external list entry</summary>
	[System.Serializable()]
	public class MExternalTableListEntryData : IMessage {
		
		/// <summary>
		/// Only the private hook runs; Code, Label and Description all start null.
		/// </summary>
		public MExternalTableListEntryData() {
			InitializeSpecificFields();
		}
		
		/// <summary>
		/// Code is cloned through Activator as in the other classes; the strings are copied by
		/// reference, which is enough since .NET strings are immutable.
		/// </summary>
		public MExternalTableListEntryData(MExternalTableListEntryData toCopy) {
			this.Code = (toCopy.Code != null ? (MCode) System.Activator.CreateInstance(toCopy.Code.GetType(), new object[] { toCopy.Code }) : null);
			this.Label = toCopy.Label;
			this.Description = toCopy.Description;
		}
		
		/// <summary>Clean the type, the object is like aa new created one</summary>
		public virtual void Initialize() {
			InitializeSpecificFields();
		}
		
		private void InitializeSpecificFields() {
		}		
		
		//---------------------------------------------------------------------------
		// Plain data members (types defined in IM)
		//---------------------------------------------------------------------------
		/// <summary>Code</summary>
		public MCode Code;
		/// <summary>Label</summary>
		public string Label;
		/// <summary>Description</summary>
		public string Description;
		
		/// <summary>Read from an XMLStream</summary>
		public virtual void ReadFromXML(DeserializationContext context) {
			//Start tag is oriented to skip children tag
			int level = context.XmlTextReader.Depth+1;
			// Same child loop as the list message: self-closing tags return at once, and the loop
			// ends at this element's end tag.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (true) {
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == level && context.XmlTextReader.NodeType == XmlNodeType.Element) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < level)
					break;
			}
		}
		
		/// <summary>
		/// Label is read with the mandatory string helper and Description with the optional one,
		/// matching the helpers WriteToXMLElem uses for them.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			string localElementName;
			localElementName = context.XmlTextReader.Name;
			switch (localElementName) {
			default:
				return false;
			case "code":
				this.Code = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "label":
				this.Label = XMLTools.ReadMandatoryStringInElement(context);
				return true;
			case "description":
				this.Description = XMLTools.ReadOptionalStringInElement(context);
				return true;
			}
		}
		
		/// <summary>Write to an XMLStream</summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			// Without an override the tag is this class's fixed name.
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			}
			else {
				context.XmlTextWriter.WriteStartElement("MExternalTableListEntryData");
			}
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}
		
		/// <summary>
		/// The order is code, label, description; the optional writer is used only for Description.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context) {
			XMLTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			XMLTools.WriteMandatoryStringInElement(Label, context, "label");
			XMLTools.WriteOptionalStringInElement(Description, context, "description");
		}
		
		/// <summary>Write as an JSON element</summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			// Bare object form, as used when an entry is an array item.
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Named form, for use only inside an enclosing object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			}
			else {
				context.JsonTextWriter.WritePropertyName("MExternalTableListEntryData");
			}
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType())) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		
		/// <summary>
		/// Same members and order as the XML writer, with the same mandatory and optional split.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context) {
			JSONTools.WriteMessageInElement(Code, context, "code", typeof(MCode));
			JSONTools.WriteMandatoryStringInElement(Label, context, "label");
			JSONTools.WriteOptionalStringInElement(Description, context, "description");
		}
		
		/// <summary>Read from a JSON stream</summary>
		public virtual void ReadFromJSON(DeserializationContext context) {
			//Read the element
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				// Same token loop as the other classes: unknown properties are skipped and the
				// loop ends at this object's EndObject.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				}
				context.JsonTextReader.Read();
			}
		}
		
		/// <summary>
		/// Only the code case steps onto the value before reading; the string cases hand their
		/// helpers the reader still on the property name.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			string localElementName;
			localElementName = context.JsonTextReader.Value.ToString();
			switch (localElementName) {
			default:
				return false;
			case "code":
				context.JsonTextReader.Read();
				this.Code = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
				return true;
			case "label":
				this.Label = JSONTools.ReadMandatoryStringInElement(context);
				return true;
			case "description":
				this.Description = JSONTools.ReadOptionalStringInElement(context);
				return true;
			}
		}
	}
	
	#endregion
}
