/*
 * Holds one task record: its identifiers, the object it concerns, assigned users and groups,
 * supervisors, creation and completion data, state and a type string. It converts this record to
 * and from XML and JSON. Each write goes through a public entry that opens the element or object,
 * then a protected Elem method that emits every field. A subclass adds fields by overriding the
 * Elem methods and calling base. Reading loops over child elements or properties and hands each
 * name to a switch that returns false for names it does not know. A copy constructor clones the
 * reference fields by their runtime type.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using ZalmeZa.Tools;

using TorroVan.LowLevel;

namespace TorroVan.Messages
{
	/// <summary>
	/// The read, write and initialize methods are all virtual, so a subclass such as
	/// MWFTaskDispatch can extend the field set while reusing this class's fields.
	/// </summary>
	[Serializable()]

	public class MWFTask : TorroVan.LowLevel.IMessage
	{
		/// <summary>
		/// Any identifier field may be null; the copy constructor keeps null as null.
		/// </summary>
		public
		MCode Id;
		public
		MCode GraphId;
		public
		MCode ExecutionId;
		public
		MCode NodeId;
		public
		MCode NodeTokenId;
		public
		MCode ObjectId;
		public
		MDCObjectInfo ObjectInfo;
		/// <summary>
		/// The four id lists start empty rather than null. The writers iterate them directly, so
		/// they must stay non-null and hold no null element.
		/// </summary>
		public
		IList<MCode> UserIds = new List<MCode>();
		public
		IList<MCode> GroupIds = new List<MCode>();
		/// <summary>
		/// This date is non-nullable, so an unset value stays default(DateTime) and is still
		/// emitted by the mandatory date writer.
		/// </summary>
		public
		System.DateTime CreationDate;
		/// <summary>
		/// Null means the date is absent; this date and CompletionDate go through the optional date
		/// reader and writer.
		/// </summary>
		public
		System.DateTime? AcceptationDate;
		public
		System.DateTime? CompletionDate;
		public
		MCode CompletionUser;
		public
		IList<MCode> Supervisors = new List<MCode>();
		public
		IList<MCode> SupervisorsGroups = new List<MCode>();
		public
		MState State;
		public
		string Type;

		// Default constructor
		public MWFTask()
		{
			// Runs this class's own private hook, which has an empty body. Base constructors run
			// first, so a subclass constructor runs its own hook after this one.
			InitializeSpecificFields();
		}
		// Copy constructor
		public MWFTask(MWFTask toCopy)
		{
			// Each reference field is cloned by calling the constructor of its runtime type that
			// takes an instance of that type, so a subclass of MCode stays that subclass in the
			// copy. Activator.CreateInstance throws MissingMethodException if no such constructor
			// exists.
			Id = (toCopy.Id != null) ? (MCode)System.Activator.CreateInstance(toCopy.Id.GetType(), toCopy.Id) : null;
			GraphId = (toCopy.GraphId != null) ? (MCode)System.Activator.CreateInstance(toCopy.GraphId.GetType(), toCopy.GraphId) : null;
			ExecutionId = (toCopy.ExecutionId != null) ? (MCode)System.Activator.CreateInstance(toCopy.ExecutionId.GetType(), toCopy.ExecutionId) : null;
			NodeId = (toCopy.NodeId != null) ? (MCode)System.Activator.CreateInstance(toCopy.NodeId.GetType(), toCopy.NodeId) : null;
			NodeTokenId = (toCopy.NodeTokenId != null) ? (MCode)System.Activator.CreateInstance(toCopy.NodeTokenId.GetType(), toCopy.NodeTokenId) : null;
			ObjectId = (toCopy.ObjectId != null) ? (MCode)System.Activator.CreateInstance(toCopy.ObjectId.GetType(), toCopy.ObjectId) : null;
			ObjectInfo = (toCopy.ObjectInfo != null) ? (MDCObjectInfo)System.Activator.CreateInstance(toCopy.ObjectInfo.GetType(), toCopy.ObjectInfo) : null;
			// The lists are new List instances, so adding to or removing from the copy leaves the
			// source's lists unchanged, but the MCode elements themselves are shared with the
			// source.
			UserIds = new List<MCode>(toCopy.UserIds);
			GroupIds = new List<MCode>(toCopy.GroupIds);
			// DateTime and nullable DateTime are value types and the Type string is immutable, so
			// plain assignment gives an independent copy.
			CreationDate = toCopy.CreationDate;
			AcceptationDate = toCopy.AcceptationDate;
			CompletionDate = toCopy.CompletionDate;
			CompletionUser = (toCopy.CompletionUser != null) ? (MCode)System.Activator.CreateInstance(toCopy.CompletionUser.GetType(), toCopy.CompletionUser) : null;
			Supervisors = new List<MCode>(toCopy.Supervisors);
			SupervisorsGroups = new List<MCode>(toCopy.SupervisorsGroups);
			State = (toCopy.State != null) ? (MState)System.Activator.CreateInstance(toCopy.State.GetType(), toCopy.State) : null;
			Type = toCopy.Type;
		}

		/// <summary>
		/// Here this only runs the empty hook; MWFTaskDispatch overrides it to call base first,
		/// then its own hook.
		/// </summary>
		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Private and non-virtual, so each class in the hierarchy keeps a separate hook that
		/// overriding cannot replace.
		/// </summary>
		private void InitializeSpecificFields()
		{
		}

		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Direct children sit one level below the current element. For example, if this start
			// tag is at depth 2, fields are read at depth 3, and the loop stops at the first node
			// at depth 2 or less, which is this element's end tag.
			var inputCurrentDepth = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag, so reading on would walk into
			// the parent's following siblings.
			if (context.XmlTextReader.IsEmptyElement)
				return;
			while (context.XmlTextReader.Read())
			{
				// Nodes deeper than the child level, such as the content of an unknown tag, fail
				// this test and are passed over without being handled.
				if (context.XmlTextReader.Depth == inputCurrentDepth && context.XmlTextReader.NodeType == System.Xml.XmlNodeType.Element)
				{
					// The tag name is pushed so any warning recorded while reading it carries that
					// name, and it is popped after each tag so the context stack stays balanced.
					context.ErrorBag.PushContext( context.XmlTextReader.Name );
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < inputCurrentDepth)
					break;
			}
		}

		/// <summary>
		/// Returns true when the current element's name matches one of this class's fields and that
		/// field has been read. Matching is by exact, case-sensitive name, so the order of tags
		/// does not matter. Subclasses call this first and try their own names only when it returns
		/// false.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			switch(context.XmlTextReader.Name)
			{
				case "id":
					this.Id = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "graphId":
					this.GraphId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "executionId":
					this.ExecutionId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "nodeId":
					this.NodeId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "nodeTokenId":
					this.NodeTokenId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectId":
					this.ObjectId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectInfo":
					this.ObjectInfo = (MDCObjectInfo)XMLTools.ReadCompatibleObject(context, typeof(MDCObjectInfo));
					return true;
				case "userIds":
					// The existing list object is handed to the list reader to fill, together with
					// the tag name used for each item.
					ListTools<MCode>.ReadListInElement(this.UserIds, context, "userId", typeof(MCode));
					return true;
				case "groupIds":
					ListTools<MCode>.ReadListInElement(this.GroupIds, context, "groupId", typeof(MCode));
					return true;
				case "creationDate":
					this.CreationDate = XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "acceptationDate":
					this.AcceptationDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "completionDate":
					this.CompletionDate = XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "completionUser":
					this.CompletionUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "supervisors":
					ListTools<MCode>.ReadListInElement(this.Supervisors, context, "supervisor", typeof(MCode));
					return true;
				case "supervisorsGroups":
					ListTools<MCode>.ReadListInElement(this.SupervisorsGroups, context, "supervisorsGroup", typeof(MCode));
					return true;
				case "state":
					this.State = (MState)XMLTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "type":
					this.Type = XMLTools.ReadMandatoryStringInElement(context);
					return true;
			}
			return false;
		}


		/// <summary>
		/// Opens the element under the override name or the class name, then writes the fields and
		/// closes it. When the caller gives an expected type and the runtime type differs, an
		/// sdstype attribute with the runtime type's short name is added. For example, an
		/// MWFTaskDispatch written where typeof(MWFTask) is expected gets sdstype MWFTaskDispatch;
		/// an MWFTask gets no attribute.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFTask");

			if (defaultType != null && !defaultType.Equals(this.GetType()))
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);

			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// Output order differs from declaration order, because the lists come before the dates.
		/// The reader matches by name, so this order carries no meaning when reading back.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			XMLTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
			XMLTools.WriteMessageInElement(this.GraphId, context, "graphId", typeof(MCode));
			XMLTools.WriteMessageInElement(this.ExecutionId, context, "executionId", typeof(MCode));
			XMLTools.WriteMessageInElement(this.NodeId, context, "nodeId", typeof(MCode));
			XMLTools.WriteMessageInElement(this.NodeTokenId, context, "nodeTokenId", typeof(MCode));
			XMLTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
			XMLTools.WriteMessageInElement(this.ObjectInfo, context, "objectInfo", typeof(MDCObjectInfo));
			// List wrappers are written even when empty. Each item is written through its own
			// WriteToXML under the item tag, so a null item would throw.
			context.XmlTextWriter.WriteStartElement("userIds");
			foreach(var elem in this.UserIds)
				elem.WriteToXML(context, "userId", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("groupIds");
			foreach(var elem in this.GroupIds)
				elem.WriteToXML(context, "groupId", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("supervisors");
			foreach(var elem in this.Supervisors)
				elem.WriteToXML(context, "supervisor", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("supervisorsGroups");
			foreach(var elem in this.SupervisorsGroups)
				elem.WriteToXML(context, "supervisorsGroup", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
			XMLTools.WriteOptionalDateTimeInElement(this.AcceptationDate, context, "acceptationDate");
			XMLTools.WriteOptionalDateTimeInElement(this.CompletionDate, context, "completionDate");
			XMLTools.WriteMessageInElement(this.CompletionUser, context, "completionUser", typeof(MCode));
			XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
			XMLTools.WriteMandatoryStringInElement(this.Type, context, "type");
		}


		/// <summary>
		/// Writes this task as an unnamed object, as needed for an array entry; the list items
		/// below are written through this overload.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Writes a property name before the object, so the writer must already be inside an
		/// enclosing JSON object.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFTask");
			context.JsonTextWriter.WriteStartObject();

			if (defaultType != null && !defaultType.Equals(this.GetType()))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// Mirrors WriteToXMLElem field for field and in the same order, with each list written as
		/// a JSON array.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			JSONTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
			JSONTools.WriteMessageInElement(this.GraphId, context, "graphId", typeof(MCode));
			JSONTools.WriteMessageInElement(this.ExecutionId, context, "executionId", typeof(MCode));
			JSONTools.WriteMessageInElement(this.NodeId, context, "nodeId", typeof(MCode));
			JSONTools.WriteMessageInElement(this.NodeTokenId, context, "nodeTokenId", typeof(MCode));
			JSONTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
			JSONTools.WriteMessageInElement(this.ObjectInfo, context, "objectInfo", typeof(MDCObjectInfo));
			context.JsonTextWriter.WritePropertyName("userIds");
			context.JsonTextWriter.WriteStartArray();
			foreach(var item in this.UserIds)
				item.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("groupIds");
			context.JsonTextWriter.WriteStartArray();
			foreach(var item in this.GroupIds)
				item.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("supervisors");
			context.JsonTextWriter.WriteStartArray();
			foreach(var item in this.Supervisors)
				item.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("supervisorsGroups");
			context.JsonTextWriter.WriteStartArray();
			foreach(var item in this.SupervisorsGroups)
				item.WriteToJSON(context, typeof(MCode));
			context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
			JSONTools.WriteOptionalDateTimeInElement(this.AcceptationDate, context, "acceptationDate");
			JSONTools.WriteOptionalDateTimeInElement(this.CompletionDate, context, "completionDate");
			JSONTools.WriteMessageInElement(this.CompletionUser, context, "completionUser", typeof(MCode));
			JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
			JSONTools.WriteMandatoryStringInElement(this.Type, context, "type");
		}


		/// <summary>
		/// Expects the reader on the StartObject token or inside the object, and leaves it on
		/// EndObject. An unknown property's value is skipped, so the next Read lands on the
		/// following property. Read returning false means the input has ended, which also stops the
		/// loop.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();
				if (!context.JsonTextReader.Read())
					break;
			}
		}

		/// <summary>
		/// On a PropertyName token, Value is the property name. For single-object fields the reader
		/// is advanced onto the value before ReadCompatibleObject runs; the list, date and string
		/// helpers are instead handed the reader while it is still on the property name.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			switch(context.JsonTextReader.Value.ToString())
			{
				case "id":
					context.JsonTextReader.Read();
					this.Id = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "graphId":
					context.JsonTextReader.Read();
					this.GraphId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "executionId":
					context.JsonTextReader.Read();
					this.ExecutionId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "nodeId":
					context.JsonTextReader.Read();
					this.NodeId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "nodeTokenId":
					context.JsonTextReader.Read();
					this.NodeTokenId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectId":
					context.JsonTextReader.Read();
					this.ObjectId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "objectInfo":
					context.JsonTextReader.Read();
					this.ObjectInfo = (MDCObjectInfo)JSONTools.ReadCompatibleObject(context, typeof(MDCObjectInfo));
					return true;
				case "userIds":
					ListTools<MCode>.ReadListInJsonElement(this.UserIds, context, "userId", typeof(MCode));
					return true;
				case "groupIds":
					ListTools<MCode>.ReadListInJsonElement(this.GroupIds, context, "groupId", typeof(MCode));
					return true;
				case "creationDate":
					this.CreationDate = JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				case "acceptationDate":
					this.AcceptationDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "completionDate":
					this.CompletionDate = JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				case "completionUser":
					context.JsonTextReader.Read();
					this.CompletionUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				case "supervisors":
					ListTools<MCode>.ReadListInJsonElement(this.Supervisors, context, "supervisor", typeof(MCode));
					return true;
				case "supervisorsGroups":
					ListTools<MCode>.ReadListInJsonElement(this.SupervisorsGroups, context, "supervisorsGroup", typeof(MCode));
					return true;
				case "state":
					context.JsonTextReader.Read();
					this.State = (MState)JSONTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				case "type":
					this.Type = JSONTools.ReadMandatoryStringInElement(context);
					return true;
			}
			return false;
		}
	}

} // Namespace TorroVan.Messages
