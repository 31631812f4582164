using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IUserGroupService = TorroVan.Services.IUserGroupService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts IUserGroupService to TorroVan.Services.API.UserGroup. Every member forwards its arguments
/// and then the connection.
/// </summary>
internal class UserGroupProprietaryService : IUserGroupService,IService
{
	/// <summary>
	/// Bound for the lifetime of the instance. Every group operation runs against this database.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public UserGroupProprietaryService(Connection dcc)
	{
		// Stored without validation.
		this.dcc = dcc;
	}


	/// <summary>
	/// Create a new user group.
	/// </summary>
	/// <param name="definition">
	/// EN - The values characterizing the user group to create.
	/// </param>
	public MCode Create
	(
		MUserGroupCreateData definition
	)
	{
		return
			TorroVan.Services.API.UserGroup.Create
			(
				 definition
				,dcc
			);
	}


	/// <summary>
	/// Count the user groups matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public MInteger Count
	(
		MUserGroupSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.UserGroup.Count
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search user groups matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MCode> SearchCode
	(
		MUserGroupSearchCriteria criteria
	)
	{
		// Three searches share one criteria type: SearchCode returns codes, SearchShortInfo short
		// records and SearchInfo full records.
		return
			TorroVan.Services.API.UserGroup.SearchCode
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search user groups matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MUserGroupShortInfo> SearchShortInfo
	(
		MUserGroupSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.UserGroup.SearchShortInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search information on user groups matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MUserGroupInfo> SearchInfo
	(
		MUserGroupSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.UserGroup.SearchInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Load the information on a single user group.
	/// </summary>
	/// <param name="user">
	/// EN - The user group's identifier.
	/// </param>
	public MUserGroupInfo Load
	(
		MCode user
	)
	{
		// The parameter is named user, but it is passed on as the group's code.
		return
			TorroVan.Services.API.UserGroup.Load
			(
				 user
				,dcc
			);
	}


	/// <summary>
	/// Update a user group.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The user group's updated definition.
	/// </param>
	public void Update
	(
		MCode tmpthisinstance
		, MUserGroupUpdateData data
	)
	{
		// Uses MUserGroupUpdateData, not a plain data type, unlike the thesaurus and task-type
		// services.
		TorroVan.Services.API.UserGroup.Update
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// Desactivate the user group.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user group's identifier.
	/// </param>
	public void Desactivate
	(
		MCode tmpthisinstance
	)
	{
		// Reversible through Reactivate. Delete is the irreversible path.
		TorroVan.Services.API.UserGroup.Desactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Reactivate a deactivated user group.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user group's identifier.
	/// </param>
	public void Reactivate
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.UserGroup.Reactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Delete a user group.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user group's identifier.
	/// </param>
	public void Delete
	(
		MCode tmpthisinstance
	)
	{
		// Whether members must be removed first is decided in UserGroup.Delete.
		TorroVan.Services.API.UserGroup.Delete
		(
			 tmpthisinstance
			,dcc
		);
	}


}
}
