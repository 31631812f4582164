/*
 * Hosts one VSTA add-in for a single client and add-in type and routes host events, data events
 * and constraints into it. The constructor builds an application object, host item providers and a
 * Context holding an AddInCollection, then connects to the controller. LoadAddIn must come next:
 * it loads the add-in assembly into an AppDomain, wraps the first entry point in a RemoteObject
 * and attaches a pooled debug host. Events then reach the add-in in one of two ways: by reflection
 * on that RemoteObject, or through a RemoteAgent created inside the add-in's AppDomain, with COM
 * arguments passed as IUnknown pointers in Int64 form. Results are reshaped into plain arrays or
 * interop enum values for the caller. UnloadAddIn and CleanUp release the add-in, its remote
 * object and its debug host, and the AppDomain unload handlers free the shared wrapper list.
 */
using System;
using System.Data;
using System.IO;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Security.Permissions;
using System.Security.Policy;
using System.Threading;
using System.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Runtime.InteropServices;

using Microsoft.VisualStudio.Tools.Applications;
using Microsoft.VisualStudio.Tools.Applications.Contract;

using Zendelor.AddIn;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// Each instance holds at most one loaded add-in at a time. UnloadAddIn resets part of the
    /// state below and CleanUp resets all of it, after which ClientID reads -1.
    /// </summary>
    internal class AddInRuntimeEnvironment
    {
        /// <summary>
        /// Unique per instance and used only to make the log identifier distinct between
        /// environments of the same add-in type.
        /// </summary>
        private Guid m_Guid = Guid.NewGuid();
        /// <summary>
        /// The full constructor sets this to AddInRuntimeEnvironment[ followed by the type name, a
        /// slash, the instance GUID and a closing bracket. It stays empty when the parameterless
        /// constructor is used.
        /// </summary>
        private string m_LogId = "";
        #region "Variables"
        private EAddInType m_AddInType;
        private string m_AddInName;
        /// <summary>
        /// Null until LoadAddIn creates it, and null again after UnloadAddIn or CleanUp. Connect
        /// acquires a debug host only while this is set.
        /// </summary>
        internal Microsoft.VisualStudio.Tools.Applications.AddIn m_AddIn;
        /// <summary>
        /// Context named after the add-in. Its first element is m_AddInCollection, so LoadAddIn
        /// finds the loaded add-in again as m_Context[0][0].
        /// </summary>
        private Context m_Context;
        private AddInCollection m_AddInCollection;
        private BaseApplication m_Application;
        private IHostItemProviderContract m_HostItemProvider;
        /// <summary>
        /// Becomes -1 after UnloadAddIn or CleanUp.
        /// </summary>
        private int m_ClientID;

        /// <summary>
        /// Wraps the add-in's first entry point. The RemoteObject property returns this object
        /// except while an attached debug host is debugging.
        /// </summary>
        private RemoteObject m_ExecutionRemoteObject;

        /// <summary>
        /// Taken from DebugHostPool in LoadAddIn or Connect, and handed back to the pool in
        /// Disconnect or UnloadAddIn.
        /// </summary>
        private DebugHost m_DebugHost;
        /// <summary>
        /// InitializeAddInContext sets this to the same object as m_Application, so the debug side
        /// has its own host item provider but no separate application.
        /// </summary>
        private BaseApplication m_DebugApplication;
        private IHostItemProviderContract m_DebugHostItemProvider;

        /// <summary>
        /// A null value means not connected: EnsureConnected and FireConstraint both throw in that
        /// state.
        /// </summary>
        private Zendelor.DCore.Interop.ControllerClass m_Controller;

        /// <summary>
        /// Shared by all instances. Every add-in that is neither export nor import is loaded into
        /// this one domain, which EnsureValidGlobalAppDomain creates on demand.
        /// </summary>
        internal static AppDomainBinding m_GlobalAddInDomainBinding;

        /// <summary>
        /// Export and import add-ins each get a private domain per load. The matching
        /// DomainUnloaded handlers reset these bindings to null.
        /// </summary>
        private AppDomainBinding m_ExportAddInDomainBinding;
        private AppDomainBinding m_ImportAddInDomainBinding;

        /// <summary>
        /// Caches only a true answer from RemoteAgent.isBaseAppSet. While it is false, the agent is
        /// asked again on every FireComponentEvent.
        /// </summary>
        private bool baseAppSet;
        #endregion

        #region "Properties"
        public EAddInType AddInType
        {
            get
            {
                return this.m_AddInType;
            }
        }

        public int ClientID
        {
            get
            {
                return this.m_ClientID;
            }
        }

        public string AddInName
        {
            get
            {
                return this.m_AddInName;
            }
        }

        public BaseApplication Application
        {
            get
            {
                return this.m_Application;
            }
        }

        /// <summary>
        /// Returns the debug host's remote object only while a debug host is attached and reports
        /// IsDebugging. Otherwise it returns the object made by LoadAddIn, which is null before a
        /// load and after an unload.
        /// </summary>
        public RemoteObject RemoteObject
        {
            get
            {
                if (this.m_DebugHost == null)
                {
                    return this.m_ExecutionRemoteObject;
                }
                else
                {
                    if (this.m_DebugHost.IsDebugging)
                    {
                        return this.m_DebugHost.RemoteObject;
                    }
                    else
                    {
                        return this.m_ExecutionRemoteObject;
                    }
                }
            }
        }

        /// <summary>
        /// False when no debug host is attached. Each Fire method loops on this before it calls
        /// into the add-in.
        /// </summary>
        public bool IsWaitingForDebugger
        {
            get
            {
                if (this.m_DebugHost == null)
                {
                    return false;
                }
                else
                {
                    return this.m_DebugHost.IsWaitingForDebugger;
                }
            }
        }

        #endregion

        /// <summary>
        /// Separates the parts of composite event and add-in names. CleanEventName and GetAddInKey
        /// split on it, dropping empty parts.
        /// </summary>
        public const string EventNameDelimiter = "%%";
        /// <summary>
        /// Appended to the error thrown when a method the host requires is missing from the add-in.
        /// </summary>
        private const string sAddInMayCorrupt = "The AddIn may be corrupt. Please check with the SolutionDesigner.";

        /// <summary>
        /// Separates the three fields inside each batch string returned by the import events
        /// OnGetBatchList and OnGetFirstBatch.
        /// </summary>
        private static string[] mBatchListDelimiter = new string[] { "#@!@#" };

        // Constructor

        #region "Constructor/Destructor"
        public AddInRuntimeEnvironment()
        {
        }
        
        /// <summary>
        /// Every field is reset first. InitializeAddInContext must run before Connect, because
        /// Connect calls Connect on the application object created there. m_AddIn is still null at
        /// this point, so no debug host is acquired during construction.
        /// </summary>
        public AddInRuntimeEnvironment(EAddInType AddInType, Zendelor.DCore.Interop.ControllerClass Controller, int ClientID)
        {
            this.m_LogId = "AddInRuntimeEnvironment[" + AddInType + "/" + m_Guid.ToString() + "]";
            this.m_AddInType = AddInType;
            this.m_ClientID = ClientID;
            this.m_AddInName = "";
            this.m_Context = null;
            this.m_Application = null;
            this.m_HostItemProvider = null;
            m_AddInCollection = null;
            m_AddIn = null;
            m_ExecutionRemoteObject = null;
            m_DebugHost = null;
            m_DebugApplication = null;
            m_DebugHostItemProvider = null;
            m_Controller = null;

            InitializeAddInContext();

            Connect(Controller);
        }
        #endregion

        /// <summary>
        /// Tears the instance down completely. It clears the context, disconnects the application
        /// and debug host, unloads the add-in if it still reports IsLoaded, and disposes the
        /// execution remote object. Afterwards m_Application, m_Context and m_Controller are null,
        /// so LoadAddIn fails its connection check and Connect has no application to connect until
        /// InitializeAddInContext and Connect run again.
        /// </summary>
        public void CleanUp()
        {
            if (m_Context != null)
            {
                m_Context.Clear();
            }
            // Disconnect runs while m_DebugHost and m_Application are still set. That way the
            // debug host goes back to the pool and the application is detached before the
            // references are dropped below.
            Disconnect();
            m_ClientID = -1;

            m_AddInName = "";
            if (m_Context != null)
            {
                m_Context.Clear();
                m_Context = null;
            }
            m_Application = null;
            m_HostItemProvider = null;
            if (m_AddInCollection != null)
            {
                m_AddInCollection.Clear();
                m_AddInCollection = null;
            }
            if (m_AddIn != null)
            {
                if (m_AddIn.IsLoaded)
                {
                    // The value 30000 is passed as Unload's timeout argument.
                    m_AddIn.Unload(30000);
                }
                m_AddIn = null;
            }
            if (m_ExecutionRemoteObject != null)
            {
                m_ExecutionRemoteObject.Dispose();
            }
            m_ExecutionRemoteObject = null;
            m_DebugHost = null;
            m_DebugApplication = null;
            m_DebugHostItemProvider = null;
            m_Controller = null;
        }

        /// <summary>
        /// Returns the third non-empty part of a %%-separated name. The input comes back unchanged
        /// when it is null, empty, has no delimiter or has fewer than three parts. Example:
        /// a%%b%%c%%d splits into a, b, c, d and yields c, while a%%b yields a%%b. Empty parts are
        /// dropped before counting, so a%%%%b%%c%%d also yields c.
        /// </summary>
        public static string CleanEventName(string EventName)
        {
            string s = EventName;

            if (!string.IsNullOrEmpty(EventName))
            {
                if (s.Contains(EventNameDelimiter))
                {
                    string[] fields = s.Split(new string[] { EventNameDelimiter }, StringSplitOptions.RemoveEmptyEntries);
                    if (fields.Length >= 3)
                        s = fields[2];
                }
            }
            return s;
        }
        /// <summary>
        /// Passes an empty name, so for an import add-in this overload always produces the plain
        /// type and client key.
        /// </summary>
        public static string GetAddInKey(EAddInType AddInType, int ClientID)
        {
            return GetAddInKey(AddInType, ClientID, "");
        }
        /// <summary>
        /// Builds the lookup key for an add-in from the enum name and the client ID. All data
        /// script add-ins share one key, the enum name alone, whatever the client. An import add-in
        /// whose name contains %% gets the first two parts appended: etImport, client 7 and name
        /// Job%%Step%%X give etImport\7\Job\Step. Every other case gives type\client, for example
        /// etExport\7.
        /// </summary>
        public static string GetAddInKey(EAddInType AddInType, int ClientID, string AddInName)
        {
            string sAddInTypeName = "";
            if (AddInType == EAddInType.etDataScript)
            {
                sAddInTypeName = AddInType.ToString();
                return sAddInTypeName;
            }

            // For import keys AddInName must not be null. A name that contains the delimiter must
            // also split into at least two non-empty parts, or reading fields[1] throws.
            if (AddInType == EAddInType.etImport && AddInName.Contains(EventNameDelimiter))
            {
                string[] fields = AddInName.Split(new string[] { EventNameDelimiter }, StringSplitOptions.RemoveEmptyEntries);

                AddInName = fields[0] + "\\" + fields[1];

                sAddInTypeName = AddInType.ToString() + "\\" + ClientID.ToString() + "\\" + AddInName;
                return sAddInTypeName;
            }

            sAddInTypeName = AddInType.ToString() + "\\" + ClientID.ToString();
            return sAddInTypeName;
        }
        /// <summary>
        /// Creates the application object and the add-in name for the configured type. It then
        /// builds the host item provider, the context and the add-in collection that LoadAddIn
        /// fills. A type outside the four cases leaves m_Application and m_AddInName as they were.
        /// Any existing execution remote object is disposed and dropped.
        /// </summary>
        public void InitializeAddInContext()
        {
            m_ExportAddInDomainBinding = null;
            m_ImportAddInDomainBinding = null;

            switch (m_AddInType)
            {
                case EAddInType.etDataScript:
                    m_Application = new DataScriptApplication();
                    m_AddInName = "DataScriptAddIn";
                    break;
                case EAddInType.etImport:
                    m_Application = new ImportApplication();
                    m_AddInName = "ImportAddIn";
                    break;
                case EAddInType.etExport:
                    m_Application = new ExportApplication();
                    m_AddInName = "ExportAddIn";
                    break;
                case EAddInType.etVerify:
                    m_Application = new VerifyApplication();
                    m_AddInName = "VerifyAddIn";
                    break;
            }

            m_HostItemProvider = new AddInHostItemProvider(m_Application, TIMUtils.GetTypeInfrastructureManager());
            m_Context = new Context(AddInName, m_HostItemProvider);

            m_AddInCollection = new AddInCollection();
            // The context is new here, so the collection becomes m_Context[0]. LoadAddIn relies on
            // that position when it reads entry points.
            m_Context.Add(m_AddInCollection);

            if (m_ExecutionRemoteObject != null)
            {
                m_ExecutionRemoteObject.Dispose();
            }
            m_ExecutionRemoteObject = null;

            // The debug side gets its own host item provider over the same application object.
            m_DebugApplication = this.Application;
            m_DebugHostItemProvider = new AddInHostItemProvider(m_DebugApplication, TIMUtils.GetTypeInfrastructureManager());
        }

        /// <summary>
        /// Creates the shared AddInDomain on first use and again after an unload. Both the unload
        /// handler and UnloadGlobalAppDomain reset the static binding to null, which this method
        /// checks.
        /// </summary>
        public static void EnsureValidGlobalAppDomain()
        {
            AppDomain curdomain = AppDomain.CurrentDomain;
            string s = curdomain.ToString();
            if (m_GlobalAddInDomainBinding == null)
            {
                m_GlobalAddInDomainBinding = new AppDomainBinding(AppDomain.CreateDomain("AddInDomain"));
                m_GlobalAddInDomainBinding.AutoUnload = true;
                m_GlobalAddInDomainBinding.DomainUnloaded += new EventHandler(m_GlobalAddInDomainBinding_DomainUnloaded);
            }
        }
        /// <summary>
        /// Unsubscribes and drops the static binding so the next EnsureValidGlobalAppDomain call
        /// creates a fresh domain. It then frees the shared wrapper list.
        /// </summary>
        private static void m_GlobalAddInDomainBinding_DomainUnloaded(object sender, EventArgs e)
        {
            m_GlobalAddInDomainBinding.DomainUnloaded -= m_GlobalAddInDomainBinding_DomainUnloaded;
            m_GlobalAddInDomainBinding = null;
            Zendelor.AddIn.WrapperList.FreeWrapperList();
        }

        /// <summary>
        /// Follows the same pattern as the global handler, for this instance's export domain. The
        /// next export load creates a new domain.
        /// </summary>
        private void m_ExportAddInDomainBinding_DomainUnloaded(object sender, EventArgs e)
        {
            m_ExportAddInDomainBinding.DomainUnloaded -= m_ExportAddInDomainBinding_DomainUnloaded;
            m_ExportAddInDomainBinding = null;
            Zendelor.AddIn.WrapperList.FreeWrapperList();
        }

        /// <summary>
        /// Follows the same pattern for this instance's import domain.
        /// </summary>
        private void m_ImportAddInDomainBinding_DomainUnloaded(object sender, EventArgs e)
        {
            m_ImportAddInDomainBinding.DomainUnloaded -= m_ImportAddInDomainBinding_DomainUnloaded;
            m_ImportAddInDomainBinding = null;
            Zendelor.AddIn.WrapperList.FreeWrapperList();
        }

        /// <summary>
        /// Runs two collect-and-finalize rounds. Objects that were kept alive only until their
        /// finalizers ran in the first round can be reclaimed in the second.
        /// </summary>
        private static void StartGarbageCollector(string logId)
        {
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Unloads the shared domain if one exists. A failure is rethrown as a plain Exception that
        /// keeps only the original message. On success the static is cleared here, as the
        /// DomainUnloaded handler may already have done.
        /// </summary>
        public static void UnloadGlobalAppDomain()
        {
            if (m_GlobalAddInDomainBinding != null)
            {
                try
                {
                    m_GlobalAddInDomainBinding.Unload();
                }
                catch (Exception e)
                {
                    throw new Exception("Can't unload global domain: " + e.Message);
                }
                m_GlobalAddInDomainBinding = null;
            }
        }

        /// <summary>
        /// Guard run before calls into the add-in. Only Connect sets m_Controller and only CleanUp
        /// clears it; Disconnect leaves it in place.
        /// </summary>
        private void EnsureConnected()
        {
            if (m_Controller == null)
            {
                throw new Exception("Not connected (Please call Connect first)");
            }
        }

        /// <summary>
        /// Stores the controller and connects the application object, which InitializeAddInContext
        /// provides for the four known types. When an add-in is already loaded, it also takes a
        /// debug host for this type and client and connects it.
        /// </summary>
        public void Connect(Zendelor.DCore.Interop.ControllerClass Controller)
        {
            m_Controller = Controller;
            m_Application.Connect(m_Controller);

            if (this.m_AddIn != null)
            {
                this.m_DebugHost = DebugHostPool.GetNewDebugHost(this.m_AddInType, this.m_ClientID);
                this.m_DebugHost.Connect(m_Controller);
            }
        }

        /// <summary>
        /// Domain that received the most recent LoadAddIn. CreateRemoteAgent instantiates
        /// RemoteAgent in this domain, so any RemoteAgent call needs an earlier load.
        /// </summary>
        AppDomain addinDomain = null;

        /// <summary>
        /// Disconnects the debug host and returns it to the pool, then disconnects the application.
        /// The controller reference and the loaded add-in stay, so a later Connect can attach a new
        /// debug host.
        /// </summary>
        public void Disconnect()
        {
            if (this.m_DebugHost != null)
            {
                this.m_DebugHost.Disconnect();
                DebugHostPool.PutDebugHostIntoPool(this.m_DebugHost);
                this.m_DebugHost = null;
            }
            if (this.m_Application != null)
            {
                m_Application.Disconnect();
            }
        }

        /// <summary>
        /// Loads the add-in assembly at AddInPath and prepares it for events, in a fixed order. An
        /// earlier add-in is unloaded first. The new add-in is loaded into its domain and its first
        /// entry point is wrapped as the execution remote object. Data script add-ins are then
        /// initialized and updated, a debug host is attached, and OnAddInInitialized runs if the
        /// add-in has it. Every failure, including a missing file, is logged and rethrown as a new
        /// Exception whose message is the full text of the original.
        /// </summary>
        public void LoadAddIn(string AddInPath, bool isImport, string ImportAddInName, Guid ImportGUID)
        {
            try
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn called");
                EnsureConnected();
                if (this.m_AddIn != null)
                {
                    // UnloadAddIn sets the client ID to -1, so the value is saved and restored
                    // around the call.
                    int clientID = this.m_ClientID;
                    UnloadAddIn();
                    this.m_ClientID = clientID;
                }

                // Create AddIn
                Stopwatch stopWatch = Stopwatch.StartNew();
                // A missing file skips all loading and ends in the not-found exception at the
                // bottom.
                if (File.Exists(AddInPath))
                {
                Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Load addin " + this.m_AddInName + ": " + AddInPath + ", ClientID: " + this.m_ClientID);
                this.m_AddIn = new Microsoft.VisualStudio.Tools.Applications.AddIn(this.m_AddInName, AddInPath, new string[] { });
                // Adding the add-in to the collection, which is m_Context[0], makes it reachable
                // as m_Context[0][0] further down.
                m_AddInCollection.Add(this.m_AddIn);

                // Load AddIn
                if (m_AddInType == EAddInType.etExport)
                {
                    // Export add-ins always get a fresh domain named after the client, for example
                    // ExportAddInDomain7. It is held in this instance's export binding.
                    addinDomain = AppDomain.CreateDomain("ExportAddInDomain" + this.m_ClientID.ToString());
                    m_ExportAddInDomainBinding = new AppDomainBinding(addinDomain);
                    m_ExportAddInDomainBinding.AutoUnload = true;
                    m_ExportAddInDomainBinding.DomainUnloaded += new EventHandler(m_ExportAddInDomainBinding_DomainUnloaded);
                    m_AddIn.Load(m_ExportAddInDomainBinding);
                }
                else if (isImport)
                {
                    // Whether this is an import load is decided by the isImport argument, not by
                    // m_AddInType. With an import name, the domain is named like
                    // ImportAddInDomain7_Name_ followed by the GUID, so several import add-ins of
                    // one client get separate domains. Without a name it is ImportAddInDomain7.
                    string s;
                    if (string.IsNullOrEmpty(ImportAddInName))
                        s = "ImportAddInDomain" + this.m_ClientID.ToString();
                    else
                        s = "ImportAddInDomain" + this.m_ClientID.ToString() + "_" + ImportAddInName + "_" + ImportGUID.ToString();
                    addinDomain = AppDomain.CreateDomain(s);
                    m_ImportAddInDomainBinding = new AppDomainBinding(addinDomain);
                    m_ImportAddInDomainBinding.AutoUnload = true;
                    m_ImportAddInDomainBinding.DomainUnloaded += new EventHandler(m_ImportAddInDomainBinding_DomainUnloaded);
                    m_AddIn.Load(m_ImportAddInDomainBinding);
                }
                else
                {
                    // All other add-ins share the static global domain, which is created here if
                    // it does not exist yet.
                    EnsureValidGlobalAppDomain();
                    addinDomain = m_GlobalAddInDomainBinding.AppDomain;
                    m_AddIn.Load(m_GlobalAddInDomainBinding);
                }

                // Create RemoteObject from first EntryPoint
                if (m_Context.Count == 0)
                {
                    throw new Exception("AddIn context is mising");
                }
                if (m_Context[0].Count == 0)
                {
                    throw new Exception("AddIn context contains no elements");
                }
                // Only the first entry point of the first add-in in the context is used.
                IEntryPointContract[] entryPointContracts = m_Context[0][0].GetEntryPoints();
                if (entryPointContracts.Length == 0)
                {
                    throw new Exception("No entry point found");
                }
                System.AddIn.Contract.Automation.IRemoteObjectContract remoteObjectContract;
                try
                {
                    // The entry point object is asked for the automation remote-object contract by
                    // the contract's assembly-qualified type name. The result is wrapped together
                    // with the type infrastructure manager from TIMUtils.
                    remoteObjectContract = (System.AddIn.Contract.Automation.IRemoteObjectContract)
                        entryPointContracts[0].GetEntryPointObject().QueryContract(typeof(System.AddIn.Contract.Automation.IRemoteObjectContract).AssemblyQualifiedName);

                    this.m_ExecutionRemoteObject = new RemoteObject(remoteObjectContract, TIMUtils.GetTypeInfrastructureManager());
                    Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Remote connection to " + m_AddInName + " established");
                }

                catch (System.Runtime.Remoting.RemotingException e)
                {
                    Logging.LogMessage(Logging.ELogLevel.Debug, e.ToString());
                    throw e;
                }

                // Data script add-ins must provide both InitializeAddIn and UpdateHost, which run
                // in that order and throw if either is missing. The logged time covers everything
                // from before the file check up to this point.
                if (this.m_AddInType == EAddInType.etDataScript)
                {
                    Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Loading DataScript");
                    InitializeDataScriptAddIn();
                    UpdateHost();
                    stopWatch.Stop();
                    Trace.WriteLine(string.Format("==>UpdateHost took {0}ms.", stopWatch.ElapsedMilliseconds));

                }

                // Connect to debughost
                Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Connect to debug host");
                // EnsureConnected passed above, so on this path every successful load ends with a
                // debug host attached.
                if (m_Controller != null)
                {
                    this.m_DebugHost = DebugHostPool.GetNewDebugHost(this.m_AddInType, this.m_ClientID);
                    this.m_DebugHost.Connect(m_Controller);
                }

                // Fire initialize oon AddIn
                Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Fire addin initialized event");
                // Looked up by name on the runtime type of RemoteObject, which may already be the
                // debug host's object. If the method is missing, that is only logged.
                System.Reflection.MethodInfo onAddInInitializedMethodInfo = RemoteObject.GetType().GetMethod("OnAddInInitialized");
                if (onAddInInitializedMethodInfo == null)
                {
                    /* Hint/help message in case of method is missing */
                    Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Method OnAddInInitialized() missing");
                    }
                    else
                    {
                        Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Invoke OnAddInInitialized()");
                        // Passes the designer start mode, the same mode that
                        // InitializeDataScriptAddIn passes.
                        onAddInInitializedMethodInfo.Invoke(RemoteObject, new object[] { Zendelor.AddIn.EAddInStartMode.StartupMode_Designer });
                }
                }
                else
                {
                    throw new Exception("AddIn " + AddInPath + " not found");
                }

                Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Done");
            }
            catch (Exception e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, "LoadAddIn: Error " + e.ToString());
                throw new Exception(e.ToString());
            }
        }

        /// <summary>
        /// Calls InitializeAddIn on the current remote object by reflection, with the designer
        /// start mode. A missing method throws with the corrupt add-in hint, and the cast throws
        /// InvalidCastException for any add-in type other than data script.
        /// </summary>
        private void InitializeDataScriptAddIn()
        {
            DataScriptApplication application = (Zendelor.AddIn.DataScriptApplication)m_Application;

            // Call InitializeAddIn() on AddIn
            string sMethodName = "InitializeAddIn";
            System.Reflection.MethodInfo mi = RemoteObject.GetType().GetMethod(sMethodName);
            if (mi == null)
            {
                throw new Exception("Method " + sMethodName + " missing. " + sAddInMayCorrupt);
            }
            mi.Invoke(RemoteObject, new object[] { Zendelor.AddIn.EAddInStartMode.StartupMode_Designer });
        }

        /// <summary>
        /// Clears the data script application's constraint information, then calls the add-in's
        /// parameterless UpdateHost by reflection. A missing method throws after the reset has
        /// already happened.
        /// </summary>
        private void UpdateHost()
        {
            DataScriptApplication application = (Zendelor.AddIn.DataScriptApplication)m_Application;
            application.ResetConstraintInfo();

            // Call UpdateHost() on AddIn
            string sMethodName = "UpdateHost";
            System.Reflection.MethodInfo mi = RemoteObject.GetType().GetMethod(sMethodName);
            if (mi == null)
            {
                throw new Exception("Method " + sMethodName + " missing. " + sAddInMayCorrupt);
            }
            mi.Invoke(RemoteObject, null);
        }

        /// <summary>
        /// Releases the loaded add-in in a fixed order. The debug host returns to the pool, the
        /// execution remote object is disposed, the add-in is unloaded and removed from the
        /// collection, and the client ID becomes -1. Two garbage collection rounds follow. Any
        /// exception is logged and not rethrown, so LoadAddIn continues even when this unload
        /// fails.
        /// </summary>
        public void UnloadAddIn()
        {
            try
            {
                if (m_AddIn != null)
                {
                    Logging.LogMessage(Logging.ELogLevel.Debug, "UnloadAddIn: Unload addin " + m_AddInName);

                    // Call Unload() on wrapper
                    System.Reflection.MethodInfo UnloadWrapperMethodInfo = RemoteObject.GetType().GetMethod("FreeWrapperRessources");

                    // The FreeWrapperRessources lookup just above goes through RemoteObject, which
                    // reads the debug host and the execution object. It therefore has to happen
                    // before those are released here.
                    if (this.m_DebugHost != null)
                    {
                        this.m_DebugHost.Disconnect();
                        DebugHostPool.PutDebugHostIntoPool(this.m_DebugHost);
                        this.m_DebugHost = null;
                    }

                    if (m_ExecutionRemoteObject != null)
                    {
                        m_ExecutionRemoteObject.Dispose();
                    }

                    this.m_ExecutionRemoteObject = null;

                    m_AddIn.Unload(30000);
                    m_AddInCollection.Clear();
                    m_ClientID = -1;
                    m_AddIn = null;

                    // The application object outlives the add-in, so a data script application
                    // also has its constraint information reset.
                    if (this.m_AddInType == EAddInType.etDataScript)
                    {
                        DataScriptApplication application = (DataScriptApplication)m_Application;
                        application.ResetConstraintInfo();
                    }

                    StartGarbageCollector(m_LogId);

                    /* Hint/help message in case of method is missing */
                    if (UnloadWrapperMethodInfo == null)
                    {
                        throw new Exception("Method FreeWrapperRessources() missing. " + sAddInMayCorrupt);
                    }

                }
            }
            catch (Exception e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, "UnloadAddIn: Error while unload addin " + e.Message + ":" + e.StackTrace);
            }
        }

        #region "Event calls"
        /// <summary>
        /// Replaced by a new instance on every CreateRemoteAgent call.
        /// </summary>
        private RemoteAgent m_RemoteAgent;
        /// <summary>
        /// Sends a data event to the add-in through a RemoteAgent and returns the handler's result.
        /// It waits for a pending debugger, rejects direct template calls and picks the handler
        /// type and identifier to use on the add-in side. It then converts the parameters and
        /// surrounds the call with the previous-handler state on the application; the finally block
        /// resets that state even when the call fails. A result whose type comes from the add-in
        /// library's own namespace throws.
        /// </summary>
        public object FireDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
        {
            Logging.LogMessage(Logging.ELogLevel.Debug3, "AddInManager.FireDataEvent called: " + HandlerType.ToString() + "." + EventName + " [" + Identifier + "] (Client " + m_ClientID + ")");

            // Execute code if a debugger is attached
            while (this.IsWaitingForDebugger)
            {
                // Pumping window messages keeps the UI thread responsive while a debugger
                // attaches. The 10 ms sleep stops the loop from spinning.
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(10);
            }

            // Template event handlers are called implicitly
            if (HandlerType == EDataHandlerType.etTemplate)
            {
                throw new Exception("You can't call document template event handlers directly. They are called implicitly");
            }


            EnsureConnected();
            CreateRemoteAgent();
            // Call OnDataEvent on AddIn listening with real EventName
            EDataHandlerType remoteHandlerType = HandlerType;
            string identifier = Identifier;

            //If DataEvent none exists and doc event exists, switch 
            if (HandlerType == EDataHandlerType.etDocument && !ExistsDataEvent(HandlerType, EventName, Identifier, 0, true))
            {
                // A document with no document-level handler (templates ignored) is redirected to
                // its template's handler. For example, a document whose template is named T is
                // called with handler type etTemplate and identifier T. The lookup reads the
                // controller configuration, so the document must exist there.
                remoteHandlerType = EDataHandlerType.etTemplate;
                Zendelor.DCID.Interop.IDocument doc= m_Controller.Config.CID.Documents[Identifier];

                identifier = doc.Template.Name;
            }

            //Case for DVCI documents
            if (HandlerType == EDataHandlerType.etDocumentCIxtractInterface && !ExistsDataEvent(HandlerType, EventName, Identifier, 0, true))
            {
                // With an empty identifier the add-in receives the handler whose method name has
                // no identifier part. ExistsDataEvent checks the same fallback.
                identifier = "";
            }

            this.Application.SetPreviousHandlerState(PreviousHandlerCalled, PreviousHandlerResult);


            try
            {
                object[] parameters = null;
                string[] parametersTypes = null;
                // A null parameter list is sent as two empty arrays, not as null.
                if (Parameters == null)
                {
                    parameters = new object[0];
                    parametersTypes = new string[0];
                }
                else
                {
                    ConvertParameterListIntPtr(Parameters, ref parameters, ref parametersTypes);
                }

                Logging.LogMessage(Logging.ELogLevel.Debug3, "AddInManager.FireDataEvent: Parameters converted");

                // The handler type is passed to the agent as its integer value.
                Object oReturn = m_RemoteAgent.CallDataEvent((int)remoteHandlerType, EventName, identifier, parameters, parametersTypes);
                if (oReturn == null)
                {
                    return null;
                }
                else
                {
                    if (oReturn.GetType().FullName.StartsWith("Zendelor.AddIn."))
                    {
                        throw new Exception("DataScript handler returns Jalnevo data type: " + oReturn.GetType().FullName + ". Not implemented");
                    }

                    return oReturn;

                }
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, e.ToString());
                throw e;
            }
            finally
            {
                this.Application.ResetPreviousHandlerState();
            }
        }

        /// <summary>
        /// Cache of component event lookups, keyed by handler type, event name and client ID.
        /// Nothing in this class removes entries, so the answer for a key stays fixed after its
        /// first lookup.
        /// </summary>
        Dictionary<string, bool> cExistsComponentEvent = new Dictionary<string, bool>();
        /// <summary>
        /// Reports whether the loaded add-in implements a component event itself. The method is
        /// found by name on RemoteObject's runtime type. It counts only when it is declared in a
        /// type other than the base application class for this handler type, so a handler
        /// overridden in the add-in returns true and one that is only inherited returns false. The
        /// ClientID argument only takes part in the cache key. Handler types other than import,
        /// export and verify throw.
        /// </summary>
        public bool ExistsComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID)
        {
            string sKey = HandlerType.ToString() + " " + EventName + " " + ClientID;
            if (cExistsComponentEvent.ContainsKey(sKey))
            {
                return cExistsComponentEvent[sKey];
            }

            Type tClientEvents;
            switch (HandlerType)
            {
                case EComponentHandlerType.etImport:
                    tClientEvents = typeof(ImportApplication);
                    break;
                case EComponentHandlerType.etExport:
                    tClientEvents = typeof(ExportApplication);
                    break;
                case EComponentHandlerType.etVerify:
                    tClientEvents = typeof(VerifyApplication);
                    break;
                default:
                    throw new Exception("HandlerType not supported");
            }

            try
            {
                System.Reflection.MethodInfo mi = RemoteObject.GetType().GetMethod(EventName);
                if (mi != null)
                {
                    if (mi.DeclaringType.FullName == tClientEvents.FullName) /* Defined in base class - don't use! */
                    {
                        Logging.LogMessage(Logging.ELogLevel.Debug3, "Event " + EventName + " is not defined, only available in base application class.");
                        cExistsComponentEvent.Add(sKey, false);
                        return false;
                    }
                    else
                    {
                        cExistsComponentEvent.Add(sKey, true);
                        return true;
                    }
                }
                else
                {
                    cExistsComponentEvent.Add(sKey, false);
                    return false;
                }
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, e.ToString());
                throw e;
            }
        }

        /// <summary>
        /// Calls a constraint through the RemoteAgent. The document and the constraint must already
        /// be registered by UpdateHost, otherwise this throws. The RID is passed as a raw IUnknown
        /// pointer as Int64.
        /// </summary>
        public EConstraintReturnValue FireConstraint(string DocumentName, string ConstraintName, Zendelor.DRID.Interop.RID Result, string[] FieldNames, bool[] FieldType, long[][] FieldInPtr)
        {
            // Execute code if a debugger is attached. Documents are always excuted directly, constraints at the end,
            // thus its wise to do the wait right here.
            while (this.IsWaitingForDebugger)
            {
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(10);
            }

            if (m_Controller == null)
            {
                throw new Exception("Not connected (Please call Connect first)");
            }
            // The cast requires a data script environment and throws InvalidCastException for any
            // other type.
            DataScriptApplication application = (Zendelor.AddIn.DataScriptApplication)this.Application;
            if (!application.Documents.ContainsKey(DocumentName))
            {
                throw new Exception("FireConstraint: Document " + DocumentName + " does not exist");
            }
            if (!application.Documents[DocumentName].Constraints.Exists(ConstraintName))
            {
                throw new Exception("FireConstraint: Constraint " + ConstraintName + " for document " + DocumentName + " does not exist");
            }
            // The remote call uses the handler type and document name stored in the constraint
            // info rather than DocumentName, and passes ConstraintName unchanged.
            ConstraintInfo constraintInfo = application.Documents[DocumentName].Constraints[ConstraintName];

            EConstraintReturnValue rReturn;
            try
            {
                CreateRemoteAgent();
                 rReturn = (EConstraintReturnValue)m_RemoteAgent.CallConstraint(
                    (int)constraintInfo.DefinitionHandlerType, constraintInfo.DefinitionDocumentName, ConstraintName,
                    Marshal.GetIUnknownForObject(Result).ToInt64(), FieldNames, FieldType, FieldInPtr);
                return rReturn;
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, e.ToString());
                throw e;
            }
        }

        /// <summary>
        /// Assembly and type names of RemoteAgent, filled on the first CreateRemoteAgent call while
        /// no agent exists yet.
        /// </summary>
        private string m_assemblyname = "";
        private string m_loaderTypeName= "";
        /// <summary>
        /// Every call creates a new RemoteAgent in addinDomain through CreateInstance and Unwrap;
        /// only the two names are reused. addinDomain must already have been set by LoadAddIn.
        /// </summary>
        private void CreateRemoteAgent()
        {
            if (m_RemoteAgent == null)
            {
                m_loaderTypeName = typeof(RemoteAgent).FullName;
                System.Reflection.Assembly assembly = System.Reflection.Assembly.GetAssembly(typeof(RemoteAgent));
                m_assemblyname = assembly.FullName;
            }

            System.Runtime.Remoting.ObjectHandle oh = addinDomain.CreateInstance(m_assemblyname, m_loaderTypeName);
            m_RemoteAgent = ((RemoteAgent)oh.Unwrap());
        }

        /// <summary>
        /// Calls the add-in's FireComponentEventIntPtr by reflection on RemoteObject instead of
        /// going through RemoteAgent. The remote object is read once, after the debugger wait, and
        /// that same object is both searched and invoked. The result is reshaped the same way
        /// FireComponentEvent does it.
        /// </summary>
        private object FireComponentEventWithVSTA(string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
        {
            Logging.LogMessage(Logging.ELogLevel.Debug3, "AddInManager.FireComponentEvent called: " + m_AddInType.ToString() + "." + EventName + " (Client " + m_ClientID + ")");

            // Execute code if a debugger is attached. Documents are always excuted directly, constraints at the end,
            // thus its wise to do the wait right here.
            while (this.IsWaitingForDebugger)
            {
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(10);
            }
            RemoteObject remoteObject = RemoteObject;
            EnsureConnected();

            this.Application.SetPreviousHandlerState(PreviousHandlerCalled, PreviousHandlerResult);

            try
            {
                // Call FireComponentEvent on AddIn
                string sMethodName = "FireComponentEventIntPtr";
                System.Reflection.MethodInfo mi = remoteObject.GetType().GetMethod(sMethodName);
                if (mi == null)
                {
                    throw new Exception("Method " + sMethodName + " missing. " + sAddInMayCorrupt);
                }
                // The three argument slots are the event name, the converted values and the type
                // names produced by ConvertParameterListIntPtr.
                object[] ia = new object[] { EventName, null, null };

                if (Parameters == null)
                {
                    ia[1] = new object[0];
                    ia[2] = new string[0];
                }
                else
                {
                    /* Fix for a problem with empty parameters*/
                    if (Parameters.Length == 0)
                    {
                        ia[1] = new object[0];
                        ia[2] = new string[0];
                    }
                    else
                    {
                        object[] parameters = null;
                        string[] parametersTypes = null;
                        ConvertParameterListIntPtr(Parameters, ref parameters, ref parametersTypes);
                        // For the verify event OnSelectRow, a second value that arrives as a
                        // string is parsed to int, so "12" becomes 12. Non-numeric text throws
                        // FormatException, and at least two parameters must be present.
                        if (m_AddInType == EAddInType.etVerify && EventName == "OnSelectRow" && parameters[1].GetType() == typeof(string))
                        {
                            parameters[1] = int.Parse((string)parameters[1]);
                        }

                        ia[1] = parameters;
                        ia[2] = parametersTypes;
                    }
                }

                Object oReturn = mi.Invoke(remoteObject, ia);

                // After the call the argument slots are overwritten, which drops this array's
                // references to the event name and the converted parameters.
                ia[0] = "";
                ia[1] = new object[0];
                ia[2] = new string[0];

                if (oReturn == null)
                {
                    return null;
                }
                else
                {
                    // Each batch string is split on the batch delimiter. Exactly three fields
                    // become a three-element array of strings; any other count becomes two empty
                    // strings followed by the integer 0. Example: B1#@!@#First#@!@#4 gives B1,
                    // First and the string 4.
                    if (m_AddInType == EAddInType.etImport && EventName == "OnGetBatchList")
                    {
                        string[] result = (string[])oReturn;
                        object[] resultWithPath = new object[result.Length];
                        for (int i = 0; i < result.Length; i++)
                        {
                            string batchListItem = result[i];
                            string[] fieldList = batchListItem.Split(mBatchListDelimiter, StringSplitOptions.None);
                            if (fieldList.Length == 3)
                            {
                                resultWithPath[i] = new object[] { fieldList[0], fieldList[1], fieldList[2] }; // BatchName, BatchDescription, ???
                            }
                            else
                            {
                                resultWithPath[i] = new object[] { "", "", 0 };
                            }
                        }

                        return resultWithPath;
                    }
                    else if (m_AddInType == EAddInType.etImport && EventName == "OnGetFirstBatch")
                    {
                        // Applies the same three-field split to the single batch string this event
                        // returns.
                        string batchListItem = (string)oReturn;
                        string[] fieldList = batchListItem.Split(mBatchListDelimiter, StringSplitOptions.None);
                        if (fieldList.Length == 3)
                        {
                            return new object[] { fieldList[0], fieldList[1], fieldList[2] }; // BatchName, BatchDescription, ???
                        }
                        else
                        {
                            return new object[] { "", "", 0 };
                        }
                    }
                    else if (m_AddInType == EAddInType.etVerify && EventName == "OnFieldGetCompletions")
                    {
                        // Copies the returned string array into an object array of the same
                        // length, element by element.
                        object[] resultWithPath = new object[((string[])oReturn).Length];

                        string[] result = (string[])oReturn;

                        int i = 0;
                        foreach (string item in result)
                        {
                            resultWithPath[i] = item;
                            i++;
                        }

                        return resultWithPath;
                    }
                    else if (m_AddInType == EAddInType.etVerify && EventName == "OnPrepareDBSearch")
                    {
                        Zendelor.AddIn.Verify.DBDialogConfig dbConfig = (Zendelor.AddIn.Verify.DBDialogConfig)oReturn;
                        // The DBDialogConfig result is converted by its own GetCOMRepresentation
                        // and returned as an object array.
                        return (object[])Zendelor.AddIn.Verify.DBDialogConfig.GetCOMRepresentation(dbConfig);
                    }
                    else if (oReturn.GetType().FullName.StartsWith("Zendelor.AddIn."))
                    {
                        // Add-in enum results are mapped to the matching interop enums by explicit
                        // cast, which keeps the numeric value: an add-in value of 2 is still 2 in
                        // the interop enum. Any other type from this namespace throws.
                        if (oReturn.GetType() == typeof(Zendelor.AddIn.Export.EExportScriptResult))
                        {
                            return (Zendelor.Export.Interop.EEXPORTSCRIPTRESULT)(Zendelor.AddIn.Export.EExportScriptResult)oReturn;
                        }
                        else if (oReturn.GetType() == typeof(Zendelor.AddIn.Import.EImportScriptResult))
                        {
                            return (Zendelor.Import.Interop.EIMPORTSCRIPTRESULT)(Zendelor.AddIn.Import.EImportScriptResult)oReturn;
                        }
                        else if (oReturn.GetType() == typeof(Zendelor.AddIn.Verify.EReturnValue))
                        {
                            return (Zendelor.Verify.Interop.EReturnValue)(Zendelor.AddIn.Verify.EReturnValue)oReturn;
                        }
                        else
                        {
                            throw new Exception("Component handler returns Jalnevo data type: " + oReturn.GetType().FullName + ". Not implemented");
                        }
                    }

                    return oReturn;

                }
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, e.ToString());
                throw e;
            }
            finally
            {
                this.Application.ResetPreviousHandlerState();
            }
        }

        /// <summary>
        /// Main entry point for component events. OnPrepareDBSearch always takes the reflection
        /// path. For other events the RemoteAgent is asked whether the base application is set, and
        /// until it answers true the event also falls back to FireComponentEventWithVSTA. Once it
        /// is set, the event goes through RemoteAgent.CallComponentEvent with converted parameters,
        /// and the result is reshaped by event name and add-in type.
        /// </summary>
        public object FireComponentEvent(string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
        {
            if (EventName == "OnPrepareDBSearch")
            {
                return FireComponentEventWithVSTA(EventName, ClientID, ref Parameters, PreviousHandlerCalled, PreviousHandlerResult);
            }

            Logging.LogMessage(Logging.ELogLevel.Debug3, "AddInManager.FireComponentEvent called: " + m_AddInType.ToString() + "." + EventName + " (Client " + m_ClientID + ")");

            // Execute code if a debugger is attached. Documents are always excuted directly, constraints at the end,
            // thus its wise to do the wait right here.
            while (this.IsWaitingForDebugger)
            {
                System.Windows.Forms.Application.DoEvents();
                Thread.Sleep(10);
            }

            EnsureConnected();
            CreateRemoteAgent();

            if(!baseAppSet) {
                baseAppSet = m_RemoteAgent.isBaseAppSet();
            }

            if (!baseAppSet)
            {
                return FireComponentEventWithVSTA(EventName, ClientID, ref Parameters, PreviousHandlerCalled, PreviousHandlerResult);
            }

            this.Application.SetPreviousHandlerState(PreviousHandlerCalled, PreviousHandlerResult);

            try
            {
                // Call FireComponentEvent on AddIn
               

                object[] vParameters = null;
                string[] parametersTypes = null;
                // Null and empty parameter lists both become two empty arrays.
                if (Parameters == null)
                {
                    vParameters = new object[0];
                    parametersTypes = new string[0];
                }
                else
                {
                    /* Fix for a problem with empty parameters*/
                    if (Parameters.Length == 0)
                    {
                        vParameters = new object[0];
                        parametersTypes = new string[0];
                    }
                    else
                    {
                        ConvertParameterListIntPtr(Parameters, ref vParameters, ref parametersTypes);
                        // Applies the same OnSelectRow string-to-int conversion as the reflection
                        // path, with the same need for at least two parameters.
                        if (m_AddInType == EAddInType.etVerify && EventName == "OnSelectRow" && vParameters[1].GetType() == typeof(string))
                        {
                            vParameters[1] = int.Parse((string)vParameters[1]);
                        }
                    }
                }

                Object oReturn = m_RemoteAgent.CallComponentEvent(EventName, vParameters, parametersTypes);
               

                if (oReturn == null)
                {
                    return null;
                }
                else
                {
                    // Result shaping matches FireComponentEventWithVSTA. Batch strings are split
                    // into three fields, completions are copied into an object array, add-in enums
                    // are cast to interop enums, and other types from the add-in library's
                    // namespace are rejected.
                    if (m_AddInType == EAddInType.etImport && EventName == "OnGetBatchList")
                    {
                        string[] result = (string[])oReturn;
                        object[] resultWithPath = new object[result.Length];
                        int i = 0;
                        foreach (string batchListItem in result)
                        {
                            string[] fieldList = batchListItem.Split(mBatchListDelimiter, StringSplitOptions.None);
                            if (fieldList.Length == 3)
                            {
                                resultWithPath[i] = new object[] { fieldList[0], fieldList[1], fieldList[2] }; // BatchName, BatchDescription, ???
                            }
                            else
                            {
                                resultWithPath[i] = new object[] { "", "", 0 };
                            }
                            i++;
                        }

                        return resultWithPath;
                    }
                    else if (m_AddInType == EAddInType.etImport && EventName == "OnGetFirstBatch")
                    {
                        string batchListItem = (string)oReturn;
                        string[] fieldList = batchListItem.Split(mBatchListDelimiter, StringSplitOptions.None);
                        if (fieldList.Length == 3)
                        {
                            return new object[] { fieldList[0], fieldList[1], fieldList[2] }; // BatchName, BatchDescription, ???
                        }
                        else
                        {
                            return new object[] { "", "", 0 };
                        }
                    }
                    else if (m_AddInType == EAddInType.etVerify && EventName == "OnFieldGetCompletions")
                    {
                        object[] resultWithPath = new object[((string[])oReturn).Length];

                        string[] result = (string[])oReturn;

                        int i = 0;
                        foreach (string item in result)
                        {
                            resultWithPath[i] = item;
                            i++;
                        }

                        return resultWithPath;
                    }
                    else if (m_AddInType == EAddInType.etVerify && EventName == "OnPrepareDBSearch")
                    {
                        Zendelor.AddIn.Verify.DBDialogConfig dbConfig = (Zendelor.AddIn.Verify.DBDialogConfig)oReturn;
                        return (object[])Zendelor.AddIn.Verify.DBDialogConfig.GetCOMRepresentation(dbConfig);
                    }
                    else if (oReturn.GetType().FullName.StartsWith("Zendelor.AddIn."))
                    {
                        if (oReturn.GetType() == typeof(Zendelor.AddIn.Export.EExportScriptResult))
                        {
                            return (Zendelor.Export.Interop.EEXPORTSCRIPTRESULT)(Zendelor.AddIn.Export.EExportScriptResult)oReturn;
                        }
                        else if (oReturn.GetType() == typeof(Zendelor.AddIn.Import.EImportScriptResult))
                        {
                            return (Zendelor.Import.Interop.EIMPORTSCRIPTRESULT)(Zendelor.AddIn.Import.EImportScriptResult)oReturn;
                        }
                        else if (oReturn.GetType() == typeof(Zendelor.AddIn.Verify.EReturnValue))
                        {
                            return (Zendelor.Verify.Interop.EReturnValue)(Zendelor.AddIn.Verify.EReturnValue)oReturn;
                        }
                        else
                        {
                            throw new Exception("Component handler returns Jalnevo data type: " + oReturn.GetType().FullName + ". Not implemented");
                        }
                    }

                    return oReturn;

                }
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, e.ToString());
                throw e;
            }
            finally
            {
                this.Application.ResetPreviousHandlerState();
            }
        }
        #endregion

        #region "Supporting functions"

        /// <summary>
        /// Cache of data event lookups, keyed by every argument including IgnoreTemplates. A false
        /// answer is cached just like a true one.
        /// </summary>
        Dictionary<string, bool> cExistsDataEvent = new Dictionary<string, bool>();
        /// <summary>
        /// Looks for a data event method in the add-in's method list, which is fetched once from
        /// the RemoteAgent. When nothing matches and templates are not ignored, there are two
        /// fallbacks: a document falls back to its template's handler, and
        /// etDocumentCIxtractInterface falls back to an empty identifier. Each fallback call passes
        /// IgnoreTemplates as true, so the recursion stops after one step.
        /// </summary>
        internal bool ExistsDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, int ClientID, bool IgnoreTemplates)
        {
            string sKey = HandlerType.ToString() + " " + EventName + " " + Identifier + " " + ClientID + " " + IgnoreTemplates.ToString();
            if (cExistsDataEvent.ContainsKey(sKey))
            {
                return cExistsDataEvent[sKey];
            }

            try
            {
                if (availableDataEvents == null)
                {
                    CreateRemoteAgent();
                    string[] events = m_RemoteAgent.GetDataEvents();
                    availableDataEvents = new List<string>(events.Length);
                    availableDataEvents.AddRange(events);
                }

                // The lookup name joins the AddInHandlerType enum name, the identifier and the
                // event name without separators. With an empty identifier it is just the prefix
                // followed by the event name.
                string methodName = ((AddInHandlerType)HandlerType).ToString() + Identifier + EventName;   // named as the add-in side names the value
                if (availableDataEvents.Contains(methodName))
                {
                    cExistsDataEvent.Add(sKey, true);
                    return true;
                }

                if (!IgnoreTemplates)
                {
                    if (HandlerType == EDataHandlerType.etDocument)
                    {
                        // The template name is read from the controller configuration, so
                        // m_Controller must be set for this fallback.
                        Zendelor.DCID.Interop.IDocument doc = m_Controller.Config.CID.Documents[Identifier];
                        bool exists = ExistsDataEvent(EDataHandlerType.etTemplate, EventName, doc.Template.Name, ClientID, true);
                        cExistsDataEvent.Add(sKey, exists);
                        return exists;
                    }
                    if (HandlerType == EDataHandlerType.etDocumentCIxtractInterface)
                    {
                        bool exists = ExistsDataEvent(HandlerType, EventName, "", ClientID, true);
                        cExistsDataEvent.Add(sKey, exists);
                        return exists;
                    }
                    else
                    {
                        cExistsDataEvent.Add(sKey, false);
                        return false;
                    }
                }
                else
                {
                    cExistsDataEvent.Add(sKey, false);
                    return false;
                }
            }
            catch (System.Runtime.Remoting.RemotingException e)
            {
                Logging.LogMessage(Logging.ELogLevel.Debug, e.ToString());
                throw e;
            }
            finally
            {
                EventName = string.Empty;
                EventName = null;
                Identifier = string.Empty;
                Identifier = null;
            }
        }


        /// <summary>
        /// Filled on the first ExistsDataEvent call that misses its cache, and kept afterwards.
        /// </summary>
        private List<string> availableDataEvents;
        /// <summary>
        /// Fills a value array and a parallel type-name array index by index from Params, which
        /// must not be null. COM objects and the listed interop types are replaced by their
        /// IUnknown pointer as Int64, with the class name reported by TypeDescriptor. Null gives
        /// null with an empty type name. Object arrays and all other values pass through with an
        /// empty type name.
        /// </summary>
        private void ConvertParameterListIntPtr(object[] Params, ref object[] OutParams, ref string[] OutParamsTypes)
        {
            OutParams = new object[Params.Length];
            OutParamsTypes = new string[Params.Length];

            for (int i = 0; i < Params.Length; i++)
            {
                object oParam = Params[i];
                if (oParam == null)
                {
                    OutParams[i] = null;
                    OutParamsTypes[i] = "";
                }
                else if (oParam.GetType().Name == "Object[]")
                {
                    // Matched by runtime type name, so only arrays whose element type is exactly
                    // object qualify. Typed arrays such as string[] fall through to the last
                    // branch and pass unchanged.
                    object[] oArray = (object[])oParam;

                    if (oArray.Length == 0)
                    {
                        OutParams = new object[0];
                        OutParamsTypes = new string[0];
                        return;
                    }

                    OutParams[i] = oParam;
                    OutParamsTypes[i] = "";
                }
                else if (oParam.GetType().FullName == "System.__ComObject" ||
                         oParam.GetType().FullName == typeof(Zendelor.DRID.Interop.RIDClass).FullName ||
                         oParam.GetType().FullName == typeof(Zendelor.DRID.Interop.RID).FullName ||
                         oParam.GetType().FullName == typeof(Zendelor.DCore.Interop.SuperDocClass).FullName ||
                         oParam.GetType().FullName == typeof(Zendelor.DCore.Interop.SuperDoc).FullName ||
                         oParam.GetType().FullName == typeof(Zendelor.LibDGraph2.Interop.DGraphClass).FullName ||
                         oParam is Zendelor.DCore.Interop.Page || oParam is Zendelor.DCore.Interop.Sheet ||
                         oParam is Zendelor.DRID.Interop.IRegion)   // a region or field of the result, whatever its class
                {
                    // The pointer travels as Int64. The reference taken by GetIUnknownForObject is
                    // not released here.
                    OutParams[i] = Marshal.GetIUnknownForObject(oParam).ToInt64();
                    OutParamsTypes[i] = TypeDescriptor.GetClassName(oParam);
                }
                else if (oParam.GetType().FullName.StartsWith("BRAROZO.X4D.WebVerify"))
                {
                    // Objects whose full type name begins with this prefix are also passed by
                    // pointer, with their class name.
                    OutParams[i] = Marshal.GetIUnknownForObject(oParam).ToInt64();
                    OutParamsTypes[i] = TypeDescriptor.GetClassName(oParam);
                }
                else
                {
                    // Plain values such as strings and numbers are passed unchanged, with an empty
                    // type name.
                    OutParams[i] = oParam;
                    OutParamsTypes[i] = "";
                }
            }
        }
        #endregion
    }
}
