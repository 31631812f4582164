// Stands in for the records-management server's scan-registration service 2.0 (not to be had): a WCF host of
// ScanProcessService2Soap on 127.0.0.1 over BasicHttpBinding, answering from in-memory users, groups and incomings.
// Refusals go back as faults that carry their message (Mono 6.8 sends them as FaultException<ExceptionDetail>).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using DrareNo.ActaNova.ActaNova2;

namespace ScanProcessService
{
    public sealed class ScanProcessHost : IDisposable
    {
        private readonly ServiceHost _host;
        private readonly ScanProcess _service = new ScanProcess();

        public string Uri { get; private set; }

        /// <summary>The incomings registered so far, by group id.</summary>
        public Dictionary<string, List<Incoming2>> Incomings { get { return _service.Incomings; } }

        public ScanProcessHost()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Uri = "http://127.0.0.1:" + port + "/ScanProcessService2.asmx";
            _host = new ServiceHost(_service, new Uri(Uri));
            _host.AddServiceEndpoint(typeof(ScanProcessService2Soap), new BasicHttpBinding(), string.Empty);
            _host.Open();
        }

        /// <summary>Adds a user who belongs to the named groups (a group's id is its name).</summary>
        public void AddUser(string userName, params string[] groups)
        {
            _service.Users[userName] = groups.ToList();
        }

        public void Dispose()
        {
            _host.Close();
        }

        public static void Main(string[] args)
        {
            using (ScanProcessHost h = new ScanProcessHost())
            {
                foreach (string a in args) h.AddUser(a.Split('=')[0], a.Split('=').Skip(1).SelectMany(g => g.Split(',')).ToArray());
                Console.WriteLine("scan-registration stand-in at " + h.Uri + " (users: user=group1,group2 as arguments)");
                Console.ReadLine();
            }
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true)]
    internal class ScanProcess : ScanProcessService2Soap
    {
        public readonly Dictionary<string, List<string>> Users = new Dictionary<string, List<string>>();
        public readonly Dictionary<string, List<Incoming2>> Incomings = new Dictionary<string, List<Incoming2>>();
        private int _nextId;

        private List<string> Groups(UserSoapHeader header)
        {
            List<string> groups;
            if (header == null || header.UserName == null || !Users.TryGetValue(header.UserName, out groups))
                throw new FaultException("unknown user");
            return groups;
        }

        private string Register(UserSoapHeader header, Incoming2 incoming, DomainObjectProxy group)
        {
            if (group == null || !Groups(header).Contains(group.ID))
                throw new FaultException("the user is no member of the receiving group");
            if (incoming == null || incoming.Content == null || incoming.Content.Length == 0)
                throw new FaultException("an incoming needs scanned content");
            List<Incoming2> list;
            if (!Incomings.TryGetValue(group.ID, out list)) Incomings[group.ID] = list = new List<Incoming2>();
            list.Add(incoming);
            return "incoming-" + (++_nextId);
        }

        public RegisterIncomingsFromScanResponse RegisterIncomingsFromScan(RegisterIncomingsFromScanRequest request)
        {
            foreach (Incoming2 i in request.batch ?? new Incoming2[0]) Register(request.UserSoapHeader, i, request.receivingGroup);
            return new RegisterIncomingsFromScanResponse();
        }

        public RegisterIncomingFromScanResponse RegisterIncomingFromScan(RegisterIncomingFromScanRequest request)
        {
            return new RegisterIncomingFromScanResponse { RegisterIncomingFromScanResult = Register(request.UserSoapHeader, request.scannedIncoming, request.receivingGroup) };
        }

        public GetGroupsForRequestingUserResponse GetGroupsForRequestingUser(GetGroupsForRequestingUserRequest request)
        {
            return new GetGroupsForRequestingUserResponse { GetGroupsForRequestingUserResult = Groups(request.UserSoapHeader).Select(g => new DomainObjectProxy { ID = g, DisplayName = g }).ToArray() };
        }

        public bool UsesWindowsAuthentication()
        {
            return false;
        }

        public ExistsUserForRequestResponse ExistsUserForRequest(ExistsUserForRequestRequest request)
        {
            return new ExistsUserForRequestResponse { ExistsUserForRequestResult = request.UserSoapHeader != null && request.UserSoapHeader.UserName != null && Users.ContainsKey(request.UserSoapHeader.UserName) };
        }
    }
}
