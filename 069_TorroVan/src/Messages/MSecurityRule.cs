using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System.Xml;

namespace TorroVan.Messages
{
	/// <summary xml:lang='en'>
	/// Embedded container for a security rule. <para/>
	/// Depending on 'resourceSelection' some fields must be filled in or must omitted. <para/> 
	/// Additional fields always must be omitted. <para/>  
	/// Missing fields that are necessary for a specific resource selection will be interpreted as empty.
	/// </summary>
	[Serializable]
	public class MSecurityRule : IMessage
	{
		/// <summary> All resources </summary>
		public static readonly int RESOURCESELECTION_ALL_RESOURCES = 0;
		/// <summary> All ADM * resources</summary>
		public static readonly int RESOURCESELECTION_ALL_ADMIN_RESOURCES = 1;
		/// <summary> Detailed ADM_* resource selection</summary>
		public static readonly int RESOURCESELECTION_ADMIN_RESOURCE = 2;
		/// <summary> All OBJ_* resources</summary>
		public static readonly int RESOURCESELECTION_OBJECT_RESOURCES = 3;
		/// <summary> All resources of Object Class. ObjectClass must be set. </summary>
		public static readonly int RESOURCESELECTION_OBJECT_CLASS_RESOURCES = 4;
		/// <summary> All resources of Object Type. ObjectType must be set. </summary>
		public static readonly int RESOURCESELECTION_OBJECT_TYPE_RESOURCES = 5;

		/// <summary> Databases }) </summary>
		public static readonly string RESOURCE_DATABASES = "ADM_DB";
		/// <summary> Spaces }) </summary>
		public static readonly string RESOURCE_SPACES = "ADM_SPA";
		/// <summary> Users }) </summary>
		public static readonly string RESOURCE_USERS = "ADM_USR";
		/// <summary> User’s index cards }) </summary>
		public static readonly string RESOURCE_USERS_INDEX_CARD = "ADM_UCARD";
		/// <summary> User groups }) </summary>
		public static readonly string RESOURCE_USER_GROUPS = "ADM_GRP";
		/// <summary> Access control lists }) </summary>
		public static readonly string RESOURCE_ACCESS_CONTROL_LISTS = "ADM_ACL";
		/// <summary> Model }) </summary>
		public static readonly string RESOURCE_INDEX_MODELS = "ADM_MDL";
		/// <summary> Authority lists }) </summary>
		public static readonly string RESOURCE_AUTHORITY_LISTS = "ADM_AUT";
		/// <summary> External table list }) </summary>
		public static readonly string RESOURCE_EXTERNAL_TABLE_LISTS = "ADM_EXT";
		/// <summary> Link categorys }) </summary>
		public static readonly string RESOURCE_LINK_CATEGORIES = "ADM_CAT";
		/// <summary> Object class }) </summary>
		public static readonly string RESOURCE_OBJECT_CLASSES = "ADM_OCL";
		/// <summary> Object type }) </summary>
		public static readonly string RESOURCE_OBJECT_TYPES = "ADM_OTY";
		/// <summary> Task type }) </summary>
		public static readonly string RESOURCE_TASK_TYPES = "ADM_TTY";
		/// <summary> Log }) </summary>
		public static readonly string RESOURCE_LOGS = "ADM_LOG";
		/// <summary> I.D. reservation }) </summary>
		public static readonly string RESOURCE_RESERVATIONS = "ADM_RES";
		/// <summary> Index create / Index drop }) </summary>
		public static readonly string RESOURCE_INDEXES = "ADM_IDX";
		/// <summary> Notification queue }) </summary>
		public static readonly string RESOURCE_NOTIFICATIONS = "ADM_NOT";
		/// <summary> Rendition jobs }) </summary>
		public static readonly string RESOURCE_RENDITIONS = "ADM_RND";
		/// <summary> Imports }) </summary>
		public static readonly string RESOURCE_IMPORTS = "ADM_IMP";
		/// <summary> Import batch }) </summary>
		public static readonly string RESOURCE_IMPORT_BATCHES = "ADM_BAT";
		/// <summary> Job }) </summary>
		public static readonly string RESOURCE_JOBS = "ADM_JOB";
		/// <summary> Barcode }) </summary>
		public static readonly string RESOURCE_BARCODES = "ADM_BC";
		/// <summary> Thesaurus }) </summary>
		public static readonly string RESOURCE_THESAURI = "ADM_THE";
		/// <summary> Retention definition }) </summary>
		public static readonly string RESOURCE_RETENTIONDEFINITION = "ADM_RD";
		/// <summary> Delegation definition }) </summary>
		public static readonly string RESOURCE_DELEGATIONDEFINITION = "ADM_DD";
		/// <summary> Delegation }) </summary>
		public static readonly string RESOURCE_DELEGATION = "ADM_DEL";
		/// <summary> Life cycle }) </summary>
		public static readonly string RESOURCE_LIFECYCLE = "ADM_LCY";
		/// <summary> Workflow }) </summary>
		public static readonly string RESOURCE_WORKFLOW = "ADM_WKF";

		/// <summary> Objects }) </summary>
		public static readonly string RESOURCE_OBJECTS = "OBJ";
		/// <summary> Download on objects }) </summary>
		public static readonly string RESOURCE_DOWNLOADS_ON_OBJECTS = "OBJ_DWL";
		/// <summary> Printing of objects }) </summary>
		public static readonly string RESOURCE_PRINTINGS_ON_OBJECTS = "OBJ_PRT";
		/// <summary> Index cards of objects }) </summary>
		public static readonly string RESOURCE_INDEX_CARDS_OF_OBJECTS = "OBJ_IDX";
		/// <summary> Acls on objects }) </summary>
		public static readonly string RESOURCE_ACLS_ON_OBJECTS = "OBJ_ACL";
		/// <summary> Links between objects }) </summary>
		public static readonly string RESOURCE_LINKS_BETWEEN_OBJECTS = "OBJ_LNK";
		/// <summary> Notifications on objects }) </summary>
		public static readonly string RESOURCE_NOTIFICATIONS_ON_OBJECTS = "OBJ_NTY";
		/// <summary> Notes on objects }) </summary>
		public static readonly string RESOURCE_NOTES_ON_OBJECTS = "OBJ_NOT";
		/// <summary> Tasks on objects }) </summary>
		public static readonly string RESOURCE_TASKS_ON_OBJECTS = "OBJ_TSK";
		/// <summary> Workflow tasks on objects }) </summary>
		public static readonly string RESOURCE_WORKFLOW_TASKS_ON_OBJECTS = "OBJ_WF_TSK";
		/// <summary> Versions of objects }) </summary>
		public static readonly string RESOURCE_VERSIONS_OF_OBJECTS = "OBJ_VER";
		/// <summary> Logs on objects }) </summary>
		public static readonly string RESOURCE_LOGS_ON_OBJECTS = "OBJ_LOG";
		/// <summary> Renditions on objects }) </summary>
		public static readonly string RESOURCE_RENDITIONS_ON_OBJECTS = "OBJ_RND";
		/// <summary> LTA transfers on objects }) </summary>
		public static readonly string RESOURCE_LTA_TRANSFER = "OBJ_LTA";

		/// <summary> List of all expected values for {@link #resource} </summary>
		public static readonly string[] ALL_RESOURCE = new string[] { RESOURCE_DATABASES, RESOURCE_SPACES, RESOURCE_USERS, RESOURCE_USERS_INDEX_CARD, RESOURCE_USER_GROUPS, RESOURCE_ACCESS_CONTROL_LISTS, RESOURCE_INDEX_MODELS, RESOURCE_AUTHORITY_LISTS, RESOURCE_EXTERNAL_TABLE_LISTS, RESOURCE_LINK_CATEGORIES, RESOURCE_OBJECT_CLASSES, RESOURCE_OBJECT_TYPES, RESOURCE_TASK_TYPES, RESOURCE_LOGS, RESOURCE_RESERVATIONS, RESOURCE_INDEXES, RESOURCE_NOTIFICATIONS, RESOURCE_RENDITIONS, RESOURCE_IMPORTS, RESOURCE_IMPORT_BATCHES, RESOURCE_JOBS, RESOURCE_BARCODES, RESOURCE_THESAURI, RESOURCE_RETENTIONDEFINITION, RESOURCE_DELEGATIONDEFINITION, RESOURCE_DELEGATION, RESOURCE_LIFECYCLE, RESOURCE_WORKFLOW, RESOURCE_OBJECTS, RESOURCE_DOWNLOADS_ON_OBJECTS, RESOURCE_PRINTINGS_ON_OBJECTS, RESOURCE_INDEX_CARDS_OF_OBJECTS, RESOURCE_ACLS_ON_OBJECTS, RESOURCE_LINKS_BETWEEN_OBJECTS, RESOURCE_NOTIFICATIONS_ON_OBJECTS, RESOURCE_NOTES_ON_OBJECTS, RESOURCE_TASKS_ON_OBJECTS, RESOURCE_WORKFLOW_TASKS_ON_OBJECTS, RESOURCE_VERSIONS_OF_OBJECTS, RESOURCE_LOGS_ON_OBJECTS, RESOURCE_RENDITIONS_ON_OBJECTS, RESOURCE_LTA_TRANSFER };

		/// <summary xml:lang="en">Defines by what way the target resources are selected. 0 for All resources, 1 for All ADM_* resources, 2 for a Detailed ADM_* resource selection, 3 for All OBJ_* resources, 4 for all resources of Object Class and 5 for all resources of Object Type</summary>
		public int ResourceSelection;	// int
		/// <summary xml:lang="en">ADM_* or OBJ_* resource that this security rule pertains to. One of DATABASES, SPACES, USERS, USER-S_INDEX_CARD, USER_GROUPS, ACCESS_CONTROL_LISTS, INDEX_MODELS, AUTHORITY_LISTS, EXTERNAL_TABLE_LISTS, LINK_CATEGORIES, OBJECT_CLASSES, OBJECT_TYPES, TASK_TYPES, LOGS, RESERVATIONS, INDEXES, NOTIFICATIONS, RENDITIONS, IMPORTS, IMPORT_BATCHES, JOBS, BARCODES, THESAURI, RETENTIONDEFINITION, DELEGATIONDEFINITION, DELEGATION, LIFECYCLE, WORKFLOW, OBJECTS, DOWNLOADS_ON_OBJECTS, PRINTINGS_ON_OBJECTS, INDEX_CARDS_OF_OBJECTS, ACLS_ON_OBJECTS, LINKS_BETWEEN_OBJECTS, NOTIFICATIONS_ON_OBJECTS, NOTES_ON_OBJECTS, TASKS_ON_OBJECTS, WORKFLOW_TASKS_ON_OBJECTS, VERSIONS_OF_OBJECTS, LOGS_ON_OBJECTS, RENDITIONS_ON_OBJECTS, LTA_TRANSFER</summary>
		public string Resource;	// enum
		/// <summary xml:lang="en">
		/// <para>Unique identifier of the object class.</para>
		/// <para>This environment has specialized configurations, depending on whether you are in Core (mono ObjectClass) or Max (several ObjectClasses and ObjectTypes).</para>
		/// </summary> 
		public MCode ObjectClass;
		/// <summary xml:lang="en">
		/// <para>Unique identifier of the object type.</para>
		/// <para>This environment has specialized configurations, depending on whether you are in Core (mono ObjectClass) or Max (several ObjectClasses and ObjectTypes).</para>
		/// </summary> 
		public MCode ObjectType;
		/// <summary xml:lang="en">Structure of the access permissions to an administration resource or to an object resource</summary>
		public MPermission CreatePermission;
		/// <summary xml:lang="en">Structure of the access permissions to an administration resource or to an object resource</summary>
		public MPermission ReadPermission;
		/// <summary xml:lang="en">Structure of the access permissions to an administration resource or to an object resource</summary>
		public MPermission UpdatePermission;
		/// <summary xml:lang="en">Structure of the access permissions to an administration resource or to an object resource</summary>
		public MPermission DeletePermission;
		/// <summary xml:lang="en">Structure of the access permissions to an administration resource or to an object resource</summary>
		public MPermission MovePermission;
		/// <summary xml:lang="en">Structure of the access permissions to an administration resource or to an object resource</summary>
		public MPermission ExecutePermission;

		/// <summary>
		/// This constructor initializes all the attributes to their default values.
		/// </summary>
		public MSecurityRule()
		{
			// InitializeSpecificFields is private and has no body, so a new rule keeps the
			// language defaults. ResourceSelection is 0, which equals
			// RESOURCESELECTION_ALL_RESOURCES, and every string and message field is null.
			InitializeSpecificFields();
		}

		/// <summary>
		/// This constructor initializes all the attributes from a given instance
		/// </summary>
		/// <param name="toCopy">This instance is read and its attributes are recursively copied.</param>
		public MSecurityRule(MSecurityRule toCopy)
		{
			// Value fields are assigned directly. Each nested message is rebuilt through the
			// constructor of its runtime type that takes an instance of that type, so the copy
			// shares no mutable message with the source.
			ResourceSelection = toCopy.ResourceSelection;
			Resource = toCopy.Resource;
			// Activator picks the runtime type's constructor that accepts the source object. A
			// subclass without such a constructor makes the copy throw. A null field stays null.
			ObjectClass = toCopy.ObjectClass != null ? (MCode) Activator.CreateInstance(toCopy.ObjectClass.GetType(), new object[] {toCopy.ObjectClass}) : null;
			ObjectType = toCopy.ObjectType != null ? (MCode) Activator.CreateInstance(toCopy.ObjectType.GetType(), new object[] {toCopy.ObjectType}) : null;
			CreatePermission = toCopy.CreatePermission != null ? (MPermission) Activator.CreateInstance(toCopy.CreatePermission.GetType(), new object[] {toCopy.CreatePermission}) : null;
			ReadPermission = toCopy.ReadPermission != null ? (MPermission) Activator.CreateInstance(toCopy.ReadPermission.GetType(), new object[] {toCopy.ReadPermission}) : null;
			UpdatePermission = toCopy.UpdatePermission != null ? (MPermission) Activator.CreateInstance(toCopy.UpdatePermission.GetType(), new object[] {toCopy.UpdatePermission}) : null;
			DeletePermission = toCopy.DeletePermission != null ? (MPermission) Activator.CreateInstance(toCopy.DeletePermission.GetType(), new object[] {toCopy.DeletePermission}) : null;
			MovePermission = toCopy.MovePermission != null ? (MPermission) Activator.CreateInstance(toCopy.MovePermission.GetType(), new object[] {toCopy.MovePermission}) : null;
			ExecutePermission = toCopy.ExecutePermission != null ? (MPermission) Activator.CreateInstance(toCopy.ExecutePermission.GetType(), new object[] {toCopy.ExecutePermission}) : null;
		}

		/// <summary>
		/// This method initializes all the attributes of the message
		/// </summary>
		public virtual void Initialize()
		{
			// This is virtual so that subclasses can reset their own fields after calling this
			// one. In the subclass, the base part runs first.
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields()
		{
		}

		/// <summary>
		/// This method reads the message and its attributes from an XML parser
		/// </summary>
		/// <param name="context">Provides the XML parser along with the parsing context.</param>
		public virtual void ReadFromXML(DeserializationContext context)
		{
			// Fields are direct children, one level below the current element. For example, a rule
			// element at depth 1 has its fields at depth 2, and its end tag at depth 1 stops the
			// loop.
			int subtreeLevel = context.XmlTextReader.Depth + 1;
			// A self-closing element has no children and no end tag. Without this return, the loop
			// would consume the parent's following nodes.
			if (context.XmlTextReader.IsEmptyElement)
				return;

			// This runs until the reader comes back to this element's depth, which is its end tag.
			// At the end of input the depth becomes 0, which also breaks the loop.
			while (true)
			{
				context.XmlTextReader.Read();
				// Only elements at exactly the child level are dispatched. Text, whitespace and
				// everything nested inside a field, including unknown tags, are passed over as the
				// loop keeps reading.
				if (context.XmlTextReader.Depth == subtreeLevel && context.XmlTextReader.NodeType == XmlNodeType.Element)
				{
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unknown tag produces only a warning, and reading continues with the next
					// sibling. This means extra fields from a newer peer are tolerated.
					if (!ReadFromXMLElem(context))
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					context.ErrorBag.PopContext();
				}
				else if (context.XmlTextReader.Depth < subtreeLevel)
				{
					break;
				}
			}
		}

		/// <summary>
		/// This method tries to read an XML element. If the name of the element is unknown, nothing is read and false is returned.
		/// </summary>
		/// <param name="context">Provides the XML parser along with the parsing context.</param>
		/// <returns>true if the element has been read. false otherwise.</returns>
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
		{
			// Names are matched case-sensitively and must equal the names the writers emit.
			switch (context.XmlTextReader.Name)
			{
				case "resourceSelection": 
					// ResourceSelection is not range-checked. Any integer read here is stored,
					// even outside 0 to 5.
					ResourceSelection = XMLTools.ReadMandatoryIntInElement(context);
					return true;

				case "resource": 
					// Resource is optional. It is not checked against ALL_RESOURCE or against
					// ResourceSelection, so a value such as "ADM_DB" may coexist with selection 3.
					Resource = XMLTools.ReadOptionalStringInElement(context);
					return true;

				case "objectClass":
					// The embedded element may carry an sdstype attribute naming a subclass. The
					// helper is given MCode as the expected base type.
					ObjectClass = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "objectType":
					ObjectType = (MCode) XMLTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "createPermission":
					CreatePermission = (MPermission) XMLTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "readPermission":
					ReadPermission = (MPermission) XMLTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "updatePermission":
					UpdatePermission = (MPermission) XMLTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "deletePermission":
					DeletePermission = (MPermission) XMLTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "movePermission":
					MovePermission = (MPermission) XMLTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "executePermission":
					ExecutePermission = (MPermission) XMLTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;
			}
			// Returning false lets a subclass try its own fields. It also lets the caller record
			// the tag as unknown.
			return false;
		}

		/// <summary>
		/// This method serializes the message and its attributes to an XML writer
		/// </summary>
		/// <param name="context">Provide the XML writer along with the serialization context.</param>
		/// <param name='rootTagOverride'>Null.</param>
		/// <param name='defaultType'>A value if <code>!defaultType.Equals(getClass())</code>, null otherwise.</param>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			if (rootTagOverride != null)
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			else
				context.XmlTextWriter.WriteStartElement("MSecurityRule");

			// The type name is emitted only when the runtime class differs from the type the
			// reader will expect. For example, a MAccessControlListEntryData written where an
			// MSecurityRule is expected gets sdstype="MAccessControlListEntryData".
			if (defaultType != null && (!defaultType.Equals(GetType())))
				context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);

			// Subclasses override the field writer rather than this method. This keeps the start
			// tag and the end tag balanced for every subclass.
			WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// This method serializes the message attributes to an XML writer
		/// </summary>
		/// <param name="context">Provide the XML writer along with the serialization context.</param>
		protected virtual void WriteToXMLElem(SerializationContext context)
		{
			// ResourceSelection is written even when it holds the default 0. A reader therefore
			// always sees an explicit selection.
			XMLTools.WriteMandatoryIntInElement(ResourceSelection, context, "resourceSelection");
			// Resource and the nested messages go through the optional and message helpers, which
			// are given the field value even when it is null.
			XMLTools.WriteOptionalStringInElement(Resource, context, "resource");
			XMLTools.WriteMessageInElement(ObjectClass, context, "objectClass", typeof (MCode));
			XMLTools.WriteMessageInElement(ObjectType, context, "objectType", typeof (MCode));
			XMLTools.WriteMessageInElement(CreatePermission, context, "createPermission", typeof (MPermission));
			XMLTools.WriteMessageInElement(ReadPermission, context, "readPermission", typeof (MPermission));
			XMLTools.WriteMessageInElement(UpdatePermission, context, "updatePermission", typeof (MPermission));
			XMLTools.WriteMessageInElement(DeletePermission, context, "deletePermission", typeof (MPermission));
			XMLTools.WriteMessageInElement(MovePermission, context, "movePermission", typeof (MPermission));
			XMLTools.WriteMessageInElement(ExecutePermission, context, "executePermission", typeof (MPermission));
		}

		/// <summary>
		/// This method serializes the message and its attributes to a JSON Writer
		/// </summary>
		/// <param name="context">Provide the JSON Writer along with the serialization context.</param>
		/// <param name='defaultType'>defaultType A value if <code>!defaultType.Equals(getClass())</code>, null otherwise.</param>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
		{
			// This overload opens an anonymous object, for use as an array element or as a
			// property value whose name the caller has already written.
			context.JsonTextWriter.WriteStartObject();
			// This is the same rule as for XML: the type name goes in only when it differs from
			// the expected type, so a reader can choose the subclass.
			if (defaultType != null && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// This method serializes the message and its attributes to a JSON Writer with a name in parameter
		/// </summary>
		/// <param name="context">Provide the JSON Writer along with the serialization context.</param>
		/// <param name='rootTagOverride'>Null.</param>
		/// <param name='defaultType'>defaultType A value if <code>!defaultType.Equals(getClass())</code>, null otherwise.</param>
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
		{
			// The property name is written before the object, so the writer must be positioned
			// inside an enclosing object.
			if (rootTagOverride != null)
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			else
				context.JsonTextWriter.WritePropertyName("MSecurityRule");

			context.JsonTextWriter.WriteStartObject();
			if (defaultType != null && (!defaultType.Equals(GetType())))
			{
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(GetType().Name);
			}

			// The fields are written by the virtual method, so a subclass's extra fields land
			// inside the same object as the base fields.
			WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// This method serializes the message attributes to a JSON Writer
		/// </summary>
		/// <param name="context">Provide the JSON Writer along with the serialization context.</param>
		protected virtual void WriteToJSONElem(SerializationContext context)
		{
			// The field order matches the XML writer. Readers do not depend on this order.
			JSONTools.WriteMandatoryIntInElement(ResourceSelection, context, "resourceSelection");
			JSONTools.WriteOptionalStringInElement(Resource, context, "resource");
			JSONTools.WriteMessageInElement(ObjectClass, context, "objectClass", typeof (MCode));
			JSONTools.WriteMessageInElement(ObjectType, context, "objectType", typeof (MCode));
			JSONTools.WriteMessageInElement(CreatePermission, context, "createPermission", typeof (MPermission));
			JSONTools.WriteMessageInElement(ReadPermission, context, "readPermission", typeof (MPermission));
			JSONTools.WriteMessageInElement(UpdatePermission, context, "updatePermission", typeof (MPermission));
			JSONTools.WriteMessageInElement(DeletePermission, context, "deletePermission", typeof (MPermission));
			JSONTools.WriteMessageInElement(MovePermission, context, "movePermission", typeof (MPermission));
			JSONTools.WriteMessageInElement(ExecutePermission, context, "executePermission", typeof (MPermission));
		}

		/// <summary>
		/// This method reads the message and its attributes from a JSON Reader
		/// </summary>
		/// <param name="context">Provides the Json Reader along with the parsing context.</param>
		public virtual void ReadFromJSON(DeserializationContext context)
		{
			// This expects the reader to be inside the object already. The loop ends on the
			// object's closing token, which the caller then steps past.
			while (context.JsonTextReader.TokenType != JsonToken.EndObject)
			{
				// Tokens other than property names, such as the opening brace, are stepped over.
				// An unknown property has its whole value skipped, so nested content is not
				// mistaken for fields.
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName)
					if (!ReadFromJSONElem(context))
						context.JsonTextReader.Skip();

				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// This method tries to read an JSON element. If the name of the element is unknown, nothing is read and false is returned.
		/// </summary>
		/// <param name="context">Provides the Json Reader along with the parsing context.</param>
		/// <returns>true if the element has been read. false otherwise.</returns>
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
		{
			// The reader is on a PropertyName token here, so Value holds the name being matched.
			switch (context.JsonTextReader.Value.ToString())
			{
				case "resourceSelection": 
					// Scalar fields are read without advancing first. The int and string helpers
					// must move onto the value themselves.
					ResourceSelection = JSONTools.ReadMandatoryIntInElement(context);
					return true;

				case "resource": 
					Resource = JSONTools.ReadOptionalStringInElement(context);
					return true;

				case "objectClass":
					// Message fields first move from the property name onto the value's start
					// token, which is what the object reader expects.
					context.JsonTextReader.Read();
					ObjectClass = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "objectType":
					context.JsonTextReader.Read();
					ObjectType = (MCode) JSONTools.ReadCompatibleObject(context, typeof (MCode));
					return true;

				case "createPermission":
					context.JsonTextReader.Read();
					CreatePermission = (MPermission) JSONTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "readPermission":
					context.JsonTextReader.Read();
					ReadPermission = (MPermission) JSONTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "updatePermission":
					context.JsonTextReader.Read();
					UpdatePermission = (MPermission) JSONTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "deletePermission":
					context.JsonTextReader.Read();
					DeletePermission = (MPermission) JSONTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "movePermission":
					context.JsonTextReader.Read();
					MovePermission = (MPermission) JSONTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;

				case "executePermission":
					context.JsonTextReader.Read();
					ExecutePermission = (MPermission) JSONTools.ReadCompatibleObject(context, typeof (MPermission));
					return true;
			}
			// Returning false makes ReadFromJSON skip this property's value. A subclass tries its
			// own names only after this method returns false.
			return false;
		}
	} // class
} // namespace
