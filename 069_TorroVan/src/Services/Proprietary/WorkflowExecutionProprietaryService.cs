using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IWorkflowExecutionService = TorroVan.Services.IWorkflowExecutionService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts IWorkflowExecutionService to TorroVan.Services.API.WorkflowExecution. Each member forwards
/// its arguments and then the connection.
/// </summary>
internal class WorkflowExecutionProprietaryService : IWorkflowExecutionService,IService
{
	/// <summary>
	/// Shared by all calls of this instance. Executions are read and changed in this database.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public WorkflowExecutionProprietaryService(Connection dcc)
	{
		// Stored as given, with no check.
		this.dcc = dcc;
	}


	/// <summary>
	/// Counts workflow execution matching search criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public MInteger CountExecutions
	(
		MWFExecutionSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.WorkflowExecution.CountExecutions
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search workflow executions matching search criteria
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MWFExecutionShortInfo> SearchExecutionShortInfo
	(
		MWFExecutionSearchCriteria criteria
	)
	{
		// The three searches share one criteria type. They return short records, full MWFExecution
		// objects and codes respectively.
		return
			TorroVan.Services.API.WorkflowExecution.SearchExecutionShortInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search workflow executions matching search criteria
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MWFExecution> SearchExecutionInfo
	(
		MWFExecutionSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.WorkflowExecution.SearchExecutionInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search workflow executions IDs matching search criteria
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MCode> SearchExecutionId
	(
		MWFExecutionSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.WorkflowExecution.SearchExecutionId
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Update the form associated to the given workflow execution.
	/// </summary>
	/// <param name="code">
	/// EN - The workflow execution's unique identifier.
	/// </param>
	/// <param name="form">
	/// EN - The updated form
	/// </param>
	public void UpdateForm
	(
		MCode code
		, MWFForm form
	)
	{
		// Here the execution code is named code, whereas the other per-execution members use
		// tmpthisinstance.
		TorroVan.Services.API.WorkflowExecution.UpdateForm
		(
			 code
			, form
			,dcc
		);
	}


	/// <summary>
	/// Start a new workflow execution.
	/// </summary>
	/// <param name="workflow">
	/// EN - The workflow's unique identifier.
	/// </param>
	/// <param name="objectId">
	/// EN - The source object's unique identifier.
	/// </param>
	public MCode StartExecutionForObject
	(
		MCode workflow
		, MCode objectId
	)
	{
		// Creates and starts an execution from a workflow and a source object in one call.
		// StartExecution instead takes the code of an existing execution.
		return
			TorroVan.Services.API.WorkflowExecution.StartExecutionForObject
			(
				 workflow
				, objectId
				,dcc
			);
	}


	/// <summary>
	/// Force to delete the given execution
	/// </summary>
	/// <param name="executionId">
	/// EN - The unique identifier of the execution to delete
	/// </param>
	public void ForceDeleteExecution
	(
		MCode executionId
	)
	{
		// A separate path from DeleteExecution. The difference in preconditions is enforced in
		// WorkflowExecution.
		TorroVan.Services.API.WorkflowExecution.ForceDeleteExecution
		(
			 executionId
			,dcc
		);
	}


	/// <summary>
	/// EN - Search Workflow started by current user
	/// </summary>
	/// <param name="paging">
	/// EN - Search paging.
	/// </param>
	public IList<MCode> SearchWorkflowStartedByCurrentUser
	(
		MSearchPaging paging
	)
	{
		// Filters on the connection's current user. Paging is passed through as given.
		return
			TorroVan.Services.API.WorkflowExecution.SearchWorkflowStartedByCurrentUser
			(
				 paging
				,dcc
			);
	}


	/// <summary>
	/// Loads the information on a specific workflow execution.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow execution's unique identifier.
	/// </param>
	public MWFExecution LoadExecution
	(
		MCode tmpthisinstance
	)
	{
		return
			TorroVan.Services.API.WorkflowExecution.LoadExecution
			(
				 tmpthisinstance
				,dcc
			);
	}


	/// <summary>
	/// Loads the short information on a specific workflow execution.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow execution's unique identifier.
	/// </param>
	public MWFExecutionShortInfo LoadExecutionShortInfo
	(
		MCode tmpthisinstance
	)
	{
		return
			TorroVan.Services.API.WorkflowExecution.LoadExecutionShortInfo
			(
				 tmpthisinstance
				,dcc
			);
	}


	/// <summary>
	/// Starts a workflow execution.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow execution's unique identifier.
	/// </param>
	public MCode StartExecution
	(
		MCode tmpthisinstance
	)
	{
		// Returns an MCode from WorkflowExecution.StartExecution, which may differ from the code
		// passed in.
		return
			TorroVan.Services.API.WorkflowExecution.StartExecution
			(
				 tmpthisinstance
				,dcc
			);
	}


	/// <summary>
	/// Cancels a workflow execution.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow execution's unique identifier.
	/// </param>
	public void CancelExecution
	(
		MCode tmpthisinstance
	)
	{
		// Unlike DeleteExecution, this leaves the execution record in place for WorkflowExecution
		// to mark as cancelled.
		TorroVan.Services.API.WorkflowExecution.CancelExecution
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Deletes a workflow execution.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow execution's unique identifier.
	/// </param>
	public void DeleteExecution
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.WorkflowExecution.DeleteExecution
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// EN - Detach the indexed object which is at the origin of the given workflow execution.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The workflow execution' unique identifier
	/// </param>
	public void DetachObjectFromExecution
	(
		MCode tmpthisinstance
	)
	{
		// Removes only the link to the source object and keeps the execution.
		TorroVan.Services.API.WorkflowExecution.DetachObjectFromExecution
		(
			 tmpthisinstance
			,dcc
		);
	}


}
}
