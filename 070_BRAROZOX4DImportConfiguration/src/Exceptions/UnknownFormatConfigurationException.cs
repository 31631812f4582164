using System;

namespace BRAROZO.X4D.Import.Configuration.Exceptions
{
    /// <summary>
    /// The exception that is thrown either when loading a Import configuration or the subscribed configurations
    /// are found to be in an unknown format
    /// </summary>
    public class UnknownFormatConfigurationException : Exception
    {
        /// <summary>
        /// Exceptions of type UnknownFormatConfigurationException
        /// </summary>
        public UnknownFormatConfigurationException() :
            base("Unkown format for Import configuration") { }

        /// <summary>
        /// Exceptions of type UnknownFormatConfigurationException
        /// </summary>
        /// <param name="message">Custom message for the UnknownFormatConfigurationException exception</param>
        public UnknownFormatConfigurationException(string message) : base(message) { }

        /// <summary>
        /// Exceptions of type UnknownFormatConfigurationException
        /// </summary>
        /// <param name="message">Custom message for the UnknownFormatConfigurationException exception</param>
        /// <param name="innerException">Inner exception that is the cause of this exception to be thrown</param>
        public UnknownFormatConfigurationException(string message, Exception innerException) :
            base(message, innerException) { }
    }
}
