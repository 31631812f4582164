using TorroVan.LowLevel;
using TorroVan.Messages;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Server class.
    /// </summary>
    public class Server
    {
        /// <summary>
        /// The private constructor means this class cannot be instantiated. These calls act on the
        /// session held by the given Connection.
        /// </summary>
        private Server()
        {
        }

        /// <summary>
        /// Logins with full credentials.
        /// </summary>
        /// <returns></returns>
        public static void LoginWithFullCredentials(MLogin login, Connection connection)
        {
            // The login methods return nothing. Success is reflected in the state of the
            // Connection, which later calls on the same Connection rely on.
            connection.CallNone(true, "Server", "loginWithFullCredentials", new string[] {"login"}, new Type[] {typeof(MLogin)}, new IMessage[] {login});
        }

        /// <summary>
        /// Logins from trustee.
        /// </summary>
        /// <returns></returns>
        public static void LoginFromTrustee(MLogin login, Connection connection)
        {
            connection.CallNone(true, "Server", "loginFromTrustee", new string[] {"login"}, new Type[] {typeof(MLogin)}, new IMessage[] {login});
        }

        /// <summary>
        /// Logins with ticket.
        /// </summary>
        /// <returns></returns>
        public static void LoginWithTicket(MLogin ticket, Connection connection)
        {
            // The ticket is sent as an MLogin under the name "ticket", not "login". A string from
            // CreateTicket is not passed here directly.
            connection.CallNone(true, "Server", "loginWithTicket", new string[] {"ticket"}, new Type[] {typeof(MLogin)}, new IMessage[] {ticket});
        }

        /// <summary>
        /// Logins as databases administrator.
        /// </summary>
        /// <returns></returns>
        public static void LoginAsDatabasesAdministrator(MLogin login, Connection connection)
        {
            connection.CallNone(true, "Server", "loginAsDatabasesAdministrator", new string[] {"login"}, new Type[] {typeof(MLogin)}, new IMessage[] {login});
        }

        /// <summary>
        /// Logouts this instance.
        /// </summary>
        /// <returns></returns>
        public static void Logout(Connection connection)
        {
            // Logout takes no arguments and ends the session of this Connection. Calls that need a
            // login will then need a new login.
            connection.CallNone(true, "Server", "logout", new string[] {}, new Type[] {}, new IMessage[] {});
        }

        /// <summary>
        /// Resets the password and send it.
        /// The password resetting will have no effect if the account already had a pending reset, and it will return the same code.
        /// In this situation you should alert the user that the pending password reset is active and he or she should check their email, or try again later.
        /// Once the password reset is completed a new reset cannot be done.
        /// Also, the Login has a count of “passwordResets” how many resets it has undergone, and “lastPasswordResetTimestamp”.
        /// </summary>
        /// <param name="reset">The password reset.</param>
        /// <returns></returns>
        public static void ResetAndSendPassword(MPasswordReset reset, Connection connection)
        {
            // A repeated request while a reset is pending does not start a new reset on the
            // server.
            connection.CallNone(true, "Server", "resetAndSendPassword", new string[] {"reset"}, new Type[] {typeof(MPasswordReset)}, new IMessage[] {reset});
        }

        /// <summary>
        /// Gets the sessions information for all the current user sessions.
        /// </summary>
        /// <returns></returns>
        public static IList<MSessionInfo> GetSessions(Connection connection)
        {
            IList<MSessionInfo> __result = new List<MSessionInfo>();
            // The list holds all sessions of the current user, not just this Connection's. It is
            // never null.
            connection.CallList(false, "Server", "getSessions", new string[] {}, new Type[] {}, new IMessage[] {}, __result);
            return __result;
        }

        /// <summary>
        /// Creates a ticket.
        /// Arguments are attached to resource url.
        /// </summary>
        /// <returns>
        /// info
        /// </returns>
        public static MString CreateTicket(MTicketCreateData createDate, Connection connection)
        {
            MString __result = new MString();
            // The wire parameter name is "createDate", and it must stay spelled this way to bind
            // on the server.
            connection.CallSingle(false, "Server", "createTicket", new string[] {"createDate"}, new Type[] {typeof(MTicketCreateData)}, new IMessage[] {createDate}, __result);
            return __result;
        }

        /// <summary>
        /// Tests the login.
        /// </summary>
        /// <returns></returns>
        public static void TestLoginWithFullCredentials(MCode method, MAuthenticationMethodConfigurationBase configuration, MLogin login, Connection connection)
        {
            // Order matters: method, configuration, then login, matching the three names and
            // types.
            connection.CallNone(true, "Server", "testLoginWithFullCredentials", new string[] {"method", "configuration", "login"}, new Type[] {typeof(MCode), typeof(MAuthenticationMethodConfigurationBase), typeof(MLogin)}, new IMessage[] {method, configuration, login});
        }

        /// <summary>
        /// Gets the server information.
        /// </summary>
        /// <returns></returns>
        public static MServerInformation GetServerInformation(Connection connection)
        {
            MServerInformation __result = new MServerInformation();
            connection.CallSingle(false, "Server", "getServerInformation", new string[] {}, new Type[] {}, new IMessage[] {}, __result);
            return __result;
        }
    }
}
