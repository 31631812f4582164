/*
 * Holds a project's root configuration in an IStorageManager: a name, a Guid, a Version and a
 * CLIXRoot that carries the rest of the data. One constructor loads an existing project through
 * Load. The other creates a new one after it checks free space and writability, and confirms that
 * neither the storage nor the CLIX data already exists. Load and Save share one layout: a header
 * whose customFormat must equal cSerializingFormat, then the root::name, root::version and
 * root::guid items, then whatever CLIXRoot persists through IPersistObject. Defining TRACE makes
 * the Trace calls in this file compile, whatever the build defines.
 */
#define TRACE

using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;

using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Configuration.Framework;

using Zendelor.XClassify.CLIX;

namespace Zendelor.Configuration.XClassify
{
	[Guid("26ee7b30-cd80-4ad7-8129-1f8c54cc11df")]
	[ComVisible(false)]
	public class DDRoot : IConfigRoot, IDisposable
	{
		/// <summary>
		/// Save writes this into every header and Load demands it; a header holding 2 fails with
		/// "Unknown format 2, expected 3".
		/// </summary>
		private const byte cSerializingFormat = 3;

		private const string csLogPrefix = "Zendelor.Configuration.DDRoot::";

		private string _universePath     = null;
		private string _projectName      = null;
		private Guid   _projectGuid      = Guid.Empty;
		private Version _version          = null;

		/// <summary>
		/// Handle from OpenProject, kept so that the loading constructor can close the project if
		/// Load throws after opening it.
		/// </summary>
		private object _pmObjectId   = null;
		private Zendelor.Configuration.Framework.IStorageManager _persistenceManager = null;

		private Zendelor.XClassify.CLIX.CLIXRoot  _ClixRoot  = null;

		private bool _disposed = false;

		[DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
		private static extern void OutputDebugString(string lpOutputString);

		/// <summary>
		/// Parameterless constructor
		/// </summary>
		public DDRoot()
		{
		}

		/// <summary>
		/// Load from a project directory
		/// </summary>
		public DDRoot(string universePath, Zendelor.Configuration.Framework.IStorageManager persistenceManager)
		{
			_pmObjectId = null;
			// If Load fails, the exception is logged, the project is closed if Load got as far as
			// opening it, and the fields are reset before the original exception is rethrown.
			try
			{
				_universePath   = universePath;
				_persistenceManager = persistenceManager;
				Load(persistenceManager, universePath);
			}
			catch(Exception exc)
			{
				traceException("ctr", exc);
				// A failure while closing is only logged, so the exception from Load is the one
				// that propagates.
				try   { if (_pmObjectId != null && persistenceManager != null) persistenceManager.CloseProject(_pmObjectId); }
				catch(Exception exc1) { traceException("ctr", exc1); }

				_universePath   = string.Empty;
				_persistenceManager = null;
				throw;
			}
		}

		/// <summary>
		/// Create a project on disk
		/// </summary>
		public DDRoot(string projectName, string projectPath, Zendelor.Configuration.Framework.IStorageManager persistenceManager)
		{
			_pmObjectId = null;
			_universePath   = projectPath;
			_projectName = projectName;
			_persistenceManager = persistenceManager;
			// At least 1000000 units of free space (in GetFreeSpace's unit) and a writable
			// location are required before anything is created.
			if (persistenceManager.GetFreeSpace() < 1000000) throw new IOException("Free space too low: " + projectPath);
			if (!persistenceManager.IsWritable()) throw new IOException("The directory " + projectPath + " is read-only.");
			
			// Check whether the project information already exists
			object objId = persistenceManager.CreateProject(projectPath);
			// CreateProject serves here as a probe: if the handle already has items, a project is
			// stored there and creation stops before anything is written.
			if (persistenceManager.ItemsExist(objId)) throw new IOException("The directory/project " + projectPath + " already exists.");
			persistenceManager.CloseProject(objId);

			CLIXRoot clixRoot = new CLIXRoot();

			// CreateDestroysData is consulted first, so Create never runs over CLIX data that
			// already exists for this name and path.
			if (clixRoot.CreateDestroysData(projectName, projectPath)) throw new IOException("The directory/project " + projectPath + " already exists.");
			clixRoot.Create(projectName, projectPath);

			// A new project starts with a 0_0_0 Version and Guid.Empty; nothing reaches storage
			// until Save is called.
			_version       = new Version();
			_ClixRoot			= clixRoot;
		}

		/// <summary>
		/// Wipes out the universe data
		/// </summary>
		public void PurgeData()
		{
			// Needs _ClixRoot and _persistenceManager, which are set after either working
			// constructor but not after the parameterless one or after Dispose.
			_ClixRoot.DestroyData   (_projectName, _universePath);
			_persistenceManager.PurgeProject(_universePath);
		}

		public Version Version
		{
			get { return this._version; }
		}

		public CLIXRoot CLIX
		{
			get { return this._ClixRoot; }
		}

		public Guid Guid
		{
			get { return this._projectGuid;  }
			set { this._projectGuid = value; }
		}

		/// <summary>
		/// Gets the name of the project as it exists in the CID.
		/// </summary>
		public string Name
		{
			get { return this._projectName; }
		}

		/// <summary>
		/// Save to the project directory
		/// </summary>
		public void Save()
		{
			// Writes back to the manager and path given at construction.
			Save(_persistenceManager, _universePath);
		}

		/// <summary>
		/// Load a project from a directory on a predefined location
		/// </summary>
		/// <param name="projectPath"></param>
		public void Load(IStorageManager persistenceManager, string projectPath)
		{
			// --------------------------
			// Open the project / sub-project for reading
			// --------------------------
			object projectId = persistenceManager.OpenProject(projectPath);
			// A project that opens but holds no items counts as missing and fails here.
			if (!persistenceManager.ItemsExist(projectId)) throw new InvalidDataException("The sub-project " + projectPath + " is empty.");
			_pmObjectId = projectId;
			ObjectHeader header = persistenceManager.GetHeader(projectId);
			if (header.customFormat != cSerializingFormat)
				throw new InvalidDataException("Unknown format " + header.customFormat + ", expected " + cSerializingFormat);

			persistenceManager.GetItemList(projectId);

			// Load the Version object
			object dataObj = persistenceManager.GetItemDataAsObject(projectId, "root::version");
			// Null when the stored item is missing or of another stored type (a type CManager does not
			// admit throws). The legacy type below is tried next, and if that also fails _version
			// stays null.
			_version = dataObj as Version;
			if (_version == null)
			{
				// Workaround for migration: try to read the legacy TestImpl.Version class
				Zendelor.Configuration.TestImpl.Version legacyVersionObj = dataObj as Zendelor.Configuration.TestImpl.Version;
				if (legacyVersionObj != null)
				{
					// The copy is made field by field, so the next Save stores the XClassify
					// Version type rather than the legacy one.
					Trace.WriteLine("DDRoot::Load: migrate TestImpl.Version->XClassify.Version");
					_version             = new Version();
					_version.Major       = legacyVersionObj.Major;
					_version.Minor       = legacyVersionObj.Minor;
					_version.Revision    = legacyVersionObj.Revision;
					_version.Description = legacyVersionObj.Description;
				}
			}

			// The Guid is unboxed directly, so a null item throws here, while a null name is
			// accepted and left null.
			this._projectGuid  = (Guid)  persistenceManager.GetItemDataAsObject(projectId, "root::guid");
			this._projectName  = (string)persistenceManager.GetItemDataAsObject(projectId, "root::name");

			CLIXRoot   clixRoot   = new CLIXRoot();
			IPersistObject iPersist = clixRoot;
			iPersist.Load(persistenceManager, projectId);
			// The stored name replaces CLIXRoot's UniverseName, and Save later writes that
			// property back as root::name.
			clixRoot.UniverseName = this._projectName;
			// The project is closed only after CLIXRoot has read its own items from the same
			// handle.
			persistenceManager.CloseProject(projectId);

			this._ClixRoot = clixRoot;
		}

		public void Save(IStorageManager persistenceManager, string projectPath)
		{
			// --------------------------
			// Create the project / sub-project
			// purge project if truncate
			// --------------------------
			if (persistenceManager.ProjectExists(projectPath)) { persistenceManager.PurgeProject(projectPath); }
			// Each save starts from scratch: any project already at the path is purged first, so
			// items not rewritten below are lost.
			object projectId = persistenceManager.CreateProject(projectPath);

			// --------------------------
			// Save the header - here we do the format checking
			// --------------------------
			ObjectHeader header = new ObjectHeader();
			// Load rejects any other value, so this constant and the loader's check must change
			// together.
			header.customFormat = cSerializingFormat;
			header.customFlags  = 0;
			persistenceManager.WriteHeader(projectId, header);

			// A mismatch is only traced; the CLIX name wins and is stored as root::name, so after
			// the next Load both fields agree.
			if (this._projectName != this._ClixRoot.UniverseName)
				Trace.WriteLine("DDRoot::Save: mismatch _projectName='" + this._projectName + "' vs _ClixRoot.UniverseName='" + this._ClixRoot.UniverseName + "'");
			persistenceManager.WriteItem(projectId, "root::name",    this._ClixRoot.UniverseName);
			// Stored as the XClassify Version type, which is the type Load tries first.
			persistenceManager.WriteItem(projectId, "root::version", this._version);
			persistenceManager.WriteItem(projectId, "root::guid",    this._projectGuid);

			IPersistObject iPersist = _ClixRoot;
			// CLIXRoot adds its own items into the same open project, after the root items and
			// before the close.
			iPersist.Save(persistenceManager, projectId);

			persistenceManager.CloseProject(projectId);
		}

		#region IConfigRoot implementation

		public string Location
		{
			get { return this._universePath; }
		}

		public bool Disposed
		{
			get { return this._disposed; }
		}

		#endregion

		#region IDisposable implementation

		public void Dispose()
		{
			Dispose(true);
			System.GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Only the CLIXRoot is released here; the storage manager is neither closed nor disposed,
		/// and the disposing flag changes nothing.
		/// </summary>
		private void Dispose(bool disposing)
		{
			// Prevent calling this multiple times.
			if (! _disposed)
			{
				// Ensure that unmanaged resources are released.
				if (_ClixRoot != null)
				{
					_ClixRoot.Dispose();
					_ClixRoot = null;
				}
			}
			// Setting this on every call keeps Disposed true after the first call and stops a
			// second dispose of the CLIX root.
			_disposed = true;
		}

		#endregion

		#region Trace

		internal void trace(string source)
		{
			safeTrace(source);
		}
		internal void trace(string source, string message)
		{
			safeTrace(source, message);
		}
		/// <summary>
		/// Formatting errors are caught and logged so that a bad format string cannot break the
		/// caller.
		/// </summary>
		private void trace(string source, string format, params object[] args)
		{
			try
			{
				string message = string.Format(format, args);
				safeTrace(source, message);
			}
			catch(Exception exc)
			{
				safeTrace("trace", "exception occurs during logging: " + exc.ToString());
			}
		}

		/// <summary>
		/// Compiled away unless DEBUG is defined; when present it writes to both OutputDebugString
		/// and Trace.
		/// </summary>
		[Conditional("DEBUG")]
		private void traceDebug(string source, string message)
		{
			safeTrace(source, message);
			Trace.WriteLine(csLogPrefix + source + ": " + message);
		}

		[Conditional("DEBUG")]
		private void traceDebug(string source, string format, params object[] args)
		{
			try
			{
				string message = string.Format(format, args);
				safeTrace(source, message);
				Trace.WriteLine(csLogPrefix + source + ": " + message);
			}
			catch(Exception exc)
			{
				safeTrace("traceDebug", "exception occurs during logging: " + exc.ToString());
			}
		}

		internal void traceException(string csSource, Exception exc)
		{
			safeTrace(csSource, "exception caught " + exc.ToString());
			Trace.WriteLine(csLogPrefix + csSource + ": exception caught " + exc.ToString());
		}
		internal void traceException(string csSource, Exception exc, string message)
		{
			safeTrace(csSource, message + "; exception caught " + exc.ToString());
			Trace.WriteLine(csLogPrefix + csSource + ": " + message + ": exception caught " + exc.ToString());
		}
		/// <summary>
		/// Logs first, then wraps the exception in an ApplicationException that names the source
		/// and keeps the original as InnerException.
		/// </summary>
		internal void rethrowException(string csSource, Exception exc)
		{
			traceException(csSource, exc);
			throw new ApplicationException("Exception caught in Zendelor.Configuration.DDRoot::" + csSource, exc);
		}

		/// <summary>
		/// Calls the Win32 OutputDebugString directly, so the text reaches an attached debugger
		/// whatever Trace listeners are configured.
		/// </summary>
		private static void safeTrace(string source)
		{
			OutputDebugString(csLogPrefix + source + Environment.NewLine);
		}
		private static void safeTrace(string source, string message)
		{
			OutputDebugString(csLogPrefix + source + ": " + message + Environment.NewLine);
		}

		#endregion
	}
}
