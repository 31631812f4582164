using System;

namespace BRAROZO.X4D.Import.Configuration.Exceptions
{
    /// <summary>
    /// The exception that is thrown when a saved Import configuration could not be found in the connected CID
    /// </summary>
    public class ConfigurationNotFoundException : Exception
    {
        /// <summary>
        /// Exceptions of type ConfigurationNotFoundException
        /// </summary>
        public ConfigurationNotFoundException() :
            base("Import configuration not found") { }

        /// <summary>
        /// Exceptions of type ConfigurationNotFoundException
        /// </summary>
        /// <param name="message">Custom message for the ConfigurationNotFoundException exception</param>
        public ConfigurationNotFoundException(string message) : base(message) { }

        /// <summary>
        /// Exceptions of type ConfigurationNotFoundException
        /// </summary>
        /// <param name="message">Custom message for the ConfigurationNotFoundException exception</param>
        /// <param name="innerException">Inner exception that is the cause of this exception to be thrown</param>
        public ConfigurationNotFoundException(string message, Exception innerException) :
            base(message, innerException) { }
    }
}
