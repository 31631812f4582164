using System;

namespace TorroVan.LowLevel
{
	///<summary>
	/// A LowLevel connection, that hides all connection details.
	/// Whatever the protocol or underlying connection (DocCenter, JSON or even local call),
	/// all the possible operations are described by this interface.
	/// </summary>
	public interface Connection
	{
		/// <summary>
		/// Login userName to database DatabaseName with password, sended as clear (XML) or hashed password (JSON)
		/// underlying will use SICS::Identification::ExtendedLogin
		/// </summary>
		/// <param name="database">The database.</param>
		/// <param name="username">The username.</param>
		/// <param name="password">The password.</param>
		/// <param name="onBehalfOf">The on behalf of.</param>
		/// <param name="language">The language.</param>
		void LoginWithFullCredentials(String database, string username, string password, string onBehalfOf, string language);

		///<summary>
		///Login userName to database DatabaseName with a shared password
		///Shared password is simply un handled password by admin.
		///Each Trustee are locked by it's private password, but is also allowed
		///to unlock Trustee with a shared password, that can be modified by administrator.
		///Use for administrative task : normal user should always use the other types of login
		/// underlying will use SICS::Identification::TrusteeLogin
		/// </summary>
		void LoginFromTrustee(String database, string username, string sharedPassword, string onBehalfOf, string language);

		/// <summary>
		/// When you have captured existing session from WebClient, you can connect directly to it.
		/// You need to get the Ticket
		/// underlying will use SICS::Identification::AuthenticateTicket
		/// </summary>
		void LoginFromTicket(String database, string username, string ticket, string onBehalfOf, string language);
		
		/// <summary>
		/// Calls the service, with specified parameters, and waits for response without result.
		/// onInstance is set to true when we call specified service from instance
		///             false when we call specified sservice from class (original instance is empty instance)
		/// handles errors and res is empty.
		/// </summary>
		void CallNone(bool onInstance, string serviceName, string methodName,
			string[] argsNames, System.Type[] argsTypes, IMessage[] args);

		/// <summary>
		/// Calls the service, with specified parameters, and waits for response with result.
		/// onInstance is set to true when we call specified service from instance
		///             false when we call specified sservice from class (original instance is empty instance)
		/// handles errors and res contains the loaded result.
		/// </summary>
		void CallSingle<T>(bool onInstance, string serviceName, string methodName,
			string[] argsNames, System.Type[] argsTypes, IMessage[] args, T res) where T : IMessage, new();

		/// <summary>
		/// Calls the service, with specified parameters, and waits for response with results.
		/// onInstance is set to true when we call specified service from instance
		///             false when we call specified sservice from class (original instance is empty instance)
		/// handles errors and res contains the loaded results.
		/// </summary>
		void CallList<T>(bool onInstance, string serviceName, string methodName,
			string[] argsNames, System.Type[] argsTypes, IMessage[] args, System.Collections.Generic.IList<T> res) where T : IMessage, new();

		///<summary>
		///logout userName
		///WARNING : it's recommended to alway disconnect you from the current database prior to
		///login into a new one, with a new connection
		/// underlying will use SICS::Identification::Logout
		///</summary>
		void Logout();

		/// <summary>
		/// Closes this instance.
		/// </summary>
		void Close();

		///<summary>
		///Return true is state is IDLE ready to receive new commands
		///</summary>
		bool IsActive();

		///<summary>
		///Should return onlu during Login phase
		///</summary>
		SessionInformation GetSessionInformation();
		
	}

}
