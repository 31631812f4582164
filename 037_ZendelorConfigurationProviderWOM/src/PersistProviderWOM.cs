/*
 * Stores configuration objects in tables on a WOM server. Each object is one row in the root
 * table, holding its name, config space, optional client, a "Valid" flag and the serialized header
 * in "Data". Each item of an object is one row in the data table, linked by RootItemId. The
 * provider is a state machine kept in _state: connecting sets RepositoryRoot, and
 * SetRepositoryRoot picks the config space and client. Writing is CreateObject, then WriteHeader,
 * then WriteItem calls, then CloseObject. Reading is OpenObject, then GetHeader, GetItemList and
 * GetItemData. Providers can share one WOMServer through Clone and its RefCount, which
 * CloseStorage or Dispose releases.
 */
#define TRACE

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.InteropServices;


using Zendelor.Configuration.Framework;
using Zendelor.Configuration.Serialization;
using Zendelor.WOM.Interop;

namespace Zendelor.Configuration.ProviderWOM
{
  public class PersistProviderWOM: IPersistenceProvider, IDisposable
  {
    // --------------------------------------------------------------------------------------
    // Public methods of IPersistenceProvider
    // --------------------------------------------------------------------------------------

    private const int FormatVersion = 1;
    /// <summary>
    /// Put in front of every trace line so this provider's output can be picked out of the debugger
    /// output.
    /// </summary>
    internal const string csLogPrefix = "Zendelor.Configuration.ProviderWOM::";

    /// <summary>
    /// see https://msdn.microsoft.com/en-us/library/windows/desktop/aa363362%28v=vs.85%29.aspx#log
    /// </summary>
    [DllImport("kernel32.dll")]
    static extern void OutputDebugString(string lpOutputString);



    /// <summary>
    /// Evaluates to -1 whenever _wom is null; the rest of the class treats values greater than 0 as
    /// an open connection.
    /// </summary>
    int _connId { get { return _wom != null ? _wom._connId : -1; } }
    /// <summary>
    /// Stays empty unless a WOM::ServerName argument is given; connectToWOM compares it
    /// case-insensitively with the connected server's name.
    /// </summary>
    string _serverName = string.Empty;
    private ProviderState _state;
    private bool _testArgs;
    private WOMServer _wom;

    private string _clientName;
    private int _clientId;

    private string _spaceName;
    private int _spaceId;

    /// <summary>
    /// Row id in the root table of the object being created or read; CloseObject resets it to 0.
    /// </summary>
    private int _objectRowId;

    // buffer between OpenObject read operation
    private Header _readHeader;
    /// <summary>
    /// Null until loadItemsIfNeeded runs after an OpenObject; maps an item name to its length and
    /// data-table row id.
    /// </summary>
    private Dictionary<string, DataItem> _readListItems;
    /// <summary>
    /// Item names in the order the server returned their rows, handed out by GetItemList.
    /// </summary>
    private Collection<string> _readListItemIds;

    // buffer between WriteItem operations
    private Dictionary<string, int> _writtenDataItems;
    /// <summary>
    /// Set by WriteHeader. WriteItem refuses to run until it is true, and CloseObject uses it to
    /// decide between marking the row valid and deleting it.
    /// </summary>
    private bool _headerWritten;
    private bool _disposed;

    /// <summary>
    /// Connects with the default empty server name and no arguments.
    /// </summary>
    private PersistProviderWOM()
    {
      PersistProviderWOM.trace("ctor", "location=" + Assembly.GetAssembly(typeof(PersistProviderWOM)).Location);
      connectToWOM();
    }

    /// <summary>
    /// Arguments are read before connecting so that a given connection id or a parent's connection
    /// can be reused. With WOM::_testarg no connection is made at all.
    /// </summary>
    public PersistProviderWOM(params Object[] providerArgs)
    {
      PersistProviderWOM.trace("ctor(providerArgs)", "location=" + Assembly.GetAssembly(typeof(PersistProviderWOM)).Location);

      processArgs(providerArgs);
      if (!_testArgs)
        connectToWOM();
    }

    /// <summary>
    /// Each argument must be an object[] of exactly two elements, a string key and a value, for
    /// example new object[] { "WOM::ServerName", "srv1" }. Other shapes and unknown keys are
    /// skipped silently. A wrong value type for a WOM:: key throws ArgumentException.
    /// </summary>
    void processArgs(object[] providerArgs)
    {
      if (providerArgs == null || providerArgs.Length == 0)
        return;
      foreach(object providerArg in providerArgs)
      {
        // The exact-type check means that, for instance, a string[] pair is skipped rather than
        // read.
        if (providerArg == null || providerArg.GetType() != typeof(object[]))
          continue;
        object[] propValue = providerArg as object[];
        if (propValue.Length != 2 || propValue[0].GetType() != typeof(string))
          continue;

        switch((string)propValue[0])
        {
        case "WOM::_testarg":
          if (propValue[1].GetType() != typeof(string))
            throw new ArgumentException("Expecting a string as the value for WOM::_testarg, got " + providerArgs[0].GetType().ToString());
          // Only the presence of this key matters; its string value is not stored.
          _testArgs = true;
          break;
        case "WOM::ServerName":
          if (propValue[1].GetType() != typeof(string))
            throw new ArgumentException("Expecting a string(server name) as the value for WOM::ServerName, got " + providerArgs[0].GetType().ToString());
          _serverName = (string)propValue[1];
          break;
        case "WOM::ConnectionId":
          if (propValue[1].GetType() != typeof(Int32))
            throw new ArgumentException("Expecting an integer as the value for WOM::ConnectionId, got " + providerArgs[0].GetType().ToString());
          // Wraps an existing connection id; connectToWOM later decides by _connId and server name
          // whether to keep it.
          _wom = new WOMServer((Int32)propValue[1]);
          break;
        case "XCFG:ParentProvider":
          // Requires the exact provider type, so any other value is ignored instead of rejected.
          if (propValue[1].GetType() != typeof(PersistProviderWOM))
            // invalid type or ignore
            break;
          PersistProviderWOM parent = propValue[1] as PersistProviderWOM;
          if (parent == null) 
            // invalid type or ignore
            break;
          // Shares the parent's server object when this provider has no connection yet and the
          // parent has one, or when both use the same id. Example: own -1 and parent 5 shares; own
          // 5 and parent 5 shares; own 7 and parent 5 keeps its own connection.
          if ((_connId < 1 && parent._connId > 0) || (_connId > 0 && parent._connId == _connId))
          {
            // share a connection to the WOM server
            // only when the current provider doesn't have its own connection yet
            _wom = parent._wom.Clone();
          }
          break;
        }
      }
    }

    /// <summary>
    /// Reuses an open connection to the same server; otherwise releases it and opens a new one. In
    /// every path _state ends as RepositoryRoot.
    /// </summary>
    void connectToWOM()
    {
      if (_wom != null && _wom._connId > 0)
      {
        // When the names differ, the connection is released (its RefCount drops by one), _wom
        // becomes null, and execution falls through to open a new connection.
        if (_wom._serverName.Equals(_serverName, StringComparison.OrdinalIgnoreCase))
        {
          // connection is already open for the correct server - don't connect again
          _state = ProviderState.RepositoryRoot;
          return;
        }
        closeWomConnection();
      }

      // Because _wom is null here, _connId evaluates to -1, so the new WOMServer is created
      // without a connection id.
      if (_wom == null)
      {
        _wom = new WOMServer(_connId, _serverName);
      }

      // Connect is called only when no valid connection id exists; a WOMServer built from a
      // positive id is used as it is.
      if (this._wom._connId < 0)
      {
        PersistProviderWOM.trace("connectToWOM");
        _wom = new WOMServer(_connId, _serverName);
        _wom.Connect();
        PersistProviderWOM.trace("connectToWOM", "done");
      }
      _state = ProviderState.RepositoryRoot;
    }

    public string Name
    {
      get
      {
        return "WOM";
      }
    }

    public bool MultipleRepositoryAvailable
    {
      get
      {
        return false;
      }
    }

    public ReadOnlyCollection<string> GetRepositoryList()
    {
      throw new Exception("The method or operation is not implemented.");
    }

    /// <summary>
    /// Splits on ':' and drops empty entries, so "client::space" gives two parts and "space" gives
    /// one. Example: "#12::Main" gives ["#12", "Main"]. An empty string, or a string with three or
    /// more parts, throws ArgumentException.
    /// </summary>
    public void SetRepositoryRoot(string repositoryRoot)
    {
      string spaceName;
      string[] parts = repositoryRoot.Split(new char[] { ':' }, 4, StringSplitOptions.RemoveEmptyEntries);
      if (parts.Length == 1)
      {
        spaceName = parts[0];
      }
      else if (parts.Length == 2)
      {
        spaceName = parts[1];
      }
      else
      {
        throw new ArgumentException("SetRepositoryRoot() expects a string \"client::configspace\" as parameter.");
      }

      // The client is cleared before the test-argument return, so a client chosen earlier never
      // carries over to the new root.
      _clientId = 0;
      _clientName = null;
      if (_testArgs)
        return;

      checkState(ProviderState.RepositoryRoot);
      // The client part is ignored when the server is not multi-client; only the space name is
      // used.
      if (_wom.MultiClient && parts.Length == 2)
      {
        // A leading "#" means a numeric client id: "#12" is parsed to 12 and its name is looked
        // up; "#x" throws.
        if (parts[0].StartsWith("#"))
        {
          int clientId;
          if (!int.TryParse(parts[0].Substring(1), out clientId))
          {
            throw new ArgumentException("SetRepositoryRoot(): could not interpret client '" + parts[0] + "'.");
          }
          else if (!_wom.ClientExists(clientId))
          {
            throw new ArgumentException("SetRepositoryRoot(): unknown client '" + parts[0] + "' specified.");
          }
          else
          {
            _clientId = clientId;
            _clientName = _wom._dcClientId2Name[clientId];
          }
        }
        else
        {
          if(!_wom.ClientExists(parts[0]))
          {
            throw new ArgumentException("SetRepositoryRoot(): unknown client '" + parts[0] + "' specified.");
          }
          else
          {
            _clientId = _wom._dcClientName2ClientId[parts[0]];
            _clientName = parts[0];
          }
        }
      }

      // An unknown space throws, but by this point the client fields have already been reset.
      if (!_wom._dcSpaceName2SpaceId.ContainsKey(spaceName))
      {
        throw new ArgumentException("SetRepositoryRoot(): unknown config space '" + spaceName + "' specified.");
      }
      _spaceName = spaceName;
      _spaceId = _wom._dcSpaceName2SpaceId[spaceName];

      if (_clientId==0)
      {
        trace("SetRepositoryRoot", string.Format("ConfigSpace={0} [{1}]", _spaceName, _spaceId));
      }
      else
      {
        trace("SetRepositoryRoot", string.Format("ConfigSpace={0} [{1}] Client={2} [Id={3}]", _spaceName, _spaceId, _clientName, _clientId));
      }
      _state = ProviderState.RepositoryRoot;
    }

    public void SetCachingMode(string repositoryRoot)
    {
      throw new InvalidOperationException("The caching mode is not supported by the WOM provider.");
    }

    public ProviderState State
    {
      get
      {
        return _state;
      }
    }

    public bool RepositoryBrowsable
    {
      get
      {
        return true;
      }
    }

    /// <summary>
    /// Returns -1 for every repository after the state check.
    /// </summary>
    public long GetFreeSpace()
    {
      checkState(ProviderState.RepositoryRoot);
      return -1;
    }

    public bool IsWritable()
    {
      checkState(ProviderState.RepositoryRoot);
      return true;
    }

    /// <summary>
    /// Lists the Name values of all root rows in the current config space. On a multi-client server
    /// with no client chosen, "ClientId IS NULL" restricts the list to objects not tied to any
    /// client, e.g. "ConfigId=3 AND ClientId IS NULL".
    /// </summary>
    public ReadOnlyCollection<string> GetObjectList()
    {
      Collection<string> list = new Collection<string>();
      checkState(ProviderState.RepositoryRoot);
      string filter = "ConfigId=" + _spaceId.ToString();
      if (_wom.MultiClient)
      {
        filter += _clientId > 0 ? " AND ClientId=" + _clientId.ToString() : " AND ClientId IS NULL";
      }
      object rowIds=null;

      // ExecuteWithRetry passes through the delegate's bool; when the query reports false, the
      // list comes back empty.
      bool success = _wom.ExecuteWithRetry("GetObjectList", () =>
        _wom.CfgRep.GetUserTableRowIds(
          _connId, 
          _wom._tableRoot,
          filter,
          null /*, out object[] */,
          ref rowIds /*row IDs of values, where the filter applies */));
        
      if (success)
      {
        // we temporarily need to bring the WOM query into an IEnumerable(specialized for object[],
        // but all of them we're expecting to be type int) for making it foreach'able
        object[] oRowIds = (object[])rowIds;
        // The int loop variable casts every returned object to int, so a non-int row id would
        // throw InvalidCastException.
        foreach (int intRowId in oRowIds)
        {
          _wom.ExecuteWithRetry("GetObjectList", () =>
          {
            object o = _wom.CfgRep.GetUserTableValue(_connId, _wom._tableRoot, intRowId, "Name");
            // Rows whose Name is database NULL are left out of the list.
            if (o != DBNull.Value)
            {
              list.Add((string)o);
            }
            return true;
          });
        }

      }
      return new ReadOnlyCollection<string>(list);
    }

    public Zendelor.Configuration.Framework.PreferredStorageStrategy StorageStrategy
    {
      get
      {
        return Zendelor.Configuration.Framework.PreferredStorageStrategy.OneContainerManyItems;
      }
    }

    /// <summary>
    /// 20 * 1024 = 20480 bytes.
    /// </summary>
    public int GetPreferredItemSize()
    {
      return 20 * 1024;
    }

    public int GetMaxItemSize()
    {
      // 1024 * 1024 = 1048576 bytes.
      return 1024 * 1024;
    }

    private string getFilter(string objectPath)
    {
      // Single quotes in the path are doubled so the name stays inside the quoted literal.
      // Example: "a'b" becomes Name='a''b'. A null path gives Name=''.
      string filter = "ConfigId=" + _spaceId.ToString() + " AND Name='" + (objectPath == null ? null : objectPath.Replace("'", "''")) + "'";
      // This client condition must match the one in GetObjectList and CreateObject, so every
      // method sees the same set of objects.
      if (this._wom.MultiClient)
      {
        filter += _clientId > 0 ? " AND ClientId=" + _clientId.ToString() : " AND ClientId IS NULL";
      }
      return filter;

    }

    /// <summary>
    /// The answer is just the bool returned by the row-id query; the returned ids are not examined.
    /// </summary>
    public bool ObjectExists(string objectPath)
    {
      checkState(ProviderState.RepositoryRoot);
      object rowIds=null;

      return this._wom.ExecuteWithRetry("ObjectExists", () =>
        _wom.CfgRep.GetUserTableRowIds(
          _connId,
          _wom._tableRoot,
          this.getFilter(objectPath),
          null /*, out object[] */,
          ref rowIds /*row IDs of values, where the filter applies */));
    }

    public int GetObjectSize(string objectPath)
    {
      checkState(ProviderState.RepositoryRoot);
      int totalDataLength = -1;
      string filter = this.getFilter(objectPath);
      return totalDataLength;
    }

    /// <summary>
    /// Refuses a name that already has a root row. The new row starts with Valid false, so
    /// OpenObject rejects it until CloseObject marks it valid after a header has been written.
    /// </summary>
    public void CreateObject(string objectPath)
    {
      checkState(ProviderState.RepositoryRoot);
      string filter = getFilter(objectPath);
      object rowIds=null;
      if (_wom.CfgRep.GetUserTableRowIds(
        _connId,
        _wom._tableRoot,
        filter,
        null /*, out object[] */,
        ref rowIds /*row IDs of values, where the filter applies */))
      {
        throw new InvalidOperationException("Object root item " + _spaceName + ":" + objectPath + " already exist ");
      }

      object[] newObject;
      // ClientId is only set for a multi-client server with a chosen client; otherwise it stays
      // unset, which matches the "ClientId IS NULL" filter.
      if (_wom.MultiClient && _clientId > 0)
      {
        newObject = new object[] {
          new object[] { "ConfigId", _spaceId },
          new object[] { "ClientId", _clientId },
          new object[] { "Layout", 0 },
          new object[] { "State", 0 },
          new object[] { "Valid", false },
          new string[] { "Name", objectPath },
        };
      }
      else
      {
        newObject = new object[] {
          new object[] { "ConfigId", _spaceId },
          new object[] { "Layout", 0 },
          new object[] { "State", 0 },
          new object[] { "Valid", false },
          new string[] { "Name", objectPath },
        };
      }
      // The returned row id is what WriteHeader, WriteItem and CloseObject address later.
      _objectRowId = _wom.CfgRep.AddUserTableRow(_connId, _wom._tableRoot, newObject);

      _state = ProviderState.CreateObject;
      _headerWritten = false;
    }

    /// <summary>
    /// Finds the object's root row, requires it to be valid, deserializes and checks the header,
    /// then switches to DataAvailabe and returns the row id. Items are loaded later, on demand.
    /// itemInfo records what was being deserialized so a SerializationException can be rethrown
    /// with that context.
    /// </summary>
    public int OpenObject(string objectPath)
    {
      BinaryFormatter binForm;

      string itemInfo = null, itemMoreInfo = null;
      bool success;
      try
      {
        checkState(ProviderState.RepositoryRoot);
        string filter = this.getFilter(objectPath);
        object rowIds = null;
        if (!_wom.ExecuteWithRetry("OpenObject", () =>
          _wom.CfgRep.GetUserTableRowIds(
            _connId,
            _wom._tableRoot,
            filter,
            null /*, out object[] */,
            ref rowIds /*row IDs of values, where the filter applies */)))
        {
          throw new InvalidOperationException("Object root item " + _spaceName + ":" + objectPath + " doesn't exist ");
        }
        // If several rows match, the last row id returned is the one used.
        foreach (int rowid in (object[])rowIds)
        {
          // we actually expect only *one* row(id) to be returned
          _objectRowId = rowid;
        }

        success = _wom.ExecuteWithRetry("OpenObject", () => (bool)_wom.CfgRep.GetUserTableValue(_connId, _wom._tableRoot, _objectRowId, "Valid"));
        if (!success)
        {
          // Cleared so that no later call works on a row that failed the validity check.
          _objectRowId = 0;
          throw new InvalidOperationException("Object root item " + _spaceName + ":" + objectPath + " exists, but is not marked as valid");
        }

        object headerData = (Object)_wom.CfgRep.GetUserTableValue(_connId, _wom._tableRoot, _objectRowId, "Data");
        Object obj;

        MemoryStream ms = new MemoryStream((byte[])headerData);
        try
        {
          binForm = new BinaryFormatter();
          // The binder limits which types the stored bytes may create; anything else fails with
          // SerializationException.
          binForm.Binder = new HeaderBinder();
          itemInfo="type Object";
          obj = binForm.Deserialize(ms);
          itemInfo = null;
          // Headers stored as a Serialization.Header are copied into the provider's Header with a
          // framework ObjectHeader. Any other object is cast to Header directly; a non-Header
          // object throws InvalidCastException, which the SerializationException handler below
          // does not catch.
          if (obj is Zendelor.Configuration.Serialization.Header)
          {
            Zendelor.Configuration.Serialization.Header hdr = (Zendelor.Configuration.Serialization.Header)obj;
            _readHeader = new Header();
            _readHeader.providerFormat = hdr.providerFormat;
            _readHeader.providerFormat = hdr.providerFormat;
            _readHeader.projectHeader = new Zendelor.Configuration.Framework.ObjectHeader(hdr.projectHeader);
          }
          else
          {
            PersistProviderWOM.trace("OpenObject", "fall back to old serialization");
            itemInfo = "type " + typeof(Header).ToString();
            _readHeader = (Header)obj;
            itemInfo = null;
          }
        }
        finally
        {
          if (ms != null)
            ms.Dispose();
        }
        // Only format version 1 is accepted; any other stored version throws InvalidDataException.
        if (_readHeader.providerFormat != FormatVersion)
        {
          throw new InvalidDataException("Unknown format " + _readHeader.providerFormat + ", expected " + FormatVersion);
        }

        // no items has been read yet
        _readListItems = null;
        // Together with the line above, forces loadItemsIfNeeded to query again, so items of a
        // previously opened object are never reused.
        _readListItemIds = null;

        _state = ProviderState.DataAvailabe;
        return _objectRowId;
      }
      catch (SerializationException se)
      {
        // Rethrows with the item being read and the object path, keeping the original exception as
        // the inner exception.
        throw 
          new SerializationException
          (
            "SerializationException on item '"
              + itemInfo + "'"
              + (string.IsNullOrEmpty(itemMoreInfo) ? "" : Environment.NewLine+" " + itemMoreInfo)
              + (string.IsNullOrEmpty(objectPath) ? "" : Environment.NewLine+" objectPath='" + objectPath + "'")
              +  Environment.NewLine+" inner exception was " + se.ToString(),
            se
          );
      }
    }

    /// <summary>
    /// Runs its query only once per OpenObject and reuses the cached lists on later calls. It reads
    /// every data-table row whose RootItemId equals _objectRowId. Two rows with the same Name make
    /// Dictionary.Add throw ArgumentException.
    /// </summary>
    private void loadItemsIfNeeded()
    {
      checkState(ProviderState.DataAvailabe);
      if (_readListItems != null)
        return;

      _readListItems = new Dictionary<string, DataItem>();
      _readListItemIds = new Collection<string>();

      // here we need a seperate, but exact (!) match,
      // since otherwise 1 could match with 10, 11, 12, 13, ...
      string filter = "RootItemId=" + _objectRowId.ToString();
      object rowIds=null;
      if (_wom.ExecuteWithRetry("loadItemsIfNeeded", () => _wom.CfgRep.GetUserTableRowIds(
        _connId,
        _wom._tableData,
        filter,
        null /*, out object[] */,
        ref rowIds /*row IDs of values, where the filter applies */)))
      {
        foreach (int _rowId in (object[])rowIds)
        {
          DataItem item = new DataItem();
          // DataLength holds the itemLength the writer passed to WriteItem, which can differ from
          // the stored array's size.
          item.Length = (int)_wom.CfgRep.GetUserTableValue(_connId, _wom._tableData, _rowId, "DataLength");
          item.Id = (string)_wom.CfgRep.GetUserTableValue(_connId, _wom._tableData, _rowId, "Name");
          item.RowId = _rowId;
          _readListItems.Add(item.Id, item);
          _readListItemIds.Add(item.Id);
        }
      }
    }

    /// <summary>
    /// Allowed both while writing and while reading; the result is only the bool of the RootItemId
    /// query.
    /// </summary>
    public bool ItemsExist()
    {
      checkState(ProviderState.DataAvailabe, ProviderState.CreateObject);
      string filter = "RootItemId=" + _objectRowId.ToString();
      object rowIds=null;
      return _wom.ExecuteWithRetry("ItemsExist", () => 
        _wom.CfgRep.GetUserTableRowIds(
        _connId, 
        _wom._tableData,
        filter, 
        null /*, out object[] */, 
        ref rowIds /*of values, where the filter applies */));
    }

    /// <summary>
    /// Deletes every root row matching the name in the current space and client; when the query
    /// returns false, nothing happens.
    /// </summary>
    public void RemoveObject(string objectPath)
    {
      checkState(ProviderState.RepositoryRoot);
      string filter = getFilter(objectPath);
      object rowIds = null;
      if (_wom.CfgRep.GetUserTableRowIds(
        _connId,
        _wom._tableRoot,
        filter,
        null /*, out object[] */,
        ref rowIds /*row IDs of values, where the filter applies */))
      {
        foreach (int rowId in (object[])rowIds) 
        {
          // we actually expect only *one* row(id) to be returned
          trace("RemoveObject", "purge object " + objectPath + " rowid=" + rowId.ToString());
          _wom.CfgRep.DeleteUserTableRow(_connId, _wom._tableRoot, rowId);
        }
      }
    }

    public Zendelor.Configuration.Framework.ObjectHeader GetHeader()
    {
      checkState(ProviderState.DataAvailabe);
      return _readHeader.projectHeader;
    }

    public ReadOnlyCollection<string> GetItemList()
    {
      checkState(ProviderState.DataAvailabe);
      loadItemsIfNeeded();
      return new ReadOnlyCollection<string>(_readListItemIds);
    }

    public int GetItemSize(string itemId)
    {
      checkState(ProviderState.DataAvailabe);
      loadItemsIfNeeded();
      // An item name not in the loaded list throws instead of returning a default size.
      if (!_readListItems.ContainsKey(itemId))
        throw new InvalidOperationException("Data for an unknown item " + itemId + " requested");
      return _readListItems[itemId].Length;
    }

    public byte[] GetItemData(string itemId)
    {
      checkState(ProviderState.DataAvailabe);
      loadItemsIfNeeded();
      if (!_readListItems.ContainsKey(itemId))
        throw new InvalidOperationException("Data for an unknown item " + itemId + " requested");
      DataItem item = _readListItems[itemId];
      // The bytes are fetched from the server on every call; only names, lengths and row ids are
      // cached.
      byte[] buffer = (byte[])_wom.CfgRep.GetUserTableValue(_connId, _wom._tableData, item.RowId, "Data");
      
      return buffer;
    }

    /// <summary>
    /// Stores header - Containe storage strategy, data format, layout, etc.
    /// </summary>
    public void WriteHeader(Zendelor.Configuration.Framework.ObjectHeader projectHeader)
    {
      // Turns the framework header into the serialization header, binary-serializes it into the
      // root row's "Data" column and unlocks WriteItem. Unknown compression values map to Off, and
      // unknown strategies map to OneStorageContainerPerItem.
      checkState(ProviderState.CreateObject);
      Zendelor.Configuration.Serialization.Header hdr = new Zendelor.Configuration.Serialization.Header();
      Zendelor.Configuration.Serialization.ObjectHeader hdrProp = new Zendelor.Configuration.Serialization.ObjectHeader();
      hdrProp.managerFormat = projectHeader.managerFormat;
      hdrProp.managerFlags = projectHeader.managerFlags;
      hdrProp.customFormat = projectHeader.customFormat;
      hdrProp.customFlags = projectHeader.customFlags;
      switch (projectHeader.compressionSettings)
      {
        case CompressionSettings.On:
          hdrProp.compressionSettings = CompressionMode.On; break;
        case CompressionSettings.Off:
          hdrProp.compressionSettings = CompressionMode.Off; break;
        default:
          hdrProp.compressionSettings = CompressionMode.Off; break;
      }
      switch (projectHeader.storageStrategy)
      {
        case Zendelor.Configuration.Framework.PreferredStorageStrategy.OneContainerManyItems:
          hdrProp.storageStrategy = Zendelor.Configuration.Serialization.PreferredStorageStrategy.OneContainerManyItems; break;
        case Zendelor.Configuration.Framework.PreferredStorageStrategy.OneContainerOneItem:
          hdrProp.storageStrategy = Zendelor.Configuration.Serialization.PreferredStorageStrategy.OneContainerOneItem; break;
        case Zendelor.Configuration.Framework.PreferredStorageStrategy.OneStorageContainerPerItem:
          hdrProp.storageStrategy = Zendelor.Configuration.Serialization.PreferredStorageStrategy.OneStorageContainerPerItem; break;
        default:
          hdrProp.storageStrategy = Zendelor.Configuration.Serialization.PreferredStorageStrategy.OneStorageContainerPerItem; break;
      }
      // Stamps FormatVersion, the only version OpenObject accepts when reading back.
      hdr.providerFormat = FormatVersion;
      hdr.providerFlags = 0;
      hdr.projectHeader = hdrProp;

      BinaryFormatter binFormat = new BinaryFormatter();
      MemoryStream ms = new MemoryStream();
      binFormat.Serialize(ms, hdr);
      ms.Position = 0;

      // A new record for each header, so the duplicate check in WriteItem covers only the current
      // object.
      _writtenDataItems = new Dictionary<string, int>();

      _wom.CfgRep.SetUserTableValue(
         _connId,
         _wom._tableRoot,
         _objectRowId,
         "Data",
         ms.ToArray());
      _headerWritten = true;
    }

    /// <summary>
    /// Stores item in data container. 
    /// </summary>
    /// <returns>Length of the item's data that is stored in the container. If the item's data is compressed, then it's the length of the compressed data</returns>
    public int WriteItem(string itemId, byte[] itemData, int itemLength)
    {
      // Writing any item requires the CreateObject state and a header already written for this
      // object.
      checkState(ProviderState.CreateObject);
      if (!_headerWritten)
        throw new InvalidOperationException("Header must be written before storing the data items.");

      // Repeating an item name within one object throws.
      if (_writtenDataItems.ContainsKey(itemId))
        throw new Exception("Data item " + itemId + " already written");

      // Each item becomes one data-table row linked to the object through RootItemId;
      // loadItemsIfNeeded reads these rows back.
      _wom.CfgRep.AddUserTableRow(
        _connId,
        _wom._tableData,
        new object[] {   
          new object[] { "RootItemId", _objectRowId },
          new object[] { "Name", itemId },
          new object[] { "DataLength", itemLength },
          new object[] { "Data", itemData },
        });
      
      _writtenDataItems.Add(itemId, itemLength);
      // The whole array is stored, so the array length is returned: a 100-byte array with
      // itemLength 80 returns 100 and stores DataLength 80.
      return itemData.Length;
    }

    /// <summary>
    /// After writing, a row with a header is marked valid and a row without one is deleted, so no
    /// headerless object is left behind. After reading, only the row id and state are reset; the
    /// cached item lists stay until the next OpenObject.
    /// </summary>
    public void CloseObject()
    {
      checkState(ProviderState.CreateObject, ProviderState.DataAvailabe);
      if (_state == ProviderState.CreateObject)
      {
        if (_headerWritten)
        {
          _wom.CfgRep.SetUserTableValue(_connId, _wom._tableRoot, _objectRowId, "Valid", true);
        }
        else
        {
          _wom.CfgRep.DeleteUserTableRow(_connId, _wom._tableRoot, _objectRowId);
        }
      }
      _objectRowId = 0;
      _state = ProviderState.RepositoryRoot;
    }

    /// <summary>
    /// Releases the shared connection if one is open and puts the provider back to NotInitialized,
    /// so every other call fails its state check until a reconnect.
    /// </summary>
    public void CloseStorage()
    {
      safeTrace("CloseStorage");
      if (_connId > 0)
      {
        closeWomConnection();
      }
      _state = ProviderState.NotInitialized;
    }

    /// <summary>
    /// RefCount is shared with cloned providers; the server object is disposed only when the last
    /// user lets go. This provider drops its reference either way.
    /// </summary>
    private void closeWomConnection()
    {
      if(_wom!=null)
      {
        _wom.RefCount--;
        if (_wom.RefCount < 1)
        {
          _wom.Dispose();
        }
        _wom = null;
      }
    }

    /// <summary>
    /// Every public operation starts with a check like this one, so calling out of order throws
    /// InvalidOperationException instead of touching the wrong row.
    /// </summary>
    private void checkState(ProviderState expectedState)
    {
      if (expectedState != _state)
        throw new InvalidOperationException("Invalid state " + _state.ToString() + ", expected " + expectedState.ToString());
    }

    private void checkState(ProviderState expectedState1, ProviderState expectedState2)
    {
      if (expectedState1 != _state && expectedState2 != _state)
        throw new InvalidOperationException("Invalid state " + _state.ToString() + ", expected " + expectedState1.ToString() + " or " + expectedState2.ToString());
    }

    private void checkStateNot(ProviderState expectedState)
    {
      if (expectedState == _state)
        throw new InvalidOperationException("Unxepected state " + _state.ToString());
    }

    /// <summary>
    /// Module-internal traces.
    /// </summary>
    internal static void trace(string source)
    {
      safeTrace(source);
    }
 
    /// <summary>
    /// Module-internal traces.
    /// </summary>
    internal static void trace(string source, string message)
    {
      safeTrace(source, message);
    }

    /// <summary>
    /// Module-internal traces.
    /// </summary>
    internal static void trace(string source, string format, params object[] args)
    {
      // Formatting errors, such as a bad format string or a missing argument, are caught and
      // traced instead of being thrown to the caller.
      try
      {
        string message = string.Format(format, args);
        safeTrace(source, message);
      }
      catch (Exception ex)
      {
        safeTrace("trace", "exception occurs during logging: " + ex.ToString());
      }
    }

    /// <summary>
    /// Calls to this method are compiled only where DEBUG is defined. Trace.WriteLine inside it is
    /// kept because TRACE is defined at the top of this file.
    /// </summary>
    [Conditional("DEBUG")]
    internal static void traceDebug(string source, string message)
    {
      safeTrace(source, message);
      Trace.WriteLine(csLogPrefix + source + ": " + message);
   }
 
    [Conditional("DEBUG")]
    internal static void traceDebug(string source, string format, params object[] args)
    {
      try
      {
        string message = string.Format(format, args);
        safeTrace(source, message);
        Trace.WriteLine(csLogPrefix + source + ": " + message);
      }
      catch (Exception ex)
      {
        safeTrace("traceDebug", "exception occurs during logging: " + ex.ToString());
      }
    }

    internal static void safeTrace(string source)
    {
      // Sends the text through the Win32 OutputDebugString call, so it shows up in an attached
      // debugger or a debug-output viewer.
      PersistProviderWOM.OutputDebugString(csLogPrefix + source + Environment.NewLine);
    }

    internal static void safeTrace(string source, string message)
    {
      PersistProviderWOM.OutputDebugString(csLogPrefix + source + ": " + message + Environment.NewLine);
    }

    public void Dispose()
    {
      // Dispose of managed & unmanaged resources.
      Dispose(true);
      // Supress finalization.
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// The _disposed guard makes repeated calls harmless, so RefCount is never decremented twice by
    /// the same provider.
    /// </summary>
    protected void Dispose(bool disposing)
    {
      // Dispose of resources held by this instance.
      if (!_disposed)
      {
        safeTrace("Dispose", "disposing=" + disposing);
        if (this._connId > 0)
        {
          closeWomConnection();
        }
        _disposed = true;
        _state = ProviderState.NotInitialized;
      }
    }

    /// <summary>
    /// Restricts the types that may be read from a stored object header to the configuration types.
    /// </summary>
    private sealed class HeaderBinder : SerializationBinder
    {
      /// <summary>
      /// Assemblies of the header types; only types found in these assemblies can be bound.
      /// </summary>
      private static readonly Assembly[] KnownAssemblies = new Assembly[]
      {
        typeof(Header).Assembly,
        typeof(Zendelor.Configuration.Serialization.Header).Assembly,
        typeof(Zendelor.Configuration.Framework.ObjectHeader).Assembly,
      };

      /// <summary>
      /// The assembly name is ignored. The type name must start with "Zendelor.Configuration.",
      /// contain no generic, array, pointer, reference or assembly-qualifying characters, and
      /// resolve in a known assembly to a non-generic type with exactly that full name. Example:
      /// "Zendelor.Configuration.Serialization.Header" binds, while "System.Object" throws.
      /// </summary>
      public override Type BindToType(string assemblyName, string typeName)
      {
        if (typeName != null
          && typeName.StartsWith("Zendelor.Configuration.", StringComparison.Ordinal)
          && typeName.IndexOfAny(new char[] { '[', ']', ',', '*', '&' }) < 0)
        {
          foreach (Assembly assembly in KnownAssemblies)
          {
            Type type = assembly.GetType(typeName, false);
            if (type != null && !type.IsGenericType && string.Equals(type.FullName, typeName, StringComparison.Ordinal))
              return type;
          }
        }
        throw new SerializationException("Unexpected type " + typeName + " in object header");
      }
    }
  }

  /// <summary>
  /// One loaded item: its name, the DataLength recorded at write time, and its row id in the data
  /// table, which GetItemData uses to fetch the bytes.
  /// </summary>
  struct DataItem
  {
    public string Id;
    public int Length;
    public int RowId;
  }

}
