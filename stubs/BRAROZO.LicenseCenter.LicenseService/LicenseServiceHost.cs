// Stands in for the licence server (not in the repo): a WCF host of IClientService on 127.0.0.1 over
// BasicHttpBinding. It holds no licence: every connect is refused, no cookie and no licence content is handed out.
using System;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using BRAROZO.X4D.LicenseService.Contracts;
using BRAROZO.X4D.LicenseService.Services;

namespace BRAROZO.LicenseCenter.LicenseService
{
    public sealed class LicenseServiceHost : IDisposable
    {
        private readonly ServiceHost _host;

        public string Uri { get; private set; }

        public LicenseServiceHost()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Uri = "http://127.0.0.1:" + port + "/LicenseService";
            _host = new ServiceHost(typeof(RefusingClientService), new Uri(Uri));
            _host.AddServiceEndpoint(typeof(IClientService), new BasicHttpBinding(), string.Empty);
            _host.Open();
        }

        public void Dispose()
        {
            _host.Close();
        }

        public static void Main(string[] args)
        {
            using (LicenseServiceHost h = new LicenseServiceHost())
            {
                Console.WriteLine("licence service stand-in (refuses every licence) at " + h.Uri);
                Console.ReadLine();
            }
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    internal class RefusingClientService : IClientService
    {
        private static FaultException<LicenseFault> Refuse(LicenseFaultErrorCodes code, string message)
        {
            return new FaultException<LicenseFault>(new LicenseFault { ErrorCode = (int)code, ErrorMessage = message }, message);
        }

        public int GetProtocolVersion() { return 1; }
        public bool SupportsFeature(string feature) { return false; }
        public string GetLocation() { return Dns.GetHostName(); }
        public DateTime GetServerDateTime() { return DateTime.Now; }
        public TimeSpan GetServerUtcTimeSpan() { return TimeZoneInfo.Local.GetUtcOffset(DateTime.Now).Negate(); }

        public string Connect(string InstanceName, string LicenseType, string LicenseTenant)
        {
            throw Refuse(LicenseFaultErrorCodes.NoLicensesAvaliable, "no licenses available");
        }

        public void Disconnect(string Cookie) { throw UnknownCookie(Cookie); }
        public string Ping(string Cookie) { throw UnknownCookie(Cookie); }
        public LicenseContent GetLicenseContent(string Cookie) { throw UnknownCookie(Cookie); }
        public void AddCounter(string Cookie, string CounterName, int Value) { throw UnknownCookie(Cookie); }

        // no cookie was ever handed out, so every cookie is unknown
        private static FaultException<LicenseFault> UnknownCookie(string cookie)
        {
            if (string.IsNullOrEmpty(cookie))
                return Refuse(LicenseFaultErrorCodes.EmptyCookie, "empty cookie");
            return Refuse(LicenseFaultErrorCodes.UnknownCookie, "unknown cookie");
        }
    }
}
