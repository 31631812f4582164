/*
 * Manages configuration storage by loading a named persistence provider through reflection and
 * routing project and item operations to it. A caller opens storage, which builds one local
 * provider, then sets the repository root. Each project opened or created afterwards gets its own
 * provider instance, which receives the local provider as its parent and is tracked by its path in
 * a handle table until closed. Item data is GZip-compressed on write according to the project
 * header and decompressed on read, and serialized objects are limited to a small set of types.
 * With the "FSCACHE::WOM" provider, each opened project is copied into a local cache directory
 * that item data reads prefer, and old cache directories are purged.
 */
#define TRACE

using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Reflection;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.XClassify
{
	[ComVisible(false)]
	public class CManager : IStorageManager, IDisposable 
	{
		/// <summary>
		/// Stored in every header written through WriteHeader and compared with the header of each
		/// project opened or transferred; a mismatch rejects the object.
		/// </summary>
		private const int ManagerFormatVersion = 1;

		/// <summary>
		/// Prefix for every debug string written by safeTrace and for Trace.WriteLine output, so
		/// messages from this class can be told apart.
		/// </summary>
		private const string csLogPrefix = "Zendelor.Configuration.CManager::";

		/// <summary>
		/// Native debug-output call used directly by safeTrace, so messages reach an attached
		/// debugger or debug viewer regardless of the configured trace listeners.
		/// </summary>
		[DllImport("kernel32.dll", EntryPoint="OutputDebugString")]
		private static extern void OutputDebugString(string lpOutputString);

		// access current provider list
		public static ReadOnlyCollection<string> GetAvailableProviderList()
		{
			// A new collection is built on each call; the three names are exactly the cases
			// createProvider accepts, and any other name there throws ArgumentException.
			Collection<string> providers = new Collection<string>();
			providers.Add("XFS");
			providers.Add("WOM");
			providers.Add("FSCACHE::WOM");
			return new ReadOnlyCollection<string>(providers);
		}

		//---------------------------------------------------------------------
		// Instance variables for assembly and object caches
		//---------------------------------------------------------------------
		private Dictionary<string, Assembly> _dcAssemblyCache = new Dictionary<string, Assembly>();
		/// <summary>
		/// Assemblies keyed by full display name, next to the cache above that is keyed by simple
		/// name; getAssembly and ResolveAssembly's scan both fill it, so later resolve events for
		/// the same full name skip the scan.
		/// </summary>
		private Dictionary<string, Assembly> _dcAssemblyCacheFN = new Dictionary<string, Assembly>();
		/// <summary>
		/// Open project handles keyed by object path; the path string is also the object id
		/// returned to callers. openStorage replaces it with an empty table and CloseStorage sets
		/// it to null.
		/// </summary>
		private Dictionary<string, ConfigObjectHandle> _dcObjects = new Dictionary<string, ConfigObjectHandle>();

		private string _providerAssemblyLocation;
		private string _providerName;
		/// <summary>
		/// Kept after openStorage because every per-project provider created later is built from
		/// these same arguments plus a parent entry.
		/// </summary>
		private object[] _providerArgs;
		/// <summary>
		/// Provider created by OpenStorage; it serves repository queries, transfers and purges, and
		/// is passed to each per-project provider as "XCFG:ParentProvider".
		/// </summary>
		private IPersistenceProvider _localProvider;

		private string _repositoryRoot;
		/// <summary>
		/// True after createProvider has handled "FSCACHE::WOM"; it is already set by the
		/// OpenStorage call, so CreateProject is refused for that provider from the start.
		/// </summary>
		private bool _usingCacheProvider;

		/// <summary>
		/// Parent cache directory taken from the "FSCACHE::Location" argument; _cacheRoot below is
		/// this directory joined with a sanitized repository root.
		/// </summary>
		private string _cacheRootPar;
		private string _cacheRoot;

		//*********************************************************************
		//
		// CManager constructors
		//
		//*********************************************************************
		public CManager()
		{
			// Both lines only write debug output; the format overload of trace catches formatting
			// errors, so construction cannot fail here.
			trace(".ctor", "assembly={0} fullname={1}", GetType().Assembly.Location, GetType().Assembly.FullName);
			trace(".ctor", "AppDomain Name={0} Id={1} IsDefault={2} RelativeSearchPath={3} BaseDirectory={4}", AppDomain.CurrentDomain.FriendlyName, AppDomain.CurrentDomain.Id, AppDomain.CurrentDomain.IsDefaultAppDomain(), AppDomain.CurrentDomain.RelativeSearchPath, AppDomain.CurrentDomain.BaseDirectory);
		}

		//*********************************************************************
		//
		// set provider location
		//
		//*********************************************************************

		public void HookAssemblyResolve()
		{
			// Defaults the provider location to the directory holding this assembly, so provider
			// DLLs placed next to it are found.
			HookAssemblyResolve(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));
		}

		public void HookAssemblyResolve(string assemblyLocation)
		{
			ProviderAssemblyLocation = assemblyLocation;
			// From here on, assembly loads that the runtime cannot resolve are passed to
			// ResolveAssembly; Dispose removes the handler only while _assemblyResolveHooked is
			// set.
			AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);
			_assemblyResolveHooked = true;
		}

		private Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
		{
			// When ResolveAssembly finds no match it returns null, which tells the runtime the
			// load remains unresolved.
			return ResolveAssembly(args.Name);
		}

		private bool _assemblyResolveHooked;

		internal string ProviderAssemblyLocation
		{
			get { return _providerAssemblyLocation; }
			set { _providerAssemblyLocation = value; }
		}

		//*********************************************************************
		//
		// methods to open and close persistent storage system
		//
		//*********************************************************************
		public IPersistenceProvider OpenStorage(string Provider, params object[] providerArgs)
		{
			// The returned provider is the same one kept in _localProvider and exposed by
			// Provider; SetRepositoryRoot must still be called before any project operation.
			openStorage(Provider, providerArgs);
			return _localProvider;
		}

		internal void openStorage(string Provider, object[] providerArgs)
		{
			// A fresh table also makes the manager usable again after CloseStorage has set it to
			// null.
			_dcObjects = new Dictionary<string, ConfigObjectHandle>();	// reset objects list

			_providerName = Provider;
			_providerArgs = providerArgs;
			// Must run before createProvider, because it may set _providerAssemblyLocation, which
			// decides where getAssembly loads the provider DLL from, and _cacheRootPar.
			processArgs();
			IPersistenceProvider cacheProvider;
			// Local mode: the cache provider output stays null and is discarded, and no repository
			// root is required yet.
			createProvider(out _localProvider, out cacheProvider, true);
		}

		private void createProvider(out IPersistenceProvider provider, out IPersistenceProvider cacheProvider, bool localProvider)
		{
			provider = null;
			cacheProvider = null;
			 // Reset on each call so the flag reflects the provider name handled by the latest
			 // call.
			 _usingCacheProvider = false;

			object[] realArgs = null;
			if (localProvider) {
				// prepare arglist 
				if (_providerArgs != null) {
					// Wrapped in a one-element array so the provider constructor receives the
					// whole argument list as a single object[] parameter rather than as separate
					// arguments.
					realArgs = new object[] { _providerArgs };
				}
			} else {
				// real provider, add parent provider
				if (_providerArgs != null) {
					// extend args array to make room for second node
					object[] extendedArgs = new object[_providerArgs.Length + 1];
					Array.ConstrainedCopy(_providerArgs, 0, extendedArgs, 0, _providerArgs.Length);
					// Appends one more pair in the same two-element form processArgs reads, e.g.
					// {{"FSCACHE::Location","C:\c"}} becomes
					// {{"FSCACHE::Location","C:\c"},{"XCFG:ParentProvider",local}}, which is then
					// wrapped as a single constructor argument.
					extendedArgs[_providerArgs.Length] = new object[] { "XCFG:ParentProvider", _localProvider };

					realArgs = new object[] { extendedArgs };
				} else {
					// make args array to contain: _parentprovider
					realArgs = new object[] { new object[] { "XCFG:ParentProvider", _localProvider } };
				}
			}

			switch (_providerName) {
				case "XFS" :
					provider = createProviderInstance("XFS", realArgs);
					break;
					
				case "WOM" :
					provider = createProviderInstance("WOM", realArgs);
					break;
					
				case "FSCACHE::WOM" :
					provider = createProviderInstance("WOM", realArgs);
					if (!localProvider) {
						// The cache side is always an XFS provider and is built only for
						// per-project providers; in local mode the flag below is still set.
						cacheProvider = createProviderInstance("XFS", _providerArgs);
					}
					_usingCacheProvider = true;
					break;

				default :
					throw new ArgumentException("Unknown persistence provider " + _providerName);
			}

			// now init cache provider, if present
			if (!localProvider) {
				// Per-project providers need the root because it is applied to the new provider
				// and is also used to name the cache directory.
				if (String.IsNullOrEmpty(_repositoryRoot)) {
					throw new InvalidOperationException("repositoryRoot must be set before opening");
				}
				provider.SetRepositoryRoot(_repositoryRoot);
				if (_usingCacheProvider) {
					if (String.IsNullOrEmpty(_cacheRootPar)) {
						throw new ArgumentException("Cache directory must be specified");
					}
					// Example: cache location "C:\cache" and repository root "D:\repo" give
					// "D_\repo" after ':' is replaced, so the result is "C:\cache\D_\repo".
					// Trimming leading slashes keeps Path.Combine from discarding the first part
					// for a root such as "\\server\repo".
					_cacheRoot = Path.Combine(_cacheRootPar, _repositoryRoot.Replace(':', '_').TrimStart('\\', '/'));
					if (!Directory.Exists(_cacheRoot)) {
						Directory.CreateDirectory(_cacheRoot);
					}
					// SetCachingMode receives the per-repository directory, so caches of different
					// repositories stay apart.
					cacheProvider.SetCachingMode(_cacheRoot);
				}
			}
		}

		private IPersistenceProvider createProviderInstance(string providerName, object[] realArgs)
		{
			try {
				// determine real assembly to use
				string assemblyName;
				string typeName;
				// Any name other than "WOM" maps to the XFS assembly and type.
				if (providerName == "WOM") {
					assemblyName = "ProviderWOM";
					typeName = "Zendelor.Configuration.ProviderWOM.PersistProviderWOM";
				} else {
					assemblyName = "ProviderXFS";
					typeName = "Zendelor.Configuration.ProviderXFS.PersistProviderXFS";
				}

				Assembly providerAssembly = getAssembly(assemblyName);
				// Assembly.CreateInstance returns null when the type is not found, and the as-cast
				// yields null when the instance does not implement IPersistenceProvider, so
				// callers can receive null here.
				object providerObj = providerAssembly.CreateInstance(typeName, false, BindingFlags.Default, null, realArgs, null, null);
				return providerObj as IPersistenceProvider;
			}
			catch (Exception e) {
				// rethrowException always throws a wrapping ApplicationException; the bare throw
				// that follows only satisfies the compiler's return-path check.
				rethrowException("createProviderInstance", e);
				throw;
			}
		}

		internal Assembly ResolveAssembly(string assemblyName)
		{
			Assembly providerAssembly = null;

			// Cache lookups come first, because getAssembly registers provider assemblies under
			// both their simple and their full name.
			if (_dcAssemblyCache.ContainsKey(assemblyName)) {
				providerAssembly = _dcAssemblyCache[assemblyName];
			} else if (_dcAssemblyCacheFN.ContainsKey(assemblyName)) {
				providerAssembly = _dcAssemblyCacheFN[assemblyName];
			} else {
				// Scans only the assemblies already loaded in the domain; nothing is loaded from
				// disk here.
				Assembly[] assembs = AppDomain.CurrentDomain.GetAssemblies();
				foreach (Assembly a in assembs) {
					if (a.FullName == assemblyName) {
						if (!_dcAssemblyCacheFN.ContainsKey(a.FullName)) {
							_dcAssemblyCacheFN.Add(a.FullName, a);
						}
						providerAssembly = a;
						break;
					} else if (
						(a.FullName.StartsWith("Framework, ") && assemblyName.StartsWith("Framework, "))
						|| (a.FullName.StartsWith("ProviderXFS, ") && assemblyName.StartsWith("ProviderXFS, "))
						|| (a.FullName.StartsWith("ProviderWOM, ") && assemblyName.StartsWith("ProviderWOM, "))
						) {
						// Reached when the simple names Framework, ProviderXFS or ProviderWOM
						// match but the full names differ, e.g. a request for another version. The
						// loaded assembly is returned in its place and cached under its own full
						// name, not under the requested one.
						if (!_dcAssemblyCacheFN.ContainsKey(a.FullName)) {
							_dcAssemblyCacheFN.Add(a.FullName, a);
						}
						providerAssembly = a;
						break;
					}
				}

			}
			// Null when nothing matched.
			return providerAssembly;
		}

		private Assembly getAssembly(string assemblyName)
		{
			try {
				Assembly providerAssembly;
				if (_dcAssemblyCache.ContainsKey(assemblyName)) {
					providerAssembly = _dcAssemblyCache[assemblyName];
				} else {
					if (String.IsNullOrEmpty(_providerAssemblyLocation)) {
						// With no location set, the runtime's normal probing looks for the
						// assembly by its simple name.
						providerAssembly = Assembly.Load(assemblyName);
					} else {
						// Location "C:\prov" and name "ProviderWOM" give
						// "C:\prov\ProviderWOM.dll".
						string locType = Path.Combine(_providerAssemblyLocation, assemblyName + ".dll");
						providerAssembly = Assembly.LoadFrom(locType);
						AppDomain.CurrentDomain.Load(providerAssembly.GetName());
					}
					// Keyed by the simple name passed in, so the next call with the same name
					// skips loading; the ContainsKey check above keeps Add from meeting a
					// duplicate key.
					_dcAssemblyCache.Add(assemblyName, providerAssembly);
					if (!_dcAssemblyCacheFN.ContainsKey(providerAssembly.FullName)) {
						_dcAssemblyCacheFN.Add(providerAssembly.FullName, providerAssembly);
					}

				}
				return providerAssembly;
			}
			catch(Exception e) {
				rethrowException("getAssembly", e);
				throw;
			}
		}

		private void processArgs()
		{
			// Null or empty arguments leave the location, the cache directory and the other
			// settings as they were.
			if (_providerArgs == null || _providerArgs.Length == 0) {
				return;
			}

			try {
				foreach (object o in _providerArgs) {
					// Only entries whose type is exactly object[] are considered; any other entry
					// is skipped.
					if (o != null && o.GetType() == typeof(object[])) {
						object[] arg = (object[])o;
						// Each option is a two-element {name, value} pair with a string name;
						// pairs with unknown names are ignored, and a null name throws and is
						// wrapped below.
						if (arg.Length == 2 && arg[0].GetType()==typeof(string)) {
							switch ((string)arg[0]) {
								case "CM::_testarg": {
									// Only the value's type is checked; the option has no other
									// effect.
									if (arg[1].GetType() != typeof(string)) {
										throw new ArgumentException("Expecting a string as the value for WCM::_testarg, got " + arg[1].GetType().ToString());
									}
									break;
								}
								case "CM::ProviderAssemblyLocation": {
									if (arg[1].GetType() == typeof(string)) {
										// Overrides any location set earlier through
										// HookAssemblyResolve.
										_providerAssemblyLocation = arg[1] as string;
									} else {
										throw new ArgumentException("Expecting a string as the value for CM::ProviderAssemblyLocation, got " + arg[1].GetType().ToString());
									}
									break;
								}
								case "FSCACHE::Location": {
									if (arg[1].GetType() == typeof(string)) {
										_cacheRootPar = (string)arg[1];
										Guard.DirectoryCanBeDeleted(_cacheRootPar);
									} else {
										throw new ArgumentException("Expecting a string as value for FSCACHE::Location, got " + arg[1].GetType().ToString());
									}
									break;
								}
							}
						}
					}
				}
			}
			catch(Exception e) {
				// Any failure, including ArgumentException for a bad value, leaves as an
				// ApplicationException with the original as its inner exception.
				rethrowException("processArgs", e);
				throw;
			}
		}

		//----------------------------------------------------------------------
		// close storage
		//----------------------------------------------------------------------

		public void CloseStorage()
		{
			trace("CloseStorage");
			// close and remove any open projects
			if (_dcObjects != null) {
				Trace.WriteLine("CManager::CloseStorage: destroy object cache");
				foreach (ConfigObjectHandle oh in _dcObjects.Values) {
					oh.Cleanup();
				}
				_dcObjects.Clear();
				// Null afterwards, so OpenProject, CreateProject and handle lookups fail until
				// openStorage installs a new table.
				_dcObjects = null;
			}

			// close storage
			if (_localProvider != null) {
				Trace.WriteLine("CManager::CloseStorage: destroy local provider");
				// Closed, then disposed, then set to null so that a second call skips this block.
				_localProvider.CloseStorage();
				_localProvider.Dispose();
				_localProvider = null;
			}
		}

		public IPersistenceProvider Provider { get { return _localProvider; } }

		//*
		//* repository
		//*
		public bool MultipleRepositoryAvailable	{
			get {
				// Returns false rather than throwing while storage is not open.
				if (_localProvider == null) {
					return false;
				} else {
					return _localProvider.MultipleRepositoryAvailable;
				}
			}
		}

		public ReadOnlyCollection<string> GetRepositoryList()
		{
			if (_localProvider == null) {
				throw new InvalidOperationException("storage must be opened before calling GetRepositoryList()");
			}
			return _localProvider.GetRepositoryList();
		}

		public void SetRepositoryRoot(string repositoryRoot)
		{
			Guard.ArgumentNonEmptyString(repositoryRoot, "repositoryRoot");
			if (_localProvider == null) {
				throw new InvalidOperationException("storage must be opened before calling SetRepositoryRoot()");
			}
			// Saved before it is forwarded; every project method checks the saved root as its
			// precondition, and each per-project provider and the cache directory name take it
			// from here.
			_repositoryRoot = repositoryRoot;
			_localProvider.SetRepositoryRoot(repositoryRoot);

		}

		public string RepositoryRoot { get { return _repositoryRoot; } }

		public bool RepositoryBrowsable {
			get {
				// A non-empty root implies SetRepositoryRoot succeeded, which needed an open
				// provider, so _localProvider is used without a null check.
				if (String.IsNullOrEmpty(_repositoryRoot)) {
					throw new InvalidOperationException("repository root must be set before calling RepositoryBrowsable()");
				}
				return _localProvider.RepositoryBrowsable;
			}
		}

		public long GetFreeSpace()
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling GetFreeSpace()");
			}
			return _localProvider.GetFreeSpace();
		}

		public bool IsWritable()
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling IsWritable()");
			}
			return _localProvider.IsWritable();
		}

		public object OpenProjectInstance(string objectPath, string typeName, object[] args)
		{
			trace("OpenProjectInstance", "objectPath=" + objectPath + " typeName=" + typeName + " args=" + (args==null ? "null" : args.GetType().ToString()));
			try {
				if (String.IsNullOrEmpty(_repositoryRoot)) {
					throw new InvalidOperationException("repository root must be set before calling CreateProject()");
				}

				// Type.GetType needs an assembly-qualified name unless the type lives in the
				// calling assembly or mscorlib; otherwise it returns null, the property access
				// throws, and the catch wraps the exception.
				Assembly typeassembly = Type.GetType(typeName).Assembly;

				// Constructor arguments come from args; a null args selects the parameterless
				// constructor.
				object obj = typeassembly.CreateInstance(typeName, false, BindingFlags.Default, null, args, null, null);
				IConfigRoot projObj = obj as IConfigRoot;
				if (projObj == null) {
					throw new InvalidOperationException("type " + typeName + " is not derived from IConfigRoot");
				}
				// The new object loads its own content through this manager, so it can call back
				// into OpenProject and the item methods.
				projObj.Load(this, objectPath);

				return obj;
			}
			catch(Exception e) {
				rethrowException("OpenProjectInstance", e);
				throw;
			}
		}

		public ReadOnlyCollection<string> GetProjectList()
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling CreateProject()");
			}
			// Lists the objects known to the local provider, not the contents of any opened
			// project.
			return _localProvider.GetObjectList();
		}

		public bool ProjectExists(string objectPath)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling CreateProject()");
			}
			return _localProvider.ObjectExists(objectPath);
		}


		public void TransferProject(string objectPath, string targetProvider, string targetRepository, string targetProjectPath, params object[] providerArgs)
		{
			transferProjectInt(objectPath, targetProvider, targetRepository, targetProjectPath, providerArgs);
		}

		// different storageManager must be created when executing from different appdomain
		public void TransferProject(string objectPath, IStorageManager persistenceManager, string targetProjectPath)
		{
			transferProjectInt(objectPath, persistenceManager, targetProjectPath);
		}

		internal void transferProjectInt(string objectPath, string targetProvider, string targetRepository, string targetProjectPath, object[] providerArgs)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling CreateProject()");
			}

			// Temporary manager for the target; the using block disposes it, closing its storage
			// even when the copy throws.
			using (IStorageManager managerCopy = new CManager()) {
				managerCopy.OpenStorage(targetProvider, providerArgs);
				managerCopy.SetRepositoryRoot(targetRepository);
				transferProjectInt(objectPath, managerCopy, targetProjectPath);
			}
		}

		private void transferProjectInt(string objectPath, IStorageManager persistenceManager, string targetProjectPath)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling CreateProject()");
			}

			// Checked before the source is opened, so nothing is created on a read-only target.
			if (!persistenceManager.IsWritable()) {
				throw new InvalidOperationException("StorageManager " + persistenceManager.Provider.Name + " " + persistenceManager.RepositoryRoot + " is not writable");
			}

			// The source is opened on the local provider itself rather than on a per-project
			// provider, so no handle is registered.
			_localProvider.OpenObject(objectPath);
			ObjectHeader header = _localProvider.GetHeader();
			if (header.managerFormat != ManagerFormatVersion) {
				throw new InvalidDataException("Unknown format " + header.managerFormat + ", expected " + ManagerFormatVersion);
			}

			persistenceManager.Provider.CreateObject(targetProjectPath);
			// The header is copied unchanged, including its compression setting, so item bytes can
			// be written in their stored form.
			persistenceManager.Provider.WriteHeader(header);

			ReadOnlyCollection<string> itemList = _localProvider.GetItemList();
			foreach (string s in itemList) {
				int finalSize = _localProvider.GetItemSize(s);
				// Items are copied in stored form together with their recorded uncompressed size,
				// so nothing is decompressed or recompressed.
				persistenceManager.Provider.WriteItem(s, _localProvider.GetItemData(s), finalSize);
			}

			persistenceManager.Provider.CloseObject();
			_localProvider.CloseObject();
		}

		public object CreateProject(string objectPath)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling CreateProject()");
			}
			// OpenStorage already set this flag for "FSCACHE::WOM", so projects can be created
			// only through a direct provider.
			if (_usingCacheProvider) {
				throw new InvalidOperationException("Creating of projects is not possible with a cache proxy.");
			}

			ConfigObjectHandle oh = new ConfigObjectHandle();
			oh._objectPath = objectPath;

			IPersistenceProvider mainProvider;
			IPersistenceProvider cacheProvider;
			createProvider(out mainProvider, out cacheProvider, false);
			oh._mainProvider = mainProvider;
			oh._cacheProvider = cacheProvider;

			// No header is written here; WriteHeader later sets the format and compression that
			// WriteItem relies on.
			mainProvider.CreateObject(objectPath);

			object objectId = objectPath;
			// The id is the path itself; creating a path that is already in the table makes
			// Dictionary.Add throw ArgumentException.
			_dcObjects.Add((string)objectId, oh);

			return objectId;
		}

		public object OpenProject(string objectPath)
		{
			Guard.ArgumentNonEmptyString(objectPath, "objectPath");
			trace("OpenProject", "objectPath=" + objectPath);
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling OpenProject()");
			}

			object objectId = objectPath;
			// Opening a path that is already open returns the existing id without creating another
			// provider, so a single CloseProject closes it for every caller.
			if (_dcObjects.ContainsKey((string)objectId)) {
				return objectId;
			}
			ConfigObjectHandle oh = new ConfigObjectHandle();
			oh._objectPath = objectPath;

			IPersistenceProvider mainProvider;
			IPersistenceProvider cacheProvider;
			createProvider(out mainProvider, out cacheProvider, false);
			oh._mainProvider = mainProvider;
			oh._cacheProvider = cacheProvider;

			// The integer returned by OpenObject becomes part of the cache directory name below,
			// so a different value for the same path leads to a fresh cache copy.
			int fa = mainProvider.OpenObject(objectPath);
			ObjectHeader pHeader = mainProvider.GetHeader();
			if (pHeader.managerFormat != ManagerFormatVersion) {
				throw new Exception("Unknown format " + pHeader.managerFormat + ", expected " + ManagerFormatVersion);
			}
			oh._projectHeader = pHeader;

			if (_usingCacheProvider) {
				// create subdir from objectPath and file access time
				string pp = objectPath + "-" + fa.ToString();
				pp = pp.Replace('/', '_');
				pp = pp.Replace('\\', '_');
				pp = pp.Replace(':', '_');
				// After '/', '\' and ':' have become '_', any remaining invalid file-name
				// character becomes '~'.
				foreach (char c in Path.GetInvalidFileNameChars()) {
					pp = pp.Replace(c, '~');
				}
				pp = Path.Combine(_cacheRoot, pp);

				// Old cache directories are purged before this project's cache copy is looked up.
				purgeCacheDir(pp);
				// An existing cache copy is reused as it is; otherwise every item is copied from
				// the main provider, still in stored form, with its uncompressed size.
				if (cacheProvider.ObjectExists(pp)) {
					cacheProvider.OpenObject(pp);
				} else {
					cacheProvider.CreateObject(pp);
					cacheProvider.WriteHeader(pHeader);
					ReadOnlyCollection<string> itemList = mainProvider.GetItemList();
					foreach (string item in itemList) {
						int finalSize = mainProvider.GetItemSize(item);
						cacheProvider.WriteItem(item, mainProvider.GetItemData(item), finalSize);
					}
					cacheProvider.CloseObject();
					// now reopen fresh new data
					cacheProvider.OpenObject(pp);
				}
			}

			// Registered only after the header check and the cache setup have succeeded, so a
			// failure leaves no handle behind.
			_dcObjects.Add((string)objectId, oh);

			return objectId;
		}

		// copy uncompressed data to a File
		public int GetProjectDataAsFile(string objectPath, string destFile)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling OpenProject()");
			}

			IPersistenceProvider mainProvider;
			IPersistenceProvider cacheProvider;
			// A separate pair of providers used only by this call and disposed in the finally
			// block; no handle is registered.
			createProvider(out mainProvider, out cacheProvider, false);

			int totalSize = 0;
			try {
			int fa = mainProvider.OpenObject(objectPath);
			if (_usingCacheProvider) {
				// create subdir from objectPath and file access time
				string pp = objectPath + "-" + fa.ToString();
				pp = pp.Replace('/', '_');
				pp = pp.Replace('\\', '_');
				pp = pp.Replace(':', '_');
				foreach (char c in Path.GetInvalidFileNameChars()) {
					pp = pp.Replace(c, '~');
				}
				pp = Path.Combine(_cacheRoot, pp);

				purgeCacheDir(pp);
				if (!cacheProvider.ObjectExists(pp)) {
					ObjectHeader pHeader = mainProvider.GetHeader();
					if (pHeader.managerFormat != ManagerFormatVersion) {
						throw new Exception("Unknown format " + pHeader.managerFormat + ", expected " + ManagerFormatVersion);
					}
					cacheProvider.CreateObject(pp);
					try {
					cacheProvider.WriteHeader(pHeader);
					ReadOnlyCollection<string> itemList = mainProvider.GetItemList();
					// FileMode.CreateNew throws IOException when destFile already exists, so an
					// existing file is never overwritten.
					using (FileStream fs = new FileStream(destFile, FileMode.CreateNew, FileAccess.Write, FileShare.None, 65536)) {
						foreach (string item in itemList) {
							int finalSize = mainProvider.GetItemSize(item);
							byte[] compressedData = mainProvider.GetItemData(item);
							cacheProvider.WriteItem(item, compressedData, finalSize);
							// The stored bytes go to the cache unchanged while their decompressed
							// form goes to the file, so one pass over the main provider fills
							// both.
							byte[] uncompressedData = getRealData(compressedData, finalSize, pHeader.compressionSettings);
							fs.Write(uncompressedData, 0, uncompressedData.Length);
							totalSize += uncompressedData.Length;
						}
					}
					} catch {
						// On any failure the partial cache object is closed and removed, so a
						// later call rebuilds it instead of reading incomplete data.
						cacheProvider.CloseObject();
						cacheProvider.RemoveObject(pp);
						throw;
					}
					cacheProvider.CloseObject();
				} else {
					cacheProvider.OpenObject(pp);
					// Decompression follows the compression setting in the cached header.
					ObjectHeader pHeader = cacheProvider.GetHeader();
					ReadOnlyCollection<string> itemList = cacheProvider.GetItemList();
					using (FileStream fs = new FileStream(destFile, FileMode.CreateNew, FileAccess.Write, FileShare.None, 65536)) {
						foreach (string item in itemList) {
							int finalSize = cacheProvider.GetItemSize(item);
							byte[] compressedData = cacheProvider.GetItemData(item);
							byte[] uncompressedData = getRealData(compressedData, finalSize, pHeader.compressionSettings);
							fs.Write(uncompressedData, 0, uncompressedData.Length);
							totalSize += uncompressedData.Length;
						}
					}
					cacheProvider.CloseObject();
				}

			} else {
				ObjectHeader pHeader = mainProvider.GetHeader();
				if (pHeader.managerFormat != ManagerFormatVersion) {
					throw new Exception("Unknown format " + pHeader.managerFormat + ", expected " + ManagerFormatVersion);
				}
				ReadOnlyCollection<string> itemList = mainProvider.GetItemList();
				using (FileStream fs = new FileStream(destFile, FileMode.CreateNew, FileAccess.Write, FileShare.None, 65536)) {
					foreach (string item in itemList) {
						int finalSize = mainProvider.GetItemSize(item);
						byte[] compressedData = mainProvider.GetItemData(item);
						byte[] uncompressedData = getRealData(compressedData, finalSize, pHeader.compressionSettings);
						fs.Write(uncompressedData, 0, uncompressedData.Length);
						totalSize += uncompressedData.Length;
					}
				}
			}
			// close providers
			mainProvider.CloseObject();
			} finally {
			mainProvider.Dispose();
			if (cacheProvider!=null) {
				cacheProvider.Dispose();
			}
			}

			// Sum of the decompressed bytes written, e.g. two items of 1000 and 500 uncompressed
			// bytes return 1500.
			return totalSize;
		}

		private void purgeCacheDir(string excludeDir)
		{
			trace("purgeCacheDir", "excludeDir=" + excludeDir);
			// remove all subdirs older than 7 days
			DirectoryInfo cacheRootDirectory = new DirectoryInfo(_cacheRoot);
			DirectoryInfo[] subdirs = cacheRootDirectory.GetDirectories();
			// With fewer than three subdirectories nothing is deleted.
			if (subdirs.Length < 3) {
				return;
			}
			foreach (DirectoryInfo di in subdirs) {
				TimeSpan age = DateTime.Now.Subtract(di.LastWriteTime);
				// Days counts whole days, so a directory last written 7 days and 23 hours ago has
				// Days 7 and stays; at 8 days it is deleted together with its contents.
				if (age.Days > 7) {
					try {
						trace("purgeCacheDir", "purge cache dir " + di.FullName);
						di.Delete(true);
					}
					catch(Exception ex) {
						// Deletion failures, such as a locked file, are traced and skipped so that
						// the remaining directories are still processed.
						trace("purgeCacheDir", "exception occured and ignored during deleting '" + di.FullName + "': " + ex.Message);
					}
				}
			}
		}


		private ConfigObjectHandle getObjectHandle(object objectId)
		{
			// The id must be the string path returned by OpenProject or CreateProject; an id of
			// any other type makes the cast throw InvalidCastException.
			string oid = (string)objectId;
			if (!_dcObjects.ContainsKey(oid)) {
				throw new ArgumentException("object " + oid + " unknown", "objectId");
			}
			return _dcObjects[oid];
		}

		// check if an item has been written in to opened project
		public bool ItemsExist(object objectId)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling ItemsExist()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			// Asks the per-project main provider, also in cache mode.
			return oh._mainProvider.ItemsExist();
		}

		public void CloseProject(object objectId)
		{
			trace("CloseProject", "objectId=" + objectId);
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling CloseProject()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			// The providers are closed before the handle leaves the table; Cleanup runs last.
			oh._mainProvider.CloseObject();
			if (oh._cacheProvider!=null) {
				oh._cacheProvider.CloseObject();
			}
			_dcObjects.Remove((string)objectId);
			oh.Cleanup();
		}

		public void PurgeProject(string objectPath)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling PurgeProject()");
			}
			// Works without the project being open, through the local provider.
			_localProvider.RemoveObject(objectPath);
		}

		//
		// data access
		//

		public ObjectHeader GetHeader(object objectId)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling GetHeader()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			// Returns the header stored in the handle when the project was opened or the header
			// written; the provider is not read again.
			return oh._projectHeader;
		}

		// returns a read-only list of the ids of all items in the object, may not include empty items
		public ReadOnlyCollection<string> GetItemList(object objectId)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling GetItemList()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			// The item list comes from the main provider even when a cache copy exists, as do
			// sizes in GetItemSize; only item data reads use the cache.
			return oh._mainProvider.GetItemList();
		}

		// returns the real (uncompressed) size of an item
		public int GetItemSize(object objectId, string itemId)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling GetItemSize()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			return oh._mainProvider.GetItemSize(itemId);
		}

		public byte[] GetItemData(object objectId, string itemId)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling GetItemData()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			ObjectHeader pHeader = oh._projectHeader;
			int finalSize;
			byte[] finalData;
			if (oh._cacheProvider!=null) {
				finalSize = oh._cacheProvider.GetItemSize(itemId);
				finalData = oh._cacheProvider.GetItemData(itemId);
			} else {
				finalSize = oh._mainProvider.GetItemSize(itemId);
				finalData = oh._mainProvider.GetItemData(itemId);
			}
			// The recorded size serves as the read limit for GZip items.
			return getRealData(finalData, finalSize, pHeader.compressionSettings);
		}

		private byte[] getRealData(byte[] data, int finalSize, CompressionSettings compressionSettings)
		{
			// Uncompressed data is returned as the same array.
			if (compressionSettings == CompressionSettings.uncompressed) {
				return data;
			} else if (compressionSettings == CompressionSettings.GZip) {
				MemoryStream ms = new MemoryStream(data);
				System.IO.Compression.GZipStream gzip = new System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress, true);
				BinaryReader br = new BinaryReader(gzip);
				// ReadBytes stops at finalSize, e.g. 1000 for an item written from 1000 bytes, or
				// earlier if the stream ends first, so the result can be shorter than finalSize.
				return br.ReadBytes(finalSize);
			} else {
				throw new InvalidDataException("Unknown compressionSettings=" + compressionSettings);
			}
		}

		//
		// object i/o
		//

		// admits only the types the program stores as items: root::version (also the older TestImpl.Version),
		// root::guid and data::slist; strings need no type
		private sealed class ItemBinder : System.Runtime.Serialization.SerializationBinder
		{
			private static readonly Type[] _types = { typeof(Version), typeof(TestImpl.Version), typeof(Guid), typeof(List<string>) };

			public override Type BindToType(string assemblyName, string typeName)
			{
				foreach (Type t in _types) {
					if (t.FullName == typeName || t == Type.GetType(typeName, false))   // the latter for List<string> of an older runtime
						return t;
				}
				// Every type in the serialized graph passes through here, so one unlisted type
				// makes Deserialize fail with this exception.
				throw new System.Runtime.Serialization.SerializationException("Type " + typeName + " is not allowed in a stored item");
			}
		}

		// read serialized item
		public object GetItemDataAsObject(object objectId, string itemId)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling GetItemDataAsObject()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			ObjectHeader pHeader = oh._projectHeader;
			byte[] data;
			if (oh._cacheProvider != null) {
				// Prefers the cache copy when one exists, like GetItemData.
				data = oh._cacheProvider.GetItemData(itemId);
			} else {
				data = oh._mainProvider.GetItemData(itemId);
			}
			MemoryStream ms = new MemoryStream(data);
			// Deserialization reads the stream directly, so the recorded uncompressed size is not
			// needed.
			if (pHeader.compressionSettings == CompressionSettings.uncompressed) {
				System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
				bf.Binder = new ItemBinder();
				return bf.Deserialize(ms);
			} else if (pHeader.compressionSettings == CompressionSettings.GZip) {
				System.IO.Compression.GZipStream gzip = new System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress, true);
				System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
				bf.Binder = new ItemBinder();
				return bf.Deserialize(gzip);
			} else {
				throw new InvalidDataException("Unknown compressionSettings=" + pHeader.compressionSettings);
			}
		}


		public void WriteHeader(object objectId, ObjectHeader projectHeader)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling WriteHeader()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);

			// These four fields are overwritten whatever the caller set, so every header written
			// here carries format 1 and GZip compression, which WriteItem then follows.
			projectHeader.managerFormat = ManagerFormatVersion;
			projectHeader.managerFlags = 0;
			projectHeader.compressionSettings = CompressionSettings.GZip;
			projectHeader.storageStrategy = PreferredStorageStrategy.serial;
			// Stored in the handle so that WriteItem and the read methods use the new settings
			// without reading the header back.
			oh._projectHeader = projectHeader;

			oh._mainProvider.WriteHeader(projectHeader);
		}

		// returns the storage size of the item
		public int WriteItem(object objectId, string itemId, byte[] itemData)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling WriteItem()");
			}
			ConfigObjectHandle oh = getObjectHandle(objectId);
			ObjectHeader pHeader = oh._projectHeader;
			if (pHeader.compressionSettings == CompressionSettings.uncompressed) {
				// Uncompressed storage records the data length as the item's size.
				return oh._mainProvider.WriteItem(itemId, itemData, itemData.Length);
			} else if (pHeader.compressionSettings == CompressionSettings.GZip) {
				using (MemoryStream ms = new MemoryStream()) {
					System.IO.Compression.GZipStream gzip = new System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress, true);
					gzip.Write(itemData, 0, itemData.Length);
					gzip.Flush();
					// Closing writes the last GZip block and footer into ms, and leaveOpen true
					// keeps ms usable for ToArray.
					gzip.Close();
					ms.Position = 0;
					// The third argument is the original length, which GetItemSize later returns
					// and getRealData uses as the read limit; e.g. 4096 input bytes are recorded
					// as 4096 however small the compressed array is.
					return oh._mainProvider.WriteItem(itemId, ms.ToArray(), itemData.Length);
				}
			} else {
				throw new InvalidDataException("Unknown compressionSettings=" + pHeader.compressionSettings);
			}
		}

		// returns the storage size of the item
		public int WriteItem(object objectId, string itemId, object serializableItem)
		{
			if (String.IsNullOrEmpty(_repositoryRoot)) {
				throw new InvalidOperationException("repository root must be set before calling WriteItem()");
			}
			using (MemoryStream ms = new MemoryStream()) {
				System.Runtime.Serialization.Formatters.Binary.BinaryFormatter bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
				// GetItemDataAsObject can read back whatever is written here only if every type in
				// it is in ItemBinder's list.
				bf.Serialize(ms, serializableItem);
				ms.Seek(0, SeekOrigin.Begin);
				// The serialized bytes go through the byte overload, so they are compressed
				// according to the header like any other item.
				return WriteItem(objectId, itemId, ms.ToArray());
			}
		}

		#region IDisposable Members

		bool disposed;

		/// <summary>
		/// Explicit interface implementation, reachable only through an IDisposable reference such
		/// as the using block in transferProjectInt.
		/// </summary>
		void IDisposable.Dispose()
		{
			trace("Dispose");
			Dispose(true);
			System.GC.SuppressFinalize(this);
		}

		private void Dispose(bool disposing)
		{
			// The flag makes repeated Dispose calls do nothing.
			if (!this.disposed) {
				safeTrace("Dispose", "call CloseStorage");
				CloseStorage();
				if (_assemblyResolveHooked) {
					safeTrace("Dispose", "unhook AssemblyResolve");
					_assemblyResolveHooked = false;
					// A new delegate for the same instance and method compares equal to the one
					// added, so this removes the handler.
					AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(CurrentDomain_AssemblyResolve);
				}
			}
			disposed = true;
		}

		#endregion

		#region Trace handling

		internal void trace(string source)
		{
			safeTrace(source);
		}

		internal void trace(string source, string message)
		{
			safeTrace(source, message);
		}

		/// <summary>
		/// Formatting errors such as a bad placeholder are caught and reported through safeTrace,
		/// so tracing never throws to the caller.
		/// </summary>
		private void trace(string source, string format, params object [] args)
		{
			try {
				string message = String.Format(format, args);
				safeTrace(source, message);
			}
			catch (Exception ex) {
				safeTrace("trace", "exception occurs during logging: " + ex.ToString());
			}
		}
		
		/// <summary>
		/// Calls to both traceDebug overloads are removed at compile time unless DEBUG is defined.
		/// </summary>
		[Conditional("DEBUG")]
		private void traceDebug(string source, string message)
		{
			safeTrace(source, message);
			System.Diagnostics.Trace.WriteLine(csLogPrefix + source + ": " + message);
		}

		[Conditional("DEBUG")]
		private void traceDebug(string source, string format, params object [] args)
		{
			try {
				string message = String.Format(format, args);
				safeTrace(source, message);
				System.Diagnostics.Trace.WriteLine(csLogPrefix + source + ": " + message);
			}
			catch (Exception ex) {
				safeTrace("traceDebug", "exception occurs during logging: " + ex.ToString());
			}
		}
		
		internal void traceException(string csSource, Exception exc)
		{
            safeTrace(csSource, "exception caught " + exc.ToString());
            // Writes to both OutputDebugString and the Trace listeners; the Trace call stays
            // compiled because TRACE is defined at the top of the file.
            System.Diagnostics.Trace.WriteLine(csLogPrefix + csSource + ": exception caught " + exc.ToString());
		}

		internal void traceException(string csSource, Exception exc, string message)
		{
            safeTrace(csSource, message + "; exception caught " + exc.ToString());
            System.Diagnostics.Trace.WriteLine(csLogPrefix + csSource + ": " + message + ": exception caught " + exc.ToString());
		}

		internal void rethrowException(string csSource, Exception exc)
		{
			traceException(csSource, exc);
			// Callers see an ApplicationException whose message names the source method and whose
			// InnerException holds the original exception.
			throw new ApplicationException("Exception caught in Zendelor.Configuration.CManager::" + csSource, exc);
		}

		private static void safeTrace(string source)
		{
			// Static and independent of the Trace listeners; each message ends with a newline.
			OutputDebugString(csLogPrefix + source + Environment.NewLine);
		}

		private static void safeTrace(string source, string message)
		{
			OutputDebugString(csLogPrefix + source + ": " + message + Environment.NewLine);
		}
		#endregion

	}

}
