/*
 * Handles login and sessions by forwarding each IServerService call to API.Server with the
 * connection given to the constructor. All four login variants take an MLogin, including
 * LoginWithTicket, whose parameter is named ticket; they differ only in which API.Server method
 * receives it.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{

	internal class ServerProprietaryService : IServerService
	{
		
		private Connection dcc;
		
		public ServerProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public void LoginWithFullCredentials(MLogin login)
		{
			API.Server.LoginWithFullCredentials(login, dcc);
		}
		
		public void LoginFromTrustee(MLogin login)
		{
			API.Server.LoginFromTrustee(login, dcc);
		}
		
		public void LoginWithTicket(MLogin ticket)
		{
			API.Server.LoginWithTicket(ticket, dcc);
		}
		
		public void LoginAsDatabasesAdministrator(MLogin login)
		{
			API.Server.LoginAsDatabasesAdministrator(login, dcc);
		}
		
			
		/// <summary>
		/// Logout and GetSessions take no arguments; the connection alone is passed on.
		/// </summary>
		public void Logout()
		{
			API.Server.Logout(dcc);
		}
		
		public void ResetAndSendPassword(MPasswordReset reset)
		{
			API.Server.ResetAndSendPassword(reset, dcc);
		}
		
		public IList<MSessionInfo> GetSessions()
		{
			return API.Server.GetSessions(dcc);
		}
		
		/// <summary>
		/// The parameter is named createDate but is an MTicketCreateData; the result is an MString.
		/// </summary>
		public MString CreateTicket(MTicketCreateData createDate)
		{
			return API.Server.CreateTicket(createDate, dcc);
		}
		
		/// <summary>
		/// Passes the method code, configuration and login to API.Server in that order, followed by
		/// the connection.
		/// </summary>
		public void TestLoginWithFullCredentials(MCode method, MAuthenticationMethodConfigurationBase configuration, MLogin login)
		{
			API.Server.TestLoginWithFullCredentials(method, configuration, login, dcc);
		}
		
		public MServerInformation GetServerInformation()
		{
			return API.Server.GetServerInformation(dcc);
		}
	}
}
