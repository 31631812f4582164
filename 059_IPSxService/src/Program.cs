using System;
using System.ServiceProcess;
using System.Threading;
using IPSxCore;
using IPSxServiceApi;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("IPSxService.Tests")]

namespace IPSxService
{
    /// <summary>The Windows service IPSxService: every SyncInterval seconds it synchronises the repository's projects and batches
    /// with the project server named in the repository settings, or, in the Jalnevo edition, with the runtime's scan configurations.</summary>
    public class IPSxService : ServiceBase
    {
        private System.Threading.Timer _timer;
        private SynchronizeToServer _sync;
        private int _running;
        private bool _connected;

        public IPSxService() { ServiceName = "IPSxService"; }

        protected override void OnStart(string[] args)
        {
            SystemVariables.IsService = true;
            if (ProjectManager.CurrentUser == null) ProjectManager.CurrentUser = User.AutoSyncUser;   // the service's own user signs its batch changes
            _sync = new SynchronizeToServer();
            int seconds = ManagedProjectServiceSettings.Settings.SyncInterval;
            _timer = new System.Threading.Timer(Tick, null, 0, seconds * 1000);
        }

        /// <summary>Connects the synchronisation to its source; a project server that is not available (or refuses the log-in) is tried again at the next tick.</summary>
        private bool Connect()
        {
            if (SystemVariables.AppRootDir == "IPSxForJalnevo")
            {
                _sync.InitJalnevo();
                return true;
            }
            ManagedProjectServiceFacade.SetRemoteService(true);
            if (ManagedProjectServiceFacade.RemoteService == null)
            {
                ManagedProjectServiceSettings settings = ManagedProjectServiceSettings.Settings;
                ManagedProjectServer server = settings.CurrentServer;
                if (server == null) Log.TraceError("IPSxService: no project server in " + ManagedProjectServiceSettings.FilePath);
                else if (server.Available) Log.TraceError("IPSxService: project server " + server.Host + ":" + server.Port + " refused the log-in of " + settings.CurrentServerUsername);
                else Log.TraceError("IPSxService: project server " + server.Host + ":" + server.Port + " not available" + (string.IsNullOrEmpty(server.ConnectionError) ? "" : ": " + server.ConnectionError));
                return false;
            }
            _sync.Init(ManagedProjectServiceFacade.RemoteService, User.AutoSyncUser);
            return true;
        }

        private void Tick(object state)
        {
            if (Interlocked.Exchange(ref _running, 1) == 1) return;
            try
            {
                if (!_connected) _connected = Connect();
                if (_connected) _sync.Run();
            }
            catch (Exception ex) { Log.TraceException(ex, "IPSxService"); }
            finally { _running = 0; }
        }

        protected override void OnStop()
        {
            if (_timer != null) _timer.Dispose();
            if (ManagedProjectServiceFacade.RemoteService != null) ManagedProjectServiceFacade.SetRemoteService(false);
            DCoreAPI.Disconnect();
        }

        private static void Main()
        {
            ServiceBase.Run(new IPSxService());
        }
    }
}
