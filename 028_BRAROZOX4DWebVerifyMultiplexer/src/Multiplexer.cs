/*
 * Bridges a web front end to separate worker processes, and also serves as the worker's own entry
 * point. In the host role, FireWebRequestThread answers the page, static-file, credential and test
 * commands itself. Connect spawns an InnerProcess through SpawnInnerProcess and registers it in
 * _processes under a random external id, which goes back in the answer and the womconnid cookie;
 * later commands find their worker by the ConnectionId query value and go through
 * MakeInnerProcessRequestSync. Requests reach a worker's stdin as "id|uri" lines, and Main,
 * running in the worker, answers each on stdout as three lines: id, base64 body, and content type
 * or "error/N". A communicator thread per worker parses these triples into a result table and
 * wakes waiting callers through Monitor pulses; an answer id of ulong.MaxValue reports a fatal
 * worker error.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using System.Xml;
using BRAROZO.X4D.WebVerify.Core.Controller;
using Microsoft.Win32;
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Web;
using System.Linq;
using System.Diagnostics;

namespace BRAROZO.X4D.WebVerify.Multiplexer
{
    public class Multiplexer
    {

        /// <summary>
        /// Captures the digits of the first Handle="..." attribute in a worker's Connect answer.
        /// For an answer containing Handle="42", Groups[1] is "42", which Connect parses and
        /// reports as the inner connection id. With no match, Groups[1].Value is empty and
        /// int.Parse fails.
        /// </summary>
        static Regex regexConnId = new Regex(" Handle=\"([0-9]+)\"");
        /// <summary>
        /// Directory of the running assembly, made absolute and ending in a separator. It is the
        /// worker's working directory and executable location, the base for every static file, and
        /// the prefix a resolved static path must start with. The trailing separator is what lets
        /// plain concatenations such as "static/index.htm" form a valid path.
        /// </summary>
        static string staticfilesdir = Path.GetFullPath(Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath)) + Path.DirectorySeparatorChar;
        /// <summary>
        /// Payload of ConnectionStateChanged. The first constructor reports a plain state change.
        /// The second carries exception details and fixes the state to Disconnected, so every error
        /// report also reads as a disconnect.
        /// </summary>
        public class WebVerifyConnectionEventArgs : EventArgs
        {
            /// <summary>
            /// Established and Closed are declared equal to Connected and Disconnected, so each
            /// pair shares one underlying value and compares equal.
            /// </summary>
            public enum EState { 
                Connected,
                Disconnected,
                Established = Connected,
                Closed = Disconnected
            }
            public string MachineName { get; private set; }
            public int WomConnection { get; private set; }
            public int PID { get; private set; }
            public EState State { get; private set; }
            /// <summary>
            /// True only for arguments built by the error constructor with a non-null stacktrace;
            /// plain state changes leave every Error_ property null.
            /// </summary>
            public bool HasErrorInformation { get { return this.Error_Stacktrace != null; } }
            public string Error_Stacktrace { get; private set; }
            public string Error_ExceptionClass { get; private set; }
            public string Error_Message { get; private set; }

            public WebVerifyConnectionEventArgs(string machineName, EState state, int womConnection, int pid)
            {
                this.MachineName = machineName;
                this.WomConnection = womConnection;
                this.State = state;
                this.PID = pid;
            }
            /// <summary>
            /// Takes stacktrace, class and message in that order, while the private firing helper
            /// receives class, message and stacktrace; the helper reorders them when calling this
            /// constructor.
            /// </summary>
            public WebVerifyConnectionEventArgs(string machineName, int womConnection, int pid, string stacktrace, string exceptionclass, string exceptionmsg)
            {
                this.MachineName = machineName;
                this.WomConnection = womConnection;
                this.PID = pid;
                this.Error_Stacktrace = stacktrace;
                this.Error_Message = exceptionmsg;
                this.Error_ExceptionClass = exceptionclass;
                this.State = EState.Disconnected;
            }
        }

        public event EventHandler<WebVerifyConnectionEventArgs> ConnectionStateChanged;
        /// <summary>
        /// Raises the event synchronously on the calling thread, which may be a worker's
        /// communicator thread or a thread-pool thread, so handlers can run concurrently. Nothing
        /// happens when no handler is attached.
        /// </summary>
        private void _fireConnStateChange(string machineName, WebVerifyConnectionEventArgs.EState state, int womConnection, int pid) {
            if (this.ConnectionStateChanged != null) this.ConnectionStateChanged(this, new WebVerifyConnectionEventArgs(machineName, state, womConnection, pid));
        }
        private void _fireConnStateChange(string machineName, int womConnection, int pid, string eclass, string emsg, string estacktrace)
        {
            if (this.ConnectionStateChanged != null) this.ConnectionStateChanged(this, new WebVerifyConnectionEventArgs(machineName, womConnection, pid, estacktrace, eclass, emsg));
        }

        /// <summary>
        /// Maps the external connection id to its worker; the id is a random value above 1,000,000,
        /// issued by Connect and sent in the womconnid cookie. Connect adds entries, and the
        /// worker's Exited handler, raised by Kill, removes them.
        /// </summary>
        private Dictionary<int, InnerProcess> _processes = new Dictionary<int, InnerProcess>();
        /// <summary>
        /// Credentials posted through logininfo, keyed by the lowercased user name. Each request
        /// looks up its user here and, when found, passes the record to new workers so they start
        /// under that account.
        /// </summary>
        private Dictionary<string, WebVerifyImpersonation> impersonations = new Dictionary<string, WebVerifyImpersonation>();
        /// <summary>
        /// Static map from profile name to the PID of the worker most recently connected for it.
        /// CheckFSLock reads it to refuse a second concurrent worker for a local file-system
        /// profile.
        /// </summary>
        private static Dictionary<string,int> profileToPID = new Dictionary<string, int>();


        [DllImport("kernel32.dll")]
        static extern IntPtr GetStdHandle(StdHandle std);

        enum StdHandle
        {
            Stdin = -10,
            Stdout = -11,
            Stderr = -12,
        }

        [DllImport("kernel32.dll")]
        static extern bool CloseHandle(IntPtr hdl);

        [DllImport("kernel32.dll")]
        static extern ErrorModes SetErrorMode(ErrorModes uMode);

        [Flags]
        public enum ErrorModes : uint
        {
            SYSTEM_DEFAULT = 0x0,
            SEM_FAILCRITICALERRORS = 0x0001,
            SEM_NOALIGNMENTFAULTEXCEPT = 0x0004,
            SEM_NOGPFAULTERRORBOX = 0x0002,
        }

        /// <summary>
        /// Counter for the ids of requests forwarded to workers. It starts at 0, and each forward
        /// takes the current value and increments it. The worker protocol reserves ulong.MaxValue
        /// for a fatal error report.
        /// </summary>
        private static ulong requestid = 0;

        /// <summary>
        /// Serialises an exception as Root/Exception with Stacktrace, Class and Message attributes,
        /// plus an XML declaration and indentation. The host returns it as an error body, and Main
        /// writes it under id ulong.MaxValue, which UnpackErrorAnswer reads back. Class is the
        /// short type name, unlike the full names used in the connection events.
        /// </summary>
        private static string GenerateErrorAnswer(Exception e)
        {
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", null));
            XmlElement root = doc.CreateElement("Root");
            doc.AppendChild(root);
            XmlElement el = doc.CreateElement("Exception");
            el.SetAttribute("Stacktrace", e.StackTrace);
            el.SetAttribute("Class", e.GetType().Name);
            el.SetAttribute("Message", e.Message);
            root.AppendChild(el);
            StringWriter swr = new StringWriter();
            System.Xml.XmlTextWriter writer = new System.Xml.XmlTextWriter(swr);
            writer.Formatting = System.Xml.Formatting.Indented;
            doc.WriteTo(writer);
            return swr.ToString();
        }
        /// <summary>
        /// Inverse of GenerateErrorAnswer: decodes the bytes as UTF-8, selects /Root/Exception and
        /// reads its three attributes. A missing element or attribute yields null and the following
        /// member access throws, which ends the calling communicator thread through its catch
        /// block.
        /// </summary>
        private static void UnpackErrorAnswer(byte[] xml, out string stacktrace, out string eclass, out string message)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(System.Text.Encoding.UTF8.GetString(xml));
            XmlNode el = doc.SelectSingleNode("/Root/Exception");
            stacktrace = el.Attributes["Stacktrace"].Value;
            eclass = el.Attributes["Class"].Value;
            message = el.Attributes["Message"].Value;
        }

        /// <summary>
        /// One decoded answer from a worker. errorcode stays 0 unless the type line was "error/N";
        /// then it holds N and mimetype becomes text/xml.
        /// </summary>
        private class InnerProcessResult
        {
            public string mimetype;
            public byte[] content;
            public int errorcode;
        }

        /// <summary>
        /// Host-side handle for one worker process. The constructor starts the communicator thread,
        /// which waits until Start has set the pid, then reads answer triples from stdout into
        /// requests; EnqueueRequest writes to stdin. Waiters lock this object and call Monitor.Wait
        /// with a timeout, and the communicator pulses both requests and this object after storing
        /// an answer. Alive turns false only in Kill, which also raises Exited.
        /// </summary>
        private class InnerProcess
        {
            public bool Alive { get; private set; }
            public int Id { get { return this.pid; } }
            private StreamWriter standardIn;
            private StreamReader standardOut;
            private StreamReader standardErr;

            /// <summary>
            /// Without impersonation the worker starts with empty credentials and create_netonly
            /// true; with it, the stored user, domain and password and create_netonly false. The
            /// admitObituary callback given to RunAs stops the communicator without exiting the
            /// process and clears the three streams, so a later EnqueueRequest throws its shut-down
            /// exception. Failures are logged and not rethrown, leaving pid at -1.
            /// </summary>
            public void Start(WebVerifyImpersonation impersonation, Dictionary<string,string> additionalEnvironment = null)
            {
                try
                {
                    uint hProcess = 0, hMainThread = 0;
                    string user = "", domain = "", password = "";
                    bool create_netonly = true;
                    if (impersonation != null)
                    {
                        user = impersonation.username;
                        domain = impersonation.domain;
                        password = impersonation.password;
                        create_netonly = false;
                    }
                    RunAs.StartProcess(
                        workingdir: staticfilesdir,
                        cmdline: staticfilesdir + "Multiplexer.exe",
                        username: user,
                        domainname: domain,
                        password: password,
                        create_netonly: create_netonly,
                        pid: ref hMainThread,
                        hProcess: ref hProcess,
                        stdin: out standardIn,
                        stdout: out standardOut,
                        stderr: out standardErr,
                        admitObituary: () => { this.Kill(withExit: false); this.standardErr = null; this.standardIn = null; this.standardOut = null; },
                        additionalEnvironment: additionalEnvironment
                    );
                    // The value RunAs returns through its pid parameter becomes Id. Assigning it
                    // is what releases the communicator thread from its 100 ms polling loop.
                    this.pid = (int)hMainThread;
                }
                catch (Exception e)
                {
                    Logger.Instance.LogProblem("Unable to spawn WebVerify process");
                    Logger.Instance.LogException(e);
                }
            }
            public event EventHandler<InnerProcessExceptionEventArgs> InnerProcessCrashed;
            public event EventHandler<InnerProcessExceptionEventArgs> Exited;
            public class InnerProcessExceptionEventArgs : EventArgs
            {
                public string Stacktrace { get; private set; }
                public string ExceptionClass { get; private set; }
                public string Message { get; private set; }
                public InnerProcessExceptionEventArgs(string e_stacktrace, string e_class, string e_message)
                {
                    this.Stacktrace = e_stacktrace;
                    this.ExceptionClass = e_class;
                    this.Message = e_message;
                }
            }
            /// <summary>
            /// -1 until Start succeeds; the communicator thread waits for it to change, and Kill
            /// uses it to find the OS process.
            /// </summary>
            private int pid = -1;
            /// <summary>
            /// Answers stored by request id; GetInnerProcessResult trims this table once it holds
            /// more than 100 entries.
            /// </summary>
            private Dictionary<ulong, InnerProcessResult> requests = new Dictionary<ulong, InnerProcessResult>();
            /// <summary>
            /// Maps a browser-supplied RequestId value to the request id first forwarded for it. A
            /// repeated browser request then waits on the first answer instead of reaching the
            /// worker twice.
            /// </summary>
            private Dictionary<string, ulong> requestsontheway = new Dictionary<string, ulong>();
            /// <summary>
            /// Serialises writes to stdin so the "id|url" lines of concurrent callers are not
            /// interleaved.
            /// </summary>
            private object streamSemaphore = new object();
            public InnerProcess(Multiplexer m, string remoteMachineName)
            {
                this.Alive = true;
                this.CommunicatorThread = new Thread(() =>
                {
                    // The thread starts before Start runs, so the streams are not yet assigned; it
                    // polls every 100 ms until Id leaves -1. An exception during the sleep is
                    // ignored and polling continues.
                    bool wait = false;
                    while (!wait)
                    {
                        try {
                            Thread.Sleep(100);
                            wait = this.Id > -1;
                        } catch (Exception) {
                        }
                    }

                    try
                    {
                        while (true)
                        {
                            string mimetype;
                            byte[] content;
                            ulong answerrequestid;
                            int errorcode = 0;
                            // Each answer is three lines: request id, base64 body, then content
                            // type or "error/N". A null line means the worker closed stdout; the
                            // loop ends and the finally block reports Disconnected.
                            String rlid = standardOut.ReadLine();
                            if (rlid == null)
                            {
                                break;
                            }
                            // Lines starting with these texts are skipped only where a request id
                            // is expected. Anything else there that is not an unsigned integer
                            // ends the thread with a FormatException carrying the line.
                            if (rlid.StartsWith("checking mirror at") || rlid.StartsWith("source database is")) continue;
                            try
                            {
                                answerrequestid = ulong.Parse(rlid);
                            }
                            catch (FormatException e4)
                            {
                                throw new FormatException("Invalid answerrequest id: " + rlid, e4);
                            }
                            string base64 = standardOut.ReadLine();
                            try
                            {
                                content = Convert.FromBase64String(base64);
                            }
                            catch (FormatException e5)
                            {
                                // On an invalid body line, the rest of stdout is read into the
                                // message before throwing, which blocks until the worker closes
                                // its output.
                                base64 += "\n" + standardOut.ReadToEnd();
                                throw new FormatException("Invalid base64 answer: " + base64, e5);
                            }
                            mimetype = standardOut.ReadLine();
                            // For "error/404", errorcode becomes 404 and the content is treated as
                            // text/xml. A non-numeric suffix makes int.Parse throw and ends the
                            // thread.
                            if (mimetype.StartsWith("error/"))
                            {
                                errorcode = int.Parse(mimetype.Substring(6));
                                mimetype = "text/xml";
                            }
                            InnerProcessResult ipr = new InnerProcessResult() { mimetype = mimetype, content = content, errorcode = errorcode };
                            // Id ulong.MaxValue is what Main writes when it fails outside a
                            // request thread. The body is unpacked as an exception and raised as
                            // InnerProcessCrashed, and reading stops, since Main returns right
                            // after writing it.
                            if (answerrequestid == ulong.MaxValue)
                            {
                                string stacktrace;
                                string eclass;
                                string message;
                                Multiplexer.UnpackErrorAnswer(ipr.content, out stacktrace, out eclass, out message);
                                if (this.InnerProcessCrashed != null) {
                                    this.InnerProcessCrashed(this, new InnerProcessExceptionEventArgs(stacktrace, eclass, message));
                                }
                                break;
                            }
                            else
                            {
                                // An answer for an id already present overwrites it. The second
                                // pulse matters because MakeInnerProcessRequestSync and
                                // SpawnInnerProcess wait on the InnerProcess itself; without it
                                // they would notice the answer only when their 1000 or 50 ms wait
                                // timeout elapses.
                                lock (this.requests)
                                {
                                    this.requests[answerrequestid] = ipr;
                                    Monitor.PulseAll(this.requests);
                                }
                                lock (this)
                                {
                                    Monitor.PulseAll(this);
                                }
                            }
                        }
                    }
                    catch (Exception e5)
                    {
                        Logger.Instance.LogException(e5);
                        // Kill aborts this thread, and the resulting ThreadAbortException lands
                        // here too, so a killed worker also produces an error event. The
                        // connection id is -1 because the inner id is not known here.
                        m._fireConnStateChange(remoteMachineName, -1, this.Id, e5.GetType().FullName, e5.Message, e5.StackTrace);
                    }
                    finally
                    {
                        // Runs however the thread ends, so each end of the thread yields a
                        // Disconnected event, preceded by an error event when an exception ended
                        // it.
                        m._fireConnStateChange(remoteMachineName, WebVerifyConnectionEventArgs.EState.Disconnected, -1, this.Id);
                    }
                });
                // Background, so a running communicator does not keep the host process alive.
                this.CommunicatorThread.IsBackground = true;
                this.CommunicatorThread.Name = "WV Inner process console communicator";
                this.CommunicatorThread.Start();
            }
            public Thread CommunicatorThread { get; private set; }
            /// <summary>
            /// Forwards one request unless the URL carries a RequestId already seen; then it
            /// returns the earlier request id and writes nothing, so the caller waits for the first
            /// answer. For "GetX?ConnectionId=5&amp;RequestId=ab12&amp;CallId=3" the key is "ab12".
            /// Callers must wait on the returned id, not the one passed in.
            /// </summary>
            public ulong EnqueueRequest(ulong requestid, string url)
            {

                string rid = null;
                try
                {
                    // IndexOf returns -1 when the name is absent, giving 9, so the i >= 10 test
                    // separates present from absent. Any failure here only leaves rid null, which
                    // skips the repeat check.
                    int i = url.IndexOf("RequestId=") + 10;
                    if (i >= 10)
                    {
                        rid = url.Substring(i);
                        int j = rid.IndexOf("&");
                        if (j >= 0)
                        {
                            rid = rid.Substring(0, j);
                        }
                    }
                }
                catch (Exception)
                {

                }

                if (rid != null)
                {
                    lock (this.requestsontheway)
                    {
                        if (requestsontheway.ContainsKey(rid))
                        {
                            Logger.Instance.LogDebug("Browser repeated request " + rid);
                            return requestsontheway[rid];
                        }
                        else
                        {
                            requestsontheway[rid] = requestid;
                        }
                    }
                }


                // Main splits the "id|url" line at its first bar. A null standardIn means the
                // admitObituary callback has run, so the request fails with the shut-down message
                // instead of writing.
                lock (this.streamSemaphore)
                {
                    if (this.standardIn == null)
                    {
                        throw new Exception("The server connection was shut down due to a timeout or a severe problem on server side.");
                    }
                    Logger.Instance.LogDebug("Outer process enqueues: " + url);
                    this.standardIn.WriteLine(requestid + "|" + url);
                    this.standardIn.Flush();
                }
                return requestid;
            }
            /// <summary>
            /// Waiters call this inside their loop under the requests lock, which pairs with the
            /// store in the communicator thread.
            /// </summary>
            public bool IsInnerProcessRequestAnswered(ulong requestid)
            {
                lock (this.requests)
                {
                    return this.requests.ContainsKey(requestid);
                }
            }
            /// <summary>
            /// Once more than 100 answers are stored, the ids are sorted and all but the 50 highest
            /// are dropped; with 101 entries, 51 are removed. The indexer then throws
            /// KeyNotFoundException when the requested id has no answer, which is what a waiter
            /// sees when the worker died before answering.
            /// </summary>
            public InnerProcessResult GetInnerProcessResult(ulong requestid)
            {
                InnerProcessResult res = null;
                lock(this.requests)
                {
                    if (this.requests.Count > 100) {
                        List<ulong> requestids = this.requests.Keys.ToList();
                        requestids.Sort();
                        requestids.RemoveRange(requestids.Count-50,50);
                        foreach (ulong rid in requestids) {
                            this.requests.Remove(rid);
                        }
                    }
                    res = this.requests[requestid];
                }
                return res;
            }
            public void Kill(bool withExit = true)
            {
                // Alive goes false first so waiting callers leave their loops; then the
                // communicator thread is aborted. With withExit the OS process is killed as well,
                // and failures there, such as an already exited process, are only logged. Exited
                // is raised with null arguments; the Connect handler uses it to drop the
                // _processes entry.
                this.Alive = false;
                this.CommunicatorThread.Abort();
                if (withExit)
                {
                    try
                    {
                        Process.GetProcessById(this.pid).Kill();
                    }
                    catch (Exception e)
                    {
                        Logger.Instance.LogException(e);
                    }
                }
                if (this.Exited != null) this.Exited(this, null);
            }
        }
        /// <summary>
        /// Worker entry point. An optional first argument is base64 of a UTF-8 query string whose
        /// pairs become environment variables before the core starts. Each stdin line "id|uri" goes
        /// to core.InvokeMethod on its own thread. Any failure outside those threads is reported on
        /// stdout under id ulong.MaxValue.
        /// </summary>
        private static void Main(string[] args)
        {
            try {
                //prepare environment from argument
                if (args.Length >= 1)
                {
                    var additionalEnvironment = HttpUtility.ParseQueryString(Encoding.UTF8.GetString(Convert.FromBase64String(args[0])));
                    foreach(var k in additionalEnvironment.Keys) {
                        Environment.SetEnvironmentVariable((string)k, additionalEnvironment[(string)k]);
                    }
                }

                // State shared through closures by the read loop, the request threads and the
                // watchdog: terminate ends both loops, and every stdin line renews
                // lastRequestTime.
                int _last_hwnd = 0;
                DateTime lastRequestTime = DateTime.Now;
                bool terminate = false;
                Core.Program core = null;

                // Every 5 s: if termination is requested, Disconnect runs on a separate thread,
                // the watchdog waits up to 20 s for IsDisconnected, then exits, falling back to
                // Process.Kill. Otherwise it reports a newly seen main window and requests
                // termination after more than 240 s without a stdin line. An orphaned worker thus
                // exits roughly 245 to 270 s after its last request. Exceptions in a tick are
                // logged and the loop continues.
                var watchDogThread = new Thread(() =>
                {
                    while (true)
                    {
                        try {
                            Thread.Sleep(5000);
                            if (terminate)
                            {
                                // Disconnect runs off the watchdog thread, so a call that hangs
                                // cannot delay the forced exit after the 20 s wait.
                                new Thread(() =>
                                {
                                    try {
                                        if (!core.IsDisconnecting) {
                                            core.Disconnect();
                                        }
                                    } catch (Exception e) {
                                        Logger.Instance.LogException(e);
                                    }
                                }) { IsBackground = true, Name = "WV WatchCat" }.Start();
                                //wait up to 20 more seconds
                                for (var i = 0; i < 20; i++)
                                {
                                    Thread.Sleep(1000);
                                    if (core != null && core.IsDisconnected) break;
                                }

                                try {
                                    Logger.Instance.LogInfo("Trying to terminate via Environment.Exit");
                                    Environment.Exit(0);
                                }
                                catch (Exception e) {
                                    Logger.Instance.LogException(e);
                                    Logger.Instance.LogInfo("Trying to terminate via Process.Kill");
                                    Process.GetCurrentProcess().Kill();                                    
                                }
                                break;
                            }
                            // A window is reported only when its handle is positive and differs
                            // from the last one reported, so each new handle yields one
                            // ServerWindowDetected event carrying the window title.
                            var hwnd = Process.GetCurrentProcess().MainWindowHandle.ToInt32();
                            if (hwnd > 0 && hwnd != _last_hwnd)
                            {
                                _last_hwnd = hwnd;
                                var payload = new Dictionary<string, string>();
                                payload["Title"] = Process.GetCurrentProcess().MainWindowTitle;
                                core.FireAndForgetClientEvent("ServerWindowDetected", payload);
                            }
                            if ((DateTime.Now - lastRequestTime).TotalSeconds > 240)
                            {
                                terminate = true;
                                Logger.Instance.LogInfo("Termination due to orphaned state (no communication since some time).");
                            }
                        } catch (Exception e) {
                            Logger.Instance.LogException(e);
                        }
                    }
                });
                watchDogThread.Name = "WV WatchDog";
                watchDogThread.IsBackground = true;
                watchDogThread.Start();

                string request = null;
                core = new Core.Program();
                Logger.Instance.LogInfo("This is a logfile for an inner BRAROZOJalnevo component process with PID " + Process.GetCurrentProcess().Id + ".");

                // Requests run concurrently, so answers may leave in any order; the host matches
                // them by id. A null or empty line, as when the host closes stdin, ends the loop
                // and leads to Disconnect.
                do
                {
                    string requestid = "-1";
                    //this thread handles input and shutdown
                    request = Console.In.ReadLine();
                    lastRequestTime = DateTime.Now;

                    Logger.Instance.LogDebug("Request: " + request);
                    if (string.IsNullOrEmpty(request)) break;
                    // A line without a bar makes IndexOf return -1 and Substring throw. That
                    // reaches the outer catch: the worker writes a ulong.MaxValue error triple and
                    // Main returns.
                    int firstbar = request.IndexOf("|");
                    requestid = request.Substring(0, firstbar);
                    string uristring = request.Substring(firstbar + 1);
                    int questionmark = uristring.IndexOf("?");
                    // cmd is the part before '?', such as "GetJob" for "GetJob?x=1"; only the
                    // error path uses it.
                    string cmd = questionmark > -1 ? uristring.Substring(0, questionmark) : uristring;

                    new Thread(() =>
                    {
                        try
                        {
                            Core.Response answer = core.InvokeMethod(uristring);
                            // Locking Console.Out keeps each three-line answer together when
                            // several request threads finish at once.
                            lock (Console.Out)
                            {
                                Console.Out.WriteLine(requestid);
                                Console.Out.WriteLine(answer.ToBase64String());
                                if (answer.IsError)
                                {
                                    Console.Out.WriteLine("error/" + answer.ErrorCode);
                                }
                                else
                                {
                                    Console.Out.WriteLine(answer.ContentType);
                                }
                            }
                            // Setting terminate stops the read loop at its next condition check
                            // and makes the watchdog start its shutdown on its next tick.
                            if (answer.IsTerminationFlagged)
                            {
                                terminate = true;
                            }
                        }
                        catch (Exception e2)
                        {
                            Logger.Instance.LogException(e2);

                            lock (Console.Out)
                            {
                                Console.Out.WriteLine(requestid);
                                // When the core has no job and the command is not one of the
                                // listed job or connection commands, the failure is answered with
                                // an empty body; otherwise with the exception XML. Both use the
                                // type line text/xml rather than "error/N", so the host records
                                // error code 0.
                                if (core.HasNoJob && !new string[] { "GetJobList", "GetJob", "Connect", "CancelJob", "SaveJob", "SendToSupervisor" }.Contains(cmd))
                                {
                                    Console.Out.WriteLine(Convert.ToBase64String(Encoding.UTF8.GetBytes("")));
                                }
                                else
                                {
                                    Console.Out.WriteLine(Convert.ToBase64String(Encoding.UTF8.GetBytes(GenerateErrorAnswer(e2))));
                                }
                                Console.Out.WriteLine("text/xml");
                            }
                        }
                    }) { IsBackground = true, Name = "WV Console for: " + uristring }.Start();
                } while (!string.IsNullOrEmpty(request) && !terminate);

                //try disconnect cleanly
                terminate = true;
                // Reached when stdin ends or termination was flagged. terminate is set first, so
                // the watchdog forces an exit if Disconnect does not return.
                core.Disconnect();
            }
                catch (Exception e) {
                    Logger.Instance.LogException(e);
                    string answer = GenerateErrorAnswer(e);
                    lock (Console.Out)
                    {
                        // The reserved id ulong.MaxValue tells the host's communicator thread to
                        // unpack the body as a fatal error and stop reading.
                        Console.Out.WriteLine(ulong.MaxValue.ToString());
                        Console.Out.WriteLine(Convert.ToBase64String(Encoding.UTF8.GetBytes(answer)));
                        Console.Out.WriteLine("text/xml");
                    }
                }
              
        }

        /// <summary>
        /// Credentials recorded by logininfo; Start runs the worker under them.
        /// </summary>
        public class WebVerifyImpersonation
        {
            public string username;
            public string domain;
            public string password;
        }
        /// <summary>
        /// Resolves the worker from the ConnectionId query value, the external id issued by
        /// Connect. A missing or non-integer value gives -1 and a 500 answer with an empty body;
        /// "ConnectionId=4746~1220276533" fails to parse the same way. An unknown id waits 5 s and
        /// throws, which the caller turns into an error answer. Otherwise the request is forwarded
        /// and the caller blocks until the answer arrives or the worker dies.
        /// </summary>
        public void MakeInnerProcessRequestSync(string requestCmd, string requestUri, out string contentType, out byte[] result, out int errorcode)
        {
            int wom_connection = (int)getParameterFromUrlAsInteger(requestUri, "ConnectionId");
            if (wom_connection > -1) {
                InnerProcess proc;
                if (!this._processes.TryGetValue(wom_connection, out proc))
                {
                    Thread.Sleep(5000); //slow down malicious attempt to brute-force connectionids
                    throw new Exception("Connection lost.");
                }
                ulong myrequestid;
                // Ids come from the shared counter under a lock, so concurrent requests on this
                // instance do not share an id.
                lock (this){
                    myrequestid = requestid++;
                }
                myrequestid = proc.EnqueueRequest(myrequestid, requestUri);                
                // Monitor.Wait needs the lock on proc and releases it while waiting, which lets
                // the communicator thread take it to pulse. The 1 s timeout re-checks Alive, so a
                // dead worker does not block the caller; if it died unanswered,
                // GetInnerProcessResult throws.
                lock (proc)
                {
                    while (!proc.IsInnerProcessRequestAnswered(myrequestid) && proc.Alive)
                    {
                        Monitor.Wait(proc, 1000);
                    }
                    InnerProcessResult ipr = proc.GetInnerProcessResult(myrequestid);
                    contentType = ipr.mimetype;
                    result = ipr.content;
                    errorcode = ipr.errorcode;
                }
                // After a Disconnect answer, Kill(false) releases the worker: the communicator
                // stops and the Exited handler removes the _processes entry, but the OS process is
                // not killed here.
                if (requestCmd == "Disconnect")
                {
                    proc.Kill(false);
                }
            } else {
                contentType = "application/septet-stream";
                result = new byte[0];
                errorcode = 500;
            }
        }
        static void CheckFSLock(string profileName) {
            // Only profiles whose registry Connector value is ConnectorFS.Connector are checked. A
            // missing profile key leaves rk null and the next line throws, failing Connect.
            RegistryKey rk = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Zendelor\Jalnevo\DCore\Profiles\" + profileName);
            var conn_name = rk.GetValue("Connector").ToString();
            if (conn_name != "ConnectorFS.Connector") { //only care about local FS
                return;
            }

            // With no recorded PID, TryGetValue leaves pid at 0. Any lookup failure leaves proc
            // null, and the check passes.
            int pid = -1;
            profileToPID.TryGetValue(profileName, out pid);
            Process proc = null;
            try {
                proc = Process.GetProcessById(pid);
            }
            catch (Exception) {
            }
            
            // RunAs starts the worker through mono where Mono runs, so there the worker's process is named mono
            if (proc != null && (proc.ProcessName == "Multiplexer" || (Type.GetType("Mono.Runtime") != null && proc.ProcessName.StartsWith("mono", StringComparison.Ordinal)))) {
                throw new Exception("Verify profile '" + profileName + "' already running.");
            }
        }

        private void prepareIndexPage(string scriptinjectee, string scriptpreinjectee, string webverifystyle, out byte[] result) {
            string s = File.ReadAllText(staticfilesdir + "static/index.htm");

            int si = s.IndexOf("InjectionMarker");
            si = s.IndexOf("*/", si) + 2;
            s = s.Insert(si,scriptinjectee);

            int si2 = s.IndexOf("InjectionPreMarker");
            si2 = s.IndexOf("*/", si2) + 2;
            s = s.Insert(si2,scriptpreinjectee);


            if (!String.IsNullOrEmpty(webverifystyle)) {
                // For style "dark" this inserts a link to static/css/main.dark.css after the "-->"
                // that follows InjectionStyleMarker.
                string css = "<link rel='stylesheet' href='static/css/main." + webverifystyle + ".css' type='text/css' />";
                int si3 = s.IndexOf("InjectionStyleMarker");
                si3 = s.IndexOf("-->", si3) + 3;
                s = s.Insert(si3, css);
            }

            result = System.Text.Encoding.UTF8.GetBytes(s);
        }

        private string getlanguageinjectee(string uri, IList<string> userLanguages)
        {
            // The dummy host lets the relative URI parse so its query can be read. The Lang
            // parameter wins, then the first browser language, then en-US. "start?Lang=de-DE"
            // yields uilanguage='de-DE'; with the value JavaScript-escaped inside the quotes.
            var qs = HttpUtility.ParseQueryString(new System.Uri("http://x/" + uri).Query);
            string userLanguage = "en-US";
            if (qs.AllKeys.Contains("Lang")) {
                userLanguage = qs["Lang"];
            } else if (userLanguages != null && userLanguages.Count > 0) {
                userLanguage = userLanguages[0];
            }
            return "uilanguage='" + HttpUtility.JavaScriptStringEncode(userLanguage) + "';";
        }

        /// <summary>
        /// Credentials in logininfo arrive as base64 of UTF-8 text. A missing parameter passes
        /// null, and FromBase64String throws ArgumentNullException.
        /// </summary>
        public string decodecredentialcomponent(string x) {
            return Encoding.UTF8.GetString(Convert.FromBase64String(x));
        }

        /// <summary>
        /// Entry point for every web request. Frame blocking and the empty-command redirect run on
        /// the caller's thread; everything else runs as a thread-pool item, so the method returns
        /// before the response is written. The command picks the branch: page, static-file,
        /// credential and test commands are answered locally, Connect, GetProfileList and
        /// GetUiStrings spawn workers, and anything else goes to the connected worker.
        /// </summary>
        public void FireWebRequestThread(string requestCmd, string requestUri, IList<string> userLanguages, string userAgent, HttpResponse response, string machineName, string username, string webverifystyle, bool allowSkipJobList = false, bool allowAnonymous = false, Dictionary<string,string> additionalEnvironment = null)
        {
            //enforce include control (somewhat useful, valid browser feature)
            response.addHeader("X-Frame-Options", "DENY");

            //see whether a valid request is claimed
            if (requestCmd == "")
            {
                response.redirectTo("start");
                return;
            }

            //answer the request.
            ThreadPool.QueueUserWorkItem(new WaitCallback((o) =>
            {
                
                // Branches that set nothing, such as logininfo and __Test, answer with these
                // defaults: an empty text/xml body. caching, forcenocache and noBase64 feed the
                // Cache-Control choice after the dispatch.
                byte[] result = new byte[0];
                string contentType = "text/xml";
                int errorcode = 0;
                bool caching = false;
                bool forcenocache = false;
                bool noBase64 = false;

                Logger.TimeMeasurement tm = null;
                // logininfo URIs, which carry the encoded credentials, are neither logged nor
                // timed; tm stays null for them.
                if (!requestUri.StartsWith("logininfo")) {
                    Logger.Instance.LogDebug("Req: " + requestUri);
                    tm = Logger.Instance.StartTimeMeasurement("Finished " + requestUri);
                }

                WebVerifyImpersonation imp = null;
                // A null user name, or one without a logininfo record, leaves imp null, so spawned
                // workers start without impersonation.
                if (username != null) impersonations.TryGetValue(username.ToLower(), out imp);

                try
                {
                    if (requestCmd == "start")
                    {
                        string userLanguage = getlanguageinjectee(requestUri, userLanguages);
                        prepareIndexPage("BRAROZO.X4D.WebVerifyClient.Utils.ShowProfileList();", userLanguage, webverifystyle, out result);
                        contentType = "text/html";
                        caching = false;
                    }
                    else if (requestCmd.StartsWith("profile_"))
                    {
                        // For "profile_Sales~Q3/extra" the part from the first '/' on is dropped.
                        // With allowSkipJobList the text after '~' becomes the job ("Q3") and the
                        // profile is "Sales"; otherwise "Sales~Q3" is the profile and the job is
                        // empty. Both are escaped into the JavaScript call.
                        string sp = requestCmd.Substring(8);
                        int sp2 = sp.IndexOf("/");
                        string jobName = "";
                        if (sp2 > -1) sp = sp.Substring(0, sp2);
                        int sp3 = sp.IndexOf("~");
                        if (allowSkipJobList && sp3 > -1) {
                            jobName = sp.Substring(sp3+1);
                            sp = sp.Substring(0, sp3);
                        }
                        string userLanguage = getlanguageinjectee(requestUri, userLanguages);
                        prepareIndexPage("BRAROZO.X4D.WebVerifyClient.Utils.StartProfile('" + HttpUtility.JavaScriptStringEncode(sp) + "', '" + HttpUtility.JavaScriptStringEncode(jobName) + "');", userLanguage, webverifystyle, out result);
                        contentType = "text/html";
                        caching = false;
                    }
                    else if (requestCmd == "starttest")
                    {
                        string sp = requestCmd.Substring(8);
                        int sp2 = sp.IndexOf("/");
                        if (sp2 > -1) sp = sp.Substring(0, sp2);
                        string userLanguage = getlanguageinjectee(requestUri, userLanguages);
                        // The page connects to the fixed profile Verify_FS_1 and, in the callback,
                        // adds static/test.js and static/_test.js as script elements.
                        prepareIndexPage("BRAROZO.X4D.WebVerifyClient.Utils.ConnectToJalnevo('Verify_FS_1', function(){var x=document.createElement('script');x.setAttribute('src','static/test.js');document.body.appendChild(x);x=document.createElement('script');x.setAttribute('src','static/_test.js');document.body.appendChild(x);});", userLanguage, webverifystyle, out result);
                        contentType = "text/html";
                        caching = false;
                    }
                    else if (requestCmd.StartsWith("static/"))
                    {
                        // A resolved path is served only if it begins with staticfilesdir;
                        // otherwise the request is logged and answered with an empty body.
                        string localfile = Path.GetFullPath(Multiplexer.staticfilesdir + requestCmd.Replace("..", ""));
                        try
                        {
                            //static image redirection
                            string imgdir = Path.DirectorySeparatorChar + "img" + Path.DirectorySeparatorChar;
                            // Paths containing an img folder are first tried in a subfolder named
                            // after the style: static/img/logo.png with style "dark" becomes
                            // static/img/dark/logo.png when that file exists; otherwise the plain
                            // file is used.
                            if (localfile.Contains(imgdir))
                            {
                                string redirectfilename = localfile.Replace(imgdir, imgdir + webverifystyle + Path.DirectorySeparatorChar);
                                if (File.Exists(redirectfilename)) {
                                    localfile = redirectfilename;
                                }
                            }

                            if (localfile.StartsWith(Multiplexer.staticfilesdir))
                            { //will throw exception if file does not exist
                                result = File.ReadAllBytes(localfile);
                                // The type comes from the requested name's ending. Only .png sets
                                // noBase64 and caching, and forcenocache follows whether the type
                                // starts with "image".
                                if (requestCmd.EndsWith(".js"))
                                {
                                    contentType = "text/javascript";
                                }
                                else if (requestCmd.EndsWith(".png"))
                                {
                                    contentType = "image/png";
                                    noBase64 = true;
                                    caching = true;
                                }
                                else if (requestCmd.EndsWith(".css"))
                                {
                                    contentType = "text/css";
                                }
                                else
                                {
                                    contentType = "application/octet-stream";
                                }
                                forcenocache = contentType.StartsWith("image");
                            }
                            else
                            {
                                Logger.Instance.LogInfo("Somebody tries to trick you with the request: " + requestCmd);
                                result = new byte[0];
                                contentType = "was-a/nice-idea";
                            }
                        }
                        //for file not found always use an empty image
                        catch (Exception)
                        {
                            // Reading the fallback image can itself throw, which then reaches the
                            // outer catch and produces an error answer.
                            Logger.Instance.LogDebug("File not found (not a problem in each case): " + localfile);
                            contentType = "image/png";
                            result = File.ReadAllBytes(Multiplexer.staticfilesdir + "static/img/empty.png");
                        }
                    }
                    else if (requestCmd == "Connect")
                    {
                        // A request that names a user with no stored credentials is refused with
                        // Impossible='1' unless anonymous access is allowed. Without a user name,
                        // the worker starts unimpersonated.
                        if (!string.IsNullOrEmpty(username) && imp == null && !allowAnonymous) {
                            contentType = "text/xml";
                            result = System.Text.Encoding.UTF8.GetBytes("<?xml version='1.0' encoding='utf-8'?><Root><Connection Impossible='1'/></Root>");
                        } else {
                            // The Profile query value names the profile. CheckFSLock throws if a
                            // worker for a local file-system profile is still running, which
                            // aborts the connect with an error answer.
                            var qp = new Core.Program.QueryParams(requestUri);
                            string ipname = qp["Profile"];

                            // check existance and pid
                            CheckFSLock(ipname);

                            // The browser's user agent is appended, escaped, and empty when
                            // absent, so the worker receives it with the Connect request.
                            InnerProcess worker = this.SpawnInnerProcess(machineName, requestUri+"&useragent="+Uri.EscapeDataString(userAgent==null?"":userAgent), out contentType, out result, out errorcode, imp, additionalEnvironment);
                            int rConnId;
                            // Registration: the inner Handle id is read, and a fresh external id
                            // replaces every "$$$" in the answer and goes into the womconnid
                            // cookie with Max-Age 259200 seconds. The worker is stored under that
                            // id, and its Exited event removes it again. If the answer lacks a
                            // Handle, the failure is only logged and the raw answer is returned
                            // without registering the worker.
                            try {
                                var conn_info = Encoding.UTF8.GetString(result);
                                var connid = regexConnId.Match(conn_info).Groups[1].Value;
                                rConnId = int.Parse(connid);
                                int extconnId = -1;
                                // Starting from -1, random values are drawn until one is above
                                // 1,000,000 and not already a key, so external ids are large and
                                // unique among live connections.
                                while (extconnId <= 1000000 || this._processes.ContainsKey(extconnId)) { extconnId = new Random().Next(); }
                                result = System.Text.Encoding.UTF8.GetBytes(Encoding.UTF8.GetString(result).Replace("$$$", extconnId + ""));
                                response.addHeader("Set-Cookie", "womconnid="+extconnId + ";" + "Max-Age=259200");
                                _processes[extconnId] = worker;
                                worker.Exited += (e,l) => {
                                    _processes.Remove(extconnId);
                                };
                                profileToPID[ipname] = worker.Id;
                                this._fireConnStateChange(machineName, WebVerifyConnectionEventArgs.EState.Connected, rConnId, worker.Id);
                            } catch (Exception e) {
                                Logger.Instance.LogException(e);
                            }
                        }
                    }
                    else if (requestCmd == "GetProfileList")
                    {
                        // These commands need no connection: a throwaway worker answers the single
                        // request and is killed along with its process.
                        InnerProcess worker = this.SpawnInnerProcess(machineName, requestUri.ToString(), out contentType, out result, out errorcode, imp, additionalEnvironment);
                        worker.Kill(true);
                    }
                    else if (requestCmd == "GetUiStrings")
                    {
                        InnerProcess worker = this.SpawnInnerProcess(machineName, requestUri.ToString(), out contentType, out result, out errorcode, imp, additionalEnvironment);
                        worker.Kill(true);
                    }
                    else if (requestCmd.StartsWith("GetHelpFile"))
                    {
                        // The connection id comes from the womconnid cookie, where the digits must
                        // be followed by a non-digit or the end. A missing cookie makes
                        // Regex.Match throw on null; the error is logged, the id stays -1, and the
                        // forwarded request gets 500 and an empty body.
                        int womconnid = -1;
                        try
                        {
                            string cookie = response.getRequestHeader("Cookie");
                            string womconnid_s = Regex.Match(cookie, "womconnid=(\\d+)($|[^\\d])").Groups[1].Value;
                            womconnid = int.Parse(womconnid_s);
                            Logger.Instance.LogDebug("Fetched wom connection id from cookie: " + womconnid);
                        }
                        catch (Exception e)
                        {
                            Logger.Instance.LogException(e);
                        }
                        // Substring(11) drops the leading "GetHelpFile" (11 characters):
                        // "GetHelpFile/doc/a.htm" becomes
                        // "GetHelpFile?ConnectionId=123&Path=/doc/a.htm".
                        string betterRequestUri = "GetHelpFile?ConnectionId=" + womconnid + "&Path=" + requestUri.Substring(11);
                        MakeInnerProcessRequestSync(requestCmd, betterRequestUri, out contentType, out result, out errorcode);
                        caching = false;
                        forcenocache = false;
                    }
                    else if (requestCmd == "logininfo")
                    {
                        //Only used to update impersonation credentials in cases of Windows auth
                        //do whatever it is to store the credentials going to be found by
                        //webverify.logininfo VCore command
                        var qp = HttpUtility.ParseQueryString(new System.Uri("http://x/" + requestUri).Query);
                        // The username, password and domain query values are decoded and stored
                        // under the lowercased user name, replacing any earlier record; the answer
                        // body stays empty.
                        var impty = new WebVerifyImpersonation();
                        impty.username = decodecredentialcomponent(qp.Get("username"));
                        impty.password = decodecredentialcomponent(qp.Get("password"));
                        impty.domain = decodecredentialcomponent(qp.Get("domain"));
                        Logger.Instance.LogInfo("Prepare user record for " + impty.username.ToLower());
                        impersonations[impty.username.ToLower()] = impty;
                    }
                    else if (requestCmd == "__Test")
                    {
                        // The test controller is found by name through reflection, and the Call
                        // method of its static Instance receives the URI. If the type cannot be
                        // loaded, GetType returns null and the next line throws, producing an
                        // error answer.
                        var testSystem = Type.GetType("BRAROZO.X4D.WebVerify.Test.TestController,Test");
                        var testInstance = testSystem.GetProperty("Instance", BindingFlags.Public | BindingFlags.Static).GetValue(null, null);
                        testSystem.GetMethod("Call").Invoke(testInstance, new object[] { requestUri });
                    }
                    else
                    {
                        // All other commands go to the worker named by ConnectionId; GetImage
                        // answers are marked for caching.
                        MakeInnerProcessRequestSync(requestCmd, requestUri, out contentType, out result, out errorcode);
                        if (requestCmd == "GetImage")
                        {
                            caching = true;
                            forcenocache = true;
                        }
                    }
                }
                catch (Exception e2)
                {
                    // Any failure in the dispatch raises a connection error event with ids -1 and
                    // is answered with the exception XML. errorcode keeps its earlier value, which
                    // is 0 unless a worker answer set it.
                    Logger.Instance.LogException(e2);
                    _fireConnStateChange(machineName, -1, -1, e2.GetType().FullName, e2.Message, e2.StackTrace);
                    contentType = "text/xml";
                    result = System.Text.Encoding.UTF8.GetBytes(GenerateErrorAnswer(e2));
                }
                try {
                    response.setContentType(contentType);
                    response.setErrorcode(errorcode);
                    // Since noCache is false here, cacheable reduces to caching &&
                    // (response.cachingIsEnabled() || noBase64). A .png file sets both caching and
                    // noBase64, so it gets max-age 43200 whatever the server setting. A GetImage
                    // answer is cacheable only when caching is enabled.
                    bool noCache = false;
                    bool cacheable = false;
                    if (caching)
                    {
                        if ((!noCache) || forcenocache)
                        {
                            if (response.cachingIsEnabled() || noBase64)
                            {
                                cacheable = true;
                            }
                        }
                    }
                    if (cacheable)
                    {
                        response.addHeader("Cache-Control", "max-age=43200, public");
                    }
                    else
                    {
                        response.addHeader("Cache-Control", "max-age=0, no-cache, must-revalidate, proxy-revalidate, private");
                    }
                    // The whole body is written and the response closed; a failure here is logged
                    // with the URI and the request simply ends.
                    response.write(result, 0, result.Length);
                    response.close();
                } catch(Exception e2) {
                Logger.Instance.LogException(e2, requestUri);
                }

                if (tm != null)
                {
                    tm.Stop();
                }

            }));
        }

        private InnerProcess SpawnInnerProcess(string machineName, string requestUri, out string resultContentType, out byte[] resultContent, out int resultErrorcode, WebVerifyImpersonation impersonation, Dictionary<string,string> additionalEnvironment = null)
        {
            // The worker object and its communicator thread exist before Start launches the
            // process. The crash handler is attached before Start, so a fatal error sent right
            // after launch is still reported.
            InnerProcess worker = new InnerProcess(this, machineName);
            int pid = worker.Id;
            worker.InnerProcessCrashed += (o, e) => { this._fireConnStateChange(machineName, -1, pid, e.ExceptionClass, e.Message, e.Stacktrace); };
            worker.Start(impersonation, additionalEnvironment);
            ulong myrequestid;
            lock (this)
            {
                myrequestid = requestid++;
            }
            // The spawn request goes through EnqueueRequest like any other; the wait then polls
            // every 50 ms and also wakes on the communicator's pulse. If the worker dies
            // unanswered, GetInnerProcessResult throws, and the caller's error path runs with the
            // worker never registered.
            myrequestid = worker.EnqueueRequest(myrequestid, requestUri);
            lock (worker)
            {
                while (!worker.IsInnerProcessRequestAnswered(myrequestid) && worker.Alive)
                {
                    Monitor.Wait(worker, 50);
                }
                InnerProcessResult ipr = worker.GetInnerProcessResult(myrequestid);
                resultContentType = ipr.mimetype;
                resultContent = ipr.content;
                resultErrorcode = ipr.errorcode;
            }
            return worker;
        }

        /// <summary>
        /// Returns the text after the first "paramname=" up to the next '&amp;' or the end. For
        /// "4746?CustomMode=true&amp;ConnectionId=4746~1220276533&amp;CallId=24" and ConnectionId,
        /// si points just past "ConnectionId=" and the result is "4746~1220276533". A Substring
        /// failure is swallowed and gives null.
        /// </summary>
        public static string getParameterFromUrl(string url, string paramname) {
            string query = null;
            try {
                // "4746?CustomMode=true&ConnectionId=4746~1220276533&CallId=24&RequestId=";
                int si = url.IndexOf(paramname + "=") + paramname.Length + 1;
                int si2 = url.IndexOf('&', si);
                query = url.Substring(si);
                if (si2 > -1) {                    
                    query = query.Substring(0, si2 - si);
                }
            } catch (Exception) { }
            return query;
        }
        /// <summary>
        /// A null or non-numeric value fails TryParse and yields defaultValue, which is -1 unless
        /// given.
        /// </summary>
        public static long getParameterFromUrlAsInteger(string url, string paramname, long defaultValue = -1) {
            string rt = getParameterFromUrl(url, paramname);
            long wom_connection = defaultValue;
            if (!Int64.TryParse(rt, out wom_connection)) wom_connection = defaultValue;
            return wom_connection;
        }

        /// <summary>
        /// Response abstraction supplied by the hosting web server. FireWebRequestThread uses it
        /// from a thread-pool thread: it sets content type, status code and headers before write
        /// and close, and reads the Cookie request header for GetHelpFile.
        /// </summary>
        public interface HttpResponse
        {
            bool cachingIsEnabled();
            void setContentType(string contentType);
            void setErrorcode(int errorcode);
            void addHeader(string name, string value);
            void write(byte[] b, int start, int length);
            void close();
            void redirectTo(string tgt);
            string getRequestHeader(string name);
        }

        /// <summary>
        /// Kills every registered worker and its process. The values are copied first because each
        /// Kill raises Exited, whose handler removes the entry from _processes during the loop;
        /// enumerating the live dictionary would then throw. A failing Kill is logged, and the rest
        /// are still killed.
        /// </summary>
        public void Close()
        {
            foreach (InnerProcess p in this._processes.Values.ToList())
            {
                try
                {
                    p.Kill();
                }
                catch (Exception e)
                {
                    Logger.Instance.LogException(e);
                }
            }
        }
    }
}
