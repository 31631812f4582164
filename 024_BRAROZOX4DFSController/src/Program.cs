using System.Runtime.CompilerServices;
using System.ServiceProcess;

[assembly: InternalsVisibleTo("BRAROZO.X4D.FSController.Tests")]

namespace BRAROZO.X4D.FSController
{
    static class Program
    {
        /// <summary>Runs the service under a service control manager, or under Mono with mono-service.</summary>
        static void Main()
        {
            ServiceBase.Run(new FSController());
        }
    }

    public partial class FSController
    {
        internal void StartService(string[] args) { OnStart(args); }

        internal void StopService() { OnStop(); }
    }
}
