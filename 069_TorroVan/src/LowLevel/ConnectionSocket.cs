/*
 * Relays remote calls to a local server over a TCP connection to the given port on localhost,
 * reusing one NetworkStream for both reading and writing through a ConnectionStream. Before each
 * call, GetStreamStatus checks for a named mutex to decide whether the server process is running.
 * The call then runs, and the stream and client are closed straight after it, so each instance
 * carries one call over its socket. Session methods (login, logout, session information) throw
 * NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Threading;

using TorroVan.Messages;

namespace TorroVan.LowLevel
{

    public class ConnectionSocket : Connection
    {
        //the socket streams
        ConnectionStream streamConnection;
        TcpClient client;  

        public ConnectionSocket(int port)
        {
            try
            {
                client = new TcpClient();

                client.Connect("localhost", port);
                // The same NetworkStream serves as both the input and the output of the
                // ConnectionStream.
                streamConnection = new ConnectionStream(client.GetStream(), client.GetStream());

            }
            catch (SocketException)
            {
                // Reached when Connect fails. If the mutex exists, the server is running but
                // refused the port, so the message names host and port and asks for a
                // configuration check; otherwise the server is reported as not started.
                if(isServerLaunch())
                {
                    throw new ClientError(string.Format("La connection vers {0}:{1} ne peut etre faite. Verfifier la configuration", "localhost", port.ToString()));
                }
                throw new ClientError("TorroVan Desktop Integration not started");
            }
        }

        /// <summary>
        /// Returns true when the server's mutex exists and the stream was built, and false when the
        /// stream is null, in which case the calling method skips the call without an error. It
        /// throws ClientError when the server is not running.
        /// </summary>
        private bool GetStreamStatus()
        {
            if (isServerLaunch())
            {
                if (streamConnection == null)
                {
                    return false;
                }
                return true;
            }
            throw new ClientError("TorroVan Desktop Integration not started");
        }

        public void CallNone(Boolean onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args)
        {
            if (GetStreamStatus())
            {
                try
                {

                    streamConnection.CallNone(onInstance, serviceName, methodName, argsNames, argsTypes, args);
                    // The stream and socket are closed right after a successful call.
                    streamConnection.Close();
                    client.Close();
                }
                catch (IOException)
                {
                    throw new ClientError("Disconnection. Try to reconnect.");
                }
            }
        }

        public void CallSingle<T>(Boolean onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, T res) where T : IMessage, new()
        {
            if (GetStreamStatus())
            {
                try
                {
                    streamConnection.CallSingle<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                    streamConnection.Close();
                    client.Close();
                }
                catch (IOException)
                {
                    throw new ClientError("Disconnection. Try to reconnect.");
                }
            }
        }

        public void CallList<T>(Boolean onInstance, string serviceName, string methodName, string[] argsNames, Type[] argsTypes, IMessage[] args, IList<T> res) where T : IMessage, new()
        {
            if (GetStreamStatus())
            {
                try
                {
                    streamConnection.CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
                    streamConnection.Close();
                    client.Close();
                }
                catch (IOException)
                {
                    throw new ClientError("Disconnection. Try to reconnect.");
                }
            }
        }

        public void Close()
        {
            streamConnection.Close();
            client.Close();
        }

        public bool IsActive()
        {
            return streamConnection.IsActive();
        }

        private bool isServerLaunch()
        {
            //the server holds a named mutex while it runs
            Boolean result = true;
            // createdNew comes back false when another process already holds this name, which is
            // read as the server running; the using block closes the handle opened here.
            using (Mutex mutex = new Mutex(true, "DocCenterDesktopIntegrationServer", out result))
            {
                return !result;
            }
        }

        public void LoginWithFullCredentials(string database, string username, string password, string onBelhalfOf, string language)
        {
            throw new NotSupportedException();
        }

        public void LoginFromTicket(string database, string username, string ticket, string onBehalfOf, string language)
        {
            throw new NotSupportedException();
        }

        public void LoginFromTrustee(string database, string username, string sharedPassword, string onBelhalfOf, string language)
        {
            throw new NotSupportedException();
        }

        public void Logout()
        {
            throw new NotSupportedException();
        }

        public SessionInformation GetSessionInformation()
        {
            throw new NotSupportedException();
        }
    }
}
