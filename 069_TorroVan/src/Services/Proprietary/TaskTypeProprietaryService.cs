using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using ITaskTypeService = TorroVan.Services.ITaskTypeService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts ITaskTypeService to TorroVan.Services.API.TaskType. Each member forwards its arguments and
/// then the stored connection.
/// </summary>
internal class TaskTypeProprietaryService : ITaskTypeService,IService
{
	/// <summary>
	/// Set once in the constructor and used by every call. One instance serves one database.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public TaskTypeProprietaryService(Connection dcc)
	{
		// Not checked for null. A null connection only fails inside the first forwarded call.
		this.dcc = dcc;
	}


	/// <summary>
	/// Create a task type.
	/// </summary>
	/// <param name="definition">
	/// EN - The task type's definition.
	/// </param>
	public MCode Create
	(
		MTaskTypeCreateData definition
	)
	{
		return
			TorroVan.Services.API.TaskType.Create
			(
				 definition
				,dcc
			);
	}


	/// <summary>
	/// Count the task types matching a search criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - The search criteria.
	/// </param>
	public MInteger Count
	(
		MTaskTypeSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.TaskType.Count
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search task type matching a search criteria, returning a detailed information object for each matching task type.
	/// </summary>
	/// <param name="criteria">
	/// EN - The search criteria.
	/// </param>
	public IList<MTaskTypeInfo> SearchInfo
	(
		MTaskTypeSearchCriteria criteria
	)
	{
		// SearchInfo returns full MTaskTypeInfo objects. SearchCode, with the same criteria,
		// returns only codes.
		return
			TorroVan.Services.API.TaskType.SearchInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search task type matching a search criteria, returning the identifier of each matching task type.
	/// </summary>
	/// <param name="criteria">
	/// EN - The search criteria.
	/// </param>
	public IList<MCode> SearchCode
	(
		MTaskTypeSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.TaskType.SearchCode
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Load the detailed information on a task type.
	/// </summary>
	/// <param name="instance">
	/// The target task type's identifier.
	/// </param>
	public MTaskTypeInfo Load
	(
		MCode instance
	)
	{
		return
			TorroVan.Services.API.TaskType.Load
			(
				 instance
				,dcc
			);
	}


	/// <summary>
	/// Update the definition of a task type.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task type's identifier.
	/// </param>
	/// <param name="data">
	/// EN - Data for updating the task type's definition.
	/// </param>
	public void Update
	(
		MCode tmpthisinstance
		, MTaskTypeData data
	)
	{
		// The data is passed unchanged. Any merging with the stored definition happens in
		// TaskType.Update.
		TorroVan.Services.API.TaskType.Update
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Desactivate a task type.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task type's identifier.
	/// </param>
	public void Desactivate
	(
		MCode tmpthisinstance
	)
	{
		// Desactivate and Reactivate are a pair that toggles availability. Delete is a separate,
		// distinct operation.
		TorroVan.Services.API.TaskType.Desactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Reactivate a desactivated task type.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task type's identifier.
	/// </param>
	public void Reactivate
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.TaskType.Reactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Delete a task type.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target task type's identifier.
	/// </param>
	public void Delete
	(
		MCode tmpthisinstance
	)
	{
		// Whether a type still in use by tasks can be deleted is decided in TaskType.Delete.
		TorroVan.Services.API.TaskType.Delete
		(
			 tmpthisinstance
			,dcc
		);
	}


}
}
