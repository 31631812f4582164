/*
 * Exposes the remote "WorkflowTask" operations as static methods over a caller-supplied
 * Connection. Each method packs its arguments into three parallel arrays (wire names, declared
 * types, values), which must stay the same length and in the same order. Count, search and load
 * methods create an empty result object, pass it to CallSingle or CallList, and return that same
 * object afterwards. Action methods go through CallNone and return nothing. The leading flag is
 * false for the count and search calls and true for every call that sends an "objid".
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using TorroVan.Tools;

namespace TorroVan.Services.API
{
	public class WorkflowTask
	{
		/// <summary>
		/// Private so the class cannot be instantiated; every member is static and needs a
		/// Connection passed in.
		/// </summary>
		private WorkflowTask()
		{
		}
		/// <summary>
		/// Returns the MInteger created here after CallSingle has run. Callers read the count from
		/// that object, not from a return value of the call.
		/// </summary>
		public static MInteger CountTasks(MWFTaskSearchCriteria criteria, Connection connection)
		{
			MInteger result = new MInteger();
			connection.CallSingle(false, "WorkflowTask", "countTasks", new string[] { "criteria" }, new Type[] { typeof(MWFTaskSearchCriteria) }, new IMessage[]{criteria}, result);
			return result;

		}
		public static IList<MWFTask> SearchTasks(MWFTaskSearchCriteria criteria, Connection connection)
		{
			IList<MWFTask> result = new List<MWFTask>();
			// The list is created empty and handed to CallList. Whatever CallList adds to it is
			// what the caller gets back.
			connection.CallList(false, "WorkflowTask", "searchTasks", new string[] { "criteria" }, new Type[] { typeof(MWFTaskSearchCriteria) }, new IMessage[]{criteria}, result);
			return result;

		}
		public static IList<MCode> SearchWorkflowsHavingTasksForUser(MSearchPaging paging, MCode user, Connection connection)
		{
			IList<MCode> result = new List<MCode>();
			connection.CallList(false, "WorkflowTask", "searchWorkflowsHavingTasksForUser", new string[] { "paging", "user" }, new Type[] { typeof(MSearchPaging), typeof(MCode) }, new IMessage[]{paging, user}, result);
			return result;

		}
		public static IList<MCode> SearchNodesHavingTasksForUser(MSearchPaging paging, MCode workflow, MCode user, Connection connection)
		{
			IList<MCode> result = new List<MCode>();
			connection.CallList(false, "WorkflowTask", "searchNodesHavingTasksForUser", new string[] { "paging", "workflow", "user" }, new Type[] { typeof(MSearchPaging), typeof(MCode), typeof(MCode) }, new IMessage[]{paging, workflow, user}, result);
			return result;

		}
		/// <summary>
		/// The C# parameter is tmpthisinstance, but it is sent under the wire name "objid". Accept,
		/// complete, reassign and unassign all send the task code this way.
		/// </summary>
		public static void AcceptTask(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "WorkflowTask", "acceptTask", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[]{tmpthisinstance});
		}
		public static void CompleteTask(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "WorkflowTask", "completeTask", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[]{tmpthisinstance});
		}
		public static void ReassignTask(MCode tmpthisinstance, MCode newUser, Connection connection)
		{
			// The names array puts "objid" before "newUser", matching the order of the types and
			// values arrays.
			connection.CallNone(true, "WorkflowTask", "reassignTask", new string[] { "objid", "newUser" }, new Type[] { typeof(MCode), typeof(MCode) }, new IMessage[]{tmpthisinstance, newUser});
		}
		public static void UnassignTask(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "WorkflowTask", "unassignTask", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[]{tmpthisinstance});
		}
		/// <summary>
		/// Loads one task by code. The MWFTask returned is the one passed to CallSingle, not a new
		/// object.
		/// </summary>
		public static MWFTask LoadTask(MCode tmpthisinstance, Connection connection)
		{
			MWFTask result = new MWFTask();
			connection.CallSingle(true, "WorkflowTask", "loadTask", new string[] { "objid" }, new Type[] { typeof(MCode) }, new IMessage[]{tmpthisinstance}, result);
			return result;

		}
		/// <summary>
		/// Update and complete-with-data send the task code plus a whole MWFTask under "data". The
		/// two calls differ only in the remote method name.
		/// </summary>
		public static void UpdateTaskData(MCode tmpthisinstance, MWFTask data, Connection connection)
		{
			connection.CallNone(true, "WorkflowTask", "updateTaskData", new string[] { "objid", "data" }, new Type[] { typeof(MCode), typeof(MWFTask) }, new IMessage[]{tmpthisinstance, data});
		}
		public static void CompleteTaskWithData(MCode tmpthisinstance, MWFTask data, Connection connection)
		{
			connection.CallNone(true, "WorkflowTask", "completeTaskWithData", new string[] { "objid", "data" }, new Type[] { typeof(MCode), typeof(MWFTask) }, new IMessage[]{tmpthisinstance, data});
		}
		/// <summary>
		/// Sends the task code and the current form, and returns the MWFFormDefinition object that
		/// was passed to CallSingle.
		/// </summary>
		public static MWFFormDefinition AdaptWorkflowFormDefinition(MCode tmpthisinstance, MWFForm currentForm, Connection connection)
		{
			MWFFormDefinition result = new MWFFormDefinition();
			connection.CallSingle(true, "WorkflowTask", "adaptWorkflowFormDefinition", new string[] { "objid", "currentForm" }, new Type[] { typeof(MCode), typeof(MWFForm) }, new IMessage[]{tmpthisinstance, currentForm}, result);
			return result;

		}
	}
}
