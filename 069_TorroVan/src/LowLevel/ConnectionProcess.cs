using System;
using System.Collections.Generic;

using System.Diagnostics;
using System.IO;

using TorroVan.Services.API;
using TorroVan.Messages;


namespace TorroVan.LowLevel
{
    /// <summary>
    /// Talks to a launched helper process over its standard input and output; there is no pooling
    /// and no usage stamp.
    /// </summary>
    public class ConnectionProcess : Connection
    {

        //the current process
        private Process process;

        //process streams
        private ConnectionStream streamConnection;

	    /// <summary>
	    /// create a process using a specified path of executable
	    /// then create the stream connection to communicate with.
	    /// </summary>
	    /// <param name="processToLaunch"> absolute path of file to launch </param>
        public ConnectionProcess(string processToLaunch)
        {
            process = new Process();

            process.StartInfo.FileName = processToLaunch;
            // The working directory is the executable's folder, so paths relative to it resolve
            // there.
            process.StartInfo.WorkingDirectory = Path.GetDirectoryName(processToLaunch);

            // Redirecting standard input and output requires UseShellExecute to be false.
            process.StartInfo.RedirectStandardInput = true;
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.CreateNoWindow = true;
            process.StartInfo.UseShellExecute = false;

            // The standard streams are only available after Start.
            process.Start();

            // The process's output is our input and our output goes to its input.
            streamConnection = new ConnectionStream(process.StandardOutput.BaseStream,
                                                    process.StandardInput.BaseStream );
        }



        public void LoginWithFullCredentials(string database, string username, string password, string onBehalfOf, string language )
        {
            streamConnection.LoginWithFullCredentials(database, username, password, onBehalfOf, language);
        }

        public void LoginFromTrustee(string database, string username, string sharedPassword, string onBehalfOf, string language)
        {
            streamConnection.LoginFromTrustee(database, username, sharedPassword, onBehalfOf, language);
        }

        public void LoginFromTicket(string database, string username, string ticket, string onBehalfOf, string language)
        {
            streamConnection.LoginFromTicket(database, username, ticket, onBehalfOf, language);
        }

        public void LoginFromSessionInformation(SessionInformation si)
        {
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
            streamConnection.CallList<T>(onInstance, serviceName, methodName, argsNames, argsTypes, args, res);
        }

        /// <summary>
        /// Logout from the remove TorroVan session
        /// </summary>
        public void Logout()
        {
            streamConnection.Logout();
        }

        /// <summary>
        /// Close the stream connection with the created process, MUST be called to not leak
        /// </summary>
        public void Close()
        {
            // Only the stream connection is closed; the process object is neither killed nor
            // disposed here.
            streamConnection.Close();
        }

        public bool IsActive()
        {
            return streamConnection.IsActive();
        }

        public SessionInformation GetSessionInformation()
        {
            return streamConnection.GetSessionInformation();
        }
    }
}
