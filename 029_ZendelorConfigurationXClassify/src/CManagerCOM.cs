/*
 * Exposes a storage manager to COM clients by forwarding each interface call to an inner CManager.
 * Calls are traced to the Windows debug output, and any exception is turned into a COMException
 * with a fixed HRESULT. The constructor creates that manager and hooks assembly resolution to this
 * assembly's folder. Dispose, Dispose2 or the finalizer releases it once. On top of the project
 * store it builds file groups: a group root named by the object path, plus one child project per
 * file named path#fileName, with the file bytes in numbered data items and the name list on the
 * root.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.XClassify
{
  [Guid("26ee7b21-cd80-4ad7-8129-1f8c54cc11df")]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("Zendelor.XConfig.CManagerCOM")]
  public class CManagerCOM: IStorageManagerCOM, IDisposable
  {
    /// <summary>
    /// Prepended to every message this class writes, both through OutputDebugString and through
    /// Trace.WriteLine.
    /// </summary>
    const string csLogPrefix = "Zendelor.Configuration.CManagerCOM::";

    /// <summary>
    /// Inner manager that receives every forwarded call; Dispose sets it to null, after which
    /// forwarded calls fail.
    /// </summary>
    CManager _manager;
    /// <summary>
    /// Makes the release in Dispose(bool) run once, whichever of IDisposable.Dispose, Dispose2 or
    /// the finalizer comes first.
    /// </summary>
    bool disposed;
    [DllImport("kernel32.dll")]
    static extern void OutputDebugString(string lpOutputString);
    internal void trace(string source)
    {
      safeTrace(source);
    }

    internal void trace(string source, string message)
    {
      safeTrace(source, message);
    }

    /// <summary>
    /// Formats the message before tracing. A bad format string or argument count is caught, so
    /// logging never throws into the caller, and the formatting exception text is traced instead.
    /// </summary>
    void trace(string source, string format, params object[] args)
    {
      try
      {
        string text = string.Format(format, args);
        safeTrace(source, text);
      }
      catch (System.Exception exc)
      {
        safeTrace(
          "trace", 
          "exception occurs during logging: " + exc.ToString());
      }
    }

    /// <summary>
    /// Calls to both traceDebug overloads are dropped unless DEBUG is defined at the call site;
    /// when kept, they write to the debug output and to the Trace listeners.
    /// </summary>
    [Conditional("DEBUG")]
    void traceDebug(string source, string message)
    {
      safeTrace(source, message);
      Trace.WriteLine(csLogPrefix + source + ": " + message);
    }

    [Conditional("DEBUG")]
    void traceDebug(string source, string format, params object[] args)
    {
      try
      {
        string text = string.Format(format, args);
        safeTrace(source, text);
        Trace.WriteLine(csLogPrefix + source + ": " + text);
      }
      catch (System.Exception exc)
      {
        safeTrace(
          "traceDebug", 
          "exception occurs during logging: " + exc.ToString());
      }
    }

    internal void traceException(string csSource, System.Exception exc)
    {
      Trace.WriteLine(csLogPrefix + csSource + ": exception caught "
        + exc.ToString());
    }

    internal void traceException(string csSource, System.Exception exc, string message)
    {
      Trace.WriteLine(csLogPrefix + csSource + ": "  + message + ": exception caught " + exc.ToString());
    }

    /// <summary>
    /// Logs the full exception to Trace, then always throws a COMException. Its message names this
    /// class and the method, followed by the inner exception's message when there is one, else the
    /// exception's own. Example: an exception wrapping "file not found" raised in OpenStorage
    /// reaches COM as "Exception caught in Zendelor.Configuration.CManagerCOM::OpenStorage: file
    /// not found".
    /// </summary>
    internal void rethrowException(string csSource, System.Exception exc)
    {
      traceException(csSource, exc);
      string s = "Exception caught in " + csLogPrefix + csSource + ": " +
        (exc.InnerException == null 
        ? exc.Message 
        : exc.InnerException.Message);
      throw new COMException(s, unchecked((int) 0x80040701));
    }

    /// <summary>
    /// Writes straight to the Windows debug output through kernel32, bypassing Trace listeners; the
    /// finalizer and Dispose use this form.
    /// </summary>
    static void safeTrace(string source)
    {
      string text = csLogPrefix + source + Environment.NewLine;
      OutputDebugString(text);
    }

    static void safeTrace(string source, string message)
    {
      string text = csLogPrefix + source + ": " + message + Environment.NewLine;
      OutputDebugString(text);
    }

    /// <summary>
    /// Traces where the assembly was loaded from and the AppDomain it runs in, then creates the
    /// inner manager.
    /// </summary>
    public CManagerCOM()
    {
      trace(".ctor", "assembly={0} fullname={1}", GetType().Assembly.Location, GetType().Assembly.FullName);
      trace(".ctor", "AppDomain Name={0} Id={1} IsDefault={2} RelativeSearchPath={3} BaseDirectory={4}",
        AppDomain.CurrentDomain.FriendlyName, 
        AppDomain.CurrentDomain.Id, 
        AppDomain.CurrentDomain.IsDefaultAppDomain(), 
        AppDomain.CurrentDomain.RelativeSearchPath,
        AppDomain.CurrentDomain.BaseDirectory);

      string mscoree_path = Assembly.GetExecutingAssembly().Location;
      trace(".ctor", "ExecutingAssembly='{0}' location='{1}'", Assembly.GetExecutingAssembly().FullName, mscoree_path);
      _manager = new CManager();
      // Assembly resolution is pointed at the folder holding this assembly, e.g. a location of
      // C:\App\bin\X.dll gives C:\App\bin.
      _manager.HookAssemblyResolve(Path.GetDirectoryName(mscoree_path));
    }

    void IStorageManagerCOM.SetRepositoryRoot(string repositoryRoot)
    {
      trace("SetRepositoryRoot", "repositoryRoot=" + repositoryRoot);
      try
      {
        _manager.SetRepositoryRoot(repositoryRoot);
      }
      catch (Exception exc)
      {
        rethrowException("SetRepositoryRoot", exc);
        throw;
      }
    }

    /// <summary>
    /// Not wrapped in try, so a failure here reaches COM without the COMException translation the
    /// other members apply.
    /// </summary>
    string IStorageManagerCOM.RepositoryRoot
    {
      get
      {
        return _manager.RepositoryRoot;
      }
    }

    /// <summary>
    /// providerArgs arrives as a COM VARIANT. Null means no arguments and is passed on as an empty
    /// array, an array of variants arrives as object[] and goes to openStorage, and any other type
    /// is rejected, including typed arrays such as string[], since the type test is exact.
    /// </summary>
    void IStorageManagerCOM.OpenStorage(string providerName, object providerArgs)
    {
      trace("OpenStorage", "providerName=" + providerName + " providerArgs="
        + (providerArgs == null ? "null" : providerArgs.GetType().ToString()));
      try
      {
        if (providerArgs == null)
        {
          _manager.OpenStorage(providerName, new object[0]);
        }
        else if (providerArgs.GetType() == typeof(object[]))
        {
          object[] args = (object[]) providerArgs;
          Trace.WriteLine("CManagerCOM::OpenStorage: args[0]=" + args.GetType());
          _manager.openStorage(providerName, args);
        }
        else
        {
          throw new System.ArgumentException(
            "vector of <name,value> expected", 
            "providerArgs");
        }
      }
      catch (Exception exc)
      {
        rethrowException("OpenStorage", exc);
        throw;
      }
    }

    void IStorageManagerCOM.CloseStorage()
    {
      trace("CloseStorage");
      try
      {
        _manager.CloseStorage();
      }
      catch (Exception exc)
      {
        rethrowException("CloseStorage", exc);
        throw;
      }
    }

    bool IStorageManagerCOM.ProjectExists(string objectPath)
    {
      trace("ProjectExists");
      try
      {
        return _manager.ProjectExists(objectPath);
      }
      catch (Exception exc)
      {
        rethrowException("ProjectExists", exc);
        throw;
      }
    }

    void IStorageManagerCOM.PurgeProject(string objectPath)
    {
      trace("PurgeProject");
      try
      {
        _manager.PurgeProject(objectPath);
      }
      catch (Exception exc)
      {
        rethrowException("PurgeProject", exc);
        throw;
      }
    }

    /// <summary>
    /// Same providerArgs rules as OpenStorage: null becomes an empty array, object[] goes to
    /// transferProjectInt, anything else is an ArgumentException.
    /// </summary>
    void IStorageManagerCOM.TransferProject(
      string objectPath, 
      string targetProvider, 
      string targetRepository,
      string targetProjectPath, 
      object providerArgs)
    {
      trace("TransferProject");
      try
      {
        if (providerArgs == null)
        {
          _manager.TransferProject(objectPath, targetProvider, targetRepository, targetProjectPath, new object[0]);
        }
        else if (providerArgs.GetType() == typeof(object[]))
        {
          object[] args = (object[]) providerArgs;
          _manager.transferProjectInt(objectPath, targetProvider, targetRepository, targetProjectPath, args);
        }
        else
        {
          throw new System.ArgumentException(
            "vector of <name,value> expected", 
            "providerArgs");
        }
      }
      catch (Exception exc)
      {
        rethrowException("TransferProject", exc);
        throw;
      }
    }

    /// <summary>
    /// The target manager must be an instance of this same class, because its inner manager is
    /// reached through a cast. Any other IStorageManagerCOM implementation throws
    /// InvalidCastException, which is reported as a COMException.
    /// </summary>
    void IStorageManagerCOM.TransferProject2(
      string objectPath, 
      IStorageManagerCOM targetManager, 
      string targetProjectPath)
    {
      trace("TransferProject2", "objectPath=" + objectPath + " targetProjectPath=" + targetProjectPath);
      try
      {
        // if source path of this call is not rooted then in .NET path will be resolved
        // with current working directory, which not serve to us
        // that's why we support source path rooting
        if (! Path.IsPathRooted(objectPath))
        {
          trace("TransferProject2", "source path is not rooted, try to convert");
          // DirectoryInfo.FullName resolves the relative path against the process current
          // directory, e.g. "proj" with current directory C:\Work becomes C:\Work\proj.
          DirectoryInfo _d = new DirectoryInfo(objectPath);
          objectPath = _d.FullName;
          trace("TransferProject2", "fixed source path is now " + objectPath);
        }

        IStorageManager _targetManager = ((CManagerCOM)targetManager)._manager;
        _manager.TransferProject(objectPath, (IStorageManager)_targetManager, targetProjectPath);
      }
      catch (Exception exc)
      {
        rethrowException("TransferProject2", exc);
        throw;
      }
    }

    /// <summary>
    /// The instance type requested is always DDRoot's full name; configType only appears in the
    /// trace. The loaded root is wrapped in ConfigRootWrapper before it is returned to COM.
    /// </summary>
    ConfigRootWrapper IStorageManagerCOM.OpenProjectInstance(string objectPath, string configType)
    {
      trace("OpenProjectInstance", "objectPath=" + objectPath + " configType=" + configType);
      try
      {
        Type ty = typeof(Zendelor.Configuration.XClassify.DDRoot);
        IConfigRoot root = (IConfigRoot)_manager.OpenProjectInstance(objectPath, ty.FullName, null);
        trace("OpenProjectInstance", "object instance loaded, type=" + root.GetType().ToString());
        return new ConfigRootWrapper(root);
      }
      catch (Exception exc)
      {
        rethrowException("OpenProjectInstance", exc);
        throw;
      }
    }

    /// <summary>
    /// Turns a COM array argument into a list of strings. Null throws ArgumentNullException and a
    /// non-array throws ArgumentException. Each element must be a non-empty string: a non-string
    /// element becomes null through "as" and is rejected under the name parName + "[]". An empty
    /// array gives an empty list, so callers check the count themselves.
    /// </summary>
    List<string> convertVarStringArray(object vList, string parName)
    {
      Guard.ArgumentNotNull(vList, parName);
      if (!vList.GetType().IsArray)
      {
        throw new System.ArgumentException(parName + " must be an array");
      }
      List<string> list = new List<string>();
      IEnumerable e = (IEnumerable) vList;
      System.Collections.IEnumerator i = e.GetEnumerator();
      while (i.MoveNext())
      {
        string curr = i.Current as string;
        Guard.ArgumentNonEmptyString(curr, parName + "[]");

        list.Add(curr);
      }

      return list;
    }

    // IStorageManagerCOM
    void IStorageManagerCOM.PurgeFileGroup(string objectPath)
    {
      try
      {
        // Validation sits inside the try, so an empty or null path also reaches COM as a
        // COMException.
        Guard.ArgumentNonEmptyString(objectPath, "objectPath");
        trace("PurgeFileGroup", "objectPath=" + objectPath);
        ReadOnlyCollection<string> list = _manager.GetProjectList();
        // Removes the group root and every member: for objectPath "grp" the test below matches
        // "grp" and "grp#a.txt" but not "grp2" or "grp_a".
        foreach (string p in list)
        {
          // project is a part of group if it's the group's name or starts with it and "#"
          // (short version, because projects in groups contain all root's attributes in name)
          if (p != objectPath && !p.StartsWith(objectPath + "#"))
          {
            continue;
          }
          trace("PurgeFileGroup", "purge object " + p + " exists - purge it");
          _manager.PurgeProject(p);
        }
      }
      catch (Exception exc)
      {
        rethrowException("PurgeFileGroup", exc);
        throw;
      }
    }

    // IStorageManagerCOM
    void IStorageManagerCOM.UploadFileGroup(string objectPath, object fileNames, object fileLocations)
    {
      // Replaces a whole file group. It validates that both arrays are non-empty and the same
      // length, purges any existing group members, then checks that every source file exists. Only
      // then does it write the root project and one child project per file, storing the name list
      // on the root last. Because the existence check follows the purge, a missing source file
      // leaves the old group already removed.
      try
      {
        Guard.ArgumentNonEmptyString(objectPath, "objectPath");
        trace("UploadFileGroup", "objectPath=" + objectPath);

        List<string> objNames = convertVarStringArray(fileNames, "fileNames");
        List<string> objLocations = convertVarStringArray(fileLocations, "fileLocations");
        if (objNames.Count == 0)
        {
          throw new System.ArgumentException("fileNames is empty");
        }
        if (objLocations.Count == 0)
        {
          throw new System.ArgumentException("fileLocations is empty");
        }
        if (objNames.Count != objLocations.Count)
        {
          throw new System.ArgumentException("arrays fileNames and fileLocations must have same size");
        }
        ReadOnlyCollection<string> list = _manager.GetProjectList();
        foreach (string p in list)
        {
          // project is a part of group if it's the group's name or starts with it and "#"
          // (short version, because projects in groups contain all root's attributes in name)
          if (p != objectPath && !p.StartsWith(objectPath + "#"))
          {
            continue;
          }
          _manager.PurgeProject(p);
        }

        // check if each file to upload exist
        foreach (string f in objLocations)
        {
          if (!File.Exists(f))
          {
            throw new IOException("file does not exist: " + f);
          }
        }

        object root = _manager.CreateProject(objectPath);
        ObjectHeader hdr = new ObjectHeader();
        // The root and every member project get the same header values.
        hdr.customFormat = 33;
        hdr.customFlags = 55;
        _manager.WriteHeader(root, hdr);
        List<string> list_names = new List<string>();
        for (int i=0; i < objNames.Count; i++)
        {
          // Member name is objectPath + "#" + file name, e.g. "grp" and "a.txt" give "grp#a.txt".
          // This is the form matched by the purge test and read back by GetFileGroup.
          string projPath = objectPath + "#" + objNames[i];
          string location = objLocations[i];
          list_names.Add(objNames[i]);

          // create project
          object project = _manager.CreateProject(projPath);
          ObjectHeader hdr2 = new ObjectHeader();
          hdr2.customFormat = 33;
          hdr2.customFlags = 55;
          _manager.WriteHeader(project, hdr2);
          // perform upload of one file
          int totalBytes = 0;
          int fileBlocks = 0;
          using (FileStream fs = new FileStream(location, FileMode.Open, FileAccess.Read, FileShare.Read, 65536))
          {
            // Files are cut into 131072-byte items named data::data0, data::data1 and so on. A
            // 300000-byte file gives items of 131072, 131072 and 37856 bytes in data0 to data2,
            // and an empty file gives no items.
            byte[] buf = new byte[131072];
            int nBlocks = 0;
            while (fs.Position < fs.Length)
            {
              int actualBytes = fs.Read(buf, 0, 131072);
              totalBytes += actualBytes;
              // Each item gets its own array of exactly the bytes read, since buf is reused for
              // the next read and the last read is usually short.
              byte[] data = new byte[actualBytes];
              System.Array.Copy(buf, data, actualBytes);
              _manager.WriteItem(project, "data::data" + nBlocks++, data);
              fileBlocks++;
            }
          }
          _manager.CloseProject(project);
        }
        // write list of file names
        _manager.WriteItem(root, "data::slist", list_names);
        _manager.CloseProject(root);
      }
      catch (Exception exc)
      {
        rethrowException("UploadFileGroup", exc);
        throw;
      }
    }

    // IStorageManagerCOM
    object IStorageManagerCOM.GetFileGroupList(string objectPath)
    {
      // Returns null when no project has exactly this name or the root holds no items. Otherwise
      // it returns the stored names as object[], which reaches COM as an array of variants.
      try
      {
        Guard.ArgumentNonEmptyString(objectPath, "objectPath");
        trace("GetFileGroupList", "objectPath=" + objectPath);
        ReadOnlyCollection<string> list = _manager.GetProjectList();
        if (!list.Contains(objectPath))
        {
          // file group has not been uploaded yet, return null
          trace("GetFileGroupList", "object " + objectPath + " doesn't exist, return null");
          return null;
        }
        // open container and get list of file names
        object container = _manager.OpenProject(objectPath);
        _manager.GetHeader(container);
        if (!_manager.ItemsExist(container))
        {
          trace("GetFileGroupList", "object " + objectPath + " is empty, return null");
          return null;
        }
        List<string> array_names = _manager.GetItemDataAsObject(container, "data::slist") as List<string>;
        object[] result = new object[array_names.Count];
        int i = 0;
        foreach (string name in array_names)
        {
          result[i++] = name;
        }
        _manager.CloseProject(container);
        return result;
      }
      catch (Exception exc)
      {
        rethrowException("GetFileGroupList", exc);
        throw;
      }
    }

    // IStorageManagerCOM
    void IStorageManagerCOM.GetFileGroup(string objectPath, object fileNames, object fileLocations)
    {
      // Extracts group members to files: the contents of objectPath#fileNames[i] are written to
      // fileLocations[i]. Every destination is checked before any is written, so no file is
      // produced when any target already exists.
      try
      {
        Guard.ArgumentNonEmptyString(objectPath, "objectPath");
        trace("GetFileGroup", "objectPath=" + objectPath);

        List<string> objNames = convertVarStringArray(fileNames, "fileNames");
        List<string> objLocations = convertVarStringArray(fileLocations, "fileLocations");
        if (objNames.Count == 0)
        {
          throw new System.ArgumentException("fileNames is empty");
        }
        if (objLocations.Count == 0)
        {
          throw new System.ArgumentException("fileLocations is empty");
        }
        if (objNames.Count != objLocations.Count)
        {
          throw new System.ArgumentException("arrays fileNames and fileLocations must have same size");
        }

        // check that no destination file exists yet
        foreach (string dst in objLocations)
        {
          if (File.Exists(dst))
          {
            throw new IOException("destrination file exists: " + dst);
          }
          string folder = Path.GetDirectoryName(dst);
          // The result is not acted on here; a folder that fails Guard's checks is only reported
          // to the debug output.
          Guard.DirectoryCanBeDeleted(folder);
        }
        for (int i = 0; i < objNames.Count; i++)
        {
          string srcObj = objectPath + "#" + objNames[i];
          string dstFile = objLocations[i];
          string folder = Path.GetDirectoryName(dstFile);
          // Missing destination folders are created, together with any missing parents.
          if (!Directory.Exists(folder))
          {
            Directory.CreateDirectory(folder);
          }
          _manager.GetProjectDataAsFile(srcObj, dstFile);
        }
      }
      catch (Exception exc)
      {
        rethrowException("GetFileGroup", exc);
        throw;
      }
    }

    // IStorageManagerCOM
    void IStorageManagerCOM.Dispose2()
    {
      // Releases the inner manager without suppressing finalization; a later finalizer run finds
      // disposed already set and releases nothing more.
      try
      {
        Dispose(false);
      }
      catch (Exception exc)
      {
        rethrowException("Dispose2", exc);
        throw;
      }
    }


    // IDisposable
    void IDisposable.Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    ~CManagerCOM()
    {
      safeTrace("CManagerCOM::~CManagerCOM");
      Dispose(false);
    }

    /// <summary>
    /// The explicit, Dispose2 and finalizer paths all dispose the inner manager; the disposing flag
    /// is only traced.
    /// </summary>
    void Dispose(bool disposing)
    {
      if (!disposed)
      {
        safeTrace("Dispose", "disposing=" + disposing);
        ((IDisposable)_manager).Dispose();
        _manager = null;
      }
      disposed = true;
    }
  }
}
