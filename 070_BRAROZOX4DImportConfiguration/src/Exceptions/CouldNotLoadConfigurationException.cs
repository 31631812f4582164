using System;

namespace BRAROZO.X4D.Import.Configuration.Exceptions
{
    /// <summary>
    /// The exception that is thrown when trying to load an Import configuration contained in the connected CID
    /// </summary>
    public class CouldNotLoadConfigurationException : Exception
    {
        /// <summary>
        /// Exceptions of type CouldNotLoadConfigurationException
        /// </summary>
        public CouldNotLoadConfigurationException() :
            base("Unable to load Import configuration") { }

        /// <summary>
        /// Exceptions of type CouldNotLoadConfigurationException
        /// </summary>
        /// <param name="message">Custom message for the CouldNotLoadConfigurationException exception</param>
        public CouldNotLoadConfigurationException(string message) : base(message) { }

        /// <summary>
        /// Exceptions of type CouldNotLoadConfigurationException
        /// </summary>
        /// <param name="message">Custom message for the CouldNotLoadConfigurationException exception</param>
        /// <param name="innerException">Inner exception that is the cause of this exception to be thrown</param>
        public CouldNotLoadConfigurationException(string message, Exception innerException) :
            base(message, innerException) { }
    }
}
