/*
 * Receives core events on behalf of a VerifyController. When the component configuration changes
 * while the platform is connected, it resets the controller's configuration and times the reset
 * with the logger; the connect and disconnect callbacks do nothing.
 */
using Zendelor.DCore.Interop;
using BRAROZO.X4D.WebVerify.Core.Controller;
using System.Runtime.InteropServices;

//---------------------------------------------------------------------------
namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    //---------------------------------------------------------------------------
    [ComVisible(true)]
    public partial class CoreListener : ICoreEvents2, _ICoreEvents2
    {
        private VerifyController _verifyController;

        //---------------------------------------------------------------------------
        public CoreListener(VerifyController controller)
        {
            _verifyController = controller;
        }

        //---------------------------------------------------------------------------
        public ECoreEvents GetEventMask()
        {
            // Only the configuration-change flag is returned, so connect and disconnect events are
            // not part of the requested mask.
            return ECoreEvents.ceCfgChanged;
        }

        //---------------------------------------------------------------------------
        public void OnCompCfgChanged()
        {           
            // A change that arrives while disconnected is ignored; no reset happens.
            if (_verifyController.Platform.IsConnected)
            {
                Logger.TimeMeasurement logger = Logger.Instance.StartTimeMeasurement(null, true);
                _verifyController.ResetConfiguration();
                logger.Stop();
            }
        }

        //---------------------------------------------------------------------------
        public void OnConnect()
        {
        }

        //---------------------------------------------------------------------------
        public void OnDisconnect()
        {
        }
    }
}
