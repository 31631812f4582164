/*
 * Stores each configuration object as a directory that holds a catalog file and a data file, using
 * BinaryFormatter for the catalog. To write, CreateObject opens the catalog, WriteHeader puts the
 * header record first, and each WriteItem appends raw bytes to the data file plus a DataItem
 * record (id, offset, lengths) to the catalog. To read, OpenObject deserializes the header and
 * then every DataItem record into a lookup, and keeps the data file open so GetItemData can seek
 * to each stored offset. A single state field gates the calls: SetRepositoryRoot moves to
 * RepositoryIdle, CreateObject and OpenObject move to ObjectWriting or ObjectReading, and
 * CloseObject returns to RepositoryIdle. Deserialization is limited by CatalogBinder to the
 * catalog's own record types.
 */
using System;
using System.IO;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.Serialization;

using Ss = Zendelor.Configuration.Serialization;
using Cs = Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.ProviderXFS
{
    public class PersistProviderXFS : Cs.IPersistenceProvider, IDisposable
    {
        /// <summary>
        /// Writes the source tag, prefixed with the provider namespace, to the trace listeners; the
        /// overload below adds a colon and the message.
        /// </summary>
        internal void trace(string csSource) {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.ProviderXFS::" + csSource);
        }

        internal void trace(string csSource, string message) {
            System.Diagnostics.Trace.WriteLine("Zendelor.Configuration.ProviderXFS::" + csSource + ": " + message);
        }
        /// <summary>
        /// DeSerialization constructor
        /// </summary>
        PersistProviderXFS() {
            // Only logs where the assembly was loaded from; the state field keeps its default
            // value until SetRepositoryRoot or SetCachingMode runs.
            trace("ctor", "location=" + System.Reflection.Assembly.GetAssembly(typeof(PersistProviderXFS)).Location);
        }

        public PersistProviderXFS(params object[] providerArgs) {
            // The arguments are reported only by their runtime type in the trace; none of them is
            // stored.
            trace("ctor(providerArgs)", "location=" + System.Reflection.Assembly.GetAssembly(typeof(PersistProviderXFS)).Location
                + " providerArgs=" + (providerArgs == null ? "null" : providerArgs.GetType().ToString()));
        }
        #region Properties

        /// <summary>
        /// Name of the object
        /// </summary>
        public string Name { get { return "XFS"; } }

        /// <summary>
        /// Gets a value indicating whether multiple repositories are availble. 
        /// </summary>
        /// <value>
        /// <c>true</c> if multiple repositories are available; otherwise, <c>false</c>.
        /// </value>
        public bool MultipleRepositoryAvailable { get { return false; } }

        /// <summary>
        /// Gets the list of repositories.
        /// </summary>
        /// <returns>
        /// the list of repositories
        /// </returns>
        public ReadOnlyCollection<string> GetRepositoryList() {
            // Always throws; MultipleRepositoryAvailable is false, so there is no list to give.
            throw new InvalidOperationException("XFS provider: invalid call - only the single repository modell implemented.");
        }

        /// <summary>
        /// Sets the repositiory where the files are stored
        /// </summary>
        /// <param name="repositoryRoot">The repository root.</param>
        /// <remarks>
        /// Only for ProviderState.Initial state
        /// </remarks>
        public void SetRepositoryRoot(string repositoryRoot) {
            // The check rejects only ObjectWriting, so a call from any other state passes and
            // moves the provider to RepositoryIdle.
            checkStateNot(Cs.ProviderState.ObjectWriting);
            _repositoryRoot = repositoryRoot;
            _state = Cs.ProviderState.RepositoryIdle;
        }

        public void SetCachingMode(string repositoryRoot) {
            // Same effect as SetRepositoryRoot, but accepted only from Initial, for example once
            // more after CloseStorage.
            checkState(Cs.ProviderState.Initial);
            _repositoryRoot = repositoryRoot;
            _state = Cs.ProviderState.RepositoryIdle;
        }

        public Cs.ProviderState State { get { return _state; } }

        /// <summary>
        /// Gets a value indicating whether the repository is browsable
        /// </summary>
        /// <value>
        /// <c>true</c> if repository is browsable; otherwise, <c>false</c>.
        /// </value>
        public bool RepositoryBrowsable { get { return false; } }

        /// <summary>
        /// Gets the free space of the repository.
        /// </summary>
        /// <returns>the free space in bytes or negative value if not known</returns>
        public long GetFreeSpace()
        {
            // Takes the root of the repository path (C:\ for C:\data\repo) and reports the space
            // on that drive available to the current user.
            return new DriveInfo(Directory.GetDirectoryRoot(_repositoryRoot)).AvailableFreeSpace;
        }

        /// <summary>
        /// Determines whether the repository is writable.
        /// </summary>
        /// <returns><c>true</c> if the repository is writeable</returns>
        public bool IsWritable() {
            // Reports writable without checking the file system.
            return true;
        }

        /// <summary>
        /// Gets the list of the objects in the repository
        /// </summary>
        /// <returns>List of object in the repository</returns>
        public ReadOnlyCollection<string> GetObjectList() {
            // Always throws, matching RepositoryBrowsable returning false.
            throw new InvalidOperationException("XFS provider: the repository is not browsable.");
        }

        /// <summary>
        /// Gets the preferred storage strategy for the provider.
        /// </summary>
        /// <value>
        /// The storage strategy.
        /// </value>
        public Cs.PreferredStorageStrategy StorageStrategy {
            get { return Cs.PreferredStorageStrategy.InMemoryOptimize1; }
        }

        /// <summary>
        /// Gets the preferred item size to the 
        /// </summary>
        /// <returns>-1 if no preference, or preferred item size in bytes</returns>
        public int GetPreferredItemSize() {
            return -1;
        }

        /// <summary>
        /// Gets the maximum size of the item.
        /// </summary>
        /// <returns>-1 if no size restriction or the size of the maximum item</returns>
        public int GetMaxItemSize() {
            return -1;
        }
        #endregion

        #region Object handling

        /// <summary>
        /// Determines whether the object exits.
        /// </summary>
        /// <param name="objectPath">The object path.</param>
        /// <returns><c>true</c> if the object is exits</returns>
        public bool ObjectExists(string objectPath) {
            // objectPath is used as given and is not combined with the repository root.
            checkState(Cs.ProviderState.RepositoryIdle);
            if (objectPath == null)
                throw new System.ArgumentNullException("objectPath");

            if (string.IsNullOrEmpty(objectPath))
                throw new System.ArgumentException("object path may not be empty", "objectPath");

            if (!Directory.Exists(objectPath)) {
                return false;
            }

            // An object counts as present when its directory holds the catalog; the data file is
            // not required, because it is created only by the first WriteItem.
            return File.Exists(System.IO.Path.Combine(objectPath, CatalogFileName));
        }

        public int GetObjectSize(string objectPath) {
            checkState(Cs.ProviderState.RepositoryIdle);

            // Returns -1 when the directory or catalog is missing; otherwise it adds the two file
            // lengths, e.g. a 300-byte catalog and a 5000-byte data file give 5300.
            if (!Directory.Exists(objectPath)) {
                return -1;
            }

            if (!File.Exists(System.IO.Path.Combine(objectPath, CatalogFileName)))
                return -1;

            long size = new FileInfo(System.IO.Path.Combine(objectPath, CatalogFileName)).Length;
            if (File.Exists(System.IO.Path.Combine(objectPath, DataFileName)))
                size += new FileInfo(System.IO.Path.Combine(objectPath, DataFileName)).Length;

            return (int)size;
        }

        public void CreateObject(string objectPath) {
            checkState(Cs.ProviderState.RepositoryIdle);

            // Creates the directory if needed; FileMode.Create below truncates any earlier
            // catalog, while the data file is opened later, by the first WriteItem.
            if (!Directory.Exists(objectPath))
            {
                Directory.CreateDirectory(objectPath);
            }
            _rootDirExists = true;

            // Records whether a catalog existed before it is overwritten.
            _rootItemExists = File.Exists(System.IO.Path.Combine(objectPath, CatalogFileName));
            
            _writeHeaderStream = new FileStream(System.IO.Path.Combine(objectPath, CatalogFileName), FileMode.Create, FileAccess.Write);
            // A new dictionary for each object, used by WriteItem to reject a repeated id.
            _writtenDataItems = new Dictionary<string, DataItem>();
            _objectPath = objectPath;

            _state = Cs.ProviderState.ObjectWriting;
            // Cleared so that this object also needs WriteHeader before any WriteItem.
            _headerWritten = false;
            _dataItemsExists = false;
        }

        public int OpenObject(string objectPath) {
            // msg names the type being deserialized and lastgood the last item read; both feed the
            // message built when a SerializationException is caught.
            string msg = null;
            string lastgood = null;

            try {
                checkState(Cs.ProviderState.RepositoryIdle);

                if (objectPath == null)
                    throw new System.ArgumentNullException("objectPath");

                if (string.IsNullOrEmpty(objectPath))
                    throw new System.ArgumentException("object path may not be empty", "objectPath");

                if (!Directory.Exists(objectPath)) {
                    throw new System.IO.IOException("Object directory " + objectPath + " doesn't exist ");
                }

                if (!File.Exists(System.IO.Path.Combine(objectPath, CatalogFileName))) {
                    throw new System.IO.IOException("Object catalog file " + System.IO.Path.Combine(objectPath, CatalogFileName) + " doesn't exist ");
                }

                _readHeaderStream = new FileStream(System.IO.Path.Combine(objectPath, CatalogFileName), FileMode.Open, FileAccess.Read);

                _objectPath = objectPath;
                _rootDirExists = true;
                _rootItemExists = true;

                //read the header

                BinaryFormatter bf = new BinaryFormatter();
                // The binder restricts which types the catalog may name; any other type fails with
                // a SerializationException.
                bf.Binder = new CatalogBinder();


                msg = "type Object";
                object obj = bf.Deserialize(_readHeaderStream);
                msg = null;

                // A header written by WriteHeader is copied field by field; any other object is
                // unboxed as the older Header struct, which throws InvalidCastException if it is
                // neither.
                if (obj is Ss.Header) {
                    Ss.Header h = (Ss.Header)obj;
                    _readHeader = new Header();
                    _readHeader.providerFormat = h.providerFormat;
                    _readHeader.providerFlags = h.providerFlags;
                    _readHeader.projectHeader = new Cs.ObjectHeader(h.projectHeader);
                }
                else {
                    trace("OpenObject", "fall back to old serialization");
                    msg = "type " + typeof(Header).ToString();
                    _readHeader = (Header)obj;
                    msg = null;
                }

                // Only format 1 is accepted, the value WriteHeader stores.
                if (_readHeader.providerFormat != FormatVersion) {
                    throw new System.IO.InvalidDataException("Unknown format " + _readHeader.providerFormat + ", expected " + FormatVersion);
                }

                _readListItems = new Dictionary<string, DataItem>();
                _readListItemIds = new Collection<string>();
                // Reads DataItem records until fewer than two bytes remain; each Deserialize call
                // moves the position past one record.
                while (_readHeaderStream.Position < _readHeaderStream.Length - 1) {
                    msg = "type " + typeof(DataItem).ToString();
                    DataItem item = (DataItem)bf.Deserialize(_readHeaderStream);
                    msg = null;

                    lastgood = "last good item was " + item.Id;

                    // A repeated id makes the whole open fail.
                    if (_readListItems.ContainsKey(item.Id)) {
                        throw new System.IO.InvalidDataException("Duplicated item " + item.Id + " found in ...");
                    }

                    _readListItems.Add(item.Id, item);
                    // The dictionary serves lookups by id, and the collection keeps the catalog's
                    // order for GetItemList.
                    _readListItemIds.Add(item.Id);
                }

                // The catalog is closed once fully read, so only the data stream stays open while
                // reading.
                _readHeaderStream.Dispose();
                _readHeaderStream = null;

                // No data file exists when no item was written, in which case the data stream
                // stays null.
                _dataItemsExists = File.Exists(System.IO.Path.Combine(objectPath, DataFileName));
                if (_dataItemsExists) {
                    _readDataStream = new FileStream(System.IO.Path.Combine(objectPath, DataFileName), FileMode.Open, FileAccess.Read);
                }
                // The state changes only after the whole catalog has been read.
                _state = Cs.ProviderState.ObjectReading;
                return 0;
            }
            catch (SerializationException se) {
                // Adds context to the error, e.g. "SerializationException on item 'type
                // ...DataItem'", the last good id and the path; other exceptions pass through
                // unchanged.
                throw new SerializationException("SerializationException on item '" + msg + "'" + (string.IsNullOrEmpty(lastgood) ? "" : System.Environment.NewLine + " " + lastgood) + (string.IsNullOrEmpty(objectPath) ? "" : System.Environment.NewLine + " objectPath='" + objectPath + "'") + System.Environment.NewLine + " inner exception was " + se.ToString(), se);
            }
        }

        /// <summary>
        /// While writing, this becomes true after the first WriteItem; while reading, it tells
        /// whether the data file exists.
        /// </summary>
        public bool ItemsExist() {
            checkState(Cs.ProviderState.ObjectReading, Cs.ProviderState.ObjectWriting);
            if (!_rootDirExists) {
                return false;
            }
            return _dataItemsExists;
        }

        public Cs.ObjectHeader GetHeader() {
            checkState(Cs.ProviderState.ObjectReading);
            return _readHeader.projectHeader;
        }
        #endregion;

        #region Item handling
        public ReadOnlyCollection<string> GetItemList() {
            checkState(Cs.ProviderState.ObjectReading);
            // Wraps the live id list read from the catalog, in its stored order.
            return new ReadOnlyCollection<string>(_readListItemIds);
        }

        public int GetItemSize(string itemId) {
            checkState(Cs.ProviderState.ObjectReading);
            if (!_readListItems.ContainsKey(itemId)) {
                throw new InvalidOperationException("Data for an unknown item " + itemId + " requested");
            }
            // Returns the length the caller passed to WriteItem, not the number of bytes stored.
            return _readListItems[itemId].Length;
        }

        public byte[] GetItemData(string itemId) {
            checkState(Cs.ProviderState.ObjectReading);
            if (!_readListItems.ContainsKey(itemId)) {
                throw new InvalidOperationException("Data for an unknown item " + itemId + " requested");
            }

            DataItem di = _readListItems[itemId];
            // Seeks only when needed: reading items in the order they were written needs no seek,
            // since each item starts where the previous one ended.
            if (_readDataStream.Position != di.StoragePosition) {
                _readDataStream.Seek(di.StoragePosition, System.IO.SeekOrigin.Begin);
            }

            // The reader is not disposed, because disposing it would also close the shared data
            // stream; StorageLength bytes are read, fewer if the file ends early.
            BinaryReader br = new BinaryReader(_readDataStream);
            return br.ReadBytes(di.StorageLength);
        }

        /// <summary>
        /// Converts the framework header into the serialization-layer header and writes it as the
        /// first catalog record, which OpenObject reads first.
        /// </summary>
        public void WriteHeader(Framework.ObjectHeader projectHeader) {
            checkState(Cs.ProviderState.ObjectWriting);
            Ss.Header xh = new Ss.Header();
            Ss.ObjectHeader oh;

            oh = new Ss.ObjectHeader();
            oh.managerFormat = projectHeader.managerFormat;
            oh.managerFlags = projectHeader.managerFlags;
            oh.customFormat = projectHeader.customFormat;
            oh.customFlags = projectHeader.customFlags;

            // Any compression setting other than the two listed is stored as Unspecified.
            switch (projectHeader.compressionSettings) {
                case Cs.CompressionSettings.NoCompression:
                    oh.compressionSettings = Ss.CompressionMode.NoCompression;
                    break;
                case Cs.CompressionSettings.Unspecified:
                    oh.compressionSettings = Ss.CompressionMode.Unspecified;
                    break;
                default:
                    oh.compressionSettings = Ss.CompressionMode.Unspecified;
                    break;
            }

            // Any strategy other than the three listed is stored as SeekableStream.
            switch (projectHeader.storageStrategy) {
                case Cs.PreferredStorageStrategy.InMemory:
                    oh.storageStrategy = Ss.PreferredStorageStrategy.InMemory;
                    break;
                case Cs.PreferredStorageStrategy.InMemoryOptimize1:
                    oh.storageStrategy = Ss.PreferredStorageStrategy.InMemoryOptimize1;
                    break;
                case Cs.PreferredStorageStrategy.SeekableStream:
                    oh.storageStrategy = Ss.PreferredStorageStrategy.SeekableStream;
                    break;
                default:
                    oh.storageStrategy = Ss.PreferredStorageStrategy.SeekableStream;
                    break;
            }

            // The provider fields are fixed: format 1 and flags 0.
            xh.providerFormat = FormatVersion;
            xh.providerFlags = 0;
            xh.projectHeader = oh;

            BinaryFormatter bf = new BinaryFormatter();
            bf.Serialize(_writeHeaderStream, xh);
            // Lets WriteItem proceed for this object.
            _headerWritten = true;
        }

        public int WriteItem(string itemId, byte[] itemData, int itemLength) {
            checkState(Cs.ProviderState.ObjectWriting);
            if (!_headerWritten)
                throw new InvalidOperationException("Header must be written before storing the data items.");

            // Ids must be unique within one object, matching the duplicate check in OpenObject.
            if (_writtenDataItems.ContainsKey(itemId)) {
                throw new InvalidOperationException("Data item " + itemId + " already written");
            }

            // The data file is created on the first item only, and FileMode.Create truncates an
            // existing one.
            if (_writeDataStream == null) {
                _writeDataStream = new FileStream(System.IO.Path.Combine(_objectPath, DataFileName),
                    FileMode.Create, FileAccess.Write);
            }

            int position = (int)_writeDataStream.Position;
            // The whole array is stored, not just itemLength bytes, so a 4096-byte buffer with
            // itemLength 100 stores 4096 bytes and records Length 100.
            _writeDataStream.Write(itemData, 0, itemData.Length);

            DataItem di = new DataItem();
            di.Id = itemId;
            di.StoragePosition = position;
            di.Length = itemLength;
            // The stream's advance gives the stored size: from 0 to 500 gives 500, and the next
            // item starts at 500.
            di.StorageLength = (int)_writeDataStream.Position - position;

            BinaryFormatter bf = new BinaryFormatter();
            // Each record follows the header in the catalog, in the same order as the bytes in the
            // data file.
            bf.Serialize(_writeHeaderStream, di);

            _writtenDataItems.Add(itemId, di);
            _dataItemsExists = true;
            return di.StorageLength;
        }
        #endregion

        #region State handling
        public void CloseObject() {
            // Allowed only while an object is open for reading or writing.
            checkState(Cs.ProviderState.ObjectWriting, Cs.ProviderState.ObjectReading);
            cleanup();
        }

        /// <summary>
        /// Cleanup object from opening
        /// </summary>
        public void cleanup() {
            // Closes every open stream and returns to RepositoryIdle whatever the previous state,
            // which is why RemoveObject and CloseStorage can call it from any state.
            _rootItemExists = false;
            _dataItemsExists = false;

            if (_writeDataStream != null) {
                _writeDataStream.Close();
                _writeDataStream = null;
            }

            if (_writeHeaderStream != null) {
                _writeHeaderStream.Close();
                _writeHeaderStream = null;
            }

            if (_readDataStream != null) {
                _readDataStream.Close();
                _readDataStream = null;
            }

            if (_readHeaderStream != null) {
                _readHeaderStream.Close();
                _readHeaderStream = null;
            }

            _state = Cs.ProviderState.RepositoryIdle;
        }

        public void RemoveObject(string objectPath) {
            // No state check: any open object is closed first so its files can be deleted; the
            // directory itself is left in place.
            cleanup();
            _state = Cs.ProviderState.RepositoryIdle;

            string fn = System.IO.Path.Combine(objectPath, CatalogFileName);
            if (File.Exists(fn)) {
                File.Delete(fn);
            }

            fn = System.IO.Path.Combine(objectPath, DataFileName);
            if (File.Exists(fn)) {
                File.Delete(fn);
            }
        }

        public void CloseStorage() {
            trace("CloseStorage");
            // Returns to Initial, so SetRepositoryRoot or SetCachingMode must run before any
            // further object call.
            cleanup();
            _state = Cs.ProviderState.Initial;
        }

        private void checkState(Cs.ProviderState expectedState) {
            // Used as a guard at the start of most public calls; it throws on a mismatch and never
            // changes the state.
            if (expectedState != _state) {
                throw new InvalidOperationException("Invalid state " + _state + ", expected " + expectedState);
            }
        }

        private void checkState(Cs.ProviderState expectedState1, Cs.ProviderState expectedState2) {
            // Passes when the state matches either expected value.
            if (expectedState1 != _state && expectedState2 != _state) {
                throw new InvalidOperationException("Invalid state " + _state + ", expected " + expectedState1 + " or " + expectedState2);
            }
        }

        private void checkStateNot(Cs.ProviderState expectedState) {
            // The reverse check: throws only when the state equals the given value.
            if (expectedState == _state) {
                throw new InvalidOperationException("Unxepected state " + _state);
            }
        }
        #endregion

        #region State variables

        /// <summary>
        /// Each object directory holds one file of each name; FormatVersion is written to and
        /// required from every catalog.
        /// </summary>
        private const string CatalogFileName = "root.xcc";
        private const string DataFileName = "data";
        private const int FormatVersion = 1;

        /// <summary>
        /// Read in the shown code only by GetFreeSpace.
        /// </summary>
        private string _repositoryRoot;

        /// <summary>
        /// Set by CreateObject and OpenObject; WriteItem combines it with the data file name.
        /// </summary>
        private string _objectPath;
        private Cs.ProviderState _state;
        /// <summary>
        /// Read by ItemsExist, which returns false while it is unset.
        /// </summary>
        private bool _rootDirExists;
        private bool _rootItemExists;
        private bool _dataItemsExists;

        #region Read state
        // read variables
        private Header _readHeader;
        private Dictionary<string, DataItem> _readListItems;
        private Collection<string> _readListItemIds;
        private FileStream _readHeaderStream;
        private FileStream _readDataStream;
        #endregion

        #region Write state
        // write state variables
        private Dictionary<string, DataItem> _writtenDataItems;
        /// <summary>
        /// Gates WriteItem until WriteHeader has run for the current object.
        /// </summary>
        private bool _headerWritten;

        // these are required for writting
        private FileStream _writeHeaderStream;
        /// <summary>
        /// Opened lazily by the first WriteItem and closed by cleanup.
        /// </summary>
        private FileStream _writeDataStream;
        #endregion

        /// <summary>
        /// Keeps a second Dispose call from running CloseStorage again.
        /// </summary>
        private bool _disposed;
        #endregion

        #region IDisposable Members

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        ///     Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing">
        ///     <c>true</c> to release both managed and unmanaged resources; 
        ///     <c>false</c> to release only unmanaged resources.
        /// </param>
        protected void Dispose(bool disposing) {
            if (!_disposed) {
                if (disposing) {
                    // Streams are closed only on an explicit Dispose; the false path, for callers
                    // that pass it, only marks the object disposed.
                    CloseStorage();
                }
                _disposed = true;
            }
        }

        #endregion
    }


    /// <summary>
    /// One catalog record for each item: Length is the caller's reported length, StorageLength the
    /// bytes held in the data file, and StoragePosition their byte offset there.
    /// </summary>
    [Serializable]
    struct DataItem
    {
        public string Id;
        public int Length;
        public int StorageLength;
        public int StoragePosition;
    }

    /// <summary>
    /// Admits only the types that WriteHeader and WriteItem store in a catalog, and the older Header.
    /// </summary>
    sealed class CatalogBinder : SerializationBinder
    {
        /// <summary>
        /// The serialization-layer and framework types cover both header forms that OpenObject
        /// accepts, together with their nested header and enum types.
        /// </summary>
        static readonly Type[] _types = { typeof(Ss.Header), typeof(Ss.ObjectHeader), typeof(Ss.CompressionMode), typeof(Ss.PreferredStorageStrategy),
            typeof(Header), typeof(Cs.ObjectHeader), typeof(Cs.CompressionSettings), typeof(Cs.PreferredStorageStrategy), typeof(DataItem) };

        /// <summary>
        /// Matches on the full type name alone and ignores the assembly name; an unmatched name
        /// throws, and OpenObject wraps that error with its item context.
        /// </summary>
        public override Type BindToType(string assemblyName, string typeName) {
            foreach (Type t in _types) {
                if (t.FullName == typeName)
                    return t;
            }
            throw new SerializationException("Type " + typeName + " is not allowed in an object catalog");
        }
    }
}
