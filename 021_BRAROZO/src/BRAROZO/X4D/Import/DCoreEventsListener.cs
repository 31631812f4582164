using BRAROZO.X4D.Import.Common;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.Import
{
    /// <summary>
    /// The events sink the worker attaches to DCore with: it logs the connection events and marks a lost
    /// connection for termination.
    /// </summary>
    class DCoreEventsListener : ICoreEvents2
    {
        public ECoreEvents GetEventMask()
        {
            return ECoreEvents.creOnCompCfgChanged;
        }

        public void OnCompCfgChanged()
        {
            Logging.LogAlways("Component configuration changed");
        }

        public void OnConnect()
        {
            Logging.LogDebug("Connected to DCore");
        }

        public void OnDisconnect()
        {
            Logging.LogDebug("Disconnected from DCore");
            Connection.mTerminate = true;
        }
    }
}
