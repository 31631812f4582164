using System;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// This class encapsulates an error message. It is a generic class. It is used
    /// mainly for exception handling.
    /// </summary>
    public class Error
    {

        /// <summary>
        /// Field Message
        /// </summary>
        private String message;

        /// <summary>
        /// Field Details
        /// </summary>
        private String details;

        /// <summary>
        /// Fild Message
        /// </summary>
        public String Message
        {
            get
            {
                return this.message;
            }
            set
            {
                this.message = value;
            }
        }

        /// <summary>
        /// Field Details
        /// </summary>
        public String Details
        {
            get
            {
                return this.details;
            }
            set
            {
                this.details = value;
            }
        }

    }

}
