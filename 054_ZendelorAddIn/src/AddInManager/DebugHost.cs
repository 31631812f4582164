/*
 * Coordinates VSTA add-in debugging through a shared "VSTADebugging" user parameter table, which
 * it reaches through a DCore controller. It also hosts the add-in once an external debug process
 * starts it. Connect registers a row for this client, connection and add-in type. It then looks
 * for rows that waiting instances marked in DEBUG_URI and answers one of them over a named pipe.
 * OnDebugStarting, called through IExternalDebugHost, marks that row's PIPE_ID as blocked, loads
 * the add-in into a debug context and wraps its first entry point as a RemoteObject. The exit
 * handler and Disconnect undo this, and all of them need Connect to have set m_Controller first.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using Zendelor.AddIn;
using Zendelor.AddIn.AddInManager.Debugging;
using Zendelor.DCore;
using Microsoft.VisualStudio.Tools.Applications;
using Microsoft.VisualStudio.Tools.Applications.ExternalProcess;
using Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper;
using Microsoft.Win32;
using Microsoft.VisualStudio.Tools.Applications.Contract;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Security.Policy;
using Microsoft.VisualStudio.Tools.Applications.Adapter;
using System.AddIn.Contract;
namespace Zendelor.AddIn.AddInManager
{
    using DCore = Zendelor.DCore;
    /// <summary>
    /// Holds at most one debug session at a time; m_IsDebugging guards OnDebugStarting against a
    /// second one.
    /// </summary>
    [ComVisible(false)]
    class DebugHost : Microsoft.VisualStudio.Tools.Applications.ExternalProcess.IExternalDebugHost
    {
        /// <summary>
        /// Marker a waiting instance stores in DEBUG_URI; Connect answers such rows with this
        /// process's id.
        /// </summary>
        public const string csWaitForNextInstanceAttach = "-WAITFORNEXTINSTANCEATTACH-";
        /// <summary>
        /// Marker for a waiting instance that asks for a 32-bit debugger; Connect answers it with
        /// m_HostDebugUri instead of a process id.
        /// </summary>
        public const string csWaitForNextInstanceSpecial = "-WAITFORNEXTINSTANCESPECIAL-";
        /// <summary>
        /// Written to PIPE_ID of this host's row while a session starts and runs; it is set back to
        /// an empty string when startup fails or the add-in process exits.
        /// </summary>
        public const string csInstanceBlocked = "-BLOCKED-";
        EAddInType m_AddInType;

        /// <summary>
        /// Used by DebugCommandLine and in replies to special-marker rows; only the constructor
        /// assigns it, and Reset leaves it unchanged.
        /// </summary>
        string m_HostDebugUri;
        bool m_IsDebugging;
        AddInProcess m_AddInDebugProcess;
        Context m_DebugContext;
        AddInCollection m_DebugCollection;
        /// <summary>
        /// OnDebugStarting builds these as a context holding a collection holding this add-in;
        /// Disconnect and the exit handler unload m_DebugAddIn and clear m_DebugCollection.
        /// </summary>
        Microsoft.VisualStudio.Tools.Applications.AddIn m_DebugAddIn;
        BaseApplication m_Application;
        IHostItemProviderContract m_HostItemProvider;
        TypeInfrastructureManager m_TypeInfrastructureManager;
        RemoteObject m_RemoteObject;
        string m_AddInName;
        DCore.Interop.ControllerClass m_Controller;
        /// <summary>
        /// Connector handle copied in Connect; -1 until then.
        /// </summary>
        int m_ConnectionId;
        int m_ClientID;
        /// <summary>
        /// Id column of this host's row in the VSTADebugging table, or -1 while none is known.
        /// </summary>
        int m_DebugTableRowId;
        /// <summary>
        /// In this class these two are only given their initial values, by Reset;
        /// IsWaitingForDebugger reports the flag.
        /// </summary>
        bool m_IsWaitingForDebugger;
        DateTime m_WaitForDebuggerStartTime;

        /// <summary>
        /// m_HostDebugUri is set here because Reset does not touch it; Reset sets every other
        /// field.
        /// </summary>
        public DebugHost(EAddInType AddInType, int ClientID)
        {
            m_HostDebugUri = "";
            Reset(AddInType, ClientID);
        }

        /// <summary>
        /// Returns the object to a disconnected, non-debugging state for a new type and client id.
        /// References to loaded debug objects are dropped without unloading them, unlike in
        /// Disconnect.
        /// </summary>
        public void Reset(EAddInType AddInType, int ClientID)
        {
            m_AddInType = AddInType;

            m_IsDebugging = false;
            m_AddInDebugProcess = null;
            m_DebugContext = null;
            m_DebugCollection = null;
            m_DebugAddIn = null;
            m_Application = null;
            m_HostItemProvider = null;
            m_TypeInfrastructureManager = null;
            m_RemoteObject = null;
            m_AddInName = "";

            m_Controller = null;
            m_ConnectionId = -1;
            m_ClientID = ClientID;
            m_DebugTableRowId = -1;

            m_IsWaitingForDebugger = false;
            m_WaitForDebuggerStartTime = DateTime.MinValue;

            // m_TypeInfrastructureManager was set to null just above, so this always builds a
            // fresh merged manager.
            InitializeTypeInfrastructureManager();
        }

        /// <summary>
        /// Maps a debug mode to its DEBUG_URI marker, e.g. WaitSpecial gives
        /// csWaitForNextInstanceSpecial; any other mode throws.
        /// </summary>
        static public string GetWaitString(Zendelor.AddIn.AddInManager.DebugMode mode)
        {
            switch (mode)
            {
                case DebugMode.WaitAttach: return csWaitForNextInstanceAttach;
                case DebugMode.WaitSpecial: return csWaitForNextInstanceSpecial;
                default: throw new Exception("Invalid debug mode");
            }
        }

        /// <summary>
        /// With m_HostDebugUri empty this yields /hostDebugUri:""
        /// /addInPath:"[$OUTPUT][$ASSEMBLY]"; the bracketed tokens pass through unchanged.
        /// </summary>
        public string DebugCommandLine
        {
            get
            {
                return "/hostDebugUri:\"" + m_HostDebugUri + "\" /addInPath:\"[$OUTPUT][$ASSEMBLY]\"";
            }
        }

        public string AddInName
        {
            get
            {
                return m_AddInName;
            }
            set
            {
                m_AddInName = value;
            }
        }

        public bool IsDebugging
        {
            get
            {
                return m_IsDebugging;
            }
        }
        public bool IsWaitingForDebugger
        {
            get
            {
                return m_IsWaitingForDebugger;
            }
        }
        /// <summary>
        /// Proxy to the debugged add-in's first entry point; null until OnDebugStarting succeeds
        /// and again after the add-in process exits.
        /// </summary>
        public RemoteObject RemoteObject
        {
            get
            {
                return m_RemoteObject;
            }
        }

        /// <summary>
        /// Registers this host in the table and then hands the debugger to one waiting instance, if
        /// there is one. The controller is kept for later table access by Disconnect,
        /// OnDebugStarting and the exit handler.
        /// </summary>
        public void Connect(DCore.Interop.ControllerClass Controller)
        {
            m_Controller = Controller;
            m_ConnectionId = m_Controller.Connector.ConnectionHandle;
            string roles = m_Controller.ComponentRole;
            // Matches this host's own row by client, connection and add-in type, excluding rows
            // whose DEBUG_URI holds either wait marker, because those belong to waiting instances.
            object[] searchValues = {
                new object[] { "CLIENT_ID", "=", m_ClientID },
                new object[] { "CONNECTION_ID", "=", m_ConnectionId },
                new object[] { "ADDIN_TYPE", "=", Utils.GetNameForAddInType(m_AddInType) }
                ,new object[] { "DEBUG_URI", "<>", csWaitForNextInstanceAttach }
                ,new object[] { "DEBUG_URI", "<>", csWaitForNextInstanceSpecial }};

            // The code treats a null result as no match and otherwise casts it to an array of
            // integer row ids.
            object result = DebugTableRows.Of(m_Controller.Config.GetUserParameterRowList("VSTADebugging", searchValues, null, 100));


            Process thisProcess = Process.GetCurrentProcess();
            // Full column set for this host's row; PIPE_ID starts empty, meaning no session is
            // blocking it, and PROCESS_ID records this process.
            object[] values =
                {
                    new object[]{"CLIENT_ID", m_ClientID},
                    new object[]{"CONNECTION_ID", m_ConnectionId},
                    new object[]{"ADDIN_TYPE",Utils.GetNameForAddInType(m_AddInType)},
                    new object[]{"ROLE", roles},
                    new object[]{"COMMENT", ""},
                    new object[]{ "DEBUG_URI", m_HostDebugUri},
                    new object[]{"PIPE_ID", ""},
                    new object[]{"PROCESS_ID", thisProcess.Id}};

            // No own row yet, so one is inserted and its Id column is read back by the returned
            // row handle.
            if (result == null)
            {
                int insertedID = m_Controller.Config.AddUserParameterTableRow("VSTADebugging", values);
                m_DebugTableRowId = (int)m_Controller.Config.GetUserParameter("VSTADebugging", insertedID, "Id");
            }
            else
            {
                // Only the first matching row is overwritten with the current values; any further
                // matches are left as they are.
                object[] id = (object[])result;
                int rowid = (int)id[0];
                m_Controller.Config.SetUserParameters("VSTADebugging", rowid, values);
                m_DebugTableRowId = (int)m_Controller.Config.GetUserParameter("VSTADebugging", rowid, "Id");
            }


            // Looks for instances waiting on the same client and add-in type; attach-marker rows
            // are tried first, and special-marker rows only when no attach-marker row exists.
            searchValues = new object[]{ new object[] { "CLIENT_ID", "=", m_ClientID },
                new object[] { "ADDIN_TYPE", "=", Utils.GetNameForAddInType(m_AddInType) },
                new object[] { "DEBUG_URI", "=", csWaitForNextInstanceAttach }
                };

            result = DebugTableRows.Of(m_Controller.Config.GetUserParameterRowList("VSTADebugging", searchValues, null, 100));

            if (result == null)
            {
                searchValues = new object[]{ new object[] { "CLIENT_ID", "=", m_ClientID },
                new object[] { "ADDIN_TYPE", "=", Utils.GetNameForAddInType(m_AddInType) },
                new object[] { "DEBUG_URI", "=", csWaitForNextInstanceSpecial }
                };

                result = DebugTableRows.Of(m_Controller.Config.GetUserParameterRowList("VSTADebugging", searchValues, null, 100));
            }


            if (result != null)
            {
                object[] ids = (object[])result;

                foreach (object id in ids)
                {
                    int waitRowId = (int)id;
                    // A missing or DBNull CONNECTION_ID becomes -1, which accepts the waiting row
                    // from any connection; any other value must equal this host's connection.
                    object conid = m_Controller.Config.GetUserParameter("VSTADebugging", waitRowId, "CONNECTION_ID");
                    int connectionId = -1;

                    if (conid != null && conid.GetType() != typeof(DBNull))
                    {
                        connectionId = (int)conid;
                    }
                    if ((connectionId == -1) || (connectionId == m_ConnectionId))
                    { //we have to check because all VSTA process have to be watched

                        string pipeID = (string)m_Controller.Config.GetUserParameter("VSTADebugging", waitRowId, "PIPE_ID");
                        string debugUri = (string)m_Controller.Config.GetUserParameter("VSTADebugging", waitRowId, "DEBUG_URI");
                        int iHostProcessId = Process.GetCurrentProcess().Id;
                        // DataScript rows are answered without a role check, and the first
                        // successful handshake ends the loop with break, leaving later waiting
                        // rows in the table.
                        if (m_AddInType == EAddInType.DataScript)  //waiting for a new instance
                        {
                            try
                            {
                                // Handshake: open the pipe named by the row's PIPE_ID on server
                                // ".", write "DebugURI [...]", close it, then wait for the
                                // instance's continue-loading signal if one can be obtained.
                                Zendelor.InterProcessComm.IInterProcessConnection connection = new Zendelor.NamedPipes.ClientPipeConnection(pipeID, ".");
                                connection.Connect();
                                if (debugUri == csWaitForNextInstanceSpecial)
                                {
                                    //the new instance want a 32 bit debugger
                                    connection.Write("DebugURI [" + m_HostDebugUri + "]");
                                }
                                else
                                {
                                    // Attach marker: the instance receives this host's process id,
                                    // e.g. "DebugURI [4120]".
                                    connection.Write("DebugURI [" + iHostProcessId.ToString() + "]");
                                }

                                connection.Close();

                                EventWaitHandle HostProcessInitializedHandle = null;

                                if (HostProcessCommunication.TryGetContinueAddInLoadingSignal(pipeID, out HostProcessInitializedHandle))
                                {
                                    // The wait result is not checked; after 5000 ms the host
                                    // carries on whether or not the instance signalled.
                                    HostProcessInitializedHandle.WaitOne(5000);
                                }

                                break; //exit the loop, because we are connected
                            }
                            catch (Exception)
                            {
                                //eat it
                            }
                            finally
                            {
                                // Runs after success and after failure alike, so every row that
                                // reaches a handshake attempt is deleted; a failed attempt falls
                                // through to the next row, and a failed delete is only traced.
                                try { m_Controller.Config.DeleteUserParameterTableRow("VSTADebugging", waitRowId); }
                                catch (Exception ex) { Trace.WriteLine(ex); }
                            }

                        }
                        else
                        {
                            // Other add-in types are answered only if the row's
                            // semicolon-separated ROLE list holds exactly this controller's
                            // ComponentRole, e.g. ROLE "A;B" matches role "B" but not role "A;B".
                            string sRoles = (string)m_Controller.Config.GetUserParameter("VSTADebugging", waitRowId, "ROLE");
                            string[] ss = sRoles.Split(';');

                            foreach (string role in ss)
                            {
                                if (role == roles)
                                {

                                    try
                                    {
                                        Zendelor.InterProcessComm.IInterProcessConnection connection = new Zendelor.NamedPipes.ClientPipeConnection(pipeID, ".");
                                        connection.Connect();
                                        if (debugUri == csWaitForNextInstanceSpecial)
                                        {
                                            //the new instance want a 32 bit debugger
                                            connection.Write("DebugURI [" + m_HostDebugUri + "]");
                                        }
                                        else
                                        {
                                            connection.Write("DebugURI [" + iHostProcessId.ToString() + "]");
                                        }

                                        connection.Close();

                                        EventWaitHandle HostProcessInitializedHandle = null;

                                        if (HostProcessCommunication.TryGetContinueAddInLoadingSignal(pipeID, out HostProcessInitializedHandle))
                                        {
                                            HostProcessInitializedHandle.WaitOne(5000);
                                        }
                                        // Returns rather than breaking, because break would only
                                        // leave the inner role loop and the outer loop would go on
                                        // to the next waiting row.
                                        return; //exit function, because we are connected
                                    }
                                    catch (Exception)
                                    {
                                        //eat it
                                    }
                                    finally
                                    {
                                        try { m_Controller.Config.DeleteUserParameterTableRow("VSTADebugging", waitRowId); }
                                        catch (Exception ex) { Trace.WriteLine(ex); }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Removes this host's row and unloads any running debug add-in. The row is looked up by Id
        /// first, so if it is already gone the result is only a log message.
        /// </summary>
        public void Disconnect()
        {
            if (m_Controller != null)
            {
                object[] searchValues = { new object[] { "Id", "=", m_DebugTableRowId } };

                int debugTableRowId = m_DebugTableRowId;
                // Cleared before the lookup, so the old id is not kept even if the lookup or
                // delete throws.
                m_DebugTableRowId = -1;
                object rowList = DebugTableRows.Of(m_Controller.Config.GetUserParameterRowList("VSTADebugging", searchValues, null, 100));

                if (rowList != null)
                {
                    object[] rows = (object[])rowList;

                    int rowid = (int)rows[0];
                    string pipeId = (string)m_Controller.Config.GetUserParameter("VSTADebugging", rowid, "PIPE_ID");
                    try
                    {
                        m_Controller.Config.DeleteUserParameterTableRow("VSTADebugging", rowid);
                    }
                    catch (Exception ex)
                    {
                        Trace.WriteLine(ex);
                    }
                }
                else
                {
                    Logging.LogMessage(Logging.ELogLevel.Debug, "Warning: Can't remove debugging table entry (Id = " + debugTableRowId + ") because Id was not found");
                }
            }
            else
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, "Can't remove debugging table entry (Id = " + m_DebugTableRowId + ") because DCore connection is missing");
            }

            bool waitingForDebugger = m_IsWaitingForDebugger;

            // Only an active session has an add-in to unload.
            if (m_IsDebugging)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, "Unload debug addin");

                // Unsubscribing first means a later exit of the add-in process no longer reaches
                // addInProcess_AddInProcessExited, which reads m_Controller after it is cleared
                // below.
                m_AddInDebugProcess.AddInProcessExited -= new EventHandler(addInProcess_AddInProcessExited);

                m_DebugAddIn.Unload(30000);
                m_DebugCollection.Clear();

                m_IsDebugging = false;
            }

            // Table access is unavailable from here until Connect runs again.
            m_Controller = null;
        }

        /// <summary>
        /// Builds one manager holding both the CDVSTAHostItems types and the CElteZo types by
        /// copying the second manager's three maps into the first. A key already present keeps its
        /// value, so on a clash the CDVSTAHostItems entry wins. OnDebugStarting passes the merged
        /// manager to AddInHostItemProvider and RemoteObject.
        /// </summary>
        private void InitializeTypeInfrastructureManager()
        {
            if (m_TypeInfrastructureManager == null)
            {
                // Create the CDVSTAHostItems type infrastructure manager.
                m_TypeInfrastructureManager = CDVSTAHostItemsInitializer.CreateTypeInfrastructureManager();

                // Get the VSTA types and add them to the HostItems type universe.
                TypeInfrastructureManager typeInfrastructureManager
                    = CElteZoInitializer.CreateTypeInfrastructureManager();

                foreach (KeyValuePair<string, Type> pair in
                    typeInfrastructureManager.CanonicalNameToTypeMap)
                {
                    if (!m_TypeInfrastructureManager.CanonicalNameToTypeMap.ContainsKey(pair.Key))
                    {
                        m_TypeInfrastructureManager.CanonicalNameToTypeMap.Add(pair.Key, pair.Value);
                    }
                }

                foreach (KeyValuePair<TypeDescription, string> pair in
                    typeInfrastructureManager.TypeToCanonicalNameMap)
                {
                    if (!m_TypeInfrastructureManager.TypeToCanonicalNameMap.ContainsKey(pair.Key))
                    {
                        m_TypeInfrastructureManager.TypeToCanonicalNameMap.Add(pair.Key, pair.Value);
                    }
                }

                foreach (KeyValuePair<TypeDescription, TypeDescription> pair in
                    typeInfrastructureManager.TypeAliasMap)
                {
                    if (!m_TypeInfrastructureManager.TypeAliasMap.ContainsKey(pair.Key))
                    {
                        m_TypeInfrastructureManager.TypeAliasMap.Add(pair.Key, pair.Value);
                    }
                }
            }
        }


        // IExternalDebugHost Members

        public void OnDebugStarting(string addInPath, AddInProcess addInProcess)
        {
            // Called when the external debug process has started the add-in at addInPath; it loads
            // that add-in here and exposes it as RemoteObject.
            Logging.LogMessage(Logging.ELogLevel.Debug3, "OnDebugStarting for " + m_AddInType.ToString());


            if (addInProcess == null)
                throw new ArgumentNullException("AddIn process is null");

            // A second call while a session is running throws instead of replacing it.
            if (m_IsDebugging == false)
            {
                m_AddInDebugProcess = addInProcess;

                // Kept outside the try so the catch can clear the blocked marker; it stays -1 if
                // no row matched.
                int ID = -1;
                try
                {
                    object[] searchValues =
                    {
                        new object[] { "CLIENT_ID", "=", m_ClientID },
                        new object[] { "CONNECTION_ID", "=", m_ConnectionId },
                        new object[] { "ADDIN_TYPE", "=", Utils.GetNameForAddInType(m_AddInType) }
                    };

                    // The first matching row is marked blocked; if none matches, debugging
                    // proceeds without a marker.
                    object result = DebugTableRows.Of(m_Controller.Config.GetUserParameterRowList("VSTADebugging", searchValues, null, 100));
                    if (result != null)
                    {
                        object[] rows = (object[])result;
                        ID = (int)rows[0];
                        m_Controller.Config.SetUserParameter("VSTADebugging", ID, "PIPE_ID", csInstanceBlocked);
                    }

                    m_IsDebugging = true;

                    // Subscribed before the add-in is loaded, so an exit during the remaining
                    // setup still resets the session state.
                    addInProcess.AddInProcessExited +=
                       new EventHandler(addInProcess_AddInProcessExited);



                    AddInController controller = addInProcess.CreateAddInController();

                    // A type not listed here leaves m_Application with its previous value.
                    switch (m_AddInType)
                    {
                        case EAddInType.DataScript: m_Application = new DataScriptApplication(); break;
                        case EAddInType.Import: m_Application = new ImportApplication(); break;
                        case EAddInType.Export: m_Application = new ExportApplication(); break;
                        case EAddInType.Verify: m_Application = new VerifyApplication(); break;
                    }

                    m_HostItemProvider = new AddInHostItemProvider(m_Application, m_TypeInfrastructureManager);
                    // Nesting is context, then collection, then add-in; the checks below walk the
                    // same levels to reach the entry point.
                    m_DebugContext = controller.CreateContext("Debug", m_HostItemProvider, new Evidence());

                    m_DebugCollection = controller.CreateAddInCollection();

                    m_DebugAddIn = controller.CreateAddIn("DebugAddIn", addInPath, new string[0]);

                    m_DebugCollection.Add(m_DebugAddIn);

                    m_DebugContext.Add(m_DebugCollection);

                    Logging.LogMessage(Logging.ELogLevel.Debug, "Load AddIn " + addInPath);
                    m_DebugAddIn.Load(addInPath);
                    // The application receives the DCore controller only after the add-in has
                    // loaded.
                    m_Application.Connect(m_Controller);

                    // Each empty level throws, which the catch turns into state cleanup and a
                    // rethrow.
                    if (m_DebugContext.Count == 0)
                        throw new Exception("Debug AddIn context is mising");
                    if (m_DebugContext[0].Count == 0)
                        throw new Exception("Debug AddIn context contains no elements");

                    IEntryPointContract[] entryPoints = m_DebugContext[0][0].GetEntryPoints();

                    if (entryPoints.Length == 0)
                        throw new Exception("No debug AddIn entry point found");

                    // Only the first entry point is used; its object is asked for the remote
                    // object contract by assembly-qualified name and then wrapped with the merged
                    // type manager.
                    System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract =
                        (System.AddIn.Contract.Automation.IRemoteObjectContract)entryPoints[0].GetEntryPointObject().QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);

                    m_RemoteObject = new RemoteObject(remoteObjectContract, m_TypeInfrastructureManager);

                    Logging.LogMessage(Logging.ELogLevel.Debug3, "Remote connection to debug AddIn " + addInPath + " established");

                    // DataScript add-ins need InitializeAddIn on RemoteObject's runtime type,
                    // called with eDebug; a missing method throws, while other types skip this
                    // call.
                    if (m_AddInType == EAddInType.DataScript)
                    {
                        DataScriptApplication dataScriptApplication = (DataScriptApplication)m_Application;
                        string methodName = "InitializeAddIn";

                        System.Reflection.MethodInfo methodInfo = this.RemoteObject.GetType().GetMethod(methodName);

                        if (methodInfo == null)
                            throw new Exception("Method " + methodName + " missing");
                        methodInfo.Invoke(this.RemoteObject, new object[] { EAddInStartMode.eDebug });
                    }


                    // OnAddInInitialized is optional for every type and is invoked with eDebug
                    // only when found.
                    System.Reflection.MethodInfo methodInfoInitialized = this.RemoteObject.GetType().GetMethod("OnAddInInitialized");

                    if (methodInfoInitialized != null)
                        methodInfoInitialized.Invoke(this.RemoteObject, new object[] { EAddInStartMode.eDebug });
                }
                catch (Exception ex)
                {
                    // Ends the session flag and clears the blocked marker before the exception
                    // goes back to the caller.
                    m_IsDebugging = false;
                    if (ID > -1)
                        m_Controller.Config.SetUserParameter("VSTADebugging", ID, "PIPE_ID", "");
                    Logging.LogMessage(Logging.ELogLevel.Debug, "Exception in OnDebugStarting: " + ex.Message);
                    throw ex;
                }
            }
            else
                throw new Exception("Cannot start multiple debug sessions.");
        }

        /// <summary>
        /// Runs when the debugged add-in process ends: it drops the remote object, ends the session
        /// and clears PIPE_ID on the first matching row so the row no longer reads as blocked.
        /// </summary>
        private void addInProcess_AddInProcessExited(object sender, EventArgs e)
        {
            Logging.LogMessage(Logging.ELogLevel.Debug3, "addInProcess_AddInProcessExited");
            m_RemoteObject = null;
            m_IsDebugging = false;

            object[] searchValues =
                    {
                        new object[] { "CLIENT_ID", "=", m_ClientID },
                        new object[] { "CONNECTION_ID", "=", m_ConnectionId },
                        new object[] { "ADDIN_TYPE", "=", Utils.GetNameForAddInType(m_AddInType) }
                    };

            object result = DebugTableRows.Of(m_Controller.Config.GetUserParameterRowList("VSTADebugging", searchValues, null, 100));
            if (result != null)
            {
                object[] rows = (object[])result;
                int rowid = (int)rows[0];
                m_Controller.Config.SetUserParameter("VSTADebugging", rowid, "PIPE_ID", "");
            }

            Logging.LogMessage(Logging.ELogLevel.Debug, "Unload debug addin");
            // The process has already exited, so errors from unloading or clearing are discarded.
            try
            {
                m_DebugAddIn.Unload(30000);
                m_DebugCollection.Clear();
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Returns the VSTA external process path registered for this process's bitness, e.g. a
        /// 64-bit process (IntPtr.Size 8) reads the value ExternalProcess64. Registry.GetValue
        /// returns "" when the value is absent and null when the key is absent.
        /// </summary>
        public static string GetVSTADebuggerPath()
        {
            string registryKeyName = Is32BitProcess() ? "ExternalProcess32" : "ExternalProcess64";

            string registryValue = (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VSTA\AddIns\8.0", registryKeyName, "");

            return registryValue;
        }

        /// <summary>
        /// IntPtr.Size is 4 only in a 32-bit process.
        /// </summary>
        private static Boolean Is32BitProcess()
        {
            if (IntPtr.Size == 4) return true;
            else return false;
        }
    }
}
