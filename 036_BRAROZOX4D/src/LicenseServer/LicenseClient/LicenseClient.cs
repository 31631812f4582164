/*
 * Implements a module loaded by a host that connects to a WCF license service, hands the caller a
 * session cookie and forwards license calls that must present that cookie. Connect opens the
 * channel through openConnection and refuses servers whose clock differs by more than 15 minutes.
 * It then stores the cookie and starts a background thread that pings every 60 seconds and
 * rebuilds the channel after communication errors. PingServer, GetLicenseContent, AddCounter and
 * Disconnect each run checkConnection first, so they need a prior successful Connect and the same
 * cookie. Most failures are not thrown but reported to the host as "seterror:" and
 * "seterrormessage:" commands. The alive thread and Disconnect serialise their use of _client and
 * _cookie through _lock.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using BRAROZO.X4D.WomController.Interfaces;
using BRAROZO.X4D.LicenseService.Services;
using BRAROZO.X4D.LicenseService.Contracts;
using BRAROZO.X4D.LicenseServer.Interfaces;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.ServiceModel;
using System.ServiceModel.Security;
using Microsoft.Win32 ;
using System.Threading;
using System.Security.Cryptography.X509Certificates;
using System.IdentityModel;
using System.IdentityModel.Selectors;
using System.IdentityModel.Claims;
using System.Security.Cryptography;

namespace BRAROZO.X4D.LicenseServer.LicenseClient
{
    public enum ELicenseState
    {
        None = 0,
        Activated = 1,
        Archived = 2,
    }

    #region TheClient
    /// <summary>
    /// Implements IModule for host lifecycle and logging, ILicenseClient for the license calls, and
    /// IDisposable so the session can be torn down when the host releases the module.
    /// </summary>
    public class LicenseClient : IModule, ILicenseClient, IDisposable
    {
        #region traceing
        private const string csTitle = "LicenseClient";
        /// <summary>
        /// Stays null until IModule.SetHost is called; while it is null, trace falls back to
        /// OutputDebugString.
        /// </summary>
        private IHost _host = null;
        /// <summary>
        /// Filled by SetHost: All when no host is given, otherwise the host's logging mask.
        /// </summary>
        private ELogMsgCategory _logMask;

        /// <summary>
        /// Win32 OutputDebugString writes to the debugger output, which lets the safeTrace helpers
        /// log before or without a host.
        /// </summary>
        [DllImport("kernel32.dll")]
        private static extern void OutputDebugString(string lpOutputString);

        #region safeTrace / tracing (host independend)
        internal static void safeTrace(string source, string message)
        {
            // Each line is prefixed with csTitle and the source, e.g. "LicenseClient:: ctor: "
            // followed by the message and a newline.
            LicenseClient.OutputDebugString(csTitle + ":: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Calls to the Conditional("DEBUG") variants, including evaluation of their arguments, are
        /// removed from builds where DEBUG is not defined.
        /// </summary>
        [Conditional("DEBUG")]
        internal static void safeTraceDebug(string source, string message)
        {
            LicenseClient.OutputDebugString(csTitle + ":: " + source + ": " + message + Environment.NewLine);
        }

        internal static void safeTraceException(string source, Exception e)
        {
            LicenseClient.OutputDebugString(csTitle + ":: " + source + ": exception\r\n" + e.ToString() + Environment.NewLine);
        }

        [Conditional("DEBUG")]
        internal static void safeTraceExceptionDebug(string source, Exception e)
        {
            LicenseClient.OutputDebugString(csTitle + ":: " + source + ": exception\r\n" + e.ToString() + Environment.NewLine);
        }
        #endregion safeTrace

        #region internal trace(category, source,message) -> redirect to host or safeTrace
        /// <summary>
        /// Routes a message to the host's log when a host is attached, otherwise to the debugger
        /// output; the try block keeps a failing logger from throwing into the caller.
        /// </summary>
        internal void trace(ELogMsgCategory category, string source, string message)
        {
            try
            {
                if (null == _host)
                {
                    safeTrace(source, message);
                }
                else
                {
                    _host.LogMessage(category, csTitle, source, message);
                }
            }
            catch (Exception e)
            {
                // A failure inside the host logger is written to the debugger output rather than
                // rethrown.
                safeTraceException("trace", e);
            }
        }
        #endregion
        #endregion

        #region LicenseClient ctor
        public LicenseClient()
        {
            safeTrace("ctor", string.Empty);
            // Logs the assembly's location and full name so the loaded copy can be identified in
            // the debugger output.
            safeTrace("ctor", "assembly=" + this.GetType().Assembly.Location + " fullname=" + this.GetType().Assembly.FullName);
        }
        #endregion

        #region #region IModule Members
        /// <summary>
        /// Only ModuleFeature.None is reported as supported; every other feature returns false.
        /// </summary>
        bool IModule.SupportsFeature(ModuleFeature feature)
        {
            if (ModuleFeature.None == feature)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        string IModule.GetVersionInfo()
        {
            return "LicenseClient v4.1.0.5";
        }

        /// <summary>
        /// Passing null detaches the host, logging that to the debugger output only if a host was
        /// attached before, and leaves the mask at All.
        /// </summary>
        void IModule.SetHost(IHost host)
        {
            if ((null == host) && (null != _host))
                safeTrace("SetHost", "host detached");

            _host = host;
            _logMask = ELogMsgCategory.All;
            if (_host != null)
            {
                _logMask = _host.GetLoggingMask();
                // This trace goes to the host's log because _host was assigned just above.
                trace(ELogMsgCategory.Init, "SetHost", "attached");
            }
        }

        /// <summary>
        /// Teardown is delegated to IDisposable.Dispose, which sends a disconnect for an open
        /// session before releasing the client.
        /// </summary>
        void IModule.DisposeModule()
        {
            safeTrace("DisposeModule", string.Empty) ;
            ((IDisposable)this).Dispose();
        }

        /// <summary>
        /// The connection id is accepted and ignored; nothing in this class reads it.
        /// </summary>
        void IModule.SetConnectionId(int connId)
        {
        }

        void IModule.SetLogFolder(string logFolderPath)
        {
            trace(ELogMsgCategory.Init, "SetLogFolder", string.Format("logFolderPath={0}", logFolderPath));
            // Only validates the path and does not store it: Guard throws
            // DirectoryNotFoundException for an empty path, one shorter than 3 characters, a drive
            // root, anything under the system folder's parent, the temp folder or a special
            // folder.
            Guard.ThrowIfDirectoryCanNotBeUsedForDataFiles(logFolderPath);
        }

        void IModule.SetDataFolder(string dataFolderPath)
        {
            trace(ELogMsgCategory.Init, "SetDataFolder", string.Format("dataFolderPath={0}", dataFolderPath));
            // Same validation as SetLogFolder; the data folder path is not kept either.
            Guard.ThrowIfDirectoryCanNotBeUsedForDataFiles(dataFolderPath);
        }
        #endregion


        #region client service handling
        /// <summary>
        /// Builds a new MyService_SecuredClient for _serviceUri and creates its channel, returning
        /// true on success. With throwExceptions false every failure is only traced and false is
        /// returned, which is how the alive thread retries. With true the exception reaches
        /// Connect's catch blocks.
        /// </summary>
        private bool openConnection(bool throwExceptions)
        {
            try
            {
                // The certificate-secured WSHttpBinding channel is the default; BasicHttpBinding
                // is used only when the fallback below is taken.
                bool useSChannel = true;

                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Zendelor\LicenseService\", false))
                {
                    if (null != key)
                    {
                        object fb = key.GetValue("EnableSChannelFallback", null);
                        // The fallback is considered only when the EnableSChannelFallback value
                        // under HKLM reads exactly "1". It is taken only if the local date passes
                        // the check below; otherwise the failure is traced and the secured channel
                        // is still built.
                        if (null != fb && !string.IsNullOrEmpty(fb.ToString()) && fb.ToString() == "1")
                        {
                            // for a limited time, we allow an unsatisfied certificate (expired, wrong thumbprint,...) for an unsecured channel
                            if (DateTime.Now.Year == 3016 || (DateTime.Now.Year == 3017 && DateTime.Now.Month < 4))
                            {
                                useSChannel = false;
                            }
                            else
                            {
                                trace(ELogMsgCategory.Exception, "openConnection", "falling back to unsecure channel failed") ;
                            }
                        }
                    }
                }

                if (useSChannel)
                {
                    // CertManager supplies the expected service subject and thumbprint and the
                    // client certificate as Base64. The subject becomes the endpoint's DNS
                    // identity, and the thumbprint feeds the custom server-certificate validator.
                    string trustedSubject = BRAROZO.LicenseCenter.LicenseService.CertManager.ServiceCertificateTrustedSubject;
                    string thumbprint = BRAROZO.LicenseCenter.LicenseService.CertManager.ServiceCertificateThumbprint;

                    string clientBase64Cert = BRAROZO.LicenseCenter.LicenseService.CertManager.LicenseClient.CertificateString;
                    // Loads the client certificate from the decoded bytes with no password;
                    // Exportable allows its private key to be exported.
                    X509Certificate2 clientCert = new X509Certificate2(Convert.FromBase64String(clientBase64Cert), (string)null, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.Exportable);

                    if (null != _client)
                    {
                        _client = null;
                    }

                    MyService_SecuredClient client = new MyService_SecuredClient(_serviceUri, trustedSubject, clientCert, new string[] { thumbprint });
                    // GetService creates and caches the channel here, so errors from channel
                    // creation surface inside this try block instead of on the first service call.
                    IClientService service = client.GetService();     // erzwingt eine Verbindung
                    // _client is assigned only after the channel exists; on this path it was
                    // cleared above, so a failure leaves it null.
                    _client = client;
                }
                else
                {
                    // Logged as a warning so the host's log shows that the session runs without
                    // certificates.
                    trace(ELogMsgCategory.Warning, "openConnection", "falling back to unsecure channel");
                    MyService_SecuredClient client = new MyService_SecuredClient(_serviceUri);
                    IClientService service = client.GetService();     // erzwingt eine Verbindung
                    _client = client;
                }

                return true;
            }
            catch (EndpointNotFoundException e)
            {
                // Endpoint and communication errors log the full exception text with stack, while
                // any other exception logs only its message.
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.ToString());
                LicenseClient.safeTrace("openConnection", s);
                // throw; rethrows the original exception with its stack; without throwExceptions
                // control falls through to return false.
                if (throwExceptions)
                    throw;
            }
            catch (CommunicationException e)
            {
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.ToString());
                LicenseClient.safeTrace("openConnection", s);
                if (throwExceptions)
                    throw;
            }
           catch (Exception e)
            {
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.Message);
                LicenseClient.safeTrace("openConnection", s);
                if (throwExceptions)
                    throw;
            }
            return false;
        }

        #region aliveThread
        /// <summary>
        /// Creates and starts the thread that runs aliveThread; as a background thread at lowest
        /// priority, it does not keep the process alive at exit.
        /// </summary>
        private void startAliveThread()
        {
            _aliveThread = new Thread(
                new ParameterizedThreadStart(o =>
                {
                    aliveThread();
                }));
            // The flag is set before Start, so the loop condition is already true when the thread
            // begins.
            _aliveKeepRunning = true;
            _aliveThread.IsBackground = true;
            _aliveThread.Priority = ThreadPriority.Lowest;
            _aliveThread.Name = "LicenseClient alive thread";
            _aliveThread.Start();
        }

        /// <summary>
        /// Only clears the flag. The thread is not joined and may still be sleeping or pinging when
        /// this returns; it leaves when it next checks the flag.
        /// </summary>
        private void stopAliveThread()
        {
            _aliveKeepRunning = false;
        }

        /// <summary>
        /// Loops while running and connected. It waits 60 seconds in 1-second steps, so a stop or a
        /// lost client is noticed within about a second, then pings the server with _cookie.
        /// </summary>
        private void aliveThread()
        {
            while (_aliveKeepRunning && null != _client)
            {
                try
                {
                    for (int loop = 0; loop < 60; loop++)
                    {
                        if (!_aliveKeepRunning || null == _client)
                            break;
                        Thread.Sleep(1000);
                    }

                    // Taking _lock serialises the ping with Disconnect, which clears _cookie and
                    // _client under the same lock. Checking again after locking avoids pinging a
                    // client that Disconnect has just closed.
                    lock (_lock)
                    {
                        if (!_aliveKeepRunning || null == _client)
                            break;

                        IClientService client = _client.GetService();
                        string response = client.Ping(_cookie);
                        // A non-empty reply is only logged here, whereas PingServer forwards it to
                        // the host as a setPingResponse command.
                        if (!string.IsNullOrEmpty(response))
                        {
                            trace(ELogMsgCategory.Modules, "aliveThread", "setPingResponse:" + response);
                        }
                    }
                }
                catch (CommunicationException e)
                {
                    string s = string.Format("{0}: {1}", e.GetType().ToString(), e.ToString());
                    safeTrace("aliveThread", s);

                    // After a communication failure the channel is rebuilt with
                    // openConnection(false), up to 50 attempts 10 seconds apart (about 500 seconds
                    // at most). The outer loop then resumes, reusing the same cookie for later
                    // pings.
                    for (int loop = 0; loop < 50; loop++)
                    {
                        if (openConnection(false))
                            break;
                        Thread.Sleep(10000);
                    }
                }
                catch (Exception e)
                {
                    // Any other error is traced, and the loop continues with the next 60-second
                    // wait.
                    string s = string.Format("{0}: {1}", e.GetType().ToString(), e.Message);
                    safeTrace("aliveThread", s);
                }
            }
            safeTrace("aliveThread", "leaving");
        }
        #endregion

        void LicenseClient_Faulted(object sender, EventArgs e)
        {
            trace(ELogMsgCategory.Exception, "LicenseClient_Faulted", e.ToString());
        }

        /// <summary>
        /// Validates the session before each call that takes a cookie. It throws
        /// FaultException&lt;LicenseFault&gt; with ConnectionClosed when the client is missing or
        /// neither Created nor Opened, when no cookie is stored, when the caller's cookie is null
        /// or empty, or when it differs from the stored one.
        /// </summary>
        private void checkConnection(string cookie)
        {
            // State 0 is CommunicationState.Created, so a client whose channel has not been opened
            // yet still passes.
            if (null == _client ||
                (0 != _client.State && CommunicationState.Opened != _client.State))
            {
                throw new FaultException<LicenseFault>(
                    new LicenseFault()
                    {
                        ErrorMessage = "communication with the license service not possible: " + ((null != _client) ? _client.State.ToString() : ""),
                        ErrorCode = (int)LicenseFaultErrorCodes.ConnectionClosed,
                    }
                );
            }

            if (string.IsNullOrEmpty(_cookie))
            {
                throw new FaultException<LicenseFault>(
                    new LicenseFault()
                    {
                        ErrorMessage = "communication with the license service not possible: cookie lost",
                        ErrorCode = (int)LicenseFaultErrorCodes.ConnectionClosed,
                    }
                );
            }

            if (string.IsNullOrEmpty(cookie))
            {
                throw new FaultException<LicenseFault>(
                    new LicenseFault()
                    {
                        ErrorMessage = "communication with the license service not possible: missing cookie",
                        ErrorCode = (int)LicenseFaultErrorCodes.ConnectionClosed,
                    }
                );
            }

            // The comparison is ordinal and case-sensitive; after a new Connect, a cookie from the
            // earlier session is rejected.
            if (cookie != _cookie)
            {
                throw new FaultException<LicenseFault>(
                    new LicenseFault()
                    {
                        ErrorMessage = "communication with the license service not possible: cookie mismatch",
                        ErrorCode = (int)LicenseFaultErrorCodes.ConnectionClosed,
                    }
                );
            }

        }
        #endregion

        #region ILicenseClient Members

        /// <summary>
        /// Only LicenseClientFeature.None, the single value the enum defines, is reported as
        /// supported.
        /// </summary>
        bool ILicenseClient.SupportsFeature(LicenseClientFeature feature)
        {
            if (LicenseClientFeature.None == feature)
            {
                return true;
            }

            return false ;
        }

        /// <summary>
        /// Opens the channel and records license type, tenant and the service location, then asks
        /// the server for a cookie. The server clock is checked before the cookie is accepted. On
        /// any failure an empty string is returned, and for WCF faults the error code and message
        /// are pushed to the host.
        /// </summary>
        string ILicenseClient.Connect(string ServiceUri, string InstanceName, string LicenseType, string Tenant)
        {
            try
            {
                _serviceUri = ServiceUri;
                // openConnection(true) rethrows, so a connection failure lands in the catch blocks
                // below instead of reaching GetService on an unset _client.
                this.openConnection(true);

                IClientService client = _client.GetService();

                _licenseType = LicenseType;
                _tenant = Tenant;
                _serviceLocation = client.GetLocation();

                trace(ELogMsgCategory.Config, "RefreshLicenseState", "license service location " + _serviceLocation);

                string cookie = client.Connect(InstanceName, LicenseType, Tenant);
                // Adds the server's reported UTC offset to its local time and compares the result
                // with the local UTC clock, giving the difference a in minutes.
                DateTime serverTime = client.GetServerDateTime() + client.GetServerUtcTimeSpan();
                DateTime utc = DateTime.UtcNow;
                double a = serverTime.Subtract(utc).TotalMinutes;


                // A difference of more than 15 minutes either way aborts: server 10:20 against
                // local 10:00 gives a = 20 and fails, while 10:14 gives 14 and passes. The new
                // session is disconnected, the client closed and disposed, and the error reported
                // to the host.
                if (Math.Abs(a) > 15.0) {
                    client.Disconnect(cookie) ;
                    _client.Close() ;
                    ((IDisposable)_client).Dispose();

                    _host.ExecuteCommand("seterror:" + "CommunicationException");
                    _host.ExecuteCommand("seterrormessage:" + "The system time between the local machine and the server differs too much");
                    return string.Empty ;
                }

                // _cookie is stored only after the time check passes, so checkConnection rejects
                // every call until a connection has passed it.
                _cookie = cookie;
                this.startAliveThread();

                return cookie;
            }
            catch (FaultException<LicenseFault> f)
            {
                // The LicenseFault code is sent as a number, e.g. "seterror:8" for
                // ConnectionClosed.
                _host.ExecuteCommand("seterror:" + f.Detail.ErrorCode);
                _host.ExecuteCommand("seterrormessage:" + f.Detail.ErrorMessage);
                return string.Empty;
            }
            catch (FaultException f)
            {
                // FaultException derives from CommunicationException and
                // FaultException<LicenseFault> from FaultException, so these catch blocks must
                // stay in this order.
                _host.ExecuteCommand("seterror:" + "FaultException");
                _host.ExecuteCommand("seterrormessage:" + f.Message);
                return string.Empty;
            }
            catch (CommunicationException f)
            {
                _host.ExecuteCommand("seterror:" + "CommunicationException");
                _host.ExecuteCommand("seterrormessage:" + f.Message);
                return string.Empty;
            }
            catch (Exception e)
            {
                // Errors from outside WCF are only logged and not reported to the host; the caller
                // sees just the empty string.
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.Message);
                trace(ELogMsgCategory.Exception, "RefreshLicenseState", s);
                return string.Empty;
            }
        }

        /// <summary>
        /// Stops the alive thread first. Then, under _lock, it validates the cookie, clears _cookie
        /// before telling the server, and detaches _client before closing and disposing it, so the
        /// alive thread's check after locking finds the session gone.
        /// </summary>
        void ILicenseClient.Disconnect(string cookie)
        {
            try
            {
                this.stopAliveThread();
                lock (_lock)
                {
                    checkConnection(cookie);

                    IClientService client = _client.GetService();
                    // Clearing _cookie before the remote call means the session counts as closed
                    // locally even if the server call throws.
                    _cookie = null;
                    client.Disconnect(cookie);

                    MyService_SecuredClient client1 = _client;
                    _client = null;
                    client1.Close();
                    ((IDisposable)client1).Dispose();
                }
            }
            catch (FaultException<LicenseFault> f)
            {
                // Failures are reported but not rethrown; if checkConnection fails, _client and
                // _cookie are left as they were.
                trace(ELogMsgCategory.Exception, "Disconnect", "FaultException<LicenseFault> - " + f.Detail.ErrorMessage);
                _host.ExecuteCommand("seterror:" + f.Detail.ErrorCode);
                _host.ExecuteCommand("seterrormessage:" + f.Detail.ErrorMessage);
            }
            catch (Exception e)
            {
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.Message);
                trace(ELogMsgCategory.Exception, "Disconnect", s);
            }
        }

        /// <summary>
        /// Returns the string "0" on success and the exception's message on any failure, so any
        /// other result signals an error.
        /// </summary>
        object ILicenseClient.PingServer(string cookie)
        {
            try
            {
                checkConnection(cookie);

                IClientService client = _client.GetService();
                string response = client.Ping(cookie);
                if (!string.IsNullOrEmpty(response))
                {
                    // The server's reply is handed to the host as a setPingResponse command; an
                    // empty reply sends nothing.
                    _host.ExecuteCommand("setPingResponse:" + response);
                }

                return "0";
            }
            catch (FaultException<LicenseFault> f)
            {
                _host.ExecuteCommand("seterror:" + f.Detail.ErrorCode);
                _host.ExecuteCommand("seterrormessage:" + f.Detail.ErrorMessage);
                return f.Message;
            }
            catch (FaultException f)
            {
                _host.ExecuteCommand("seterror:" + "FaultException");
                _host.ExecuteCommand("seterrormessage:" + f.Message);
                return f.Message;
            }
            catch (CommunicationException f)
            {
                _host.ExecuteCommand("seterror:" + "CommunicationException");
                _host.ExecuteCommand("seterrormessage:" + f.Message);
                return f.Message;
            }
            catch (Exception e)
            {
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.Message);
                trace(ELogMsgCategory.Exception, "RefreshLicenseState", s);
                return e.Message;
            }
        }

        object ILicenseClient.GetLicenseContent(string cookie)
        {
            try
            {
                checkConnection(cookie);

                IClientService client = _client.GetService();

                LicenseContent content = client.GetLicenseContent(cookie);
                // Flattens the license into two parallel arrays, returned as object[] { keys,
                // values }. Slots 0 and 1 hold LicenseId and LicenseName, followed by system,
                // integer and boolean entries in that order. For example, 1 system key, 2 integer
                // keys and 1 boolean key give arrays of length 2+1+2+1 = 6, with the boolean at
                // index 5.
                string[] keys = new string[2 + content.SystemKeys.Count + content.IntegerKeys.Count + content.BooleanKeys.Count];
                object[] values = new object[2 + content.SystemKeys.Count + content.IntegerKeys.Count + content.BooleanKeys.Count];

                keys[0] = "LicenseId";
                values[0] = content.Guid;
                keys[1] = "LicenseName";
                values[1] = content.Name;

                // j starts after the two fixed slots and ends equal to the array length once all
                // three collections are copied.
                int j = 2;
                foreach (KeyValuePair<string, string> pair in content.SystemKeys)
                {
                    keys[j] = pair.Key;
                    values[j] = pair.Value;
                    j++;
                }

                foreach (KeyValuePair<string, int> pair in content.IntegerKeys)
                {
                    keys[j] = pair.Key;
                    values[j] = pair.Value;
                    j++;
                }

                foreach (KeyValuePair<string, bool> pair in content.BooleanKeys)
                {
                    keys[j] = pair.Key;
                    values[j] = pair.Value;
                    j++;
                }

                // The license id is recorded in _licenseId each time content is read successfully.
                _licenseId = content.Guid;

                return new object[] { keys, values };
            }
            catch (CommunicationException f)
            {
                _host.ExecuteCommand("seterror:" + "CommunicationException");
                _host.ExecuteCommand("seterrormessage:" + f.Message);
                // On failure a string, the exception message, is returned instead of the object[]
                // pair, so callers must check the result's type.
                return f.Message;
            }
            catch (Exception e)
            {
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.Message);
                trace(ELogMsgCategory.Exception, "RefreshLicenseState", s);
                return e.Message;
            }
        }

        /// <summary>
        /// Adds Value to the named counter on the server for this session. Communication errors,
        /// including the faults from checkConnection, are reported to the host; others are only
        /// logged, and nothing is thrown.
        /// </summary>
        void ILicenseClient.AddCounter(string cookie, string CounterName, int Value)
        {
            try
            {
                checkConnection(cookie);
                IClientService client = _client.GetService();
                client.AddCounter(cookie, CounterName, Value);
            }
            catch (CommunicationException f)
            {
                _host.ExecuteCommand("seterror:" + "CommunicationException");
                _host.ExecuteCommand("seterrormessage:" + f.Message);
            }
            catch (Exception e)
            {
                string s = string.Format("{0}: {1}", e.GetType().ToString(), e.Message);
                trace(ELogMsgCategory.Exception, "RefreshLicenseState", s);
            }
        }
        #endregion

        #region IDisposable Members

        /// <summary>
        /// Sends a best-effort Disconnect only when a cookie is held and the channel is Opened. The
        /// client is disposed only when a cookie is set, and _client is cleared either way; any
        /// exception is traced and swallowed.
        /// </summary>
        void IDisposable.Dispose()
        {
            safeTrace("Dispose", string.Empty);
            try
            {
                if (null != _client)
                {
                    safeTrace("Dispose", "disconnect");
                    if (!string.IsNullOrEmpty(this._cookie))
                    {
                        if (CommunicationState.Opened == _client.State)
                        {
                            try
                            {
                                IClientService client = _client.GetService();
                                client.Disconnect(this._cookie);
                            }
                            catch (Exception e)
                            {
                                LicenseClient.safeTraceException("IDisposable.Dispose", e);
                            }
                        }

                        ((IDisposable)_client).Dispose();
                    }

                    _client = null;
                }
            }
            catch (Exception e)
            {
                LicenseClient.safeTraceException("IDisposable.Dispose", e);
            }
        }
        #endregion

        #region MyService_SecuredClient
        /// <summary>
        /// Stellt die gesicherte (per Zertifikat) Verbindung zum LicenseServer her.
        /// Wird benötigt, um Informationen der Lizenz/des Rechners/des Systems abzufragen.
        /// </summary>
        class MyService_SecuredClient : ClientBase<IClientService>
        {
            private MyService_SecuredClient()
                : base(new BasicHttpBinding(), null)
            {
            }

            /// <summary>
            /// Secured variant: message-level security with a client certificate, the trusted
            /// subject as the endpoint's DNS identity, and the server certificate checked by a
            /// custom validator built from the allowed thumbprints.
            /// </summary>
            public MyService_SecuredClient(string Uri, string trustedSubject, X509Certificate2 certificate, IEnumerable<string> thumbprints)
                : base(new WSHttpBinding(SecurityMode.Message), new EndpointAddress(new Uri(Uri), EndpointIdentity.CreateDnsIdentity(trustedSubject)))
            {
                // The cast succeeds because the base constructor was given a WSHttpBinding.
                WSHttpBinding b = this.Endpoint.Binding as WSHttpBinding;
                b.Security.Message.ClientCredentialType = MessageCredentialType.Certificate;
                this.ClientCredentials.ClientCertificate.Certificate = certificate;
                this.ClientCredentials.ServiceCertificate.Authentication.CertificateValidationMode = X509CertificateValidationMode.Custom;
                this.ClientCredentials.ServiceCertificate.Authentication.CustomCertificateValidator = new Certificate.CertificateValidator(thumbprints);
            }

            /// <summary>
            /// Unsecured variant over BasicHttpBinding, with no client or server certificate.
            /// </summary>
            public MyService_SecuredClient(string Uri)
                : base(new BasicHttpBinding(), new EndpointAddress(new Uri(Uri)))
            {
            }

            /// <summary>
            /// Creates the channel on first use and returns the same instance afterwards, so every
            /// caller on this client shares one channel.
            /// </summary>
            internal IClientService GetService()
            {
                if (null == _svc)
                    _svc = this.ChannelFactory.CreateChannel();
                return _svc;
            }

            private IClientService _svc = null;
        }
        #endregion

        #region class member data
        /// <summary>
        /// Guards _client and _cookie between the alive thread and Disconnect.
        /// </summary>
        object _lock = new object();

        // server coordiantes
        string _serviceUri;
        /// <summary>
        /// Null until a connection succeeds; replaced by reconnects from the alive thread and
        /// cleared by Disconnect and Dispose.
        /// </summary>
        MyService_SecuredClient _client;
        string _serviceLocation;

        // connection params
        string _licenseType;
        /// <summary>
        /// Session cookie from the server; set only after Connect's time check and cleared by
        /// Disconnect.
        /// </summary>
        private string _cookie ;
        private string _licenseId ;
        private string _tenant;


        // alive thread for service connection
        private volatile bool _aliveKeepRunning;
        /// <summary>
        /// Holds the most recently started alive thread; it is never joined.
        /// </summary>
        private Thread _aliveThread;
        #endregion
    }
    #endregion
} ;
