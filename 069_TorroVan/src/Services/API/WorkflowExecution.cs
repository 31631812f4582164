/*
 * Wraps the WorkflowExecution remote service: counting and searching executions by
 * MWFExecutionSearchCriteria, updating an execution's form and starting executions for a workflow
 * or for an object. It also loads one execution in full or short form, and cancels, deletes or
 * detaches the object from one. Every method is static and forwards its arguments as aligned name,
 * type and message arrays to the given Connection. The methods taking tmpthisinstance send it as
 * "objid" and pass true as the first argument, as do UpdateForm and ForceDeleteExecution. The
 * count, the searches and StartExecutionForObject pass false.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
namespace TorroVan.Services.API
{
	public class WorkflowExecution
	{
		private WorkflowExecution()
		{
		}
		public static MInteger CountExecutions(MWFExecutionSearchCriteria criteria, Connection connection)
		{
			MInteger result = new MInteger();
			// The count and the three searches share one criteria type, so the same criteria
			// object can be passed to a count and then to a search. SearchExecutionShortInfo,
			// SearchExecutionInfo and SearchExecutionId differ only in the element type of the
			// returned list.
			connection.CallSingle<MInteger>(false, "WorkflowExecution", "countExecutions", new string[]{"criteria"}, new Type[]{typeof(MWFExecutionSearchCriteria)}, new IMessage[]{criteria}, result);
			return result;
		}
		public static IList<MWFExecutionShortInfo> SearchExecutionShortInfo(MWFExecutionSearchCriteria criteria, Connection connection)
		{
			IList<MWFExecutionShortInfo> result = new List<MWFExecutionShortInfo>();
			connection.CallList<MWFExecutionShortInfo>(false, "WorkflowExecution", "searchExecutionShortInfo", new string[]{"criteria"}, new Type[]{typeof(MWFExecutionSearchCriteria)}, new IMessage[]{criteria}, result);
			return result;
		}
		public static IList<MWFExecution> SearchExecutionInfo(MWFExecutionSearchCriteria criteria, Connection connection)
		{
			IList<MWFExecution> result = new List<MWFExecution>();
			connection.CallList<MWFExecution>(false, "WorkflowExecution", "searchExecutionInfo", new string[]{"criteria"}, new Type[]{typeof(MWFExecutionSearchCriteria)}, new IMessage[]{criteria}, result);
			return result;
		}
		public static IList<MCode> SearchExecutionId(MWFExecutionSearchCriteria criteria, Connection connection)
		{
			IList<MCode> result = new List<MCode>();
			connection.CallList<MCode>(false, "WorkflowExecution", "searchExecutionId", new string[]{"criteria"}, new Type[]{typeof(MWFExecutionSearchCriteria)}, new IMessage[]{criteria}, result);
			return result;
		}
		public static void UpdateForm(MCode code, MWFForm form, Connection connection)
		{
			connection.CallNone(true, "WorkflowExecution", "updateForm", new string[]{"code", "form"}, new Type[]{typeof(MCode), typeof(MWFForm)}, new IMessage[]{code, form});
		}
		public static MCode StartExecutionForObject(MCode workflow, MCode objectId, Connection connection)
		{
			MCode result = new MCode();
			// Unlike StartExecution below, which takes a single code, this sends both the workflow
			// code and the object code and returns the MCode the call leaves in the result.
			connection.CallSingle<MCode>(false, "WorkflowExecution", "startExecutionForObject", new string[]{"workflow", "objectId"}, new Type[]{typeof(MCode), typeof(MCode)}, new IMessage[]{workflow, objectId}, result);
			return result;
		}
		public static void ForceDeleteExecution(MCode executionId, Connection connection)
		{
			// ForceDeleteExecution names its argument "executionId" on the wire, while
			// DeleteExecution sends its code as "objid".
			connection.CallNone(true, "WorkflowExecution", "forceDeleteExecution", new string[]{"executionId"}, new Type[]{typeof(MCode)}, new IMessage[]{executionId});
		}
		public static IList<MCode> SearchWorkflowStartedByCurrentUser(MSearchPaging paging, Connection connection)
		{
			IList<MCode> result = new List<MCode>();
			connection.CallList<MCode>(false, "WorkflowExecution", "searchWorkflowStartedByCurrentUser", new string[]{"paging"}, new Type[]{typeof(MSearchPaging)}, new IMessage[]{paging}, result);
			return result;
		}
		public static MWFExecution LoadExecution(MCode tmpthisinstance, Connection connection)
		{
			MWFExecution result = new MWFExecution();
			// Although this returns a value, it passes true as the first argument, like the calls
			// that return nothing, whereas the searches above pass false.
			connection.CallSingle<MWFExecution>(true, "WorkflowExecution", "loadExecution", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance}, result);
			return result;
		}
		public static MWFExecutionShortInfo LoadExecutionShortInfo(MCode tmpthisinstance, Connection connection)
		{
			MWFExecutionShortInfo result = new MWFExecutionShortInfo();
			connection.CallSingle<MWFExecutionShortInfo>(true, "WorkflowExecution", "loadExecutionShortInfo", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance}, result);
			return result;
		}
		public static MCode StartExecution(MCode tmpthisinstance, Connection connection)
		{
			MCode result = new MCode();
			// A fresh MCode is created, passed into the call and returned, so the caller gets this
			// instance rather than null.
			connection.CallSingle<MCode>(true, "WorkflowExecution", "startExecution", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance}, result);
			return result;
		}
		public static void CancelExecution(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "WorkflowExecution", "cancelExecution", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
		}
		public static void DeleteExecution(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "WorkflowExecution", "deleteExecution", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
		}
		public static void DetachObjectFromExecution(MCode tmpthisinstance, Connection connection)
		{
			connection.CallNone(true, "WorkflowExecution", "detachObjectFromExecution", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
		}
	}
}
