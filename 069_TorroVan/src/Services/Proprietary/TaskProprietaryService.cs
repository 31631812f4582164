using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using ITaskService = TorroVan.Services.ITaskService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts ITaskService to the static TorroVan.Services.API.Task operations. Every member forwards
/// its arguments unchanged and appends the connection as the last argument, so the class holds no
/// state besides that connection.
/// </summary>
internal class TaskProprietaryService : ITaskService,IService
{
	/// <summary>
	/// The only state. It is set once by the constructor and shared by every call, so one instance
	/// is bound to one database connection for its lifetime.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public TaskProprietaryService(Connection dcc)
	{
		// Stored without a null check. A null connection is only noticed when a forwarded
		// operation uses it.
		this.dcc = dcc;
	}


	/// <summary>
	/// EN - Directly create a task with an hydrated object.
	/// </summary>
	public MCode Create
	(
		MTaskCreateData definition
	)
	{
		// Returns the new task's code exactly as Task.Create produces it. Nothing is validated or
		// filled in here first.
		return
			TorroVan.Services.API.Task.Create
			(
				 definition
				,dcc
			);
	}


	/// <summary>
	/// Count the number of tasks matching the criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public MInteger Count
	(
		MTaskSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.Task.Count
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// EN - Count a number of tasks according to a type of task which have an opportunity date and which are not in state 9, 10 or 11.
	/// </summary>
	/// <param name="taskTypeCode"></param>
	public MLong CountTasksOfTypeWithOpportunityDate
	(
		MCode taskTypeCode
	)
	{
		// The state filter (not 9, 10 or 11) and the opportunity-date test live in
		// Task.CountTasksOfTypeWithOpportunityDate, not here. The result is an MLong, while Count
		// returns an MInteger.
		return
			TorroVan.Services.API.Task.CountTasksOfTypeWithOpportunityDate
			(
				 taskTypeCode
				,dcc
			);
	}


	/// <summary>
	/// Search tasks matching the criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MTaskInfo> Search
	(
		MTaskSearchCriteria criteria
	)
	{
		// Search and SearchFullInfo take the same criteria type and differ only in the element
		// type they return.
		return
			TorroVan.Services.API.Task.Search
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search tasks matching the criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MTaskFullInfo> SearchFullInfo
	(
		MTaskSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.Task.SearchFullInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Load the information on a single task.
	/// </summary>
	/// <param name="instance">
	/// The target task's identifier.
	/// </param>
	public MTaskInfo Load
	(
		MCode instance
	)
	{
		return
			TorroVan.Services.API.Task.Load
			(
				 instance
				,dcc
			);
	}


	/// <summary>
	/// EN - Activate the tasks which are in the STATE_VALIDATION state and which are no longer inopportune.
	/// </summary>
	public void ActivateInopportuneTasks()
	{
		// Takes no task argument, so it works on whatever tasks the connection's database holds at
		// the moment of the call.
		TorroVan.Services.API.Task.ActivateInopportuneTasks
		(
			 dcc
		);
	}


	/// <summary>
	/// Search task types of supervised active tasks for current user.
	/// </summary>
	/// <param name="paging">
	/// EN - Search paging
	/// </param>
	public IList<MCode> SearchTypesOfTaskToDoForCurrentUser
	(
		MSearchPaging paging
	)
	{
		// Depends on the current user, so the result changes with whoever the connection is acting
		// for. Paging is passed through as given.
		return
			TorroVan.Services.API.Task.SearchTypesOfTaskToDoForCurrentUser
			(
				 paging
				,dcc
			);
	}


	/// <summary>
	/// Search task types of supervised (not active) tasks for current user.
	/// </summary>
	/// <param name="paging">
	/// EN - Search paging
	/// </param>
	public IList<MCode> SearchTypesOfTaskToMonitorForCurrentUser
	(
		MSearchPaging paging
	)
	{
		// Same as the to-do variant, but for tasks the user monitors and does not process. Paging
		// is passed through as given.
		return
			TorroVan.Services.API.Task.SearchTypesOfTaskToMonitorForCurrentUser
			(
				 paging
				,dcc
			);
	}


	/// <summary>
	/// Get the transfer basket for rejecting the given task.
	/// </summary>
	/// <param name="taskCode">
	/// EN - The target task's identifier.
	/// </param>
	public MCode GetTransferBasketForReject
	(
		MCode taskCode
	)
	{
		// Only looks up a basket and changes nothing. The Reject operation itself receives its
		// target through MTaskMoveData.
		return
			TorroVan.Services.API.Task.GetTransferBasketForReject
			(
				 taskCode
				,dcc
			);
	}


	/// <summary>
	/// Get the transfer basket for finishing the given task.
	/// </summary>
	/// <param name="taskCode">
	/// EN - The target task's identifier.
	/// </param>
	public MCode GetTransferBasketForFinish
	(
		MCode taskCode
	)
	{
		// Read-only counterpart of Finish, which takes its destination in MTaskMoveData.
		return
			TorroVan.Services.API.Task.GetTransferBasketForFinish
			(
				 taskCode
				,dcc
			);
	}


	/// <summary>
	/// Mark the task as read by the given user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="user">
	/// EN - The notified user's identifier.
	/// </param>
	/// <param name="type">
	/// EN - Tne of notification that user has received
	///
	/// 1 - User already made aware of the task
	/// 2 - User already made aware of the task due to a new event on it
	/// </param>
	public void MarkNotify
	(
		MCode tmpthisinstance
		, MCode user
		, MCode type
	)
	{
		// The type codes listed in the summary are not checked here. Any MCode is handed on to
		// Task.MarkNotify.
		TorroVan.Services.API.Task.MarkNotify
		(
			 tmpthisinstance
			, user
			, type
			,dcc
		);
	}


	/// <summary>
	/// Accept the task.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	public void Accept
	(
		MCode tmpthisinstance
		, MTaskData data
	)
	{
		TorroVan.Services.API.Task.Accept
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Confirm that task is in progress.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	public void Progress
	(
		MCode tmpthisinstance
		, MTaskData data
	)
	{
		TorroVan.Services.API.Task.Progress
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Assign the task to another user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	/// <param name="newUser">
	/// EN - The user to which the task is currently assigned or none.
	/// </param>
	public void Reassign
	(
		MCode tmpthisinstance
		, MTaskData data
		, MCode newUser
	)
	{
		// The position of newUser differs between layers: here it comes third, and the connection
		// is still appended last.
		TorroVan.Services.API.Task.Reassign
		(
			 tmpthisinstance
			, data
			, newUser
			,dcc
		);
	}


	/// <summary>
	/// Remove the user to which the task was assigned.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	public void Unassign
	(
		MCode tmpthisinstance
		, MTaskData data
	)
	{
		TorroVan.Services.API.Task.Unassign
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Send the task to an previous step so as it can be re-evaluated.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	public void Reject
	(
		MCode tmpthisinstance
		, MTaskMoveData data
	)
	{
		// Reject, Finish and Transfer take MTaskMoveData. The other state changes take MTaskData.
		// Swapping the two types will not compile.
		TorroVan.Services.API.Task.Reject
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Divide the processing on an overburdened task into several tasks.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="splitData">
	/// EN - The task splitting data
	/// </param>
	public IList<MCode> Split
	(
		MCode tmpthisinstance
		, MTaskSplitData splitData
	)
	{
		// Returns the codes of the tasks that Task.Split produces. Their count and order are
		// decided there.
		return
			TorroVan.Services.API.Task.Split
			(
				 tmpthisinstance
				, splitData
				,dcc
			);
	}


	/// <summary>
	/// Divide the processing on a task into several tasks.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="diffusionData">
	/// EN - The task diffusion data
	/// </param>
	public IList<MCode> Diffuse
	(
		MCode tmpthisinstance
		, MTaskDiffusionData diffusionData
	)
	{
		// Like Split, returns the codes of the tasks produced. The distribution rules come from
		// diffusionData inside Task.Diffuse.
		return
			TorroVan.Services.API.Task.Diffuse
			(
				 tmpthisinstance
				, diffusionData
				,dcc
			);
	}


	/// <summary>
	/// Terminate a task.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	public void Finish
	(
		MCode tmpthisinstance
		, MTaskMoveData data
	)
	{
		TorroVan.Services.API.Task.Finish
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Terminate a task and send it to a different operational unit.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	public void Archive
	(
		MCode tmpthisinstance
		, MTaskData data
	)
	{
		// Takes MTaskData and not MTaskMoveData, even though the summary describes moving the task
		// to another unit.
		TorroVan.Services.API.Task.Archive
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Cancel a task.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The task updated data.
	/// </param>
	public void Cancel
	(
		MCode tmpthisinstance
		, MTaskData data
	)
	{
		TorroVan.Services.API.Task.Cancel
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Delete a task.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task's identifier.
	/// </param>
	public void Delete
	(
		MCode tmpthisinstance
	)
	{
		// Takes no update data, unlike Cancel. Any precondition on the task's state is enforced in
		// Task.Delete.
		TorroVan.Services.API.Task.Delete
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Send a task to another supervised task basket which is not the basket processing these tasks.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The task's unique identifier
	/// </param>
	/// <param name="data">
	/// EN - Task modification information
	/// </param>
	public void Transfer
	(
		MCode tmpthisinstance
		, MTaskMoveData data
	)
	{
		// The destination basket comes from data. No basket code is passed separately.
		TorroVan.Services.API.Task.Transfer
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


}
}
