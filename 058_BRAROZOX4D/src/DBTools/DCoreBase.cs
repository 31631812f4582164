using System;
using System.Collections.Generic;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Threading;

using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.DBTools {
  public class DCoreBase: IDisposable {

    #region attributes

    const string csTraceName = "DBMgr";

    public delegate void LogMessageEvent(String src, String msg);

    /// <summary>
    /// Name of our assembly
    /// </summary>
    public static AssemblyName AssemblyName {
      get {
        var assembly = Assembly.GetExecutingAssembly();
        return assembly.GetName();
      }
    }

    /// <summary>
    /// Event that can be hooked for logging
    /// </summary>
    public event LogMessageEvent OnLogMessage;
    
    public delegate void PreDisconnectDelegate();
    private PreDisconnectDelegate _fPreDisconnect;
    public PreDisconnectDelegate PreDisconnectFct { get { return _fPreDisconnect; } set { _fPreDisconnect = value; } }

    /// <summary>
    /// level used when 'debugging' log stuff
    /// </summary>
    public int DebugLevel { get; set; }

    /// <summary>
    /// if set, all log messages get prepended with a category prefix to mark them
    /// </summary>
    public bool LogMark { get; set; }

    /// <summary>
    /// Time of last log message passed to the controller
    /// </summary>
    protected DateTime LastLog { get { return _oLastLog; } }
    private DateTime _oLastLog = new DateTime();

    /// <summary>
    /// number of errors counted while checking for disconnect requests
    /// </summary>
    protected int _errorCount;
    
    #endregion // attributes

    #region logging

    #region mehtod wrappers

    internal void LogDebug(int iLevel, string src, string msg) {
      if (iLevel <= DebugLevel) {
        LogDebug(src,msg);
      }
    }

    internal void LogDebug (string src, string msg) {
      try {
        // The prefix is added only when LogMark is set and a source is given. A null source stays
        // null and receives no category marker.
        if (LogMark && src!=null) src = "DBG:" + src;
        LogMessage(ELogMsgCategory.Debug,src,msg);
      }
      catch (System.Exception ex) {
        SafeTraceLogErr("LogDebug",ex,msg);
      }
    }

    internal void LogVersion(string src) {
      try {
        if (LogMark && src!=null) src = "VER:" + src;
        LogMessage(ELogMsgCategory.AssemblyVersion, src, "Connected, ExecutablePath=" + Application.ExecutablePath + " assembly version " + Assembly.GetExecutingAssembly().FullName);
      }
      catch (System.Exception ex) {
        SafeTraceLogErr("LogVersion",ex,src);
      }
    }
    
    internal void LogWorkflow(string src, string msg) {
      try {
        if (LogMark && src!=null) src = "WKF:" + src;
        LogMessage(ELogMsgCategory.WorkflowTransaction,src,msg);
      }
      catch (System.Exception ex) {
        SafeTraceLogErr("LogWorkflow",ex,msg);
      }
    }

    internal void LogWarning (string src, string msg) {
      try {
        if (LogMark && src!=null) src = "WRN:" + src;
        LogMessage(ELogMsgCategory.Warning,src,msg);
      }
      catch (System.Exception ex) {
        SafeTraceLogErr("LogWarning",ex,msg);
      }
    }

    internal void LogError (string src, string msg) {
      try {
        if (LogMark && src!=null) src = "ERR:" + src;
        LogMessage(ELogMsgCategory.Error,src,msg);
      }
      catch (System.Exception ex) {
        SafeTraceLogErr("LogError",ex,msg);
      }
    }

    internal void LogError (string src, Exception e) {
      try {
        // A null exception is silently ignored, so callers can pass a possibly-null exception
        // without checking it first.
        if (e==null) return;
        LogError(src,e.ToString());
      }
      catch (System.Exception ex) {
        SafeTraceLogErr("LogError",ex,"Unknown");
      }
    }

    internal void LogMessage (ELogMsgCategory category, string src, string msg) {
      try {

        // Falls back to the local trace only when neither the controller nor a hook can take the
        // message. A hook alone suppresses the trace.
        if (_ctr==null && OnLogMessage==null) Utils.SafeTrace(src,msg);

        // call hooked function if one was declared
        if (OnLogMessage!=null) OnLogMessage(src,msg);
        // Without a controller, for example before Connect or after Disconnect, logging stops
        // after the hook or trace and does not touch the COM object.
        if (_ctr == null)
          return;

        _ctr.LogMessage (
            ELogMsgSource.Client,
            category,
            csTraceName,
            src,
            msg,
            null
          );
        // Updated only after the controller accepted the message. Messages that go only to the
        // hook or to the trace leave LastLog unchanged.
        _oLastLog = DateTime.Now;
      }
      catch (System.Exception ex) {
        SafeTraceLogErr("LogMessage",ex,msg);
      }
    }

    /// <summary>
    /// log exception, including exception message
    /// </summary>
    /// <param name="ex"></param>
    /// <param name="csFunction"></param>
    /// <param name="bIncCount"></param>
    private bool LogException(Exception ex, string csFunction, bool bIncCount) {
      LogError(
          csFunction,
          "got exception" + Environment.NewLine +
          "    Message: " + ex.Message + Environment.NewLine +
          "    Source: " + ex.Source + Environment.NewLine +
          "    Stack trace: " + ex.StackTrace.ToString()
        );
      if (bIncCount) {
        ++_errorCount;
        // Blocks the calling thread for one second per counted error. This throttles repeated
        // failures, such as a polling loop that keeps failing, so they do not flood the log.
        Thread.Sleep(1000);  // delay to prevent continues message stream
      }
      return false;
    }

    private void SafeTraceLogErr(string csFunction, Exception ex, string msg) {
      Utils.SafeTrace(
          "DBMgr::" + csFunction ,
          "failed to log message: " + ex.Message + Environment.NewLine 
          + "the original message was: " + msg
        );
    }
    
    #endregion // method wrappers

    private void mydebug(string msg) {
      if (OnLogMessage==null) return;
      // The text is passed as the source argument with an empty message. Nothing is sent when no
      // hook is attached, and it never reaches the controller.
      OnLogMessage(msg,"");
    }
            
    #endregion // logging

    #region dispose

    /// <summary>
    /// Implementing IDisposable: flag: do we allow repeated calls to dispose
    /// </summary>
    private bool _disposed = false;

    /// <summary>
    /// Implementing IDisposable: public Dispose method
    /// </summary>
    public void Dispose() {
      Utils.SafeTrace("DBMgr::Dispose","ext");
      Dispose(true);
      // Once disposed explicitly, the finalizer is suppressed, so cleanup does not run again on
      // the finalizer thread.
      GC.SuppressFinalize(this);
    }    

    /// <summary>
    /// Implementing IDisposable: the actual Dispose code
    /// </summary>
    /// <param name="disposing"></param>
    protected virtual void Dispose(bool disposing) {
      Utils.SafeTrace("DBMgr::Dispose","internal");

      // re-call ?
      if (_disposed==true) return;
      _disposed = true;

      cleanup();
    }

    /// <summary>
    /// Destructor
    /// </summary>
    ~DCoreBase() {
      // Runs on the finalizer thread. Any exception is traced instead of being allowed to escape
      // the finalizer.
      Utils.Debug("DBMgr::~DCoreBase");

      // re-call ?
      try {
        if (_disposed==true) return;
        Dispose(false);
      } 
      catch (System.Exception e) {
        Utils.SafeTrace("DBMgr::~DCoreBase",e.ToString());
      }
    }

    /// <summary>
    /// dump of all DCore resources
    /// </summary>
    private void cleanup() {
      Utils.Debug("DBMgr::cleanup");
      if (_ctr!=null) {
        Utils.SafeTrace("DBMgr::cleanup","dispose DCore controller");
        disconnect(ref _ctr);
        _ctr = null;
      }
      // Collects a second time after disconnect's own collect cycle, so a dispose runs four forced
      // collection passes in total.
      GC.Collect();
      GC.WaitForPendingFinalizers();
      GC.Collect();
      GC.WaitForPendingFinalizers();
    }

    #endregion //dispose

    //--------------------------------------------------
    // interface to DCore
    //--------------------------------------------------
    #region connection management

    /// <summary>
    /// Just a place-holder to store misc. properties. They are written to the controller
    /// as extended properties when connecting.
    /// 
    /// Sample:
    ///           oDb.ExtendedProperties["DCX_JOB_ID"] = jobnr;
    ///           oDb.ExtendedProperties["DCX_VOLUME_NAME"] = volName;
    ///           oDb.ExtendedProperties["DCX_STAGE_ID"] = stageId;
    /// </summary>
    public Dictionary<String, Object> ExtendedProperties = new Dictionary<string, object>();

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="profile">profile to use</param>
    public DCoreBase(String profile) {
      // Only the profile name is stored here. No controller exists until Connect is called.
      _profile = profile;
    }

    /// <summary>
    /// Constructor
    /// </summary>
    private DCoreBase() { }

    /// <summary>
    /// connection state
    /// </summary>
    private bool _connected = false; 
    public bool Connected {
      get { return _connected; }
    }

    /// <summary>
    /// dcore controller
    /// </summary>
    private Controller _ctr = null;
    public Controller Controller {
      get { return _ctr; }
    }

    /// <summary>
    /// connect to profile
    /// </summary>
    /// <returns>true if success, else false</returns>
    public bool Connect() {

      // The controller field is replaced by connect, so calling Connect twice without Disconnect
      // drops the earlier controller without releasing it.
      if (!connect(ref _ctr)) {
        // error(=false), already logged
        return false;
      }

      // write some (debug) logging
      LogDebug (
        0,
        "Connect",
        "Connected, ConnId=" + _ctr.Connector.ConnectionHandle);
      LogDebug(
        0,
        "Connect",
        "    ComponentRole=" + _ctr.ComponentRole + " " +
            "InstanceId=" + _ctr.Config.InstanceId
        );
      LogDebug(0, "Connect", "ExecutablePath " + Application.ExecutablePath);
      LogDebug(0, "Connect", "StartupPath " + Application.StartupPath);
      LogDebug(0, "Connect", "CurrentCulture=" + Application.CurrentCulture);
      LogDebug(0, "Connect", "CurrentInputLanguage=" + Application.CurrentInputLanguage.LayoutName);
      LogDebug(0, "Connect", "assembly version " + Assembly.GetExecutingAssembly().FullName);
      LogDebug(0, "Connect", "current directory " + Environment.CurrentDirectory);

      LogVersion("Connect");
      return true;
    }

    /// <summary>
    /// profile name
    /// </summary>
    private String _profile;
    
    /// <summary>
    /// disconnect
    /// </summary>
    public void Disconnect() {
      // The pre-disconnect hook runs while the controller is still live, so it can still log or
      // write settings through it.
      if (_fPreDisconnect!=null) _fPreDisconnect();
      disconnect(ref _ctr);
    } 

    /// <summary>
    /// connect to a profile
    /// </summary>
    /// <param name="ctr"></param>
    /// <returns>true if success, else false</returns>
    private bool connect (ref Controller ctr) {

      try {
        ctr = new ControllerClass();

        // write all our temporary properties
        foreach (var p in ExtendedProperties) {
          ctr.set_ExtendedProperty(p.Key, p.Value);
        }
        
        // Attach and connect to profile
        ctr.Attach (_profile, null, null);
        LogDebug(0, "connect", "Profile: " + ctr.Profile);
        LogDebug(
          0,
          "connect",
          "Attached, " + ctr.Connector.get_ExtendedProperty("ConnectorType") + 
          " V" + ctr.Connector.get_ExtendedProperty("ConnectorVersion")
        );
        // connect
        ctr.Connect(-1);
        LogDebug(0, "connect", "Connected, ConnId=" + ctr.Connector.ConnectionHandle);
        // Set only after both Attach and Connect succeed. Any exception before this leaves
        // Connected false.
        _connected = true;
        return true;
      } 
      catch (System.Exception ex) {
        LogError("connect", "got exception " + ex.Message);
        LogDebug(
          0,
          "connect",
          "got exception" + Environment.NewLine 
          + "    Message: "  + ex.Message  + Environment.NewLine 
          + "    Source: "   + ex.Source   + Environment.NewLine 
          + "    Stack trace: " + ex.StackTrace.ToString()
        );

        // dispose controller
        if (ctr!=null) {
          disconnect (ref ctr);
          ctr = null;
        }
        return false;
      }
    }


    /// <summary>
    /// disconnect from profile
    /// 
    /// </summary>
    /// <param name="ctr">controller to disconnect and release</param>
    /// <returns></returns>
    private bool disconnect (ref Controller ctr) {

      try {
        if (ctr==null) return true;
        _connected = false;

        LogDebug(0,"disconnect","try cleanup");

        // disconnect and release ref
        if (ctr.Connector!=null && ctr.Connector.ConnectionHandle > 0) {
          mydebug("try Disconnect");
          ctr.Disconnect("");
        }
        mydebug("try Detach");
        ctr.Detach("");
        // Releases every runtime reference to the COM controller at once, so the server-side
        // object goes away now rather than whenever the wrapper gets collected. Detach and
        // Disconnect must come before it, because after this call the wrapper can no longer be
        // used.
        if (Marshal.IsComObject(ctr)) Marshal.FinalReleaseComObject(ctr);
        ctr = null;

        // The double collect/wait pass finalizes wrappers left behind by the release above, then
        // collects whatever those finalizers freed. This runs on every disconnect, so
        // disconnecting is a blocking step.
        GC.Collect();
        GC.WaitForPendingFinalizers();
        GC.Collect();
        GC.WaitForPendingFinalizers();

        return true;
      }
      catch (System.Exception ex) {
        // LogException always returns false, so a failed disconnect reports false without
        // rethrowing. The caller's reference is not cleared on this path.
        return LogException(ex,"disconnect",false);
      } finally {
        // Runs on the exception path too, so Connected reads false after any disconnect attempt,
        // even one that failed halfway.
        _connected = false;
      }
    }

    /// <summary>
    /// check if DCore asked for shutdown
    /// </summary>
    /// <returns></returns>
    internal bool CheckForDisconnectRequest () {
      try {
        // A missing controller or connector counts as a disconnect request, so a polling loop ends
        // instead of spinning on a dead connection.
        if (_ctr==null || _ctr.Connector==null) {
          return true;
        }
        if (_ctr.DisconnectRequested==false) {
          return false;
        }
        LogMessage (
            ELogMsgCategory.WorkflowTransaction,
            "CheckForDisconnectRequest",
            "DisconnectRequested"
          );
        return true;
      }
      catch (System.Exception ex) {
        LogException(ex,"CheckForDisconnectRequest",true);
        // Each failure adds one to _errorCount and sleeps one second inside LogException. The
        // counter is never reset here, so the eleventh failure over the object's lifetime (counts
        // 1..10 return false, 11 returns true) makes callers treat the error as a disconnect
        // request.
        return _errorCount>10;   // sort of error counter, if X many errors, terminae
      }
    }

    /// <summary>
    /// does a client DB exist?
    /// </summary>
    /// <returns></returns>
    internal bool ClientDbExists () {
      try {
        if (_ctr==null || _ctr.Config==null) {
          return false;
        }
        return _ctr.Config.ClientDbExists;
      }
      catch (System.Exception ex) {
        LogException(ex,"ClientDbExists",false);
        throw;
      }
    }

    /// <summary>
    /// Set an extended DCore infrastructure value
    /// </summary>
    internal void SetExtendedProperty (string sProperty, Object oVal) {
      try {
        if (_ctr==null) {
          return;
        }
        _ctr.set_ExtendedProperty(sProperty,oVal);
      }
      catch (System.Exception ex) {
        LogException(ex,"SetExtendedProperty",false);
        throw;
      }
    }

    /// <summary>
    /// Get an extended DCore infrastructure value
    /// </summary>
    internal Object GetExtendedProperty (string sProperty) {
      try {
        if (_ctr==null) {
          return null;
        }
        return _ctr.get_ExtendedProperty(sProperty);
      }
      catch (System.Exception ex) {
        LogException(ex,"GetExtendedProperty",false);
        throw;
      }
    }

    /// <summary>
    /// Set an extended Connector value
    /// </summary>
    internal void SetExtendedConnectorProperty (string sProperty, Object oVal) {
      try {
        if (_ctr==null || _ctr.Connector==null) {
          return;
        }
        _ctr.Connector.set_ExtendedProperty(sProperty,oVal);
      }
      catch (System.Exception ex) {
        LogException(ex,"SetExtendedConnectorProperty",false);
        throw;
      }
    }

    /// <summary>
    /// Get an extended Connector value
    /// </summary>
    internal Object GetExtendedConnectorProperty (string sProperty) {
      try {
        if (_ctr==null || _ctr.Connector==null) {
          return null;
        }
        return _ctr.Connector.get_ExtendedProperty(sProperty);
      }
      catch (System.Exception ex) {
        LogException(ex,"GetExtendedConnectorProperty",false);
        throw;
      }
    }

    /// <summary>
    /// Does this backend support a certain feature?
    /// </summary>
    internal bool ConnectorFeatureExists (EConnectorFeatures feature) {
      try {
        if (_ctr==null || _ctr.Connector==null) {
          return false;
        }
        // Feature flags are a bit mask, so any overlapping bit counts as supported. Passing a
        // combined value tests for "any of", not "all of".
        return ((EConnectorFeatures)_ctr.Connector.ConnectorFeatures & feature)!=0;
      }
      catch (System.Exception ex) {
        LogException(ex,"ConnectorFeatureExists",false);
        throw;
      }
    }

    /// <summary>
    /// Are we connecting to a single-client profile?
    /// </summary>
    internal bool SingleClient {
      // True when the connector does not report eSingleClientProfile.
      get { return !ConnectorFeatureExists(EConnectorFeatures.eSingleClientProfile); }
    }

    /// <summary>
    /// return list with all clients
    /// </summary>
    internal object GetClientList () {
      try {
        if (_ctr==null || _ctr.Config==null) {
          return null;
        }
        return _ctr.Config.GetClientList();
      }
      catch (System.Exception ex) {
        LogException(ex,"GetClientList",false);
        throw;
      }
    }

    /// <summary>
    /// get global parameter
    /// </summary>
    /// <param name="sPar">parameter to get</param>
    /// <param name="bTry">if true, no exception is thrown</param>
    /// <returns></returns>
    internal object GetGlobalParameter (string sPar, bool bTry) {
      try {
        if (sPar==null) {
          return null;
        }
        // Unlike the neighbouring accessors, this one does not check _ctr for null. Before Connect
        // it throws, and the exception is caught and handled by bTry.
        if (_ctr.Config==null) {
          return null;
        }
        return _ctr.Config.GetGlobalParameter(sPar);
      }
      catch (System.Exception ex) {
        // With bTry set, every failure, including a missing controller, returns null without being
        // logged.
        if (bTry) return null;
        LogException(ex, "GetGlobalParameter", false);
        throw;
      }
    }
    internal object GetGlobalParameter (string sPar) {
      return GetGlobalParameter(sPar,false);
    }
    
    /// <summary>
    /// set global parameter
    /// </summary>
    internal void SetGlobalParameter (string sPar, object o) {
      try {
        if (sPar==null) {
          return;
        }
        if (_ctr.Config==null) {
          return;
        }
        _ctr.Config.SetGlobalParameter(sPar,o);
      }
      catch (System.Exception ex) {
        LogException(ex,"SetGlobalParameter",false);
        throw;
      }
    }

    /// <summary>
    /// get client name for ID - this may be null for unknown IDs
    /// </summary>
    internal string GetClientNameById(int iClient) {
      try {
        if (_ctr.Config==null) {
          return null;
        }
        return _ctr.Config.GetClientNameById(iClient);
      }
      catch (System.Exception ex) {
        LogException(ex,"GetClientNameById",false);
        throw;
      }
    }

    /// <summary>
    /// get client parameter
    /// </summary>
    internal object GetClientParameter (int iClient, string sPar) {
      try {
        // Negative client ids are ignored. Id 0 addresses the global parameters, and any other id
        // needs a multi-client profile, otherwise the call returns null.
        if (sPar==null || iClient < 0) {
          return null;
        }

        // deal with global parameters
        if (iClient==0) {
          return GetGlobalParameter(sPar);
        }

        // does this profile feature MultiClientDB?
        if (!ConnectorFeatureExists(EConnectorFeatures.eMultiClientProfile)) {
          return null;
        }
        if (_ctr.Config==null) {
          return null;
        }
        return _ctr.Config.GetClientParameter(iClient,sPar);
      }
      catch (System.Exception ex) {
        LogException(ex,"GetClientParameter",false);
        throw;
      }
    }

    /// <summary>
    /// set client parameter
    /// </summary>
    internal void SetClientParameter (int iClient, string sPar, object o) {
      try {
        if (sPar==null || iClient <0) {
          return;
        }

        // deal with global parameters
        if (iClient==0) {
          SetGlobalParameter(sPar,o);
          return;
        }

        // does this profile feature MultiClientDB?
        if (!ConnectorFeatureExists(EConnectorFeatures.eMultiClientProfile)) {
          return;
        }
        if (_ctr.Config==null) {
          return;
        }
        _ctr.Config.SetClientParameter(iClient,sPar,o);
      }
      catch (System.Exception ex) {
        LogException(ex,"SetClientParameter",false);
        throw;
      }
    }

    /// <summary>
    /// GetUserParameterRowList
    /// </summary>
    /// <param name="sTable"></param>
    /// <param name="oFilter">may be null</param>
    /// <param name="oSort">may be null</param>
    /// <param name="oMaxRows">may be null</param>
    /// <returns></returns>
    internal int[] GetUserParameterRowList (string sTable, object oFilter, object oSort, object oMaxRows) {
      try {
        if (sTable==null) {
          return null;
        }
        if (_ctr.Config==null) {
          return null;
        }

        // query
        var o = _ctr.Config.GetUserParameterRowList(sTable,oFilter,oSort,oMaxRows);
        // Any non-array result, including null, becomes null. Callers cannot tell "no table" apart
        // from "no rows".
        if (!(o is System.Array)) {
          return null;
        }
        // The COM layer can hand the row ids back as int[] or as object[] of boxed ints. Both are
        // normalized to int[].
        if (o is int[]) {
          // it came as int[]
          return o as int[];
        }
        else {
          // it came as object[]
          var arrFrom = o as object[];
          var arrTo   = new int[arrFrom.Length];

          // convert
          for (var i=0; i < arrTo.Length; i++) {
            o = arrFrom[i];
            // This is an unboxing cast. An element that is not a boxed int, such as a long, throws
            // InvalidCastException, which is logged and rethrown.
            arrTo[i] = (int) o;
          }
          return arrTo;
        }
      }
      catch (System.Exception ex) {
        LogException(ex,"GetUserParameterRowList",false);
        throw;
      }
    }

    /// <summary>
    /// get User parameter
    /// </summary>
    internal Object GetUserParameter (string sTable, int iRawId, string sColumn) {
      try {
        if (sTable==null || sColumn==null) {
          return null;
        }
        if (_ctr.Config==null) {
          return null;
        }
        return _ctr.Config.GetUserParameter(sTable,iRawId,sColumn);
      }
      catch (System.Exception ex) {
        LogException(ex,"GetUserParameter",false);
        throw;
      }
    }

    /// <summary>
    /// set User parameter
    /// </summary>
    internal void SetUserParameter (string sTable, int iRawId, string sColumn, Object o) {
      try {
        if (sTable==null || sColumn==null) {
          return;
        }
        if (_ctr.Config==null) {
          return;
        }
        _ctr.Config.SetUserParameter(sTable,iRawId,sColumn,o);
      }
      catch (System.Exception ex) {
        LogException(ex,"SetUserParameter",false);
        throw;
      }
    }

    /// <summary>
    /// switch to other client in multiclient profiles
    /// </summary>
    /// <param name="iClient"></param>
    /// <returns></returns>
    internal bool SwitchClient (int iClient) {
      try {
        if (_ctr==null) {
          return false;
        }
        _ctr.SwitchClient(iClient,null,0);
        return true;
      }
      catch (System.Exception ex) {
        LogException(ex,"SwitchClient",false);
        throw;
      }
    }

    /// <summary>
    /// Base configuration
    /// </summary>
    /// <returns></returns>
    internal Zendelor.DCID.Interop.IBaseConfiguration GetBaseConfiguration () {
      try {
        if (_ctr==null || _ctr.Config==null) {
          return null;
        }
        if (_ctr.Config.CID==null) {
          return null;
        }
        return _ctr.Config.CID.BaseConfiguration;
      }
      catch (System.Exception ex) {
        LogException(ex,"GetBaseConfiguration",false);
        throw;
      }
    }

    internal DGraph GetCustomNode (string sNode) {
      try {
        var bc = GetBaseConfiguration();
        if (bc==null) {
          return null;
        }
        return bc.get_CustomNode(sNode);
      }
      catch (System.Exception ex) {
        LogException(ex,"GetCustomNode",false);
        throw;
      }
    }

    /// <summary>
    /// get local configuration data
    /// </summary>
    /// <returns></returns>
    internal object GetLocalConfigData () {
      try {
        if (_ctr==null || _ctr.Config==null) {
          return null;
        }
        return _ctr.Config.GetLocalConfigData();
      }
      catch (System.Exception ex) {
        LogException(ex,"GetLocalConfigData",false);
        throw;
      }
    }

    /// <summary>
    /// set local configuration data
    /// </summary>
    internal void SetLocalConfigData (string sWhat, object o) {
      try {
        if (_ctr==null || _ctr.Config==null) {
          return;
        }
        _ctr.Config.SetLocalConfigData(sWhat,o);
      }
      catch (System.Exception ex) {
        LogException(ex,"SetLocalConfigData",false);
        throw;
      }
    }

    /// <summary>
    /// Masterdata tables
    /// </summary>
    /// <returns></returns>
    internal Zendelor.DCID.Interop.IMasterDataTables GetMasterDataTables () {
      try {
        var oBaseConfig = GetBaseConfiguration();
        if (oBaseConfig==null) {
          return null;
        }
        if (oBaseConfig.DBLayout==null) {
          return null;
        }
        return oBaseConfig.DBLayout.MasterDataTables;
      }
      catch (System.Exception ex) {
        LogException(ex,"GetMasterDataTables",false);
        throw;
      }
    }

    #endregion // interface to DCore

    #region Queue API

    /// <summary>
    /// Creates a private message queue.
    /// 
    /// Only available if the connector supports the queue API, otherwise -1 is returned.
    /// </summary>
    /// <param name="sQueueName"></param>
    /// <returns>queue identifier</returns>
    internal int CreatePrivateQueue (string sQueueName) {
      try {
        // Without queue support the call returns the sentinel -1 instead of throwing. Callers must
        // check for it before using the id in the send or receive calls.
        if (!ConnectorFeatureExists(EConnectorFeatures.eSupportQueueApi)) {
          return -1;
        }
        return _ctr.CreatePrivateQueue(sQueueName);
      }
      catch (System.Exception ex) {
        LogException(ex,"CreatePrivateQueue",false);
        throw;
      }
    }

    /// <summary>
    /// Sends data to the target queue.
    /// 
    /// Only available if the connector supports the queue API, otherwise null is returned.
    /// </summary>
    /// <returns>message id</returns>
    internal string SendQueueMessage (int iTargetQueueId, int iSendQueueId, string sCorrelationId, int iPriority, byte[] oData) {
      try {
        if (!ConnectorFeatureExists(EConnectorFeatures.eSupportQueueApi)) {
          return null;
        }
        return _ctr.SendQueueMessage(iTargetQueueId,iSendQueueId,sCorrelationId,iPriority,oData);
      }
      catch (System.Exception ex) {
        LogException(ex,"SendQueueMessage",false);
        throw;
      }
    }

    /// <summary>
    /// Waits up to the given timeout for a message on the target queue.
    /// 
    /// Only available if the connector supports the queue API, otherwise false is returned.
    /// </summary>
    internal bool ReceiveQueueMessage (int iTargetQueueId, int iTimeOut,
                           ref int iResponseQueueId,
                           ref string sMessageId,
                           ref string sCorrelationId,
                           ref DateTime oSendTime,
                           ref object oData
                         ) {
      try {
        if (!ConnectorFeatureExists(EConnectorFeatures.eSupportQueueApi)) {
          return false;
        }
        // The ref parameters are filled only when the connector supports queues. Otherwise they
        // keep the caller's values and false is returned.
        return _ctr.ReceiveQueueMessage(iTargetQueueId,iTimeOut,
                           ref iResponseQueueId,
                           ref sMessageId,
                           ref sCorrelationId,
                           ref oSendTime,
                           ref oData
                         );
      }
      catch (System.Exception ex) {
        LogException(ex,"ReceiveQueueMessage",false);
        throw;
      }
    }
    #endregion // Queue API
    
    #region TCL

    /// <summary>
    /// Eval script.
    /// </summary>
    /// <param name="oTcl"></param>
    /// <param name="sScript"></param>
    /// <param name="sResult"></param>
    /// <returns>false on error, true on success</returns>
    public bool Eval(Zendelor.DCat.Interop.Interp oTcl, string sScript, out string sResult, bool bLog) {

      try {
        LogDebug(6,"Eval","enter");
        sResult = "";
        // An empty or null script counts as success with an empty result, and the interpreter is
        // not called.
        if (string.IsNullOrEmpty(sScript)) return true;
        LogDebug(5,"Eval",sScript);
        var rv = oTcl.Eval(sScript);
        sResult = oTcl.Result;
        // A return code of 0 means success. Any other code takes the error path below, and the
        // interpreter's Result holds the error text.
        if (rv==0) {
          LogDebug(5,"Eval","==> " + sResult);
          return true;
        }
        // Trailing newlines are removed, and a leading "ERROR: " (7 characters) is dropped. For
        // example, "ERROR: bad arg\n" becomes "bad arg".
        sResult = sResult.TrimEnd("\n".ToCharArray());
        if (sResult.StartsWith("ERROR: ")) {
          sResult = sResult.Substring(7);
        }
        if (bLog) {
          LogError("Eval", sResult);
        }
        return false;
      }
      catch (System.Exception ex) {
        LogError("Eval",ex);
        // The out parameter must be assigned on every path, so the exception path also gets a
        // readable result.
        sResult = "Exception thrown: " + ex.Message;
        return false;
      } finally {
        LogDebug(6,"Eval","leave");
      }
    }
    public bool Eval(Zendelor.DCat.Interop.Interp oTcl, string sScript, out string sResult) {
      return Eval(oTcl,sScript,out sResult,true);
    }
    public string Eval(Zendelor.DCat.Interop.Interp oTcl, string sScript) {
      string nstmp;
      // This overload turns failure into null. An empty script still returns "", which separates
      // it from an error.
      return Eval(oTcl,sScript,out nstmp,true) ? nstmp : null;
    }

    /// <summary>
    /// Eval function
    /// </summary>
    /// <param name="oTcl"></param>
    /// <param name="sFct"></param>
    /// <param name="oPar"></param>
    /// <param name="sResult"></param>
    /// <returns>false on error, true on success</returns>
    public bool Apply (Zendelor.DCat.Interop.Interp oTcl, string sFct, object[] oPar, out string sResult, bool bLog) {
      try {
        LogDebug(6,"Apply","enter");
        sResult = "";
        // Same contract as Eval: an empty function name is a successful no-op, and a non-zero
        // return code is an error whose prefix is stripped.
        if (string.IsNullOrEmpty(sFct)) return true;
        LogDebug(5,"Apply",sFct);
        var rv = oTcl.Apply(sFct,oPar);
        sResult = oTcl.Result;
        if (rv==0) {
          LogDebug(5,"Apply","==> " + sResult);
          return true;
        }
        sResult = sResult.TrimEnd("\n".ToCharArray());
        if (sResult.StartsWith("ERROR: ")) {
          sResult = sResult.Substring(7);
        }
        if (bLog) {
          LogError("Apply", sResult);
        }
        return false;
      }
      catch (System.Exception ex) {
        LogError("Apply",ex);
        sResult = "Exception thrown: " + ex.Message;
        return false;
      } finally {
        LogDebug(6,"Apply","leave");
      }
    }
    public bool Apply(Zendelor.DCat.Interop.Interp oTcl, string sFct, object[] oPar, out string sResult) {
      return Apply(oTcl,sFct,oPar,out sResult,true);
    }
    public string Apply(Zendelor.DCat.Interop.Interp oTcl, string sFct, object[] oPar) {
      string nstmp;
      // Returns null on failure and the result text on success, matching the string-returning Eval
      // overload.
      return Apply(oTcl,sFct,oPar,out nstmp,true) ? nstmp : null;
    }

    #endregion // DCore TCL

  } // class DCoreBase
} // namespace
