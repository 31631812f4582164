using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IWorkflowTaskService = TorroVan.Services.IWorkflowTaskService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts IWorkflowTaskService to TorroVan.Services.API.WorkflowTask. Every member forwards its
/// arguments and then the stored connection.
/// </summary>
internal class WorkflowTaskProprietaryService : IWorkflowTaskService,IService
{
	/// <summary>
	/// Shared by all calls. Workflow tasks are read and changed in this database.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public WorkflowTaskProprietaryService(Connection dcc)
	{
		// Stored as given, with no check.
		this.dcc = dcc;
	}


	/// <summary>
	/// Counts workflow tasks matching search task criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public MInteger CountTasks
	(
		MWFTaskSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.WorkflowTask.CountTasks
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search into workflow tasks matching search task criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MWFTask> SearchTasks
	(
		MWFTaskSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.WorkflowTask.SearchTasks
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search workflows to which this user has attached some tasks
	/// </summary>
	/// <param name="paging">
	/// EN - Search paging
	/// </param>
	/// <param name="user">
	/// EN - The user whose attached tasks have to be found
	/// </param>
	public IList<MCode> SearchWorkflowsHavingTasksForUser
	(
		MSearchPaging paging
		, MCode user
	)
	{
		// Takes an explicit user and not the connection's current user, so it can query for other
		// users.
		return
			TorroVan.Services.API.WorkflowTask.SearchWorkflowsHavingTasksForUser
			(
				 paging
				, user
				,dcc
			);
	}


	/// <summary>
	/// Search nodes of given workflow which have tasks attached to user
	/// </summary>
	/// <param name="paging">
	/// EN - Search paging
	/// </param>
	/// <param name="workflow">
	/// EN - The workflow
	/// </param>
	/// <param name="user">
	/// EN - The user whose attached tasks have to be found
	/// </param>
	public IList<MCode> SearchNodesHavingTasksForUser
	(
		MSearchPaging paging
		, MCode workflow
		, MCode user
	)
	{
		// The argument order is paging, workflow, user. The two MCode arguments are easy to swap
		// by mistake.
		return
			TorroVan.Services.API.WorkflowTask.SearchNodesHavingTasksForUser
			(
				 paging
				, workflow
				, user
				,dcc
			);
	}


	/// <summary>
	/// EN - Accept the workflow task by a user. The task is in progress.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	public void AcceptTask
	(
		MCode tmpthisinstance
	)
	{
		// The acting user is not passed in, so it comes from the connection.
		TorroVan.Services.API.WorkflowTask.AcceptTask
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// EN - Complete the workflow task by a user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	public void CompleteTask
	(
		MCode tmpthisinstance
	)
	{
		// Completes without changing form data. CompleteTaskWithData also saves the form.
		TorroVan.Services.API.WorkflowTask.CompleteTask
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// EN - Assign the workflow task to another user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	/// <param name="newUser">
	/// EN - The user identifier to whom the task is assigned. Null to reset
	/// </param>
	public void ReassignTask
	(
		MCode tmpthisinstance
		, MCode newUser
	)
	{
		// Per the parameter doc, a null newUser resets the assignment. It is passed on without a
		// null check here.
		TorroVan.Services.API.WorkflowTask.ReassignTask
		(
			 tmpthisinstance
			, newUser
			,dcc
		);
	}


	/// <summary>
	/// EN - Remove user to whom the task is assigned.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	public void UnassignTask
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.WorkflowTask.UnassignTask
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// EN - Load a workflow task.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN_- The task's unique identifier
	/// </param>
	public MWFTask LoadTask
	(
		MCode tmpthisinstance
	)
	{
		return
			TorroVan.Services.API.WorkflowTask.LoadTask
			(
				 tmpthisinstance
				,dcc
			);
	}


	/// <summary>
	/// EN - Update some information about the workflow task.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	/// <param name="data">
	/// EN - The task modification data
	/// </param>
	public void UpdateTaskData
	(
		MCode tmpthisinstance
		, MWFTask data
	)
	{
		// Saves the task data without completing the task.
		TorroVan.Services.API.WorkflowTask.UpdateTaskData
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// EN - Complete the workflow task and update the form data.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	/// <param name="data">
	/// EN - The task modification data
	/// </param>
	public void CompleteTaskWithData
	(
		MCode tmpthisinstance
		, MWFTask data
	)
	{
		// Saves the data and completes the task in one call, rather than two separate calls.
		TorroVan.Services.API.WorkflowTask.CompleteTaskWithData
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// EN - Adapt the form definition according to the given form
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	/// <param name="currentForm">
	/// EN - The workflow form
	/// </param>
	public MWFFormDefinition AdaptWorkflowFormDefinition
	(
		MCode tmpthisinstance
		, MWFForm currentForm
	)
	{
		// Returns an adapted form definition computed from currentForm. Nothing here states that
		// it is persisted.
		return
			TorroVan.Services.API.WorkflowTask.AdaptWorkflowFormDefinition
			(
				 tmpthisinstance
				, currentForm
				,dcc
			);
	}


}
}
