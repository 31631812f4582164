using System;
using TorroVan.LowLevel;

namespace TorroVan.LowLevel
{

    /// <summary>
    /// To discriminate an exception from a system exception and a RemoteObject exception.
    /// </summary>
    public abstract class RemoteException : Exception
    {
        /// <summary>
        /// The fields are encapsulated in an Error object. This is because it is possible
        /// not to construct an exception to transport the errors.
        /// </summary>
        private string details;

        /// <summary>
        /// The details for the exception
        /// </summary>
        public string Details
        {
            get { return details; }
        }


        /// <summary>
        /// Builds a remote exception from a string (e.g. if it comes from a resource
        /// </summary>
        /// <param name="message">the message contained in the exception</param>
        public RemoteException(string message) : base(message)
        {
            details = string.Empty;
        }

        /// <summary>
        /// Builds a remote exception from an Error object returned from the webservice
        /// </summary>
        /// <param name="message">the error</param>
        public RemoteException(Error message) : base(message.Message)
        {
            details = message.Details;
        }
    }
}
