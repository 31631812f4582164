using TorroVan.LowLevel;

namespace TorroVan.LowLevel
{
	/// <summary>
	/// This class handles exceptions that are linked to the underlying store or  the system.
	/// </summary>
	public class SystemException: RemoteException 
	{
        /// <summary>
        /// Builds a remote exception from a string (e.g. if it comes from a resource
        /// </summary>
        /// <param name="message">the message contained in the exception</param>
        public SystemException(string message) : base(message)
        {
        }

        /// <summary>
        /// Builds a remote exception from an Error object returned from the webservice
        /// </summary>
        /// <param name="message">the error</param>
        public SystemException(Error message) : base(message)
        {
        }
    }

}
