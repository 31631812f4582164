// Stands in for the IPSx project server (not to be had): hosts the project services (IPSxServiceApi's ProjectManagerService
// over a server repository folder: Projects/<id>.ipmx and Projects/<id>/…) on 127.0.0.1 over BasicHttpBinding, at
// http://127.0.0.1:<port>/IPSxService/http and …/mtom. Log-in against the users given to it and those of the repository
// (users.xml); every other call needs a session.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using IPSxServiceApi;

namespace IPSxProjectServer
{
    public sealed class ProjectServerHost : IDisposable
    {
        private readonly ServiceHost _host;

        public ProjectServerHost(string repositoryPath, int port, IDictionary<string, string> users)
        {
            Port = port;
            var service = new ServerService(ProjectManager.Load(repositoryPath, new AccessControl(), true), users);
            string address = ProjectManagerRemoteService.BaseAddress("127.0.0.1", port);
            _host = new ServiceHost(service, new Uri(address));
            _host.AddServiceEndpoint(typeof(IProjectServiceHttp), ProjectManagerRemoteService.Binding(), "http");
            _host.AddServiceEndpoint(typeof(IProjectServiceMtom), ProjectManagerRemoteService.Binding(), "mtom");
            _host.Open();
        }

        public int Port { get; private set; }

        public void Dispose() { _host.Close(); }

        /// <summary>IPSxProjectServer.exe &lt;repository folder&gt; &lt;port&gt; user=password…</summary>
        public static void Main(string[] args)
        {
            if (args.Length < 2) { Console.WriteLine("usage: IPSxProjectServer.exe <repository folder> <port> user=password..."); return; }
            var users = args.Skip(2).Select(a => a.Split(new[] { '=' }, 2)).ToDictionary(a => a[0], a => a.Length > 1 ? a[1] : "");
            using (new ProjectServerHost(args[0], int.Parse(args[1]), users))
            {
                Console.WriteLine("project server stand-in at " + ProjectManagerRemoteService.BaseAddress("127.0.0.1", int.Parse(args[1])) + " on " + args[0]);
                Console.ReadLine();
            }
        }

        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true, ConcurrencyMode = ConcurrencyMode.Multiple)]
        private sealed class ServerService : ProjectManagerService
        {
            private readonly IDictionary<string, string> _users;
            private readonly ConcurrentDictionary<string, string> _sessions = new ConcurrentDictionary<string, string>();

            public ServerService(ProjectManager configuration, IDictionary<string, string> users) : base(configuration) { _users = users; }

            public override string Login(string userName, string password)
            {
                string known;
                if (userName == null) return null;
                if (!_users.TryGetValue(userName, out known)) { var user = CurrentConfiguration.FindUser(userName); known = user == null ? null : user.Password ?? string.Empty; }
                if (known == null || known != password) return null;
                string token = Guid.NewGuid().ToString("N");
                _sessions[token] = userName;
                return token;
            }

            public override void Logout(string token) { string u; if (token != null) _sessions.TryRemove(token, out u); }

            protected override void CheckToken(string token)
            {
                if (token == null || !_sessions.ContainsKey(token)) throw new FaultException("No session: log in first");
            }
        }
    }
}
