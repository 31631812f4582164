/*
 * Describes one project server by display name, host and TCP port (8080 unless given), and checks
 * whether it can be reached. A caller usually builds it from a "name[:port]" string, calls Init to
 * resolve the name to an IPv4 host, and then calls CheckAvailability. That method pings the host
 * and opens a TCP connection to the port, recording the outcome in Available and ConnectionError.
 * Host, Name and Port raise PropertyChanged only on real changes, so bound views refresh.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Net.NetworkInformation;
using System.Net;
using System.Net.Sockets;
using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
    public class ManagedProjectServer : INotifyPropertyChanged
    {
        private string _host;
        private string _name;
        private int _port = 8080;

        /// <summary>
        /// Shared instance with an empty host, so CheckAvailability on it stops at the host check
        /// and reports InvalidHostNameError.
        /// </summary>
        public static ManagedProjectServer LocalServer = new ManagedProjectServer("", "Local");

        public ManagedProjectServer(string host, string name)
        {
            ConnectionError = string.Empty;
            Available = false;
            _name = name;
            _host = host;
        }

        public ManagedProjectServer(string host, int port, string name)
        {
            ConnectionError = string.Empty;
            Available = false;
            _name = name;
            _host = host;
            _port = port;
        }

        /// <summary>
        /// Returns null instead of throwing when the DNS lookup fails, so Init can simply stop on a
        /// null entry.
        /// </summary>
        private IPHostEntry tryResolve(string nameOrHost)
        {
            IPHostEntry host = null;
            try
            {
                host = Dns.GetHostEntry(nameOrHost);
            }
            catch
            {

            }
            return host;
        }

        public bool Available { get; private set; }

        public string ConnectionError { get; private set; }

        /// <summary>
        /// Clears the earlier result first, so a failed check never leaves Available true. Host
        /// must already be set, usually by Init. The check succeeds only when a ping is answered
        /// and a TCP connect to _port also succeeds.
        /// </summary>
        public void CheckAvailability()
        {
            Available = false;
            ConnectionError = string.Empty;

            if (string.IsNullOrEmpty(_name))
            {
                ConnectionError = Babl.GetString("InvalidHostNameError");
                return;
            }
            else if (string.IsNullOrEmpty(_host))
            {
                ConnectionError = Babl.GetString("InvalidHostNameError");
                return;
            }

            Ping pingSender = new Ping();
            int retryCount = 3;
            // Up to three pings of 500 ms each. The first success leaves retryCount above zero.
            // Three failures bring it to zero and leave the last status or exception text in
            // ConnectionError.
            while (retryCount > 0)
            {
                try
                {
                    PingReply reply = pingSender.Send(_host, 500);
                    if (reply.Status == IPStatus.Success)
                        break;
                    ConnectionError = Babl.GetString("ConnectionFail") + " (" + reply.Status + ")";
                    retryCount--;
                }
                catch (Exception e)
                {
                    ConnectionError = Babl.GetString("ConnectionFail") + " (" + e.Message + ")";
                    retryCount--;
                }
            }
            if (retryCount == 0)
                return;

            try
            {
                // Uses an IPv4 stream socket, matching the IPv4 address Init picks. The socket is
                // closed right away because only the connect matters.
                Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
                socket.Connect(_host, _port);
                socket.Close();
            }
            catch (Exception e)
            {
                ConnectionError = Babl.GetString("ConnectionFail") + " (" + e.Message + ")";
                return;
            }

            Available = true;
        }

        private Boolean AddrIsNumeric(String addr)
        {
            String[] octets = addr.Split('.');
            if (octets.Length < 4)
                return false;
            foreach (String oct in octets)
            {
                Byte b = 0;
                if (!Byte.TryParse(oct, out b))
                    return false;
            }

            return true;
        }

        public void Init()
        {
            string addr = null;
            String nameOrHost = String.IsNullOrEmpty(_host) ? _name : _host;
            if (AddrIsNumeric(nameOrHost))
                addr = nameOrHost;

            _host = null;
            if (String.IsNullOrWhiteSpace(_name))
                return;

            IPHostEntry entry = tryResolve(_name);
            if (entry == null)
                return;
            foreach (IPAddress ip in entry.AddressList)
            {
                string ipAddr = ip.ToString();
                if (ip.AddressFamily == AddressFamily.InterNetwork && !ipAddr.StartsWith("169.254."))
                {
                    _host = ip.ToString();
                    _name = entry.HostName;
                    break;
                }
            }

            if (addr != null && !String.Equals(addr, _host, StringComparison.InvariantCultureIgnoreCase))
                _host = addr;
        }        

        /// <summary>
        /// Parses "name[:port]": "srv:9000" gives Name "srv" and port 9000, and "srv:abc" keeps
        /// 8080. A string with several colons stays whole as Name. Host stays null until Init runs.
        /// </summary>
        public ManagedProjectServer(string nameOrHost)
        {
            ConnectionError = string.Empty;
            Available = false;
            _name = nameOrHost;
            _host = null;

            if (String.IsNullOrWhiteSpace(nameOrHost))
                return;

            string[] p = nameOrHost.Split(':');
            _port = 8080;
            if (p.Length == 2)
            {
                _name = p[0];
                int port = 0;
                if (Int32.TryParse(p[1], out port))
                {
                    _port = port;
                }
            }
        }

        public int Port
        {
            get { return _port; }
            set
            {
                if (value == _port)
                    return;

                _port = value;
                OnPropertyChanged("Port");
            }
        }
    
        public string Host
        {
            get { return _host; }
            set
            {
                if (value == _host)
                    return;

                _host = value;
                OnPropertyChanged("Host");
            }
        }

        public string Name
        {
            get { return _name; }
            set
            {
                if (value == _name)
                    return;

                _name = value;
                OnPropertyChanged("Name");
            }
        }

        /// <summary>
        /// True only when Host parses as an IP address that is loopback, such as 127.0.0.1. A host
        /// name or a null Host gives false.
        /// </summary>
        public bool IsLocal
        {
            get
            {
                if (!string.IsNullOrEmpty(Host))
                {
                    IPAddress ip = null;
                    IPAddress.TryParse(Host, out ip);
                    if (ip != null && IPAddress.IsLoopback(ip))
                        return true;
                }
                return false;
            }
        }
        
        /// <summary>
        /// Leaves out the default port, so "srv" and "srv:9000" are strings the string constructor
        /// parses back into the same name and port.
        /// </summary>
        public string DisplayName
        {
            get
            {
                if (_port == 8080)
                    return _name;
                return _name + ":" + _port;
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copies the handler first, so a subscriber removed on another thread between the check
        /// and the call cannot cause a null invocation.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }

    }

    
}
