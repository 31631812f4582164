using System;
using System.Collections.Generic;
using System.Net.Sockets;

using TorroVan.Messages;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// A pooled connection, i.e using connection pool to perform exchanges
    /// </summary>
    public class ConnectionPooled : Connection
    {

        //connection pool
        private ConnectionPool pool;

        //session stuffs
        private SessionInformation sessionInformation;


        /// <summary>
        /// This constructor can't be used outside this namespace, it's used by
        /// the connection pool
        /// </summary>
        /// <param name="pool"> connection pool to work with </param>
        internal ConnectionPooled(ConnectionPool pool)
        {
            this.pool = pool;
            // Starts with a default SessionInformation; Close only logs out when this is not
            // anonymous.
            this.sessionInformation = new SessionInformation();
        }

        public SessionInformation GetSessionInformation()
        {
            return this.sessionInformation;
        }

        /// <summary>
        /// A pooled connection is always considered active, the pool
        /// checks the underlying connections itself
        /// </summary>
        public bool IsActive()
        {
            // The underlying connections are checked by the pool on each reservation, not here.
            return true;
        }

        /// <summary>
        /// Replaces the session used for the next reservation from the pool.
        /// </summary>
        internal void SetSessionInformation(SessionInformation sessionInformation)
        {
            this.sessionInformation = sessionInformation;
        }


        public void LoginWithFullCredentials(string database, string username, string password, string onBehalfOf, string language)
        {
            // Each operation borrows a pooled connection only for its own duration and returns it
            // in finally, even on failure; the null check covers ReserveConnection throwing before
            // assignment.
            ConnectionDirect connection = null;
            try {

                // build login inf
                
                MLogin login = LoginTools.PrepareLoginInf(database, username, onBehalfOf, language);
                // The password is completed into its RSA form, and the session stores
                // login.Password rather than the plain value.
                LoginTools.CompleteLoginInfWithRSAPassword(login, password);

                //get a connected connection
                MDatabaseInfo dbInfo = Services.API.Database.Load(new TorroVan.Messages.MCode(database), this);
                // The database info is loaded through this same pooled connection, so that call
                // runs with the session held before this login.
                SessionInformation sessionInformation =
                    new SessionInformation(SessionInformation.NORMAL_LOGIN, dbInfo, username, login.Password, onBehalfOf, language);
                // Reserving with the new session makes the pool log in a fresh connection or reuse
                // a free one whose session matches. The session is copied back only after this
                // succeeds, so a failed login keeps the previous session.
                connection = this.pool.ReserveConnection(sessionInformation);

                //get the session informations by copy only if we haven't raise an exception
                // before.
                this.sessionInformation = connection.GetSessionInformation();

            }
            finally
            {
                //release both connection
                if (connection != null) { this.pool.ReleaseConnection(connection); }

            }
        
        }

        public void LoginFromTrustee(string database, string username, string sharedPassword, string onBehalfOf, string language)
        {

            ConnectionDirect connection = null;
            try
            {
                // build login inf
                MLogin login = LoginTools.PrepareLoginInf(database, username, onBehalfOf, language) ;
                // The shared password goes through the same RSA step; TRUST_LOGIN marks the kind
                // of login.
                LoginTools.CompleteLoginInfWithRSAPassword(login, sharedPassword);

                //get a connected connection
				MDatabaseInfo dbInfo = Services.API.Database.Load(new TorroVan.Messages.MCode(database), this);
				SessionInformation sessionInformation =
					new SessionInformation(SessionInformation.TRUST_LOGIN, dbInfo, username, login.Password, onBehalfOf, language);
                connection = this.pool.ReserveConnection(sessionInformation);

                //get the session informations by copy only if we haven't raise an exception
                // before.
                this.sessionInformation = connection.GetSessionInformation();

            }
            finally
            {
                //release both connection
                if (connection != null) { this.pool.ReleaseConnection(connection); }

            }
        
        }

        public void LoginFromTicket(string database, string username, string ticket, string onBehalfOf, string language)
        {

            ConnectionDirect connection = null;
            try
            {

                //get a connected connection
				MDatabaseInfo dbInfo = Services.API.Database.Load(new TorroVan.Messages.MCode(database), this);
				// The ticket is stored as given, with no RSA step.
				SessionInformation sessionInformation =
					new SessionInformation(SessionInformation.TICKET_LOGIN, dbInfo, username, ticket, onBehalfOf, language);
				connection = this.pool.ReserveConnection(sessionInformation);

                //get the session informations by copy only if we haven't raise an exception
                // before.
                this.sessionInformation = connection.GetSessionInformation();

            }
            finally
            {
                //release both connection
                if (connection != null) { this.pool.ReleaseConnection(connection); }

            }
        
        }

        public void Logout()
        {
            ConnectionDirect connection = null;
            try
            {

                //get a connected connection
                connection = this.pool.ReserveConnection(this.sessionInformation);

                // perform the call
                connection.Logout();

                //get the session informations by copy only if we haven't raise an exception
                // before.
                this.sessionInformation = connection.GetSessionInformation();

            }
            finally
            {
                //release both connection
                if (connection != null) { this.pool.ReleaseConnection(connection); }

            }
        }



        /// <summary>
        /// Perform a call to the remote service using the connection pool
        /// </summary>
        /// <param name="onInstace"> indicate if you want to call a object method : set true, or a class method : set false </param>
        /// <param name="serviceName"> full qualified service name</param>
        /// <param name="methodeName"> method name to call </param>
        /// <param name="argsNames"> args names </param>
        /// <param name="argsTypes"> args names of type string </param>
        /// <param name="args"> args values </param>
        public void CallNone(Boolean onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {

            // The session is read back after the call only when the call did not throw, since the
            // call may change it.
            ConnectionDirect connection = null;
            try
            {

                //get a connected connection
                connection = this.pool.ReserveConnection(this.sessionInformation);

                // perform the call
                connection.CallNone(onInstance, serviceName, methodName, argsNames, argsTypes, args);

                //get the session informations by copy only if we haven't raise an exception
                // before.
                this.sessionInformation = connection.GetSessionInformation();

            }
            finally
            {
                //release both connection
                if (connection != null) { this.pool.ReleaseConnection(connection); }
            }
        }

        /// <summary>
        /// Perform a call to the remote service uing connection pool
        /// </summary>
        /// <param name="onInstace"> indicate if you want to call a object method : set true, or a class method : set false </param>
        /// <param name="serviceName"> full qualified service name</param>
        /// <param name="methodeName"> method name to call </param>
        /// <param name="argsNames"> args names </param>
        /// <param name="argsTypes"> args names of type string </param>
        /// <param name="args"> args values </param>
        /// <typeparam name="T">Message type of the result</typeparam>
        public void CallSingle<T>(Boolean onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, T res) where T : IMessage, new()
        {


            ConnectionDirect connection = null;
            try
            {

                //get a connected connection
                connection = this.pool.ReserveConnection(this.sessionInformation);

                // perform the call
                connection.CallSingle<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);

                //get the session informations copy only if we haven't raise an exception
                // before.
                this.sessionInformation = connection.GetSessionInformation();


            }
            finally
            {
                //release both connection
                if (connection != null) { this.pool.ReleaseConnection(connection); }

            }
        }

        ///<summary>
        /// Perform a call to the remote service using connection pool
        ///</summary>
        ///<param name="onInstace"> indicate if you want to call a object method : set true, or a class method : set false </param>
        ///<param name="serviceName"> full qualified service name</param>
        ///<param name="methodeName"> method name to call </param>
        ///<param name="argsNames"> args names </param>
        ///<param name="argsTypes"> args names of type string </param>
        ///<param name="args"> args values </param>
        /// <typeparam name="T">Message type of the result</typeparam>
        public void CallList<T>(Boolean onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, IList<T> res) where T : IMessage, new()
        {


            ConnectionDirect connection = null;
            try
            {

                //get a connected connection
                connection = this.pool.ReserveConnection(this.sessionInformation);

                // perform the call
                connection.CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);

                //get the session informations by copy only if we haven't raise an exception
                // before.
                this.sessionInformation = connection.GetSessionInformation();


            }
            finally
            {
                //release both connection
                if (connection != null) { this.pool.ReleaseConnection(connection); }

            }

        }

        /// <summary>
        /// To avoid memory leaks, pooled connection have to be closed
        /// </summary>
        public void Close()
        {
            // Logout runs only for a non-anonymous session; afterwards pool and session are null,
            // so this object cannot reserve connections again.
            if (! this.sessionInformation.IsAnonymous())
            {
                this.Logout();
            }
            this.pool = null;
            this.sessionInformation = null;
        }

    }

}
