/*
 * Client-side stubs that turn typed method calls into remote operations on a Connection, grouped
 * under four remote service names: Task, TaskComment, TaskType and Theme. Each method packs its
 * arguments into three parallel arrays (wire parameter names, declared message types and message
 * values). It passes them, with a service name and an operation name, to the connection's
 * CallSingle, CallList or CallNone. For CallSingle and CallList the method first creates an empty
 * result object or list, hands it in, and returns that same instance afterwards, so the connection
 * fills it in place. Two Theme methods instead call SendGet with a REST path template and return
 * whatever it gives back. The classes hold no state of their own; every call works only through
 * the Connection the caller supplies.
 */
using System;
using TorroVan.LowLevel;

namespace TorroVan.Services.API
{

	/// <summary>
	/// Static wrappers for the "Task" service. Each method's operation string is its own name in
	/// lower camel case, for example Search becomes "search" and ActivateInopportuneTasks becomes
	/// "activateInopportuneTasks"; that string, not the C# name, selects the remote operation.
	/// </summary>
	public class Task
	{
		/// <summary>
		/// Private so the class cannot be instantiated; every member is static and takes the
		/// Connection as its last argument.
		/// </summary>
		private Task()
		{
		}

		public static TorroVan.Messages.MCode Create(TorroVan.Messages.MTaskCreateData definition, Connection connection)
		{
			// The result is created empty before the call and passed as the last argument, so the
			// caller always gets a non-null MCode holding whatever the connection wrote into it.
			var __result = new TorroVan.Messages.MCode();
			// The three arrays are matched by index: "definition" is the name sent,
			// MTaskCreateData its declared type and definition its value, so any added parameter
			// needs an entry at the same position in all three. The leading false matches every
			// call in this file that sends no "objid" and expects a result; calls with "objid" or
			// with no result pass true.
			connection.CallSingle(false,
				"Task",
				"create",
				new String[] { "definition" },
				new Type[] { typeof(TorroVan.Messages.MTaskCreateData) },
				new IMessage[] { definition },
			  __result);
			return __result;
		}

		/// <summary>
		/// Returns an MInteger, while CountTasksOfTypeWithOpportunityDate below returns an MLong;
		/// the result type of each call is fixed only by the empty object created before it.
		/// </summary>
		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MTaskSearchCriteria criteria, Connection connection)
		{
			var __result = new TorroVan.Messages.MInteger();
			connection.CallSingle(false,
				"Task",
				"count",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MLong CountTasksOfTypeWithOpportunityDate(TorroVan.Messages.MCode taskTypeCode, Connection connection)
		{
			var __result = new TorroVan.Messages.MLong();
			// The type code is sent under the name "taskTypeCode" with declared type MCode; the
			// count comes back through the MLong passed in.
			connection.CallSingle(false,
				"Task",
				"countTasksOfTypeWithOpportunityDate",
				new String[] { "taskTypeCode" },
				new Type[] { typeof(TorroVan.Messages.MCode) },
				new IMessage[] { taskTypeCode },
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MTaskInfo> Search(TorroVan.Messages.MTaskSearchCriteria criteria, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MTaskInfo>();
			// CallList adds MTaskInfo entries to the given List, which is returned as IList; if
			// the connection adds nothing, the caller receives an empty list, not null.
			connection.CallList(false,
				"Task",
				"search",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		/// <summary>
		/// Sends the same MTaskSearchCriteria as Search and Count, but under "searchFullInfo", and
		/// its list is typed for MTaskFullInfo instead of MTaskInfo.
		/// </summary>
		public static System.Collections.Generic.IList<TorroVan.Messages.MTaskFullInfo> SearchFullInfo(TorroVan.Messages.MTaskSearchCriteria criteria, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MTaskFullInfo>();
			connection.CallList(false,
				"Task",
				"searchFullInfo",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MTaskInfo Load(TorroVan.Messages.MCode instance, Connection connection)
		{
			var __result = new TorroVan.Messages.MTaskInfo();
			// The code is sent under the wire name "instance"; TaskComment.Load sends its code as
			// "code" instead.
			connection.CallSingle(false,
				"Task",
				"load",
				new String[] { "instance" },
				new Type[] { typeof(TorroVan.Messages.MCode) },
				new IMessage[] { instance },
			  __result);
			return __result;
		}

		public static void ActivateInopportuneTasks(Connection connection)
		{
			// Empty name, type and value arrays mean the operation takes no arguments, and
			// CallNone receives no result object, so the method returns nothing. The flag is true,
			// as for every CallNone in this file.
			connection.CallNone(true,
				"Task",
				"activateInopportuneTasks",
				new string[] {},
				new Type[] {},
				new IMessage[] {});
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchTypesOfTaskToDoForCurrentUser(TorroVan.Messages.MSearchPaging paging, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MCode>();
			// The paging argument is an MSearchPaging, and the list comes back filled with MCode
			// entries rather than info messages.
			connection.CallList(false,
				"Task",
				"searchTypesOfTaskToDoForCurrentUser",
				new String[] { "paging" },
				new Type[] { typeof(TorroVan.Messages.MSearchPaging) },
				new IMessage[] { paging },
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchTypesOfTaskToMonitorForCurrentUser(TorroVan.Messages.MSearchPaging paging, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MCode>();
			// Same shape as SearchTypesOfTaskToDoForCurrentUser; only the operation string
			// differs.
			connection.CallList(false,
				"Task",
				"searchTypesOfTaskToMonitorForCurrentUser",
				new String[] { "paging" },
				new Type[] { typeof(TorroVan.Messages.MSearchPaging) },
				new IMessage[] { paging },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MCode GetTransferBasketForReject(TorroVan.Messages.MCode taskCode, Connection connection)
		{
			var __result = new TorroVan.Messages.MCode();
			// One MCode in, one MCode out through CallSingle; GetTransferBasketForFinish below
			// differs only in its operation string.
			connection.CallSingle(false,
				"Task",
				"getTransferBasketForReject",
				new String[] { "taskCode" },
				new Type[] { typeof(TorroVan.Messages.MCode) },
				new IMessage[] { taskCode },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MCode GetTransferBasketForFinish(TorroVan.Messages.MCode taskCode, Connection connection)
		{
			var __result = new TorroVan.Messages.MCode();
			connection.CallSingle(false,
				"Task",
				"getTransferBasketForFinish",
				new String[] { "taskCode" },
				new Type[] { typeof(TorroVan.Messages.MCode) },
				new IMessage[] { taskCode },
			  __result);
			return __result;
		}

		public static void MarkNotify(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode user, TorroVan.Messages.MCode type, Connection connection)
		{
			// The C# parameter tmpthisinstance is sent under the wire name "objid", as in every
			// method here that takes it; the remote side sees only the strings in the name array.
			// Values must stay in the order objid, user, type to line up with the names and types.
			connection.CallNone(true,
				"Task",
				"markNotify",
				new string[] { "objid",  "user",  "type" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MCode)},
				new IMessage[] { tmpthisinstance,  user,  type});
		}

		public static void Accept(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskData data, Connection connection)
		{
			// Accept, Progress, Unassign, Archive and Cancel share this shape: objid plus an
			// MTaskData, no result, flag true. They differ only in the operation string.
			connection.CallNone(true,
				"Task",
				"accept",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Progress(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskData data, Connection connection)
		{
			connection.CallNone(true,
				"Task",
				"progress",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Reassign(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskData data, TorroVan.Messages.MCode newUser, Connection connection)
		{
			// Adds newUser as a third entry after objid and data; the position of newUser must
			// match in all three arrays.
			connection.CallNone(true,
				"Task",
				"reassign",
				new string[] { "objid",  "data",  "newUser" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskData),  typeof(TorroVan.Messages.MCode)},
				new IMessage[] { tmpthisinstance,  data,  newUser});
		}

		public static void Unassign(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskData data, Connection connection)
		{
			connection.CallNone(true,
				"Task",
				"unassign",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Reject(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskMoveData data, Connection connection)
		{
			// Reject, Finish and Transfer send an MTaskMoveData as "data" instead of the MTaskData
			// used by Accept or Cancel.
			connection.CallNone(true,
				"Task",
				"reject",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskMoveData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MCode> Split(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskSplitData splitData, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MCode>();
			// Passes true like the objid-based CallNone calls, yet also expects a result: CallList
			// fills the list with MCode entries.
			connection.CallList(true,
				"Task",
				"split",
				new String[] { "objid",  "splitData" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskSplitData)},
				new IMessage[] { tmpthisinstance,  splitData},
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MCode> Diffuse(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskDiffusionData diffusionData, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MCode>();
			// Same shape as Split, with an MTaskDiffusionData sent under the name "diffusionData".
			connection.CallList(true,
				"Task",
				"diffuse",
				new String[] { "objid",  "diffusionData" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskDiffusionData)},
				new IMessage[] { tmpthisinstance,  diffusionData},
			  __result);
			return __result;
		}

		public static void Finish(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskMoveData data, Connection connection)
		{
			connection.CallNone(true,
				"Task",
				"finish",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskMoveData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Archive(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskData data, Connection connection)
		{
			connection.CallNone(true,
				"Task",
				"archive",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Cancel(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskData data, Connection connection)
		{
			connection.CallNone(true,
				"Task",
				"cancel",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, Connection connection)
		{
			// Sends only the objid; no data message accompanies the delete.
			connection.CallNone(true,
				"Task",
				"delete",
				new string[] { "objid" },
				new Type[] { typeof(TorroVan.Messages.MCode)},
				new IMessage[] { tmpthisinstance});
		}

		public static void Transfer(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskMoveData data, Connection connection)
		{
			// Uses MTaskMoveData like Reject and Finish, under the operation string "transfer".
			connection.CallNone(true,
				"Task",
				"transfer",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskMoveData)},
				new IMessage[] { tmpthisinstance,  data});
		}
	}

	/// <summary>
	/// Wrappers for the "TaskComment" service, built on the same Connection calls and flag pattern
	/// as Task.
	/// </summary>
	public class TaskComment
	{
		private TaskComment()
		{
		}

		public static TorroVan.Messages.MCode Create(TorroVan.Messages.MTaskCommentData comment, Connection connection)
		{
			// The comment data goes out as "comment" and the result comes back as an MCode filled
			// by the connection.
			var __result = new TorroVan.Messages.MCode();
			connection.CallSingle(false,
				"TaskComment",
				"create",
				new String[] { "comment" },
				new Type[] { typeof(TorroVan.Messages.MTaskCommentData) },
				new IMessage[] { comment },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MTaskCommentSearchCriteria criteria, Connection connection)
		{
			var __result = new TorroVan.Messages.MInteger();
			// Counts with an MTaskCommentSearchCriteria; Search below takes the same criteria type
			// and returns MTaskCommentInfo entries.
			connection.CallSingle(false,
				"TaskComment",
				"count",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskCommentSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MTaskCommentInfo> Search(TorroVan.Messages.MTaskCommentSearchCriteria criteria, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MTaskCommentInfo>();
			connection.CallList(false,
				"TaskComment",
				"search",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskCommentSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MTaskCommentInfo Load(TorroVan.Messages.MCode code, Connection connection)
		{
			var __result = new TorroVan.Messages.MTaskCommentInfo();
			// Unlike Task.Load and TaskType.Load, the code is sent under the wire name "code".
			connection.CallSingle(false,
				"TaskComment",
				"load",
				new String[] { "code" },
				new Type[] { typeof(TorroVan.Messages.MCode) },
				new IMessage[] { code },
			  __result);
			return __result;
		}

		public static void Update(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskCommentData data, Connection connection)
		{
			// Takes objid plus MTaskCommentData, the same data type that Create sends as
			// "comment".
			connection.CallNone(true,
				"TaskComment",
				"update",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskCommentData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true,
				"TaskComment",
				"delete",
				new string[] { "objid" },
				new Type[] { typeof(TorroVan.Messages.MCode)},
				new IMessage[] { tmpthisinstance});
		}
	}

	/// <summary>
	/// Wrappers for the "TaskType" service. Searching is split into SearchInfo, which returns
	/// MTaskTypeInfo entries, and SearchCode, which returns only MCode entries; both take the same
	/// MTaskTypeSearchCriteria.
	/// </summary>
	public class TaskType
	{
		private TaskType()
		{
		}

		public static TorroVan.Messages.MCode Create(TorroVan.Messages.MTaskTypeCreateData definition, Connection connection)
		{
			var __result = new TorroVan.Messages.MCode();
			// Creation takes an MTaskTypeCreateData, while Update below takes an MTaskTypeData;
			// the two are separate message types.
			connection.CallSingle(false,
				"TaskType",
				"create",
				new String[] { "definition" },
				new Type[] { typeof(TorroVan.Messages.MTaskTypeCreateData) },
				new IMessage[] { definition },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MTaskTypeSearchCriteria criteria, Connection connection)
		{
			var __result = new TorroVan.Messages.MInteger();
			connection.CallSingle(false,
				"TaskType",
				"count",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskTypeSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MTaskTypeInfo> SearchInfo(TorroVan.Messages.MTaskTypeSearchCriteria criteria, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MTaskTypeInfo>();
			// The list holds MTaskTypeInfo, the same type Load returns for a single code.
			connection.CallList(false,
				"TaskType",
				"searchInfo",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskTypeSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchCode(TorroVan.Messages.MTaskTypeSearchCriteria criteria, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MCode>();
			// Same criteria as SearchInfo and Count, but the filled list holds only MCode entries.
			connection.CallList(false,
				"TaskType",
				"searchCode",
				new String[] { "criteria" },
				new Type[] { typeof(TorroVan.Messages.MTaskTypeSearchCriteria) },
				new IMessage[] { criteria },
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MTaskTypeInfo Load(TorroVan.Messages.MCode instance, Connection connection)
		{
			var __result = new TorroVan.Messages.MTaskTypeInfo();
			connection.CallSingle(false,
				"TaskType",
				"load",
				new String[] { "instance" },
				new Type[] { typeof(TorroVan.Messages.MCode) },
				new IMessage[] { instance },
			  __result);
			return __result;
		}

		public static void Update(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MTaskTypeData data, Connection connection)
		{
			// objid plus MTaskTypeData, no result, flag true.
			connection.CallNone(true,
				"TaskType",
				"update",
				new string[] { "objid",  "data" },
				new Type[] { typeof(TorroVan.Messages.MCode),  typeof(TorroVan.Messages.MTaskTypeData)},
				new IMessage[] { tmpthisinstance,  data});
		}

		public static void Desactivate(TorroVan.Messages.MCode tmpthisinstance, Connection connection)
		{
			// Sends only objid under the operation string "desactivate"; because this string names
			// the remote operation, renaming the C# method does not change it.
			connection.CallNone(true,
				"TaskType",
				"desactivate",
				new string[] { "objid" },
				new Type[] { typeof(TorroVan.Messages.MCode)},
				new IMessage[] { tmpthisinstance});
		}

		public static void Reactivate(TorroVan.Messages.MCode tmpthisinstance, Connection connection)
		{
			// Sends only objid, like Desactivate, under "reactivate".
			connection.CallNone(true,
				"TaskType",
				"reactivate",
				new string[] { "objid" },
				new Type[] { typeof(TorroVan.Messages.MCode)},
				new IMessage[] { tmpthisinstance});
		}

		public static void Delete(TorroVan.Messages.MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true,
				"TaskType",
				"delete",
				new string[] { "objid" },
				new Type[] { typeof(TorroVan.Messages.MCode)},
				new IMessage[] { tmpthisinstance});
		}
	}

	/// <summary>
	/// Wrappers for the "Theme" service. Most use the same RPC-style Connection calls as the
	/// classes above; SearchImages and DownloadImage use SendGet with REST paths instead.
	/// </summary>
	public class Theme
	{
		private Theme()
		{
		}

		public static TorroVan.Messages.MDatabaseThemeConfiguration LoadThemeConfiguration(Connection connection)
		{
			var __result = new TorroVan.Messages.MDatabaseThemeConfiguration();
			// No arguments are sent; the connection fills the new MDatabaseThemeConfiguration.
			connection.CallSingle(false,
				"Theme",
				"loadThemeConfiguration",
				new string[] {},
				new Type[] {},
				new IMessage[] {},
			  __result);
			return __result;
		}

		public static void SaveThemeConfiguration(TorroVan.Messages.MDatabaseThemeConfiguration themeConfiguration, Connection connection)
		{
			// Sends the same message type that LoadThemeConfiguration returns, so a loaded
			// configuration can be changed and passed back.
			connection.CallNone(true,
				"Theme",
				"saveThemeConfiguration",
				new string[] { "themeConfiguration" },
				new Type[] { typeof(TorroVan.Messages.MDatabaseThemeConfiguration)},
				new IMessage[] { themeConfiguration});
		}

		public static TorroVan.Messages.MImage GetDatabaseLogo(TorroVan.Messages.MCode databaseCode, Connection connection)
		{
			var __result = new TorroVan.Messages.MImage();
			// The logo is looked up by a database code (MCode), while LoadImage looks images up by
			// name (MString).
			connection.CallSingle(false,
				"Theme",
				"getDatabaseLogo",
				new String[] { "databaseCode" },
				new Type[] { typeof(TorroVan.Messages.MCode) },
				new IMessage[] { databaseCode },
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MString> ListAvailableThemes(Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MString>();
			// Takes no arguments and fills a list of MString entries.
			connection.CallList(false,
				"Theme",
				"listAvailableThemes",
				new String[] {},
				new Type[] {},
				new IMessage[] {},
			  __result);
			return __result;
		}

		public static TorroVan.Messages.MImage LoadImage(TorroVan.Messages.MString imageName, Connection connection)
		{
			var __result = new TorroVan.Messages.MImage();
			// The name is sent as an MString under "imageName", and an MImage is returned.
			connection.CallSingle(false,
				"Theme",
				"loadImage",
				new String[] { "imageName" },
				new Type[] { typeof(TorroVan.Messages.MString) },
				new IMessage[] { imageName },
			  __result);
			return __result;
		}

		public static System.Collections.Generic.IList<TorroVan.Messages.MImage> LoadAllImages(TorroVan.Messages.MDate lastModified, Connection connection)
		{
			var __result = new System.Collections.Generic.List<TorroVan.Messages.MImage>();
			// lastModified is sent as an MDate under the name "lastModified"; the matching images
			// are added to the list.
			connection.CallList(false,
				"Theme",
				"loadAllImages",
				new String[] { "lastModified" },
				new Type[] { typeof(TorroVan.Messages.MDate) },
				new IMessage[] { lastModified },
			  __result);
			return __result;
		}

		/// <summary>
		/// Lists the theme images with their names and last change dates (REST).
		/// </summary>
		public static System.Collections.Generic.IList<TorroVan.Messages.MImage> SearchImages(Connection connection)
		{
			// SendGet is generic over its return type, here IList<MImage>. No result object is
			// created beforehand; its value is returned directly. The path contains a {database}
			// placeholder, but all four arrays are empty, so this call supplies no value for it.
			return connection.SendGet<System.Collections.Generic.IList<TorroVan.Messages.MImage>>(
				"/database/code({database})/theme/image",
				new string[] { }, new IMessage[] { }, new string[] { }, new IMessage[] { });
		}

		/// <summary>
		/// Downloads the file of a theme image (REST).
		/// </summary>
		public static TorroVan.Types.BinaryData DownloadImage(TorroVan.Messages.MString imageName, Connection connection)
		{
			// The first name array holds "image", matching the {image} placeholder in the path,
			// with imageName as its value; {database} has no entry here, and the second pair of
			// arrays is passed empty. The result is typed as BinaryData rather than an MImage
			// message.
			return connection.SendGet<TorroVan.Types.BinaryData>(
				"/database/code({database})/theme/image/code({image})/file",
				new string[] { "image" }, new IMessage[] { imageName }, new string[] { }, new IMessage[] { });
		}
	}
}
