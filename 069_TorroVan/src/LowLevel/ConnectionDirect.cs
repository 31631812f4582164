using System;
using System.Net.Sockets;
using System.Collections.Generic;
using System.IO;
using TorroVan.Messages;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// A connection to a server via a network
    /// </summary>
    public class ConnectionDirect : TcpClient, Connection
    {

        //net connection stream
        private ConnectionStream streamConnection;

        //stuffs used by connection pool
        private DateTime lastUsage;

        /// <summary>
        /// Create a connection direct using specified host address and port number
        /// </summary>
        /// <param name="host"> Address of the remote server to join </param>
        /// <param name="port"> Port number to use on the remote server </param>
        public ConnectionDirect(string host, int port)
            : base(host, port)
        {
            // One BufferedStream over the socket serves as both the read and the write side of the
            // ConnectionStream.
            Stream baseStream = new BufferedStream(GetStream());
            streamConnection = new ConnectionStream(baseStream, baseStream);
            // lastUsage starts at creation, so a freshly opened connection is not taken as expired
            // by the pool timeout before its first call.
            lastUsage = DateTime.Now;
        }

        public SessionInformation GetSessionInformation()
        {
            return streamConnection.GetSessionInformation();
        }

        public bool IsActive()
        {
            // All three must hold: the TcpClient is still marked active, its socket is connected,
            // and the protocol stream reports itself usable.
            return (Active && Client.Connected && streamConnection.IsActive());
        }

        /// <summary>
        /// return the last time when this connection was used
        ///(note for connectionPool)
        /// </summary>
        /// <returns></returns>
        public DateTime GetLastUsageDateTime()
        {
            return this.lastUsage;
        }




        public void LoginWithFullCredentials(string database, string username, string password, string onBehalfOf, string language)
        {
            // Every login, call and logout stamps lastUsage before delegating, so the pool's
            // expiry check measures time since the last attempt, even when that attempt throws.
            lastUsage = DateTime.Now;

            streamConnection.LoginWithFullCredentials(database, username, password, onBehalfOf, language);

        }

        public void LoginFromTrustee(string database, string username, string sharedPassword, string onBehalfOf, string language)
        {
            lastUsage = DateTime.Now;


            streamConnection.LoginFromTrustee(database, username, sharedPassword, onBehalfOf, language);

        }

        public void LoginFromTicket(string database, string username, string ticket, string onBehalfOf, string language)
        {
            lastUsage = DateTime.Now;

            streamConnection.LoginFromTicket(database, username, ticket, onBehalfOf, language);

        }

        public void LoginFromSessionInformation(SessionInformation si)
        {
            lastUsage = DateTime.Now;

            streamConnection.LoginFromSessionInformation(si);
        }





        /// <summary>
        /// Perform a call to the remote service, doesn't require a result
        /// </summary>
        /// <param name="onInstace"> indicate if you want to call a object method : set true, or a class method : set false </param>
        /// <param name="serviceName"> full qualified service name</param>
        /// <param name="methodeName"> method name to call </param>
        /// <param name="argsNames"> args names </param>
        /// <param name="argsTypes"> args names of type string </param>
        /// <param name="args"> args values </param>
        public void CallNone(Boolean onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            // Stamped before the call, so a long call that fails still counts as recent use.
            lastUsage = DateTime.Now;
            streamConnection.CallNone(onInstance, serviceName, methodName, argsNames, argsTypes, args);
        }

        /// <summary>
        /// Perform a call to the remote service, can require a single result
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
            lastUsage = DateTime.Now;
            streamConnection.CallSingle<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
        }

        /// <summary>
        /// Perform a call to the remote service, can require a list of values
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
            lastUsage = DateTime.Now;
            streamConnection.CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
        }

        /// <summary>
        /// Logout from the remove TorroVan session
        /// </summary>
        public void Logout()
        {
            lastUsage = DateTime.Now;
            streamConnection.Logout();
        }

        /// <summary>
        /// Declared with new, so it only runs when called through a ConnectionDirect reference;
        /// calling Close through a TcpClient reference skips the stream connection.
        /// </summary>
        public new void Close()
        {
            // The stream connection is closed before the socket it reads from and writes to.
            streamConnection.Close();
            base.Close();
        }
    }
}
