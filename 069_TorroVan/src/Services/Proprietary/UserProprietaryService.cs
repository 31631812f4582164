using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IUserService = TorroVan.Services.IUserService;

namespace TorroVan.Services.Proprietary
{


/// <summary>
/// Adapts IUserService to TorroVan.Services.API.User. Every member forwards its arguments and then
/// the stored connection.
/// </summary>
internal class UserProprietaryService : IUserService,IService
{
	/// <summary>
	/// Used by every call. It also determines who the "current user" is for LoadCurrentUser.
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public UserProprietaryService(Connection dcc)
	{
		// Stored as given. A null value fails later, downstream.
		this.dcc = dcc;
	}


	/// <summary>
	/// EN - Prepare a new user creation. 1. Fill missing fields with automatic values 2. Fill missing fields with configured values for specific form 3. Fill calculated fields with configured formulas
	/// </summary>
	public MUserCreateData PrepareCreate
	(
		MUserCreateData definition
	)
	{
		// Returns a filled copy or the same object, as User.PrepareCreate decides, and does not
		// create the user. Callers must still call Create with the result.
		return
			TorroVan.Services.API.User.PrepareCreate
			(
				 definition
				,dcc
			);
	}


	/// <summary>
	/// Create a new user.
	/// </summary>
	/// <param name="user">
	/// EN - The values characterizing the user to create.
	/// </param>
	public MCode Create
	(
		MUserCreateData user
	)
	{
		// The data is passed on without going through PrepareCreate. Callers that want defaults
		// and formulas applied must call PrepareCreate first.
		return
			TorroVan.Services.API.User.Create
			(
				 user
				,dcc
			);
	}


	/// <summary>
	/// Count the users matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public MInteger Count
	(
		MUserSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.User.Count
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search users matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MCode> SearchCode
	(
		MUserSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.User.SearchCode
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// Search information on users matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MUserShortInfo> SearchShortInfo
	(
		MUserSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.User.SearchShortInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// EN - Search information on users matching criteria.
	/// </summary>
	/// <param name="criteria">
	/// EN - Search criteria.
	/// </param>
	public IList<MUserInfo> SearchInfo
	(
		MUserSearchCriteria criteria
	)
	{
		return
			TorroVan.Services.API.User.SearchInfo
			(
				 criteria
				,dcc
			);
	}


	/// <summary>
	/// EN - Test the existence of a user.
	/// </summary>
	/// <param name="user">
	/// EN - The users' identifier.
	/// </param>
	public MBool Test
	(
		MCode user
	)
	{
		// Returns an MBool, so a missing user gives a value and not a Load failure. Use it before
		// Load when existence is uncertain.
		return
			TorroVan.Services.API.User.Test
			(
				 user
				,dcc
			);
	}


	/// <summary>
	/// Load the information on a single user.
	/// </summary>
	/// <param name="user">
	/// EN - The user's identifier
	/// </param>
	public MUserInfo Load
	(
		MCode user
	)
	{
		return
			TorroVan.Services.API.User.Load
			(
				 user
				,dcc
			);
	}


	/// <summary>
	/// Load the information on the current user.
	/// </summary>
	public MUserInfo LoadCurrentUser()
	{
		// Takes no code. The user is resolved from the connection.
		return
			TorroVan.Services.API.User.LoadCurrentUser
			(
				dcc
			);
	}


	/// <summary>
	/// EN - Load the configuration about users.
	/// </summary>
	public MUsersConfiguration LoadConfiguration()
	{
		return
			TorroVan.Services.API.User.LoadConfiguration
			(
				dcc
			);
	}


	/// <summary>
	/// EN - Save the configuration about users.
	/// </summary>
	public void SaveConfiguration
	(
		MUsersConfiguration usersConfiguration
	)
	{
		// Writes the configuration that LoadConfiguration reads, which makes them a
		// load-modify-save pair.
		TorroVan.Services.API.User.SaveConfiguration
		(
			 usersConfiguration
			,dcc
		);
	}


	/// <summary>
	/// EN - Update the index model according to a context. 1. Update boolean state of index fields according to context and transition rules. 2. Update values of index fields with database calculation.
	/// </summary>
	public MIndexModelInfo UpdateIndexModelBasedOnContext
	(
		MIndexModelInfo model
		, MUserCreateData context
	)
	{
		// Returns an updated model rather than changing the database. The context is creation
		// data, so this serves forms for users not yet created.
		return
			TorroVan.Services.API.User.UpdateIndexModelBasedOnContext
			(
				 model
				, context
				,dcc
			);
	}


	/// <summary>
	/// Update a user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user's identifier.
	/// </param>
	/// <param name="data">
	/// EN - The user's updated definition.
	/// </param>
	public void Update
	(
		MCode tmpthisinstance
		, MUserUpdateData data
	)
	{
		// Updates the definition. Index fields go through UpdateIndexCard instead.
		TorroVan.Services.API.User.Update
		(
			 tmpthisinstance
			, data
			,dcc
		);
	}


	/// <summary>
	/// EN - Update the index fields of a user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user's identifier.
	/// </param>
	/// <param name="card">
	/// EN - User's index card information.
	/// </param>
	public void UpdateIndexCard
	(
		MCode tmpthisinstance
		, MIndexCard card
	)
	{
		TorroVan.Services.API.User.UpdateIndexCard
		(
			 tmpthisinstance
			, card
			,dcc
		);
	}


	/// <summary>
	/// EN - Change user's password.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user's identifier.
	/// </param>
	/// <param name="passwordChange">
	/// EN - The password change to request.
	/// </param>
	public void ChangePassword
	(
		MCode tmpthisinstance
		, MPasswordChange passwordChange
	)
	{
		// Any old-password check and any strength rules are inside User.ChangePassword and
		// MPasswordChange.
		TorroVan.Services.API.User.ChangePassword
		(
			 tmpthisinstance
			, passwordChange
			,dcc
		);
	}


	/// <summary>
	/// Desactivate the user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user's identifier.
	/// </param>
	public void Desactivate
	(
		MCode tmpthisinstance
	)
	{
		// Reversible through Reactivate.
		TorroVan.Services.API.User.Desactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Reactivate a deactivated user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user's identifier.
	/// </param>
	public void Reactivate
	(
		MCode tmpthisinstance
	)
	{
		TorroVan.Services.API.User.Reactivate
		(
			 tmpthisinstance
			,dcc
		);
	}


	/// <summary>
	/// Delete a user.
	/// </summary>
	/// <param name="tmpthisinstance">
	/// EN - The target user's identifier.
	/// </param>
	public void Delete
	(
		MCode tmpthisinstance
	)
	{
		// Irreversible, unlike Desactivate.
		TorroVan.Services.API.User.Delete
		(
			 tmpthisinstance
			,dcc
		);
	}


}
}
