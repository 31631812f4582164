/*
 * Drives the license client module against an in-process LicenseServiceHost, with a Host that
 * records what the module logs and the commands it issues. Most failures are read from the host's
 * Commands list (seterror and seterrormessage strings) or its Log, because most client calls
 * report trouble there instead of throwing. xUnit builds a new instance per test, so the server,
 * host and module are fresh each time. The constructor attaches the host, and Dispose releases the
 * module and then the server. Tests that need a channel inject one by reflection through
 * UseFallbackChannel before they call the client.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using BRAROZO.LicenseCenter.LicenseService;
using BRAROZO.X4D.LicenseServer.Interfaces;
using BRAROZO.X4D.WomController.Interfaces;
using Xunit;
using Client = BRAROZO.X4D.LicenseServer.LicenseClient.LicenseClient;

namespace BRAROZO.X4D.LicenseServer.LicenseClient.Tests
{
    // what a WomController host does for a module: takes its log lines and its commands
    class Host : IHost
    {
        /// <summary>
        /// Commands are kept in call order; CookieMismatchIsRejectedBeforeServer compares the whole
        /// list, so an extra command there fails it.
        /// </summary>
        public readonly List<string> Commands = new List<string>();
        public readonly List<string> Log = new List<string>();
        /// <summary>
        /// Stored as category, source and message joined by spaces, with the module name dropped;
        /// tests match on prefixes such as "Exception RefreshLicenseState".
        /// </summary>
        public void LogMessage(ELogMsgCategory category, string module, string source, string message) { lock (Log) Log.Add(category + " " + source + " " + message); }
        public ELogMsgCategory GetLoggingMask() { return ELogMsgCategory.All; }
        public void ExecuteCommand(string command) { lock (Commands) Commands.Add(command); }
    }

    public class LicenseClientTests : IDisposable
    {
        readonly LicenseServiceHost _server = new LicenseServiceHost();
        readonly Host _host = new Host();
        readonly Client _module = new Client();

        public LicenseClientTests() { ((IModule)_module).SetHost(_host); }
        /// <summary>
        /// The module is released before the server it may still be talking to.
        /// </summary>
        public void Dispose() { ((IModule)_module).DisposeModule(); _server.Dispose(); }

        ILicenseClient Lc { get { return _module; } }

        // the secured channel cannot be opened here (no certificates), and the date-limited unsecure
        // fallback is closed; so the module is given its own fallback (BasicHttpBinding) client, as its
        // openConnection would build it, with a cookie the server never handed out
        void UseFallbackChannel(string cookie)
        {
            // The private nested type and fields are found by name, so renaming any of them makes
            // these calls fail at run time, not at compile time.
            Type t = typeof(Client).GetNestedType("MyService_SecuredClient", BindingFlags.NonPublic);
            object client = Activator.CreateInstance(t, _server.Uri);
            typeof(Client).GetField("_client", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(_module, client);
            // Later calls are compared with this stored cookie: "c" goes on to the server, and any
            // other value is turned away by the client.
            typeof(Client).GetField("_cookie", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(_module, cookie);
        }

        [Fact]
        public void AttachesToHostAsModule()
        {
            IModule m = _module;
            // This is an exact string, so it has to change whenever the module's version changes.
            Assert.Equal("LicenseClient v4.1.0.5", m.GetVersionInfo());
            Assert.True(m.SupportsFeature(ModuleFeature.None));
            Assert.Contains(_host.Log, l => l.Contains("SetHost attached"));
            m.SetDataFolder(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()));
            Assert.Throws<DirectoryNotFoundException>(() => m.SetLogFolder("/"));
        }

        [Fact]
        public void ConnectGetsNoCookie()
        {
            // Connect reports failure by returning an empty cookie and logging the exception, not
            // by throwing, and it sends the host no command.
            Assert.Equal(string.Empty, Lc.Connect(_server.Uri, "inst", "Server", "tenant"));
            Assert.Contains(_host.Log, l => l.StartsWith("Exception RefreshLicenseState"));
            Assert.Empty(_host.Commands);
        }

        [Fact]
        public void ConnectOverFallbackBindingIsRefusedByServer()
        {
            Type t = typeof(Client).GetNestedType("MyService_SecuredClient", BindingFlags.NonPublic);
            object client = Activator.CreateInstance(t, _server.Uri);
            // GetService gives the raw service proxy, so the call bypasses the module's own error
            // handling.
            object svc = t.GetMethod("GetService", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(client, null);
            MethodInfo connect = typeof(Client).Assembly.GetType("BRAROZO.X4D.LicenseService.Services.IClientService").GetMethod("Connect");
            var e = Assert.IsAssignableFrom<System.ServiceModel.FaultException>(
                Assert.Throws<TargetInvocationException>(() => connect.Invoke(svc, new object[] { "inst", "Server", "tenant" })).InnerException);
            Assert.Contains("no licenses", e.Message);
        }

        [Fact]
        public void PingWithoutConnectionReportsClosedConnection()
        {
            Lc.PingServer("c");
            Assert.Contains("seterror:8", _host.Commands);
        }

        [Fact]
        public void KeepAlivePingIsRefused()
        {
            UseFallbackChannel("c");
            // A refused ping returns something other than "0" and reports code 5, whereas no
            // channel at all gives code 8.
            Assert.NotEqual("0", Lc.PingServer("c"));
            Assert.Contains("seterror:5", _host.Commands);
        }

        [Fact]
        public void LicenseContentIsRefused()
        {
            UseFallbackChannel("c");
            // A string still comes back on failure; the error reaches the host as the exception
            // type plus the server's message.
            Assert.IsType<string>(Lc.GetLicenseContent("c"));
            Assert.Contains("seterror:CommunicationException", _host.Commands);
            Assert.Contains("seterrormessage:unknown cookie", _host.Commands);
        }

        [Fact]
        public void CounterIsRefused()
        {
            UseFallbackChannel("c");
            // AddCounter returns nothing, so the refusal shows only in the host commands.
            Lc.AddCounter("c", "Pages", 3);
            Assert.Contains("seterrormessage:unknown cookie", _host.Commands);
        }

        [Fact]
        public void CookieMismatchIsRejectedBeforeServer()
        {
            UseFallbackChannel("c");
            Lc.PingServer("other");
            // Comparing the full list proves these two commands are the only ones issued.
            Assert.Equal(new[] { "seterror:8", "seterrormessage:communication with the license service not possible: cookie mismatch" }, _host.Commands);
        }

        [Fact]
        public void DisconnectIsRefused()
        {
            UseFallbackChannel("c");
            Lc.Disconnect("c");
            Assert.Contains("seterror:5", _host.Commands);
        }
    }
}
