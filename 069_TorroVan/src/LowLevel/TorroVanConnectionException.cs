using System;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// Encapsulate other exceptions (such as unsupported text-encoding, invalid I/O
    /// </summary>
    public class TorroVanConnectionException : Exception
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="BaseException">Exception base</param>
        public TorroVanConnectionException(Exception BaseException) :
            base("", BaseException)
        {
        }
    }
}
