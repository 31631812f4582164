using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace Zendelor.Configuration.ProviderWOM
{
  using WOM = Zendelor.WOM.Interop;
  /// <summary>
  /// common properties for one WOM server
  /// server name is undefined when server is local 
  /// WOM server (localhost) no longer uses Marshal.GetActiveObject/CoCreateInstance directly
  /// instead of using an external (common) connection when WOM client is used, a connection created by using WOM.Access.OpenConnection
  /// when no external WOM client is defined, we use the local AppManager connection.
  /// WOM server always uses Zendelor.WOM.Interop
  /// </summary>
  class WOMServer : IDisposable
  {
    public const uint weRETRY = 0x80040340;                   // WOM error: server is too busy, retry
    public const uint weRETRY2 = 0x8004D019;                  // WOM error: server is too busy, retry
    public const uint weRECONNECT = 0x80010108;               // WOM error: connection to Appmanager broken

    internal int RefCount;
    internal int _connId;                                     // WOM connection id
    bool _externalConnection;                                 // connection is shared / not owned by this object
    internal int _reconnectCount = 0;                         // reconnect occurs for every error
    private WOM.Access _womAccess;
    private WOM.MessageRepository _womMsg;
    private WOM.ConfigurationRepository _womConfig;
    public WOM.ConfigurationRepository CfgRep { get { return _womConfig; } }
    bool _multiClient;
    public bool MultiClient { get { return _multiClient; } }
    int _tableClients, _tableCatalog;                         // user configuration table REFERENCE id for table client and catalog
    internal Dictionary<string, int> _dcClientName2ClientId;  // map: name of client -> id of client
    internal Dictionary<int, string> _dcClientId2Name;        // map: id of client -> name of client
    internal int _tableRoot, _tableData;                      // user configuration table REFERENCE id for config resources: root entry and data
    internal Dictionary<string, int> _dcSpaceName2SpaceId;    // map: name of catalog entry -> id of catalog entry - id same as id of root entry


    internal string _serverName = string.Empty;               // name of server machine or empty for localhost
    string _reconnectMessage = string.Empty;

    /// <summary>
    /// Create a connection using an AppManager connection, either external or local (WOM client)
    /// </summary>
    /// <param name="connId">if positive => AppManager connection is known and used for the configuration component, else a WOM connection is created</param>
    public WOMServer(int connId)
    {
      if (connId > 0)
      {
        _externalConnection = true;
        _connId = connId;
      }
      Connect();
    }

    /// <summary>
    /// Create a connection using an AppManager connection, either external or local (WOM client)
    /// </summary>
    /// <param name="connId">if positive => AppManager connection is known and used for the configuration component, else a WOM connection is created</param>
    /// <param name="serverName">if server is defined, this is the machine of WOM server</param>
    public WOMServer(int connId, string serverName)
    {
      if (connId > 0)
      {
        _externalConnection = true;
        _connId = connId;
      }
      _serverName = serverName;
      Connect();
    }

    /// <summary>
    /// clone this instance of server object
    /// call dispose for each instance of the class, the last dispose will remove the service from XCFG and close the WOM connection
    /// </summary>
    /// <returns>the same </returns>
    public WOMServer Clone()
    {
      // Hands back this same instance and only increases the reference count; no new connection is
      // made.
      RefCount++;
      return this;
    }

    /// <summary>
    /// connect to WOM / XCFG service (called once by constructor)
    /// read XCP data from XCFG tables
    /// read catalog entries of ploc
    /// </summary>
    public void Connect()
    {
      // The COM objects must exist before OpenConnection and the table queries below.
      createWomServerObjects();
      _reconnectCount = 0;
      // An external connection id (connId > 0) is used as given and never opened or closed here.
      if (!_externalConnection)
      {
        PersistProviderWOM.trace("WOMServer::Connect", "open connection to WOM");
        WOM.TCONNECTIONINFO connectionInfo = new WOM.TCONNECTIONINFO();
        _womAccess.OpenConnection(Environment.MachineName, "AppManager", "3", -1, -1, ref connectionInfo);
        _connId = connectionInfo.lId;
        PersistProviderWOM.trace("WOMServer::Connect", "connection " + _connId);
      }
      WOM.System wm = Microsoft.VisualBasic.Interaction.CreateObject("WOM.System", _serverName) as WOM.System;
      int flags = (int)wm.GetServerParameter("Features");
      if (Marshal.IsComObject(wm)) Marshal.FinalReleaseComObject(wm);
      // Bit 4 of the server features turns on multi-client mode, which is the only case where the
      // Clients table is read.
      _multiClient = (flags & 4) == 4;

      object tName = null, tID = null, tDisplay = null, tBrowse = null;
      _womConfig.GetUserTableList(_connId, ref tName, ref tID, ref tDisplay, ref tBrowse);
      object[] tn = (object[])(tName), tlist = (object[])tBrowse;
      // Only the browse id of each table is kept. The Clients table is optional here, but catalog,
      // root and data must all be found.
      for (int i = 0; i < tn.Length; ++i)
      {
        if ((string)(tn[i]) == "Clients")
          _tableClients = (int)tlist[i];
        if ((string)(tn[i]) == "XConfigCatalog")
          _tableCatalog = (int)tlist[i];
        if ((string)(tn[i]) == "XConfigRoot")
          _tableRoot = (int)tlist[i];
        if ((string)(tn[i]) == "XConfigData")
          _tableData = (int)tlist[i];
      }
      if (_tableCatalog == 0 || _tableRoot == 0 || _tableData == 0)
        throw new InvalidOperationException("Missing WOM XCFG user tables.");

      _dcSpaceName2SpaceId = new Dictionary<string, int>();
      object ids = null;                                      // build map: name of catalog entry -> id of catalog entry (almost same as id of root entry, except for more space entries in table, for example when space is deleted)      
      if (!_womConfig.GetUserTableRowIds(_connId, _tableCatalog, null, null, ref ids))
        throw new InvalidDataException("No entries in the user table XConfigCatalog.");
      object[] rowIds = (object[])(ids);
      // Add throws on a duplicate catalog name, so the catalog names must be unique.
      foreach (int id in rowIds)
      {
        object name = _womConfig.GetUserTableValue(_connId, _tableCatalog, id, "Name");
        _dcSpaceName2SpaceId.Add((string)name, id);
      }
      if (_multiClient)
        refeshClients();

      // Each successful Connect counts as one reference, the same as Clone.
      RefCount++;
      return;
    }

    void createWomServerObjects()
    {
      // An empty server name means local COM classes; otherwise the objects are created on the
      // named machine.
      if (string.IsNullOrEmpty(_serverName))
      {
        _womAccess = new WOM.AccessClass();
        _womConfig = new WOM.ConfigurationRepositoryClass();
        _womMsg = new WOM.MessageRepositoryClass();
      }
      else
      {
        _womAccess = Microsoft.VisualBasic.Interaction.CreateObject("WOM.Access", _serverName) as WOM.Access;
        _womConfig = Microsoft.VisualBasic.Interaction.CreateObject("WOM.ConfigurationRepository", _serverName) as WOM.ConfigurationRepository;
        _womMsg = Microsoft.VisualBasic.Interaction.CreateObject("XWOM.MessageRepository", _serverName) as WOM.MessageRepository;
      }
    }

    void refeshClients()
    {
      _dcClientName2ClientId = new Dictionary<string, int>();
      _dcClientId2Name = new Dictionary<int, string>();
      object ids = null;
      // If the Clients table has no rows, both maps stay empty instead of throwing.
      if (!_womConfig.GetUserTableRowIds(_connId, _tableClients, null, null, ref ids))
        return;
      object[] rowIds = (object[])(ids);
      foreach (int id in rowIds)
      {
        object name = _womConfig.GetUserTableValue(_connId, _tableClients, id, "Name");
        // Names and ids must both be unique, since both maps use Add.
        _dcClientName2ClientId.Add((string)name, id);
        _dcClientId2Name.Add(id, (string)name);
      }
    }

    /// <summary>
    /// enclosing search in "dictionary client name to client id" and try query clients from XCFG
    /// </summary>
    /// <param name="clientId">clientId using for retreiving client name</param>
    /// <returns>true if client and name are available in client list</returns>
    internal bool ClientExists(int clientId)
    {
      if (!_dcClientId2Name.ContainsKey(clientId))
      {
        PersistProviderWOM.safeTrace("WOMServer::ClientExists", "clientId " + clientId + " not yet known, reload client list");
        refeshClients();
      }
      if (_dcClientId2Name.ContainsKey(clientId))
        return true;
      PersistProviderWOM.safeTrace("WOMServer::ClientExists", "unknown clientId " + clientId);
      return false;
    }

    /// <summary>
    /// enclosing search in "dictionary client name to client id" and try query clients from XCFG
    /// </summary>
    /// <param name="clientName">client name using for retreiving client id</param>
    /// <returns>true if client and id are available in client list</returns>
    internal bool ClientExists(string clientName)
    {
      if (!_dcClientName2ClientId.ContainsKey(clientName))
      {
        PersistProviderWOM.safeTrace("WOMServer::ClientExists", "client " + clientName + " not yet known, reload client list");
        refeshClients();
      }
      if (_dcClientName2ClientId.ContainsKey(clientName))
        return true;
      PersistProviderWOM.safeTrace("WOMServer::ClientExists", "unknown clientId " + clientName);
      return false;
    }

    void closeWomConnection()
    {
      // Only a connection opened by this object is closed; the shared external id is left open.
      if (!_externalConnection)
      {
        PersistProviderWOM.safeTrace("WOMServer::closeWomConnection", "close WOM connection " + _connId);
        _womAccess.CloseConnection(_connId);
      }
      // The COM objects are released in every case, even for an external connection.
      _connId = 0;
      if (_womAccess != null && Marshal.IsComObject(_womAccess))
        Marshal.FinalReleaseComObject(_womAccess);
      _womAccess = null;
      if (_womConfig != null && Marshal.IsComObject(_womConfig))
        Marshal.FinalReleaseComObject(_womConfig);
      _womConfig = null;
      if (_womMsg != null && Marshal.IsComObject(_womMsg))
        Marshal.FinalReleaseComObject(_womMsg);
      _womMsg = null;
    }

    internal bool ExecuteWithRetry(string csFunction, Func<bool> action)
    {
      return ExecuteWithRetry(csFunction, action, null);
    }

    internal bool ExecuteWithRetry(string csFunction, Func<bool> action, Action<int, int> retryAction)
    {
      // retryCount is incremented in the test, so the body runs with 1..10: one try and nine
      // retries, then false is returned.
      for (int retryCount = 0; retryCount++ < 10; ) // 1st: try, then: retries, abort after 10th try
      {
        try
        {
          // A null access object means a reconnect cleared the COM objects; they are recreated
          // here and the connectivity problem is reported once before the action runs again.
          if (_womAccess == null)
          {
            createWomServerObjects();
            // send message
            int oMsgId = 0; _womMsg.SendMessage(_connId, 2, DateTime.Now, "connectivity problems occured: " + _reconnectMessage, "Zendelor.Configuration.ProviderWOM::", -1, -1, string.Empty, -1, ref oMsgId);
          }
          _reconnectMessage = string.Empty;
          // Any previous reconnect has now been reported, so the message is cleared before the
          // next attempt.
          return action.Invoke();
        }
        catch (Exception ex)
        {
          // retry or reconnect? or nuller except. if retries exhausted.
          bool retryAbort = true; // abort loop, break retry loop, rethrow current exception
          if (ex is COMException)
          {
            COMException com = ex as COMException;
            uint errorCode = (uint)com.ErrorCode;
            string text = "expection occurs: " + Environment.NewLine +
              "    ErrorCode: " + com.ErrorCode + Environment.NewLine +
              "    Message: " + ex.Message + Environment.NewLine +
              "    Source: " + ex.Source;
            // A broken connection releases the COM objects so the next pass recreates them; it
            // ends the loop by rethrowing only once _reconnectCount exceeds 10, and that count is
            // reset only by Connect.
            if (errorCode == (uint)weRECONNECT)
            {
              _reconnectMessage = string.Format("error 0x{0:X8} in {1}:{2} - {3}", com.ErrorCode, csFunction, com.Source, com.Message);
              if (_reconnectCount > 10)
              {
                // nuller exception
                PersistProviderWOM.trace(csFunction, text + ", reconnect count exhausted, leaving");
                if (retryAbort)
                  throw;
              }
              // try reconnect
              PersistProviderWOM.trace(csFunction, text + ", reconnectCount=" + _reconnectCount + ", try reconnect");
              _reconnectCount++;
              // Fixed two second wait before tearing down, on top of the retry delay further down.
              Thread.Sleep(2000);
              try
              {
                PersistProviderWOM.trace(csFunction, "prepare reconnect...");
                if (_womAccess != null && Marshal.IsComObject(_womAccess))
                  Marshal.FinalReleaseComObject(_womAccess);
                _womAccess = null;
                if (_womConfig != null && Marshal.IsComObject(_womConfig))
                  Marshal.FinalReleaseComObject(_womConfig);
                _womConfig = null;
              }
              catch (Exception ex2)
              {
                // Errors while releasing the objects are only traced; the reconnect still goes
                // ahead on the next pass.
                errorCode = 0;
                if (ex2 is COMException)
                  errorCode = (uint)(ex2 as COMException).ErrorCode;
                PersistProviderWOM.trace(csFunction, "exception during prepare reconnect: " + ex2.Message);
              }
              if (retryAction == null)
                Thread.Sleep(2000); // default delay
              else
                retryAction(retryCount, com.ErrorCode);
              // Other COM error codes and any non-COM exception keep retryAbort true and are
              // rethrown without a retry.
              retryAbort = false; // continue
            }
            else if (errorCode == weRETRY || errorCode == weRETRY2)
            {
              // try retry
              PersistProviderWOM.trace(csFunction, text + ", retryCount=" + retryCount);
              if (retryAction == null)
                Thread.Sleep(2000); // default delay
              else
                retryAction(retryCount, com.ErrorCode);
              retryAbort = false; // continue
            }
          } // if (ex is COMException)
          if (retryAbort)
            throw;
        } // catch (Exception ex)
      } // for
      // Reached only when every one of the ten passes ended in a retryable error.
      return false; // forward failure (retries exhausted)
    }

    #region IDisposable Members
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    } // Dispose()

    bool _disposed = false;
    public bool Disposed { get { return _disposed; } }

    /// <summary>
    /// Releases the server only when the last reference is disposed; after that, later calls do
    /// nothing, and the connection is closed only while _connId is positive.
    /// </summary>
    protected void Dispose(bool disposing)
    {
      if (!_disposed)
      {
        if (--RefCount > 0)
          return;
        _disposed = true;
        PersistProviderWOM.safeTrace("WOMServer::Dispose", "disposing="+disposing);
        if (_connId > 0)
          closeWomConnection();
      }
    } // Dispose(bool disposing)
    #endregion
  }
}
