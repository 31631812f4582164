/*
 * Exception used when the import channel configuration is already locked; the detailed constructor
 * builds the message from user, component and start time and keeps them in public fields.
 */
using System;
using System.Security;

namespace BRAROZO.X4D.Import.Configuration.Exceptions
{
    class ConfigurationIsLocked : Exception 
    {
        /// <summary>
        /// Stays DateTime.MinValue when the parameterless constructor is used.
        /// </summary>
        public DateTime lockedSince;
        public string lockedbyUser = "";
        public string lockedbyComponent = "";

        public ConfigurationIsLocked() : base("Configuration is locked") 
        {}

    
        public ConfigurationIsLocked(string lockedbyUser, string lockedbyComponent, DateTime lockedSince)
            : base("Configuration is locked by " + lockedbyUser + " at " + lockedbyComponent + " since " + lockedSince.ToString())
        {
            this.lockedbyUser = lockedbyUser;
            this.lockedSince = lockedSince;
            this.lockedbyComponent = lockedbyComponent;
        }
    }
}
