using System;

namespace BRAROZO.X4D.Import.Configuration.Exceptions
{
    /// <summary>
    /// The exception that is thrown when a the file or connection with the file, containing the Import configuration has been lost
    /// </summary>
    public class ConfigurationNotLoadedException : Exception
    {
        /// <summary>
        /// Exceptions of type ConfigurationNotLoadedException
        /// </summary>
        public ConfigurationNotLoadedException() :
            base("Import configuration not found") { }

        /// <summary>
        /// Exceptions of type ConfigurationNotLoadedException
        /// </summary>
        /// <param name="message">Custom message for the ConfigurationNotLoadedException exception</param>
        public ConfigurationNotLoadedException(string message) : base(message) { }

        /// <summary>
        /// Exceptions of type ConfigurationNotLoadedException
        /// </summary>
        /// <param name="message">Custom message for the ConfigurationNotLoadedException exception</param>
        /// <param name="innerException">Inner exception that is the cause of this exception to be thrown</param>
        public ConfigurationNotLoadedException(string message, Exception innerException) :
            base(message, innerException) { }
    }
}
