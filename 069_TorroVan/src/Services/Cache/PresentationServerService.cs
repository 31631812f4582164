/*
 * Forwards login, logout, password reset, session, ticket and server-information calls one to one
 * to the wrapped server service, with no cache and no state beyond that reference.
 */
using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
	public class PresentationServerService : IServerService , IService
	{
		#region Construction
		public PresentationServerService (IServerService serverService) 
		{
			this.serverService = serverService;
		}
		#endregion
		#region Fields
		IServerService serverService;
		#endregion
		#region Methods
		#region Login
		/// <summary>
		/// Each login method takes an MLogin, so the kind of login is chosen only by the method
		/// called, not by the argument's type.
		/// </summary>
		public void LoginWithFullCredentials(MLogin tmpparamlogin)
		{
			this.serverService.LoginWithFullCredentials(tmpparamlogin);
		}
		public void LoginFromTrustee(MLogin tmpparamlogin)
		{
			this.serverService.LoginFromTrustee(tmpparamlogin);
		}
		public void LoginWithTicket(MLogin tmpparamticket)
		{
			this.serverService.LoginWithTicket(tmpparamticket);
		}
		public void LoginAsDatabasesAdministrator(MLogin tmpparamlogin)
		{
			this.serverService.LoginAsDatabasesAdministrator(tmpparamlogin);
		}
		public void Logout()
		{
			this.serverService.Logout();
		}
		public void ResetAndSendPassword(MPasswordReset tmpparamreset)
		{
			this.serverService.ResetAndSendPassword(tmpparamreset);
		}
		#endregion
		#region State
		public IList<MSessionInfo> GetSessions()
		{
			return this.serverService.GetSessions();
		}
		public MString CreateTicket(MTicketCreateData tmpparamcreateDate)
		{
			return this.serverService.CreateTicket(tmpparamcreateDate);
		}
		/// <summary>
		/// Takes the method code, its configuration and a login together, and passes all three on
		/// unchanged and in the same order.
		/// </summary>
		public void TestLoginWithFullCredentials(MCode tmpparammethod, MAuthenticationMethodConfigurationBase tmpparamconfiguration, MLogin tmpparamlogin)
		{
			this.serverService.TestLoginWithFullCredentials(tmpparammethod,tmpparamconfiguration,tmpparamlogin);
		}
		public MServerInformation GetServerInformation()
		{
			return this.serverService.GetServerInformation();
		}
		#endregion
		#endregion
	}
}
