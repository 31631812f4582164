using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;

namespace TorroVan.Messages
{
	/// <summary>
	/// Message MWFTaskSearchCriteria.
	/// </summary>
	[Serializable]
	public class MWFTaskSearchCriteria : MSearchCriteria
	{
		#region field declarations
		/**
		** Tasks will be sorted on TASKID
		** type : MCode
		** stdfieldname : TASKID
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public MCode GraphName;  // @original-source WebService
		/**
		** Tasks will be restricted to those in the given node
		** type : MCode
		** stdfieldname : NODETOKENID
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public MCode NodeTokenId;  // @original-source WebService
		/**
		** Tasks will be restricted to those in the given process execution
		** type : MCode
		** stdfieldname : EXECID
		** stdclassname : VWNEXTTASKWITHLATESTEXECID
		** isstate : false
		**/
		public MCode ExecutionId;  // @original-source WebService
		/**
		** Can all tasks done by a user or team
		** type : MCode
		** stdfieldname : CANBEDONEBY
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public MCode CanBeDoneBy;  // @original-source WebService
		/**
		** Task restricted to a user or a team.
		** type : MCode
		** stdfieldname : OPERATOR
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public MCode Operator;  // @original-source WebService
		/**
		** Task will be restricted to cases where of the users supervise or is supervised by the supplied user
		** type : MCode
		** stdfieldname : OPERATOR
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public MCode SupervisedBy;  // @original-source WebService
		/**
		** Returns tasks that have an execution associated with them started by the specified user
		** type : MCode
		** stdfieldname : OPERATOR
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public MCode RunningExecutionStartedBy;  // @original-source WebService
		/**
		** Minimum for the field for restricting the time range this structure covers
		** type : DateTime
		** stdfieldname : DTCREATE
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public DateTime? MinCreateDate;  // @original-source Model
		/**
		** Maximum for the field for restricting the time range this structure covers
		**
		** type : DateTime
		** stdfieldname : DTCREATE
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public DateTime? MaxCreateDate;  // @original-source Model
		/**
		** Minimum for the field for restricting the time range this structure covers
		**
		** type : DateTime
		** stdfieldname : DTCOMPLETION
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public DateTime? MinEndDate;  // @original-source Model
		/**
		** Maximum for the field for restricting the time range this structure covers
		**
		** type : DateTime
		** stdfieldname : DTCOMPLETION
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public DateTime? MaxEndDate;  // @original-source Model
		/// <summary>
		/// The lists start non-null so that the XML and JSON writers can enumerate them without
		/// null checks. A null assigned here would make those writers throw.
		/// </summary>
		public IList<MCode> ObjectIds = new List<MCode>();  // @original-source Model
		public IList<MCode> ObjectTypes = new List<MCode>();  // @original-source Model
		public IList<MDCObjectSearchFilterOnField> ObjectFieldFilters = new List<MDCObjectSearchFilterOnField>();  // @original-source Model
		public IList<MDCObjectSortOption> ObjectSortOptions = new List<MDCObjectSortOption>();  // @original-source Model
		/**
		** The type of events for which no notifcation should be sent
		** type : MCode
		** stdfieldname : NOALERTREASON
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public string NoNotificationForType;  // @original-source Model
		/**
		** Identifies a user for which no notification should be sent.
		**
		** type : MCode
		** stdfieldname : OPERATOR
		** stdclassname : vwnexttask
		** isstate : false
		**/
		public MCode NoNotificationForUser;  // @original-source Model
		/**
		** The MWFTask will be restricted to tasks active in the supplied process node, relative to the task current node.
		** type : MCode
		** stdfieldname : OWNERID
		** stdclassname : VWNEXTTASK
		** isstate : false
		**/
		public MCode Node;  // @original-source WebService
		#endregion

		#region constructors/init
		/// <summary>
		/// Default constructor with no param.
		/// </summary>
		public MWFTaskSearchCriteria() : base()
		{
			// The constructor and Initialize share this hook, so fields added to it get the same
			// defaults in both paths.
			InitializeSpecificFields();
		}
		/// <summary>
		/// copy constructor
		/// </summary>
		public MWFTaskSearchCriteria(MWFTaskSearchCriteria toCopy) : base(toCopy)
		{
			// Creating the copy from the runtime type keeps a subclass of MCode as that subclass
			// rather than cutting it down to MCode. The runtime type must have a public
			// constructor that accepts the instance, or Activator throws MissingMethodException. A
			// null source field stays null.
			GraphName = toCopy.GraphName != null ? (MCode)Activator.CreateInstance(toCopy.GraphName.GetType(), toCopy.GraphName) : null;
			NodeTokenId = toCopy.NodeTokenId != null ? (MCode)Activator.CreateInstance(toCopy.NodeTokenId.GetType(), toCopy.NodeTokenId) : null;
			ExecutionId = toCopy.ExecutionId != null ? (MCode)Activator.CreateInstance(toCopy.ExecutionId.GetType(), toCopy.ExecutionId) : null;
			CanBeDoneBy = toCopy.CanBeDoneBy != null ? (MCode)Activator.CreateInstance(toCopy.CanBeDoneBy.GetType(), toCopy.CanBeDoneBy) : null;
			Operator = toCopy.Operator != null ? (MCode)Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator) : null;
			SupervisedBy = toCopy.SupervisedBy != null ? (MCode)Activator.CreateInstance(toCopy.SupervisedBy.GetType(), toCopy.SupervisedBy) : null;
			RunningExecutionStartedBy = toCopy.RunningExecutionStartedBy != null ? (MCode)Activator.CreateInstance(toCopy.RunningExecutionStartedBy.GetType(), toCopy.RunningExecutionStartedBy) : null;
			// Nullable DateTime is a value type, so assignment is already an independent copy.
			MinCreateDate = toCopy.MinCreateDate;
			MaxCreateDate = toCopy.MaxCreateDate;
			MinEndDate = toCopy.MinEndDate;
			MaxEndDate = toCopy.MaxEndDate;
			// The lists are new, so adding to or removing from one instance does not affect the
			// other. The elements themselves are the same references in both copies.
			ObjectIds = new List<MCode>(toCopy.ObjectIds);
			ObjectTypes = new List<MCode>(toCopy.ObjectTypes);
			ObjectFieldFilters = new List<MDCObjectSearchFilterOnField>(toCopy.ObjectFieldFilters);
			ObjectSortOptions = new List<MDCObjectSortOption>(toCopy.ObjectSortOptions);
			NoNotificationForType = toCopy.NoNotificationForType;
			NoNotificationForUser = toCopy.NoNotificationForUser != null ? (MCode)Activator.CreateInstance(toCopy.NoNotificationForUser.GetType(), toCopy.NoNotificationForUser) : null;
			Node = toCopy.Node != null ? (MCode)Activator.CreateInstance(toCopy.Node.GetType(), toCopy.Node) : null;
		}
		public override void Initialize()
		{
			// Base state is reset before the fields specific to this class.
			base.Initialize();
			InitializeSpecificFields();
		}
		private void InitializeSpecificFields()
		{
		}
		#endregion

		#region XML import methods

		/// <summary>
		/// This method reads all child elements for one element of this type
		/// </summary>
		/// <param name="context"></param>
		public override void ReadFromXML(DeserializationContext context)
		{
			// Direct children of this element sit one level deeper than the start tag. Only nodes
			// at exactly that depth are dispatched, so nested content read by the field readers is
			// never mistaken for a field of this class.
			var currentDepth = context.XmlTextReader.Depth + 1;  // expected depth of direct childs
			// element is NULL, e.g. <messageElem  xsi:nil="true" /> : nothing to do
			if (context.XmlTextReader.IsEmptyElement)
			{
				// An empty element such as xsi:nil has no end tag. Reading past it would pull in
				// the next sibling as if it were a child, so it is left with all fields at their
				// defaults.
				return;
			}
			// /!\ must not return from the while
			while (true)
			{
				// Each pass advances one node. The loop ends only when the reader climbs back
				// above child depth, which is the end tag of this element. Leaving the loop any
				// other way would leave the reader partway through the element, and the caller
				// would resume at the wrong node.
				context.XmlTextReader.Read();
				if (context.XmlTextReader.Depth == currentDepth)
				{
					if (context.XmlTextReader.NodeType == XmlNodeType.Element)
					{
						context.ErrorBag.PushContext(context.XmlTextReader.Name);
						// An unrecognised child is recorded as a warning under its tag name, and
						// reading goes on with the next node.
						if (!ReadFromXMLElem(context))
							context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read"); // IGNORING
						context.ErrorBag.PopContext();
					}
				}
				else if (context.XmlTextReader.Depth < currentDepth)
					break;
			}
		}
		/// <summary>
		/// to be complete
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		protected override bool ReadFromXMLElem(DeserializationContext context)
		{
			// open questioning : if the cas element is not for the good class, what do we should...
			//    and if the a field is not known what do we should : ignore
			if (base.ReadFromXMLElem(context)) return true;
			// Tag names must match, exactly and case-sensitively, the names used in
			// WriteToXMLElem. Because dispatch is by name, elements can arrive in any order.
			switch (context.XmlTextReader.Name)
			{
				case "graphName":
					GraphName = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "nodeTokenId":
					NodeTokenId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "executionId":
					ExecutionId = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "canBeDoneBy":
					CanBeDoneBy = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "operator":
					Operator = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "supervisedBy":
					SupervisedBy = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "runningExecutionStartedBy":
					RunningExecutionStartedBy = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "minCreateDate":
					MinCreateDate = XMLTools.ReadOptionalDateTimeInElement(context);
					break;
				case "maxCreateDate":
					MaxCreateDate = XMLTools.ReadOptionalDateTimeInElement(context);
					break;
				case "minEndDate":
					MinEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
					break;
				case "maxEndDate":
					MaxEndDate = XMLTools.ReadOptionalDateTimeInElement(context);
					break;
				case "objectIds":
					ListTools<MCode>.ReadListInElement(ObjectIds, context, "objectId", typeof(MCode));
					break;
				case "objectTypes":
					ListTools<MCode>.ReadListInElement(ObjectTypes, context, "objectType", typeof(MCode));
					break;
				case "objectFieldFilters":
					ListTools<MDCObjectSearchFilterOnField>.ReadListInElement(ObjectFieldFilters, context, "objectFieldFilter", typeof(MDCObjectSearchFilterOnField));
					break;
				case "objectSortOptions":
					// Sort option entries use the item tag "objectType". The writer uses the same
					// tag, and the two must change together.
					ListTools<MDCObjectSortOption>.ReadListInElement(ObjectSortOptions, context, "objectType", typeof(MDCObjectSortOption));
					break;
				case "noNotificationForType":
					NoNotificationForType = XMLTools.ReadOptionalStringInElement(context);
					break;
				case "noNotificationForUser":
					NoNotificationForUser = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "node":
					Node = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default:
					// Returning false tells the caller that this tag belongs to neither this class
					// nor its base, so the caller handles it as unknown.
					return false;
			}
			return true;
		}
		#endregion

		#region XML export methods
		public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// A caller-supplied tag replaces the class name, so the same data can be nested under
			// a field name.
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MWFTaskSearchCriteria");
			// create a type attribute if this message type is not the same compared to a eventual default type
			if (defaultType != null)
				if (!defaultType.Equals(this.GetType()))
					context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			// The subtype attribute has to be written before any child element, because XML
			// attributes can only follow a start tag.
			WriteToXMLElem(context);  // @UP
			context.XmlTextWriter.WriteEndElement();
		}
		protected override void WriteToXMLElem(SerializationContext context)
		{
			// Base class fields are written first. Readers match by name, so this order is a
			// convention and not something reading depends on.
			base.WriteToXMLElem(context);
			XMLTools.WriteMessageInElement(GraphName, context, "graphName", typeof(MCode));
			XMLTools.WriteMessageInElement(NodeTokenId, context, "nodeTokenId", typeof(MCode));
			XMLTools.WriteMessageInElement(ExecutionId, context, "executionId", typeof(MCode));
			XMLTools.WriteMessageInElement(CanBeDoneBy, context, "canBeDoneBy", typeof(MCode));
			XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
			XMLTools.WriteMessageInElement(SupervisedBy, context, "supervisedBy", typeof(MCode));
			XMLTools.WriteMessageInElement(RunningExecutionStartedBy, context, "runningExecutionStartedBy", typeof(MCode));
			XMLTools.WriteOptionalDateTimeInElement(MinCreateDate, context, "minCreateDate");
			XMLTools.WriteOptionalDateTimeInElement(MaxCreateDate, context, "maxCreateDate");
			XMLTools.WriteOptionalDateTimeInElement(MinEndDate, context, "minEndDate");
			XMLTools.WriteOptionalDateTimeInElement(MaxEndDate, context, "maxEndDate");
			// Collections are always written, even when empty, as a wrapper element with one child
			// per item. An empty list therefore produces an empty wrapper rather than no element
			// at all.
			context.XmlTextWriter.WriteStartElement("objectIds");
            foreach (var xitem in ObjectIds)
                xitem.WriteToXML(context, "objectId", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("objectTypes");
            foreach (var xitem in ObjectTypes)
                xitem.WriteToXML(context, "objectType", typeof(MCode));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("objectFieldFilters");
            foreach (var xitem in ObjectFieldFilters)
                xitem.WriteToXML(context, "objectFieldFilter", typeof(MDCObjectSearchFilterOnField));
			context.XmlTextWriter.WriteEndElement();
			context.XmlTextWriter.WriteStartElement("objectSortOptions");
            foreach (var xitem in ObjectSortOptions)
                xitem.WriteToXML(context, "objectType", typeof(MDCObjectSortOption));
			context.XmlTextWriter.WriteEndElement();
			XMLTools.WriteOptionalStringInElement(NoNotificationForType, context, "noNotificationForType");
			XMLTools.WriteMessageInElement(NoNotificationForUser, context, "noNotificationForUser", typeof(MCode));
			XMLTools.WriteMessageInElement(Node, context, "node", typeof(MCode));
		}
		#endregion

		#region JSON export methods
		/// <summary>
		/// This overload writes an unnamed object, as needed for an array item or a root value. The
		/// overload below first writes a property name.
		/// </summary>
		public override void WriteToJSON(SerializationContext context, Type defaultType)
		{
			context.JsonTextWriter.WriteStartObject();
			// create a type attribute if this message type is not the same compared to a eventual default type
			if (defaultType != null)
				if (!defaultType.Equals(this.GetType()))
				{
					// "sdstype" is emitted only when the runtime type differs from the type the
					// receiver expects, so that it can build the matching subclass.
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(this.GetType().Name);
				}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MWFTaskSearchCriteria");
			context.JsonTextWriter.WriteStartObject();
			// create a type attribute if this message type is not the same compared to a eventual default type
			if (defaultType != null)
				if (!defaultType.Equals(this.GetType()))
				{
					context.JsonTextWriter.WritePropertyName("sdstype");
					context.JsonTextWriter.WriteValue(this.GetType().Name);
				}
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}
		protected override void WriteToJSONElem(SerializationContext context)
		{
			base.WriteToJSONElem(context);
			JSONTools.WriteMessageInElement(GraphName, context, "graphName", typeof(MCode));
			JSONTools.WriteMessageInElement(NodeTokenId, context, "nodeTokenId", typeof(MCode));
			JSONTools.WriteMessageInElement(ExecutionId, context, "executionId", typeof(MCode));
			JSONTools.WriteMessageInElement(CanBeDoneBy, context, "canBeDoneBy", typeof(MCode));
			JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
			JSONTools.WriteMessageInElement(SupervisedBy, context, "supervisedBy", typeof(MCode));
			JSONTools.WriteMessageInElement(RunningExecutionStartedBy, context, "runningExecutionStartedBy", typeof(MCode));
			JSONTools.WriteOptionalDateTimeInElement(MinCreateDate, context, "minCreateDate");
			JSONTools.WriteOptionalDateTimeInElement(MaxCreateDate, context, "maxCreateDate");
			JSONTools.WriteOptionalDateTimeInElement(MinEndDate, context, "minEndDate");
			JSONTools.WriteOptionalDateTimeInElement(MaxEndDate, context, "maxEndDate");
			// Each list is written as a named array, and an empty list produces "[]". Items are
			// written unnamed through the single-argument overload.
			context.JsonTextWriter.WritePropertyName("objectIds");
			context.JsonTextWriter.WriteStartArray();
            foreach (var jitem in ObjectIds)
                jitem.WriteToJSON(context, typeof(MCode));
            context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("objectTypes");
			context.JsonTextWriter.WriteStartArray();
            foreach (var jitem in ObjectTypes)
                jitem.WriteToJSON(context, typeof(MCode));
            context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("objectFieldFilters");
			context.JsonTextWriter.WriteStartArray();
            foreach (var jitem in ObjectFieldFilters)
                jitem.WriteToJSON(context, typeof(MDCObjectSearchFilterOnField));
            context.JsonTextWriter.WriteEndArray();
			context.JsonTextWriter.WritePropertyName("objectSortOptions");
			context.JsonTextWriter.WriteStartArray();
            foreach (var jitem in ObjectSortOptions)
                jitem.WriteToJSON(context, typeof(MDCObjectSortOption));
            context.JsonTextWriter.WriteEndArray();
			JSONTools.WriteOptionalStringInElement(NoNotificationForType, context, "noNotificationForType");
			JSONTools.WriteMessageInElement(NoNotificationForUser, context, "noNotificationForUser", typeof(MCode));
			JSONTools.WriteMessageInElement(Node, context, "node", typeof(MCode));
		}
		#endregion

		#region JSON import methods

		/// <summary>
		/// This method reads all child elements for one element of this type
		/// </summary>
		/// <param name="context"></param>
		public override void ReadFromJSON(DeserializationContext context)
		{
			// The reader is expected to be inside the object. The loop stops on its closing brace,
			// and only property-name tokens are dispatched.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip(); // IGNORING
				context.JsonTextReader.Read();
			}
		}
		/// <summary>
		/// to be complete
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		protected override Boolean ReadFromJSONElem(DeserializationContext context)
		{
			// open questioning : if the cas element is not for the good class, what do we should...
			//    and if the a field is not known what do we should : ignore
			if (base.ReadFromJSONElem(context)) return true;
			// Value holds the property name here, because the dispatch loop only calls this method
			// on PropertyName tokens.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "graphName":
					// For message-typed fields the reader is first moved from the property name
					// onto the value. The date, string and list helpers below are called while
					// still on the property name, so any advancing they need is left to them.
					context.JsonTextReader.Read();
					GraphName = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "nodeTokenId":
					context.JsonTextReader.Read();
					NodeTokenId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "executionId":
					context.JsonTextReader.Read();
					ExecutionId = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "canBeDoneBy":
					context.JsonTextReader.Read();
					CanBeDoneBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "operator":
					context.JsonTextReader.Read();
					Operator = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "supervisedBy":
					context.JsonTextReader.Read();
					SupervisedBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "runningExecutionStartedBy":
					context.JsonTextReader.Read();
					RunningExecutionStartedBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "minCreateDate":
					MinCreateDate = JSONTools.ReadOptionalDateTimeInElement(context);
					break;
				case "maxCreateDate":
					MaxCreateDate = JSONTools.ReadOptionalDateTimeInElement(context);
					break;
				case "minEndDate":
					MinEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
					break;
				case "maxEndDate":
					MaxEndDate = JSONTools.ReadOptionalDateTimeInElement(context);
					break;
				case "objectIds":
					ListTools<MCode>.ReadListInJsonElement(ObjectIds, context, "objectId", typeof(MCode));
					break;
				case "objectTypes":
					ListTools<MCode>.ReadListInJsonElement(ObjectTypes, context, "objectType", typeof(MCode));
					break;
				case "objectFieldFilters":
					ListTools<MDCObjectSearchFilterOnField>.ReadListInJsonElement(ObjectFieldFilters, context, "objectFieldFilter", typeof(MDCObjectSearchFilterOnField));
					break;
				case "objectSortOptions":
					// The item name "objectType" matches the one passed to the XML reader and
					// writer for sort options.
					ListTools<MDCObjectSortOption>.ReadListInJsonElement(ObjectSortOptions, context, "objectType", typeof(MDCObjectSortOption));
					break;
				case "noNotificationForType":
					NoNotificationForType = JSONTools.ReadOptionalStringInElement(context);
					break;
				case "noNotificationForUser":
					context.JsonTextReader.Read();
					NoNotificationForUser = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				case "node":
					context.JsonTextReader.Read();
					Node = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
					break;
				default:
					// Returning false makes ReadFromJSON skip the value of the unrecognised
					// property.
					return false;
			}
			return true;
		}
		#endregion

		#region value constants
		/// <summary>
		/// These are the allowed codes for NoNotificationForType, and ALL_NONOTIFICATIONFORTYPE
		/// lists them all for checking or enumerating.
		/// </summary>
		public static readonly string NONOTIFICATIONFORTYPE_CREATED = "C";
		public static readonly string NONOTIFICATIONFORTYPE_ACCEPTED = "A";
		public static readonly string NONOTIFICATIONFORTYPE_CANCELED = "X";
		public static readonly string NONOTIFICATIONFORTYPE_COMPLETED = "F";
		public static readonly string[] ALL_NONOTIFICATIONFORTYPE = new string[] { 
			NONOTIFICATIONFORTYPE_CREATED, 
			NONOTIFICATIONFORTYPE_ACCEPTED, 
			NONOTIFICATIONFORTYPE_CANCELED, 
			NONOTIFICATIONFORTYPE_COMPLETED, 
 };
		/// <summary>
		/// These are the allowed sort column codes, and ALL_SORTING_SORTCOLUMN lists every one of
		/// them.
		/// </summary>
		public const string SORTING_SORTCOLUMN_TASK_ID = "ID";
		public const string SORTING_SORTCOLUMN_STATE = "STATE";
		public const string SORTING_SORTCOLUMN_CREATION_DATE = "CREATEDATE";
		public const string SORTING_SORTCOLUMN_ACCPETATION_DATE = "ACCDATE";
		public const string SORTING_SORTCOLUMN_COMPLETION_DATE = "COMPLDATE";
		public const string SORTING_SORTCOLUMN_COMPLETION_USER = "COMPLUSER";
		public const string SORTING_SORTCOLUMN_EXECUTION_ID = "EXECID";
		public String[] ALL_SORTING_SORTCOLUMN = {
			SORTING_SORTCOLUMN_TASK_ID,
			SORTING_SORTCOLUMN_STATE,
			SORTING_SORTCOLUMN_CREATION_DATE,
			SORTING_SORTCOLUMN_ACCPETATION_DATE,
			SORTING_SORTCOLUMN_COMPLETION_DATE,
			SORTING_SORTCOLUMN_COMPLETION_USER,
			SORTING_SORTCOLUMN_EXECUTION_ID,
		}; 
		#endregion
	}
}
