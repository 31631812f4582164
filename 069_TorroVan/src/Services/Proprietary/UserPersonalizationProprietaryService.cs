using TorroVan.LowLevel;
using TorroVan.Messages;

using IService = TorroVan.Services.IService;
using IUserPersonalizationService = TorroVan.Services.IUserPersonalizationService;

namespace TorroVan.Services.Proprietary
{
/// <summary>
/// Adapts IUserPersonalizationService to TorroVan.Services.API.UserPersonalization: typed key/value
/// settings stored per user.
/// </summary>
internal class UserPersonalizationProprietaryService : IUserPersonalizationService,IService
{
	/// <summary>
	/// Besides choosing the database, the connection is the only input from which the variants
	/// without a user argument can get the "current user".
	/// </summary>
	private Connection dcc;


	/// <summary>
	/// Construit un service managé.
	/// </summary>
	/// <param name="dcc">
	/// Connexion à la base de données.
	/// </param>
	public UserPersonalizationProprietaryService(Connection dcc)
	{
		// Stored as given, with no check.
		this.dcc = dcc;
	}


	/// <summary>
	/// Stock a value for the current user identified by key.
	/// </summary>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	/// <param name="value">
	/// EN - the value to stock.
	/// </param>
	public void PutBoolean
	(
		MUserPersonalizationKey key
		, MBool value
	)
	{
		// Without a user argument, the owner of the value is taken from the connection's current
		// user. PutBooleanForUser names the user explicitly.
		TorroVan.Services.API.UserPersonalization.PutBoolean
		(
			 key
			, value
			,dcc
		);
	}


	/// <summary>
	/// Retrieves the value identified by key for the current user.
	/// </summary>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	public MBool GetBoolean
	(
		MUserPersonalizationKey key
	)
	{
		// What is returned for a key never stored is decided by UserPersonalization.GetBoolean.
		return
			TorroVan.Services.API.UserPersonalization.GetBoolean
			(
				 key
				,dcc
			);
	}


	/// <summary>
	/// Stock a value for a user identified by key.
	/// </summary>
	/// <param name="user">
	/// EN - The user's identifier.
	/// </param>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	/// <param name="value">
	/// EN - The value to stock.
	/// </param>
	public void PutBooleanForUser
	(
		MCode user
		, MUserPersonalizationKey key
		, MBool value
	)
	{
		// Writes for another user's code rather than the connection's user. Any permission check
		// happens downstream.
		TorroVan.Services.API.UserPersonalization.PutBooleanForUser
		(
			 user
			, key
			, value
			,dcc
		);
	}


	/// <summary>
	/// Retrieve the value identified by key for a user.
	/// </summary>
	/// <param name="user">
	/// EN - The user's identifier.
	/// </param>
	/// <param name="key">
	/// EN - The values's key.
	/// </param>
	public MBool GetBooleanForUser
	(
		MCode user
		, MUserPersonalizationKey key
	)
	{
		// A read for an explicit user. It pairs with PutBooleanForUser, not with PutBoolean,
		// unless the codes match.
		return
			TorroVan.Services.API.UserPersonalization.GetBooleanForUser
			(
				 user
				, key
				,dcc
			);
	}


	/// <summary>
	/// Save a value for the current user identified by key.
	/// </summary>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	/// <param name="value">
	/// EN - The value to save.
	/// </param>
	public void PutInteger
	(
		MUserPersonalizationKey key
		, MInteger value
	)
	{
		// Each value type has its own Put/Get pair. Whether one key can hold values of several
		// types is handled downstream.
		TorroVan.Services.API.UserPersonalization.PutInteger
		(
			 key
			, value
			,dcc
		);
	}


	/// <summary>
	/// Loads the value identified by its key for the current user.
	/// </summary>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	public MInteger GetInteger
	(
		MUserPersonalizationKey key
	)
	{
		// Returns an MInteger. The absent-key case is handled in UserPersonalization.GetInteger.
		return
			TorroVan.Services.API.UserPersonalization.GetInteger
			(
				 key
				,dcc
			);
	}


	/// <summary>
	/// Saves a value for a user identified by its key.
	/// </summary>
	/// <param name="user">
	/// EN - The user's identifier.
	/// </param>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	/// <param name="value">
	/// EN - The value to save.
	/// </param>
	public void PutIntegerForUser
	(
		MCode user
		, MUserPersonalizationKey key
		, MInteger value
	)
	{
		// Writes an integer setting for the user whose code is given.
		TorroVan.Services.API.UserPersonalization.PutIntegerForUser
		(
			 user
			, key
			, value
			,dcc
		);
	}


	/// <summary>
	/// Loads the value identified by its key for the given user.
	/// </summary>
	/// <param name="user">
	/// EN - The user's identifier.
	/// </param>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	public MInteger GetIntegerForUser
	(
		MCode user
		, MUserPersonalizationKey key
	)
	{
		// Reads an integer setting for the user whose code is given.
		return
			TorroVan.Services.API.UserPersonalization.GetIntegerForUser
			(
				 user
				, key
				,dcc
			);
	}


	/// <summary>
	/// Save a character string for the current user identified by key.
	/// </summary>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	/// <param name="value">
	/// EN - The value to save.
	/// </param>
	public void PutString
	(
		MUserPersonalizationKey key
		, MString value
	)
	{
		// The string value is handed on unchanged.
		TorroVan.Services.API.UserPersonalization.PutString
		(
			 key
			, value
			,dcc
		);
	}


	/// <summary>
	/// Loads the character string for the current user and identified by its key.
	/// </summary>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	public MString GetString
	(
		MUserPersonalizationKey key
	)
	{
		// Returns an MString for the connection's current user.
		return
			TorroVan.Services.API.UserPersonalization.GetString
			(
				 key
				,dcc
			);
	}


	/// <summary>
	/// Save the character string for a user and identified by its key.
	/// </summary>
	/// <param name="user">
	/// EN - The user's identifier.
	/// </param>
	/// <param name="key">
	/// EN - The value's key.
	/// </param>
	/// <param name="value">
	/// EN - The value to save.
	/// </param>
	public void PutStringForUser
	(
		MCode user
		, MUserPersonalizationKey key
		, MString value
	)
	{
		// Writes a string setting for an explicit user.
		TorroVan.Services.API.UserPersonalization.PutStringForUser
		(
			 user
			, key
			, value
			,dcc
		);
	}


	/// <summary>
	/// Loads the character string for a user and identified by its key.
	/// </summary>
	/// <param name="user">
	/// EN - The user's identifier.
	/// </param>
	/// <param name="key">
	/// EN - The values's key.
	/// </param>
	public MString GetStringForUser
	(
		MCode user
		, MUserPersonalizationKey key
	)
	{
		// Reads a string setting for an explicit user.
		return
			TorroVan.Services.API.UserPersonalization.GetStringForUser
			(
				 user
				, key
				,dcc
			);
	}


}
}
