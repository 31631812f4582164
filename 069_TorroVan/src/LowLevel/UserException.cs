using TorroVan.LowLevel;

namespace TorroVan.LowLevel
{
	/// <summary>
	/// Represents RemoteExceptions that occur while creating remote resources.
	/// Not used at the moment.
	/// </summary>
	public class UserException: RemoteException 
	{
        /// <summary>
        /// Builds a remote exception from a string (e.g. if it comes from a resource
        /// </summary>
        /// <param name="message">the message contained in the exception</param>
        public UserException(string message) : base(message)
        {
        }

        /// <summary>
        /// Builds a remote exception from an Error object returned from the webservice
        /// </summary>
        /// <param name="message">the error</param>
        public UserException(Error message) : base(message)
        {
        }
    }

}
