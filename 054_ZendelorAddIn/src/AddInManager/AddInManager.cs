/*
 * Manages scripting add-ins for a COM client. After Connect supplies a controller, it loads
 * add-ins for a component role into runtime environments. It forwards data, constraint and
 * component events to them, and it starts or reuses IDE environments for their sources. Runtime
 * environments sit in a dictionary keyed by AddInRuntimeEnvironment.GetAddInKey, and IDE
 * environments sit in one keyed by solution path; both sets are connected to or disconnected from
 * the controller together. A background thread reads process ID messages from a named pipe and
 * stores the reported ID on the matching IDE environment. CleanUp unloads everything, stops that
 * thread and waits for watched IDE processes to end.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using AddIn = System.AddIn;
using Zendelor.NamedPipes;
using Zendelor.InterProcessComm;
using Zendelor.AddIn;
using ImportConfigs = BRAROZO.X4D.Import.Configuration;
using Config = BRAROZO.X4D.Import.Configuration.Configurations;
namespace Zendelor.AddIn.AddInManager
{
   using DCore = Zendelor.DCore;
   using DRID = Zendelor.DRID;
   using Scripting = Zendelor.Scripting;
   /// <summary>
   /// COM clients create this class through its ProgId and get IAddInManager as the default
   /// interface. ClassInterfaceType.None means no class interface is generated, so only the
   /// declared interfaces are callable. Events are raised through IAddInManagerEvents.
   /// </summary>
   [
   System.Runtime.InteropServices.ProgId("Zendelor.AddIn.AddInManager"),
   ClassInterface(ClassInterfaceType.None),
   ComSourceInterfaces(typeof(IAddInManagerEvents)),
   ComDefaultInterface(typeof(IAddInManager)),
   Guid("A5814127-5785-40AB-95D8-6809D3BEF175")
   ]
   public class AddInManager : IAddInManager, IAddInManager2
   {
      /// <summary>
      /// Returned by the Version properties. It is a constant, separate from the assembly product
      /// version that Connect writes to the log.
      /// </summary>
      private const string m_Version = "1.02";
      /// <summary>
      /// Loaded add-ins, keyed by GetAddInKey(type, clientID[, extra]). Import add-ins get the
      /// extra vstaId part, so several of them can exist for one client ID, one per import
      /// configuration GUID.
      /// </summary>
      private Dictionary<string, AddInRuntimeEnvironment> m_dictAddInRuntimeEnvironment;
      /// <summary>
      /// IDE environments keyed by the full .sln path. PipeListener rebuilds the same key from a
      /// pipe message to find the environment.
      /// </summary>
      private Dictionary<string, AddInIDEEnvironment> m_dictAddInIDEEnvironment;
      /// <summary>
      /// Null while disconnected. Connect sets it and Disconnect clears it. EnsureConnected throws
      /// while it is null.
      /// </summary>
      private DCore.Interop.ControllerClass m_Controller;
      private StorageManager m_StorageManager;
      /// <summary>
      /// Runs PipeListener from construction until CleanUp aborts it. It is a background thread, so
      /// it does not keep the process alive.
      /// </summary>
      internal Thread m_PipeThread;
      internal ServerPipeConnection m_PipeConnection;
      /// <summary>
      /// Set to true when an import add-in is loaded or when the controller is named Import. Only
      /// the constructor sets it to false, so once true it is passed as true to every later
      /// LoadAddIn, of any type.
      /// </summary>
      internal bool m_isImport;
      /// <summary>
      /// Cleared and refilled by LoadImportConfig on each import load. It holds only enabled VSTA
      /// configs whose map id equals the controller's instance id.
      /// </summary>
      private List<BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig> m_ImportConfigs = new List<BRAROZO.X4D.Import.Configuration.Configurations.VSTAAddInConfig>();

      public AddInManager()
		{
         AddInRuntimeEnvironment dummy = new AddInRuntimeEnvironment();

         m_isImport = false;
			m_StorageManager = new StorageManager();
			m_Controller = null;
         m_dictAddInRuntimeEnvironment = new Dictionary<string,AddInRuntimeEnvironment>();
         m_dictAddInIDEEnvironment = new Dictionary<string,AddInIDEEnvironment>();
         // Set in this process's environment. Child processes started later inherit the variable,
         // and its value is the same process ID used in the pipe name below.
         System.Environment.SetEnvironmentVariable("DVSTA_AddInManager_ProcessID", System.Diagnostics.Process.GetCurrentProcess().Id.ToString());
         // The pipe name ends with this process's ID, e.g. DVSTAProcIDPipe4711 for process 4711,
         // so each host process has its own pipe.
         m_PipeConnection = new ServerPipeConnection("DVSTAProcIDPipe" + System.Diagnostics.Process.GetCurrentProcess().Id.ToString(), 1024, 1024, 1024, false);
         m_PipeThread = new Thread(new ThreadStart(this.PipeListener));
         m_PipeThread.IsBackground = true;
         // The thread name includes the pipe's native handle to tell listener threads apart in
         // traces.
         m_PipeThread.Name = "Pipe Thread " + m_PipeConnection.NativeHandle.ToString();
         // Listening starts in the constructor, before any Connect, so IDE messages can arrive at
         // any time after creation.
         m_PipeThread.Start();
		}

		public string Version
		{
			get
			{
             return m_Version;
			}
		}

		public IStorageManager StorageManager
		{
			get
			{
				return m_StorageManager;
			}
		}


		/// <summary>
		/// COM entry point taking an untyped controller. It logs the object's class names, then
		/// casts it. Any other type raises InvalidCastException before any state changes.
		/// </summary>
		public void Connect(object Controller)
		{
         Trace.WriteLine("DVSTAAddInManager:Connect to AddInManager (object type: " + System.ComponentModel.TypeDescriptor.GetClassName(Controller) + ")");
         Trace.WriteLine("DVSTAAddInManager:" + Controller.GetType().AssemblyQualifiedName);
			Connect((DCore.Interop.ControllerClass) Controller);
		}


		/// <summary>
		/// Works only when a different controller is passed. The old controller is disconnected
		/// first, which also disconnects all environments and forces a GC. Then logging, storage
		/// and every existing environment are bound to the new controller. Passing the same
		/// controller again skips all of that and only logs the version.
		/// </summary>
		public void Connect(DCore.Interop.ControllerClass Controller)
		{
			if (m_Controller != Controller)
			{
				if (m_Controller != null)
				{
					Disconnect();
				}
            Logging.Connect(Controller);
            Logging.LogMessage(Logging.ELogLevel.Debug, "Connecting AddInManager");

				m_Controller = Controller;

            // Storage is loaded only when the controller config has a CID. With a null CID the
            // storage manager is not reloaded.
            if (m_Controller.Config.CID != null)
            {
               m_StorageManager.SetCID(m_Controller.Config.CID);
               m_StorageManager.Load();
            }

				foreach (AddInRuntimeEnvironment e in m_dictAddInRuntimeEnvironment.Values)
				{
					e.Connect(Controller);
				}

				foreach (AddInIDEEnvironment e in m_dictAddInIDEEnvironment.Values)
				{
					e.Connect(Controller);
				}
			}

         Logging.LogMessage(Logging.ELogLevel.Debug, "AddInManager connected");

         //write version code into the log file -> this is done for support issues
         {
            // The product version comes from the version resource of this assembly's file. It is
            // logged on every Connect call, including repeated ones.
            string strLocation = Assembly.GetExecutingAssembly().Location;
            {
               string strProdVer = FileVersionInfo.GetVersionInfo(strLocation).ProductVersion;
               // Uses the Controller parameter rather than m_Controller; after the branch above
               // both refer to the same object.
               Controller.LogMessage(DCore.Interop.ELogMsgSource.logSrcAddIn, DCore.Interop.ELogMsgCategory.logCatDefault, "DVSTAAddInManager", "Connect", "AddInManager version " + strProdVer, null);
            }
         }
		}

		/// <summary>
		/// Environments are disconnected but stay in their dictionaries, so a later Connect binds
		/// them to the new controller. Logging errors at entry are swallowed so the disconnect
		/// still runs.
		/// </summary>
		public void Disconnect()
		{
         _t.safeTrace("AddInManager::Disconnect", "enter");
         try
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Disconnecting AddInManager");
         }
         catch
         { }
			foreach (AddInRuntimeEnvironment e in m_dictAddInRuntimeEnvironment.Values)
			{
            e.Disconnect();
			}


			foreach (AddInIDEEnvironment e in m_dictAddInIDEEnvironment.Values)
			{
            e.Disconnect();
			}

         Logging.Disconnect();
			// Cleared only after the environments and logging are disconnected, so those steps can
			// still reach the controller through their own references.
			m_Controller = null;
         StartGarbageCollector();
         _t.safeTrace("AddInManager::Disconnect", "leave");
         
      }

      /// <summary>
      /// The order matters: wrappers are freed, then add-ins are unloaded, the controller is
      /// disconnected if present, the pipe thread is aborted, IDEs are asked to close, and the
      /// method waits for the IDE processes before the final GC.
      /// </summary>
      public void CleanUp()
      {
         _t.safeTrace("AddInManager::CleanUp", "enter");
         Zendelor.AddIn.WrapperList.FreeWrapperList();
         UnloadAllAddIns();
         if (m_Controller != null)
            Disconnect();
         // Raises ThreadAbortException in PipeListener, which treats it as a normal stop.
         m_PipeThread.Abort();

         foreach (AddInIDEEnvironment e in m_dictAddInIDEEnvironment.Values)
         {
            e.CloseIDE(EIDECloseMode.ForceCloseAsking);
         }

         // Polls every 50 ms with no upper bound until IDEProcessWatcher reports that the watched
         // process has finished.
         while (!IDEProcessWatcher.WatchedProcessFinished)
         {
            System.Threading.Thread.Sleep(50);
         }
         StartGarbageCollector();

         _t.safeTrace("AddInManager::CleanUp", "leave");
      }

      /// <summary>
      /// Import add-ins take a separate path driven by import configurations. For other types, the
      /// role's deploy infos must contain at most one entry of the requested type. A second entry
      /// throws before anything is loaded. No entry means nothing is loaded and no error is raised.
      /// </summary>
      public void LoadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID)
		{
			string AddInPath = "";

			EnsureConnected();

         if (AddInType == EAddInType.EAddInTypeIMPORT)
         {
            LoadImportAddins(RoleName, ClientID);
            return;
         }

      	foreach (IDeployInfo deployInfo in m_StorageManager.GetDeployInfoByRole(RoleName))
		   {
            if (deployInfo.AddInType == AddInType)
            {
               if (string.IsNullOrEmpty(AddInPath))
               {
                  AddInPath = deployInfo.AssemblyDeployPath;
               }
               else
               {
                  throw new Exception("Only one addin per type allowed in current implementation!");
               }
            }
		   }

         if(!string.IsNullOrEmpty(AddInPath))
         {
            // load appropriate AddIn
            LoadAddIn(AddInType, AddInPath, ClientID, Guid.NewGuid());
         }
		}

		/// <summary>
		/// RoleName is only logged; the key depends on type and client ID alone. The entry is
		/// removed from the dictionary before UnloadAddIn runs, so it is gone even if unloading
		/// throws. A missing key raises KeyNotFoundException.
		/// </summary>
		public void UnloadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID)
		{
         Logging.LogMessage(Logging.ELogLevel.Debug, "UnloadAddInsForComponentRole called: AddInType " + AddInType.ToString() + ", Role " + RoleName + ", ClientID " + ClientID.ToString());
         EnsureConnected();
         if (AddInType == EAddInType.EAddInTypeVALIDATION)
         {
            // one validation component may only have one script addin, but need therefore not know the path
            string key = AddInRuntimeEnvironment.GetAddInKey(AddInType, ClientID);
            AddInRuntimeEnvironment arte = m_dictAddInRuntimeEnvironment[key];
            m_dictAddInRuntimeEnvironment.Remove(key);
            arte.UnloadAddIn();
         }
         else if (AddInType == EAddInType.EAddInTypeIMPORT)
         {
            // The keys are copied first because removing entries while enumerating the live Keys
            // collection would throw InvalidOperationException.
            List<string> keys = new List<string>(this.m_dictAddInRuntimeEnvironment.Keys);
            string key = AddInRuntimeEnvironment.GetAddInKey(AddInType, ClientID);
            foreach (string ts in keys)
            {
               // Matches by prefix. This relies on the two-part key being a prefix of the keys
               // built with a vstaId, so all import add-ins of this client are unloaded, one per
               // configuration.
               if (ts.StartsWith(key))
               {
                  AddInRuntimeEnvironment arte = m_dictAddInRuntimeEnvironment[ts];
                  m_dictAddInRuntimeEnvironment.Remove(ts);
                  arte.UnloadAddIn();
               }
            }
         }
         else
         {
            string key = AddInRuntimeEnvironment.GetAddInKey(AddInType, ClientID);
            AddInRuntimeEnvironment arte = m_dictAddInRuntimeEnvironment[key];
            m_dictAddInRuntimeEnvironment.Remove(key);
            arte.UnloadAddIn();
         }
		}

		public void UnloadAllAddIns()
		{
         Logging.LogMessage(Logging.ELogLevel.Debug, "VSTA:UnloadAllAddIns called");
         // Keys are copied to an array so entries can be removed inside the loop.
         string[] keys = new string[m_dictAddInRuntimeEnvironment.Count];
         m_dictAddInRuntimeEnvironment.Keys.CopyTo(keys, 0);
			foreach (string key in keys)
			{  //use a for loop and try-catch here to ensure that ALL Addins get unloaded, not just those before the Addin which throws
             try
             {
                Logging.LogMessage(Logging.ELogLevel.Debug, "VSTA:Unload " + key);
                AddInRuntimeEnvironment arte = m_dictAddInRuntimeEnvironment[key];
                m_dictAddInRuntimeEnvironment.Remove(key);
                arte.UnloadAddIn();
                Logging.LogMessage(Logging.ELogLevel.Debug, "VSTA:Unload finished for " + key);
             }
             catch(Exception ex)
             {
                Logging.LogMessage(Logging.ELogLevel.Debug, "VSTA:Unload failed for " + key +":" + ex.Message +":" + ex.StackTrace);
             }
			}
         //outside of the loop, now all AddIns are unloaded, we can safely unload the common app domain.
         Logging.LogMessage(Logging.ELogLevel.Debug, "VSTA:Unloading addin application domain" );
         // Runs once, after all per-add-in unloads, whether or not some of them failed.
         AddInRuntimeEnvironment.UnloadGlobalAppDomain();
         Logging.LogMessage(Logging.ELogLevel.Debug, "VSTA:UnloadAllAddIns finished");
      }

      /// <summary>
      /// Data events always go to the validation add-in stored under client ID -1, whatever client
      /// raised them. If it is not loaded, the method throws.
      /// </summary>
      public bool ExistsDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier)
		{
         string AddInKeyDataScript = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeVALIDATION, -1);
         if (!m_dictAddInRuntimeEnvironment.ContainsKey(AddInKeyDataScript))
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Error in AddInManager.ExistsDataEvent(" + HandlerType.ToString() + "." + EventName + " , " + Identifier + "): DataScript AddIn not loaded");
            throw new Exception("DataScript AddIn not loaded");
         }
         // The extra arguments 0 and false are passed unchanged to the environment's
         // ExistsDataEvent.
         return m_dictAddInRuntimeEnvironment[AddInKeyDataScript].ExistsDataEvent(HandlerType, EventName, Identifier, 0, false);
      }

      /// <summary>
      /// Same lookup as ExistsDataEvent. Any exception from the handler is logged and then rethrown
      /// to the caller.
      /// </summary>
      public object FireDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
		{   
         string AddInKeyDataScript = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeVALIDATION, -1);
         if (!m_dictAddInRuntimeEnvironment.ContainsKey(AddInKeyDataScript))
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Error in AddInManager.FireDataEvent(" + HandlerType.ToString() + "." + EventName + " , " + Identifier + "): DataScript AddIn not loaded");
            throw new Exception("DataScript AddIn not loaded");
         }
         object arSendBackVariant = null;
         try
         {
            arSendBackVariant = m_dictAddInRuntimeEnvironment[AddInKeyDataScript].FireDataEvent(HandlerType, EventName, Identifier, ref Parameters, PreviousHandlerCalled, PreviousHandlerResult);
         }
         catch (Exception err)
         {
            Logging.LogError("FireDataEvent", err);
            throw err;
         }
         return arSendBackVariant;
      }

      public ConstraintInfoList GetConstraints(string DocumentName)
      {
         return GetConstraintsIntern(DocumentName);
      }

      /// <summary>
      /// The comparison ignores case. For example, getdocumentinfos returns true and GetConstraints
      /// returns false; only these two feature names are reported as supported.
      /// </summary>
      public bool IsFeatureSupported(string feature)
      {
         return (string.Compare(feature, "IsFeatureSupported", true) == 0)
            || (string.Compare(feature, "GetDocumentInfos", true) == 0);
      }

      public IDocumentInfo[] GetDocumentInfos()
      {
         return this.GetDocumentInfosIntern();
      }

      public bool ExistsConstraint(string DocumentName, string ConstraintName)
      {
         return this.ExistsConstraintIntern(DocumentName, ConstraintName);
      }

      /// <summary>
      /// Expects exactly [RID, Scripting.Dictionary]. It flattens the dictionary into three
      /// parallel arrays of names, flags and IUnknown addresses. For {A: obj, B: [o1, null], C:
      /// null} the result is names [A,B,C], types [true,false,false] and pointers [[pA],[p1,0],[]].
      /// </summary>
      public EConstraintReturnValue FireConstraint(string DocumentName, string ConstraintName, object Result, ref object[] Parameters)
      {
         if (Parameters.Length != 2)
            throw new Exception("FireConstraint error: Parameter list should have size 2, found " + Parameters.Length);
         DRID.Interop.RID rid;
         try
         {
            rid = (DRID.Interop.RID)Parameters[0];
         }
         catch (Exception)
         {
            throw new Exception("FireConstraint error: First parameter is not a RID object");
         }
         Scripting.Interop.Dictionary sdfields;
         try
         {
            sdfields = (Scripting.Interop.Dictionary)Parameters[1];
         }
         catch (Exception)
         {
            throw new Exception("FireConstraint error: Second parameter is not a Scripting.Dictionary object");
         }
         string[] fieldNames;
         bool[] fieldType;
         long[][] fieldInPtr;
         try
         {
            fieldNames = new string[sdfields.Count];
            fieldType = new bool[sdfields.Count];
            fieldInPtr = new long[sdfields.Count][];
            long sdptr;
            // Scripting.Dictionary Keys and Items return arrays in the same order, so index
            // fieldix pairs each name with its value. A non-string key fails the cast and is
            // reported through the catch below.
            object[] keys = (object[])sdfields.Keys();
            object[] items = (object[])sdfields.Items();
            for (int fieldix = 0; fieldix < keys.Length; fieldix++)
            {
               string fieldName = (string)keys[fieldix];
               object field = items[fieldix];
               // A null value becomes a non-object entry with no pointers.
               if (field == null)
               {
                  long[] emptyPtrs = new long[0];
                  fieldNames[fieldix] = fieldName;
                  fieldType[fieldix] = false;
                  fieldInPtr[fieldix] = emptyPtrs;
               }
               else if (!field.GetType().IsArray)
               {
                  // Only the numeric IUnknown address is passed on. The reference taken by
                  // GetIUnknownForObject is released straight away, so the address remains valid
                  // only while the dictionary item itself holds the object.
                  IntPtr ptr = Marshal.GetIUnknownForObject(field);
                  sdptr = ptr.ToInt64();
                  Marshal.Release(ptr);
                  long[] objectPtrs = new long[] { sdptr };
                  fieldNames[fieldix] = fieldName;
                  fieldType[fieldix] = true;
                  fieldInPtr[fieldix] = objectPtrs;
               }
               else
               {
                  // The cast requires an object array; arrays of reference types such as string[]
                  // pass through covariance, while a value-type array such as int[] fails and is
                  // reported below.
                  object[] splist = (object[])field;
                  long[] SplistPtr = new long[splist.Length];
                  for (int ix = 0; ix < splist.Length; ix++)
                  {
                     object element = splist[ix];
                     if (element != null)
                     {
                        IntPtr ptr = Marshal.GetIUnknownForObject(element);
                        sdptr = ptr.ToInt64();
                        Marshal.Release(ptr);
                     }
                     else
                        sdptr = IntPtr.Zero.ToInt64();
                     SplistPtr[ix] = sdptr;
                  }
                  fieldNames[fieldix] = fieldName;
                  fieldType[fieldix] = false;
                  fieldInPtr[fieldix] = SplistPtr;
               }
            }
         }
         catch (Exception ex)
         {
            // Any failure while converting, including a null dictionary, is rethrown with only the
            // original message.
            throw new Exception("FireConstraint error: Error occured during interpretation of second parameter: " + ex.Message);
         }
         return FireConstraint(DocumentName, ConstraintName, rid, fieldNames, fieldType, fieldInPtr);
      }

      /// <summary>
      /// Typed overload reached from the COM overload. It is served only by the validation add-in
      /// under client ID -1, and errors are logged and rethrown.
      /// </summary>
      public EConstraintReturnValue FireConstraint(string DocumentName, string ConstraintName, DRID.Interop.RID Result, string[] FieldNames, bool[] FieldType, long[][] FieldInPtr)
      {
         string AddInKeyDataScript = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeVALIDATION, -1);
         if (!m_dictAddInRuntimeEnvironment.ContainsKey(AddInKeyDataScript))
         {
            throw new Exception("DataScript AddIn not loaded");
         }
         try
         {
            
            return m_dictAddInRuntimeEnvironment[AddInKeyDataScript].FireConstraint(DocumentName, ConstraintName, Result, FieldNames, FieldType, FieldInPtr);
         }
         catch (Exception err)
         {
            Logging.LogError("FireConstraint", err);
            throw err;
         }
      }

      /// <summary>
      /// Chooses the add-in by handler type. Script events go to an import add-in whose key uses
      /// the raw EventName as its third part. The key is built before the name is cleaned, so the
      /// lookup hits only when GetAddInKey gives the same key for this EventName as for the vstaId
      /// the add-in was loaded with.
      /// </summary>
      public bool ExistsComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID)
      {
         string AddInKeyComponent = "";     // the key
         switch (HandlerType)
         {
            case EComponentHandlerType.ECompHandlerSCRIPT:
               AddInKeyComponent = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeIMPORT, ClientID, EventName);
               EventName = AddInRuntimeEnvironment.CleanEventName(EventName); // in case of script, replace Category and Sub name unavailable characters to maintain correct callback
               break;
            case EComponentHandlerType.ECompHandlerFILEMANAGEMENT:
               AddInKeyComponent = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeFILEMANAGEMENT, ClientID);
               break;
            case EComponentHandlerType.ECompHandlerDOCHANDLING:
               AddInKeyComponent = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeDOCHANDLING, ClientID);
               break;
            default:
               throw new Exception("HandlerType not supported");
         }
         if (!m_dictAddInRuntimeEnvironment.ContainsKey(AddInKeyComponent))
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Error in AddInManager.ExistsComponentEvent(" + HandlerType.ToString() + "." + EventName + ", Client " + ClientID.ToString() + "): " + AddInKeyComponent + " AddIn not loaded");
            throw new Exception(AddInKeyComponent + " AddIn not loaded");
         }
         return m_dictAddInRuntimeEnvironment[AddInKeyComponent].ExistsComponentEvent(HandlerType, EventName, ClientID);
      }

      /// <summary>
      /// Uses the same key choice as ExistsComponentEvent. HandlerType is not passed on; the chosen
      /// environment fires by event name and client ID, and errors are logged and rethrown.
      /// </summary>
      public object FireComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
      {
         string AddInKeyComponent = ""; // key
         switch (HandlerType)
         {
            case EComponentHandlerType.ECompHandlerSCRIPT:
               AddInKeyComponent = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeIMPORT, ClientID, EventName);
               EventName = AddInRuntimeEnvironment.CleanEventName(EventName); // in case of script, replace Category and Sub name unavailable characters to maintain correct callback
               break;
            case EComponentHandlerType.ECompHandlerFILEMANAGEMENT:
               AddInKeyComponent = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeFILEMANAGEMENT, ClientID);
               break;
            case EComponentHandlerType.ECompHandlerDOCHANDLING:
               AddInKeyComponent = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeDOCHANDLING, ClientID);
               break;
            default:
               throw new Exception("HandlerType not supported");
         }

         if (!m_dictAddInRuntimeEnvironment.ContainsKey(AddInKeyComponent))
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Error in AddInManager.FireComponentEvent(" + HandlerType.ToString() + "." + EventName + ", Client " + ClientID.ToString() + "): " + AddInKeyComponent + " AddIn not loaded");
            throw new Exception(AddInKeyComponent + " AddIn not loaded");
         }
         object arSendBackVariant = null;
         try
         {
            arSendBackVariant = m_dictAddInRuntimeEnvironment[AddInKeyComponent].FireComponentEvent(EventName, ClientID, ref Parameters, PreviousHandlerCalled, PreviousHandlerResult);
         }
         catch (Exception err)
         {
            Logging.LogError("FireComponentEvent", err);
            throw err;
         }
         return arSendBackVariant;
      }

      /// <summary>
      /// All StartIDE overloads pass -1 for each position and size value, and ShowIDE defaults to
      /// true.
      /// </summary>
      public IDEController StartIDE(AddInEntry AddIn, string ClientName)
      {
         return StartIDEAtPosition(AddIn, ClientName, -1, -1, -1, -1, true);
      }

      public IDEController StartIDE(AddInEntry AddIn, string ClientName, bool ShowIDE)
      {
         return StartIDEAtPosition(AddIn, ClientName, -1, -1, -1, -1, ShowIDE);
      }

      public IDEController StartIDEAtPosition(AddInEntry AddIn, string ClientName, int Left, int Top, int Width, int Height)
      {
         return StartIDEAtPosition(AddIn, ClientName, Left, Top, Width, Height, true);
      }

      /// <summary>
      /// A name that contains a directory separator is taken as the solution path itself. Any other
      /// name is resolved to &lt;source dir&gt;/&lt;name&gt;.sln. An existing environment for that
      /// path is reused; otherwise a new one is created.
      /// </summary>
      public IDEController StartIDEAtPosition(AddInEntry AddIn, string ClientName, int Left, int Top, int Width, int Height, bool ShowIDE)
      {
         string SolutionPath;
         if (AddIn.Name.Contains(Path.DirectorySeparatorChar.ToString()))
         {   // the name is already the solution path
            SolutionPath = AddIn.Name;
         }
         else
         {
            SolutionPath = Path.Combine(Utils.GetAddInSourcePath(m_StorageManager.AddInDirectory, AddIn.AddInType, AddIn.Name), AddIn.Name + ".sln");
         }

         if (m_dictAddInIDEEnvironment.ContainsKey(SolutionPath))
         {
            return m_dictAddInIDEEnvironment[SolutionPath].StartIDEAtPosition(SolutionPath, ClientName, Left, Top, Width, Height, ShowIDE);
         }

         // A new environment is connected only if a controller is present. Otherwise the loop in
         // Connect binds it later.
         m_dictAddInIDEEnvironment[SolutionPath] = new AddInIDEEnvironment(AddIn, m_StorageManager);
         if (m_Controller != null)
         {
            m_dictAddInIDEEnvironment[SolutionPath].Connect(m_Controller);
         }
         return m_dictAddInIDEEnvironment[SolutionPath].StartIDEAtPosition(SolutionPath, ClientName, Left, Top, Width, Height, ShowIDE);
      }

      public void CloseIDE(IDEController Controller, EIDECloseMode CloseMode)
      {
         // Only the controller is asked to close; the environment stays in
         // m_dictAddInIDEEnvironment and is reused by the next StartIDE for the same solution.
         Controller.Close(CloseMode);
      }

      /// <summary>
      /// The explicit IAddInManager2 members forward to the public members, so both interfaces
      /// share one implementation and one set of state.
      /// </summary>
      string IAddInManager2.Version
      {
         get
         {
            return Version;
         }
      }

      IStorageManager IAddInManager2.StorageManager
      {
         get
         {
            return this.StorageManager;
         }
      }

      void IAddInManager2.Connect(object Controller)
      {
         Connect(Controller);
      }

      void IAddInManager2.Disconnect()
      {
         Disconnect();
      }

      bool IAddInManager2.ExistsDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier)
      {
         return ExistsDataEvent(HandlerType, EventName, Identifier);
      }

      object IAddInManager2.FireDataEvent(EDataHandlerType HandlerType, string EventName, string Identifier, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
      {
         return FireDataEvent(HandlerType, EventName, Identifier, ref Parameters, PreviousHandlerCalled, PreviousHandlerResult);
      }

      ConstraintInfoList IAddInManager2.GetConstraints(string DocumentName)
      {
         return GetConstraints(DocumentName);
      }

      bool IAddInManager2.ExistsConstraint(string DocumentName, string ConstraintName)
      {
         return ExistsConstraint(DocumentName, ConstraintName);
      }

      EConstraintReturnValue IAddInManager2.FireConstraint(string DocumentName, string ConstraintName, object Result, ref object[] Parameters)
      {
         return FireConstraint(DocumentName, ConstraintName, Result, ref Parameters);
      }

      bool IAddInManager2.ExistsComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID)
      {
         return ExistsComponentEvent(HandlerType, EventName, ClientID);
      }

      object IAddInManager2.FireComponentEvent(EComponentHandlerType HandlerType, string EventName, int ClientID, ref object[] Parameters, bool PreviousHandlerCalled, object PreviousHandlerResult)
      {
         return FireComponentEvent(HandlerType, EventName, ClientID, ref Parameters, PreviousHandlerCalled, PreviousHandlerResult);
      }

      void IAddInManager2.LoadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID)
      {
         LoadAddInsForComponentRole(AddInType, RoleName, ClientID);
      }

      void IAddInManager2.UnloadAddInsForComponentRole(EAddInType AddInType, string RoleName, int ClientID)
      {
         UnloadAddInsForComponentRole(AddInType, RoleName, ClientID);
      }

      void IAddInManager2.CleanUp()
      {
         CleanUp();
      }

      void IAddInManager2.UnloadAllAddIns()
      {
         UnloadAllAddIns();
      }

      bool IAddInManager2.IsFeatureSupported(string feature)
      {
         return IsFeatureSupported(feature);
      }

      IDocumentInfo[] IAddInManager2.GetDocumentInfos()
      {
         return GetDocumentInfos();
      }


      /// <summary>
      /// The second collect and wait pass reclaims objects that became unreachable only after their
      /// finalizers ran in the first pass.
      /// </summary>
      private static void StartGarbageCollector()
      {
         _t.safeTrace("AddInManager::StartGarbageCollector", "enter");
         GC.Collect();
         GC.WaitForPendingFinalizers();
         GC.Collect();
         GC.WaitForPendingFinalizers();
         _t.safeTrace("AddInManager::StartGarbageCollector", "leave");
      }

		/// <summary>
		/// Guards the load and unload paths and the document queries. The event and constraint
		/// methods check the add-in dictionary instead.
		/// </summary>
		private void EnsureConnected()
		{
         if (m_Controller == null)
         {
            throw new Exception("Not connected (Please call Connect first)");
         }
		}

      /// <summary>
      /// Builds the key, records whether this is an import, then creates a new environment under
      /// that key and loads the add-in into it. Validation and other types use the two-part key, so
      /// loading again for the same client ID replaces the dictionary entry.
      /// </summary>
      private void LoadAddIn(EAddInType AddInType, string AddInPath, int ClientID, Guid ImportGUID)
      {
         string AddInKey = "";
         string basedir = "";
         string vstaId = "";
         if (AddInType == EAddInType.EAddInTypeIMPORT)
         {

            if (!string.IsNullOrEmpty(AddInPath))
            {
               // basedir is only the name of the folder that holds the assembly. For
               // ...\Deploy\MyImport\MyImport.dll, basedir is MyImport and vstaId is
               // MyImport%%<guid>%%MyImport. An empty path leaves both empty.
               FileInfo fi = new FileInfo(AddInPath);
               basedir = fi.Directory.Name;
               vstaId = basedir + "%%" + ImportGUID.ToString() + "%%" + basedir;
            }
            AddInKey = AddInRuntimeEnvironment.GetAddInKey(AddInType, ClientID, vstaId);
         }
         else if (AddInType == EAddInType.EAddInTypeVALIDATION)
         {
            // there is only one datascript AddIn per Import Application (and thus per Controller and thus per ClientID
            AddInKey = AddInRuntimeEnvironment.GetAddInKey(AddInType, ClientID);
         }
         else
         {
            AddInKey = AddInRuntimeEnvironment.GetAddInKey(AddInType, ClientID);
         }
         if (AddInType == EAddInType.EAddInTypeIMPORT)
         {
            m_isImport = true;
         }
         try
         {
            // The name comparison ignores case. A controller whose Name cannot be read is traced,
            // and loading goes on with the current flag.
            if (this.m_Controller.Name.ToLower() == "Import".ToLower())
               m_isImport = true;
         }
         catch(Exception ex)
         {
            Trace.WriteLine("Could not load m_Controller.Name: " + ex.Message);
         }

         // A path with a separator is used as given. A bare add-in name is resolved through
         // Utils.GetAddInSourcePath under the storage manager's add-in directory.
         if (AddInPath.Contains(Path.DirectorySeparatorChar.ToString()))
         {   // AddInPath is a local path, so it is already solution path
            m_dictAddInRuntimeEnvironment[AddInKey] = new AddInRuntimeEnvironment(AddInType, m_Controller, ClientID);
            m_dictAddInRuntimeEnvironment[AddInKey].LoadAddIn(AddInPath, m_isImport, basedir, ImportGUID);
         }
         else
         {  //AddIn path is only Addin Name, there Addin Source location needs to be constructed
            string AddInSourcePath;
            AddInSourcePath = Utils.GetAddInSourcePath(m_StorageManager.AddInDirectory, AddInType, AddInPath);
            m_dictAddInRuntimeEnvironment[AddInKey] = new AddInRuntimeEnvironment(AddInType, m_Controller, ClientID);
            m_dictAddInRuntimeEnvironment[AddInKey].LoadAddIn(AddInSourcePath, m_isImport, basedir, ImportGUID); 
         }
      }

      /// <summary>
      /// Refreshes the matching import configs first and returns after logging if none match. Each
      /// enabled config names an add-in in Import_VSTA_Addin. Every IMPORT deploy info for the role
      /// with that name is loaded.
      /// </summary>
      private void LoadImportAddins(string RoleName, int ClientID)
      {
         LoadImportConfig();
         if (this.m_ImportConfigs.Count < 1)
         {
            Logging.LogError("VSTA:LoadAddIn", "No valid import configurations found for this mapping");
            return;
         }

         IDeployInfo[] deployInfo = m_StorageManager.GetDeployInfoByRole(RoleName);
         foreach (Config.VSTAAddInConfig conf in this.m_ImportConfigs)
         {
            if (conf.IsEnabled)
            {
               string addinname = (string)conf["Import_VSTA_Addin"];
               if (String.IsNullOrEmpty(addinname))
               {
                  Trace.WriteLine("VSTA:LoadImportAddins No addin name in config " + conf.Id);
                  Logging.LogError("VSTA:LoadImportAddins", "No addin name in config " + conf.Id);
                  continue;
               }
               foreach (IDeployInfo di in deployInfo)
               {
                  if (di.AddInType == EAddInType.EAddInTypeIMPORT)
                  {
                     if (di.AddInName == addinname)
                     {
                        string AddInPath = di.AssemblyDeployPath;
                        Trace.WriteLine("VSTA:LoadImportAddins:: Addin " + addinname + " found for config " + conf.Id);
                        // The config's Id is passed as the GUID, so two configs that use the same
                        // add-in still get separate keys and environments.
                        LoadAddIn(EAddInType.EAddInTypeIMPORT, AddInPath, ClientID, conf.Id);
                     }
                  }
               }
            }
            else
            {
               Trace.WriteLine("VSTA:LoadImportAddins:: Config " + conf.Id + " is disabled");
            }
         }
         Trace.WriteLine("VSTA:LoadImportAddins finished");
         
      }

      /// <summary>
      /// Unlike the event methods, this returns an empty array instead of throwing when the
      /// data-script add-in or its remote object is missing. That check comes before
      /// EnsureConnected, so a disconnected manager without the add-in also gets an empty array.
      /// </summary>
      private IDocumentInfo[] GetDocumentInfosIntern()
      {
         string AddInKeyDataScript = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeVALIDATION, -1);
         AddInRuntimeEnvironment dataScriptEnvironment = null;
         if ((!m_dictAddInRuntimeEnvironment.TryGetValue(AddInKeyDataScript, out dataScriptEnvironment)) ||
            dataScriptEnvironment == null || dataScriptEnvironment.RemoteObject == null)
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Warning: Data script addin not loaded!");
            return new IDocumentInfo[0];
         }
         EnsureConnected();
         DataScriptApplication rdsa = (DataScriptApplication)m_dictAddInRuntimeEnvironment[AddInKeyDataScript].Application;
         if ((rdsa.Documents == null) || (rdsa.Documents.Count == 0))
         {
            return new IDocumentInfo[0];
         }
         // Returns the Documents dictionary's values as an array, in the dictionary's enumeration
         // order.
         return (rdsa.Documents.Values).ToArray();
      }

      /// <summary>
      /// The dictionary indexer throws KeyNotFoundException if the validation add-in was never
      /// loaded under client ID -1. A loaded add-in without a remote object, or an unknown
      /// document, gives a new, sealed, empty list.
      /// </summary>
      private ConstraintInfoList GetConstraintsIntern(string DocumentName)
      {
         Logging.LogMessage(Logging.ELogLevel.Debug2, "AddInManager.GetConstraints called: " + DocumentName);
         string AddInKeyDataScript = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeVALIDATION, -1);

         ConstraintInfoList retval;
         if (m_dictAddInRuntimeEnvironment[AddInKeyDataScript].RemoteObject == null)
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Warning: Data script addin not loaded!");
            retval = new ConstraintInfoList();
            retval.Seal();
            return retval;
         }

         EnsureConnected();
         DataScriptApplication rdsa = (DataScriptApplication)m_dictAddInRuntimeEnvironment[AddInKeyDataScript].Application;
         if (rdsa.Documents.ContainsKey(DocumentName))
            return rdsa.Documents[DocumentName].Constraints;

         ConstraintInfoList erg = new ConstraintInfoList();
         erg.Seal();
         return erg;
      }

      /// <summary>
      /// The dictionary indexer throws if the validation add-in was never loaded under client ID
      /// -1. A missing remote object or an unknown document returns false.
      /// </summary>
      private bool ExistsConstraintIntern(string DocumentName, string ConstraintName)
      {
         string AddInKeyDataScript = AddInRuntimeEnvironment.GetAddInKey(EAddInType.EAddInTypeVALIDATION, -1);
         if (m_dictAddInRuntimeEnvironment[AddInKeyDataScript].RemoteObject == null)
         {
            Logging.LogMessage(Logging.ELogLevel.Debug, "Warning: Data script addin not loaded!");      
            return false;
         }
         EnsureConnected();
         DataScriptApplication rdsa = (DataScriptApplication)m_dictAddInRuntimeEnvironment[AddInKeyDataScript].Application;
         if (rdsa.Documents.ContainsKey(DocumentName))
         {
            if (rdsa.Documents[DocumentName].Constraints.Exists(ConstraintName))
               return true;

            return false;
         }

         return false;
      }
      /// <summary>
      /// Handles one client at a time. It connects, reads one message, then disconnects so the next
      /// client can connect.
      /// </summary>
      private void PipeListener()
      {
         try
         {
            while (true)
            {
               m_PipeConnection.Connect();
               m_PipeConnection.GetState();

               string Read = m_PipeConnection.Read();
               //only support ProcID-Messages for now
               //works in this way VSTA>IDE and IDE>VSTA can be added if needed.
               if (Read != null && Read.Trim() != "")
               {
                  // Messages look like ProcID: EAddInTypeVALIDATION,MyAddIn,4711. Substring(8)
                  // skips the seven-character prefix and one more character. The remaining text is
                  // then split by commas into type, add-in name and process ID.
                  if (Read.Length >= 8 && Read.StartsWith("ProcID:", StringComparison.Ordinal))
                  {
                     string subStr = Read.Substring(8);
                     string[] split = subStr.Split(new char[] { ',' });
                     EAddInType an;
                     int Id;
                     // Ignores the message when there are fewer than three parts, the type is not
                     // an EAddInType name or number, the ID is not an int, or the name has invalid
                     // path characters.
                     if (split.Length < 3
                        || !Enum.TryParse<EAddInType>(split[0], true, out an)
                        || !Int32.TryParse(split[2], out Id)
                        || split[1].IndexOfAny(Path.GetInvalidPathChars()) >= 0)
                     {
                        Trace.WriteLine("AddInManager.PipeListener: ignoring malformed message");
                     }
                     else
                     {
                        string ap = split[1];
                        // Rebuilds the key the way StartIDEAtPosition does for a bare add-in name.
                        // An IDE started with a full solution path in AddIn.Name is therefore not
                        // found here.
                        string key = Path.Combine(Utils.GetAddInSourcePath(m_StorageManager.AddInDirectory, an, ap), ap + ".sln");
                        if (m_dictAddInIDEEnvironment.ContainsKey(key))
                           m_dictAddInIDEEnvironment[key].IDEProcessID = Id;
                        else
                           Trace.WriteLine("No IDE environment for addin " + key + " found");
                     }
                  }
               }
               m_PipeConnection.Disconnect();
            }
         }
         catch (ThreadAbortException)
         {
            // CleanUp stops the listener this way; that is no error
         }
         catch (System.Exception ex)
         {
            Trace.WriteLine("AddInManager.PipeListener error: " + ex.Message);
            return;
         }
      }
      /// <summary>
      /// Returns -1 when the map id property is absent or casts to null. Otherwise it returns the
      /// MapIdClass value converted to int.
      /// </summary>
      private int LoadMapID(ImportConfigs.Configurations.BasicConfiguration bConf)
      {
         if (bConf["Import_CommonProperties_MapId"] == null)
            return -1;
         

         Config.MapIdClass val = (Config.MapIdClass)bConf["Import_CommonProperties_MapId"];
         if (val != null)
            return Convert.ToInt32((int)val);

         return -1;
      }
      
      /// <summary>
      /// Keeps only enabled configurations whose type is exactly VSTAAddInConfig and whose map id
      /// equals the controller's InstanceId. For example, with InstanceId 3, a config for map 5 or
      /// one without a map id is skipped. The list is cleared first, so repeated calls do not add
      /// duplicates.
      /// </summary>
      private void LoadImportConfig()
      {
         this.m_ImportConfigs.Clear();
         Trace.WriteLine("VSTA:loadImportConfig called");
         int mapid = m_Controller.Config.InstanceId;

         Trace.WriteLine("VSTA:loadImportConfig my mapid is " + mapid);
         ImportConfigs.ConfigurationHandling ch = new ImportConfigs.ConfigurationHandling(m_Controller);
         foreach (ImportConfigs.Configurations.BasicConfiguration bConf in ch.ImportConfigurations)
         {
            Trace.WriteLine("VSTA:loadImportConfig checking configuration " + bConf.Id);
            if (!bConf.IsEnabled)
            {
               Trace.WriteLine("VSTA:loadImportConfig configuration " + bConf.Id + " is disabled");
               continue;
            }
            // check if it is a VSTAConfig
            if (bConf.GetType().Equals(typeof(ImportConfigs.Configurations.VSTAAddInConfig)))
            {
               int Id = this.LoadMapID(bConf);
               if (Id < 0)
               {
                  Trace.WriteLine("VSTA:loadImportConfig configuration " + bConf.Id + " has no mapid, ignore config");
                  continue;
               }
               else
                  if (Id != mapid)
                  {
                     Trace.WriteLine("VSTA:loadImportConfig configuration " + bConf.Id + " is for mapid " + Id + " , ignore config");
                     continue;
                  }
               Trace.WriteLine("VSTA:loadImportConfig configuration " + bConf.Id + " is vsta config for mapid " + Id);
               this.m_ImportConfigs.Add((Config.VSTAAddInConfig)bConf);                  
            }
         }
      }
	}
}
