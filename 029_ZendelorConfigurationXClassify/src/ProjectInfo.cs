using System;
using System.IO;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.XClassify
{
  /// <summary>
  /// ProjecInfo Class to store the information about the project for enumeration
  /// </summary>
  class ProjectInfo: IProjectInfo, IDisposable
  {
    CController _controller = null;
    string _projectName = null;
    string _projectPath;
    string _clientName = null;
	Version _version;
    ProjectType _projectType = ProjectType.XML;
    string _CidFile;
    bool disposed;
    long _projectSize;
    //
	private ProjectInfo()
	{
    }
    /// <summary>
    /// The path's last segment becomes the name, so a trailing separator yields an empty name.
    /// </summary>
    public ProjectInfo(IConfigurationController cController, string ProjectPath)
    {
      // The controller must be a CController; any other implementation leaves it null and
      // refreshInfo then throws.
      _controller = cController as CController;
      _projectPath = ProjectPath;
      string[] arr = _projectPath.Split(Path.DirectorySeparatorChar);
      _projectName = arr[arr.Length - 1];

      // A project directory must contain an Jalnevo subfolder holding exactly one project .zip or
      // .xml file.
      DirectoryInfo dp = new DirectoryInfo(Path.Combine(_projectPath, "Jalnevo"));
      if (dp == null || !dp.Exists)
        throw new InvalidDataException("Invalid project " + _projectPath);
      _CidFile =  GetProjectFile(_projectPath, dp);

      // Presence of Cfg\Project.zip marks the project as XCE; otherwise it stays XML.
      if (File.Exists(Path.Combine(_projectPath, "Cfg", "Project.zip")))
        _projectType = ProjectType.XCE;

      refreshInfo();

      //Get Version from the project file name
      string[] csa = Path.GetFileName(_CidFile).Split(new char[]{'_','.'}, StringSplitOptions.RemoveEmptyEntries);
      _version = new Version();
      // Version is read only when there are exactly five parts, taking the second to fourth as
      // major, minor and revision; parsing stops at the first non-number.
      if (csa.Length == 5)
      {
        bool ok = true;
        int iv = 0;
        if (ok)
        {
          ok = ok && Int32.TryParse(csa[1], out iv);
          if (ok) _version.Major = iv;
        }
        if (ok)
        {
          ok = ok && Int32.TryParse(csa[2], out iv);
          if (ok) _version.Minor = iv;
        }
        if (ok)
        {
          ok = ok && Int32.TryParse(csa[3], out iv);
          if (ok) _version.Revision = iv;
        }
      }
    }

    /// <summary>
    /// Exactly one .zip, or else exactly one .xml, is allowed in the folder; a .zip alongside any
    /// .xml is rejected.
    /// </summary>
    internal static string GetProjectFile(string projectPath, DirectoryInfo dp)
    {
      FileInfo[] fs = dp.GetFiles("*.zip", SearchOption.TopDirectoryOnly);
      if (fs.Length == 0)
      {
        fs = dp.GetFiles("*.xml", SearchOption.TopDirectoryOnly);
        if (fs.Length == 0)
          throw new InvalidDataException("No zip/xml file in " + dp.FullName);
        if (fs.Length != 1)
          throw new InvalidDataException("More than one zip/xml file in " + dp.FullName);
      }
      else if (fs.Length == 1)
      {
        FileInfo[] fx = dp.GetFiles("*.xml", SearchOption.TopDirectoryOnly);
        if (fx.Length > 0)
          throw new InvalidDataException("More than one zip/xml file in " + dp.FullName);
      }
      else
      {
        throw new InvalidDataException("More than one zip file in " + dp.FullName);
      }
      return fs[0].FullName;
    }

    void refreshInfo()
    {
      _projectSize = Project.GetApproximateSize(_controller.StorageManager, _projectPath);
    }

    public override string ToString()
    {
      if (_controller == null)
      {
        return "[NOT INITIALIZED]";
      }
      else
      {
        return string.Format("Name={0} ClientName={1} Version={2} ModifiedDate={3} ApproximateSize={4} Path={5}", 
          _projectName, _clientName, _version, ModifiedDate, ApproximateSize, _projectPath);
      }
    }

    #region Properties
    /// <summary>
    /// Name of the Project
    /// </summary>
    public string Name { get { return _projectName; } }
    /// <summary>
    /// Path of the project
    /// </summary>
    public string ProjectPath
    {
      get { return _projectPath; }
    }
    public ProjectType ProjectType
    {
      get { return _projectType; }
    }
    /// <summary>
    /// Name of the client
    /// </summary>
    public string ClientName { get { return _clientName; } }
    /// <summary>
    /// Version of the project
    /// </summary>
    public IVersion Version { get { return _version; } }
    /// <summary>
    /// ModifiedDate of the project: computes dynamically from every time, as in
    /// comparison to updating the value using file watcher this is never outdated
    /// </summary>
    public DateTime ModifiedDate
    {
      get
      {
        FileInfo fi = new FileInfo(_CidFile);
        return fi.LastWriteTime;
      }
    }
    /// <summary>
    /// Approximate Size of the project
    /// This can be used to for the sorting of projects
    /// </summary>
    public long ApproximateSize
    {
      get
      {
        return _projectSize;
      }
    }
    #endregion

    public void Refresh()
    {
      refreshInfo();
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    void Dispose(bool disposing)
    {
      if (disposed)
      {
        return;
      }
      disposed = true;
    }

  }
}
