/*
 * Static argument and path checks that throw standard argument exceptions or report failures to
 * the Windows debug output. The directory check resolves a path to its full form and refuses it
 * when it is too short, a drive root, a prefix of the current directory, inside the system
 * directory's parent, or exactly a special folder. Its public pair either returns that verdict or
 * throws on it.
 */
using System;
using System.IO;
using Zendelor.Configuration.Framework;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.XClassify
{
  internal static class Guard
  {
    private const string csTraceModuleName = "Guard::";

    [DllImport("kernel32.dll")]
    static extern void OutputDebugString(string lpOutputString);

    static void safeTrace(string source)
    {
      string text = "Zendelor.Configuration.Framework::" + csTraceModuleName + source + Environment.NewLine;
      OutputDebugString(text);
    }

    static void safeTrace(string source, string message)
    {
      string text = "Zendelor.Configuration.Framework::" + csTraceModuleName + source + ": " + message + Environment.NewLine;
      OutputDebugString(text);
    }

    public static void ArgumentNotNull(object value, string valueName)
    {
      if (value == null)
      {
        throw new ArgumentNullException(valueName);
      }
    }

    /// <summary>
    /// Null gives ArgumentNullException and an empty string gives ArgumentException;
    /// whitespace-only strings pass.
    /// </summary>
    public static void ArgumentNonEmptyString(string value, string valueName)
    {
      if (value == null)
      {
        throw new ArgumentNullException(valueName);
      }
      if (string.IsNullOrEmpty(value))
      {
        throw new ArgumentException("argument may not be empty", valueName);
      }
    }

    /// <summary>
    /// Throws DirectoryNotFoundException with message "reason:folder"; for an empty path folder is
    /// null, giving "directory path is empty:".
    /// </summary>
    static public void ThrowIfDirectoryCanNotBeDeleted(string directoryPath)
    {
      string errmsg;
      string folder;
      if (! directoryCanBeDeleted(directoryPath, out errmsg, out folder))
      {
        safeTrace("ThrowIfDirectoryCanNotBeDeleted", "fails for " + directoryPath + ": " 
          + (string.IsNullOrEmpty(errmsg) ? "no message" : errmsg));
        throw new DirectoryNotFoundException(errmsg + ":" + folder);
      }
    }

    /// <summary>
    /// Returns the verdict and traces the reason on failure, without throwing.
    /// </summary>
    static public bool DirectoryCanBeDeleted(string directoryPath)
    {
      string errmsg;
      string folder;
      bool res = directoryCanBeDeleted(directoryPath, out errmsg, out folder);
      if (! res)
      {
        safeTrace("DirectoryCanBeDeleted", "fails for " + directoryPath + ": " 
          + (string.IsNullOrEmpty(errmsg) ? "no message" : errmsg));
      }
      return res;
    }

    /// <summary>
    /// errmsg and folder are set only on failure. folder holds the path that caused the refusal,
    /// which can be the current, system or special folder rather than the input.
    /// </summary>
    static bool directoryCanBeDeleted(string directoryPath, out string errmsg, out string folder)
    {
      errmsg = null;
      folder = null;

      if (directoryPath == null || directoryPath == string.Empty)
      {
        errmsg = "directory path is empty";
        return false;
      }

      string structPath = directoryPath.Trim();
      // A trimmed length under 3 rejects inputs such as "C:" or "D".
      if (structPath.Length < 3)
      {
        errmsg = "directory path is too short";
        folder = structPath;
        return false;
      }
      // A relative path becomes absolute here against the current directory, and the later checks
      // use that full path.
      DirectoryInfo directoryInfo = new DirectoryInfo(structPath);
      structPath = directoryInfo.FullName;
      // After resolving to a full path a drive root like "C:\" splits into two parts; having no
      // parent excludes it.
      string[] parts = structPath.Split(Path.DirectorySeparatorChar);
      if (parts.Length < 2 || directoryInfo.Parent == null)
      {
        errmsg = "directory path contains too few items";
        folder = structPath;
        return false;
      }

      // check that current directory does not appear in the path being deleted
      string currentFolder = Environment.CurrentDirectory;
      // A case-insensitive string prefix test: path C:\Work with current directory C:\Work\Proj is
      // refused, as is the current directory itself or any of its ancestors.
      if (currentFolder.StartsWith(structPath, StringComparison.InvariantCultureIgnoreCase))
      {
        errmsg = "can not delete the current directory";
        folder = currentFolder;
        return false;
      }

      // check that system directory does not appear in the path being deleted
      currentFolder = Environment.SystemDirectory;
      // extend directory up to its parent, e.g. if SysDir is C:\WINDOWS\system32
      // limit dir will be C:\WINDOWS
      // Mono reports no system directory; then there is none to protect.
      DirectoryInfo systemDirectoryInfo = string.IsNullOrEmpty(currentFolder) ? null : new DirectoryInfo(currentFolder);
      currentFolder = systemDirectoryInfo == null ? null : systemDirectoryInfo.Parent.FullName;
      // Any path starting with that parent folder is refused, case-insensitively.
      if (currentFolder != null && structPath.StartsWith(currentFolder, StringComparison.InvariantCultureIgnoreCase))
      {
        errmsg = "can not delete the directory within the system directory";
        folder = currentFolder;
        return false;
      }

      // check that special folders do not match with the directory to be deleted
      foreach (Environment.SpecialFolder sf in Enum.GetValues(typeof(Environment.SpecialFolder)))
      {
        currentFolder = Environment.GetFolderPath(sf);
        // Only an exact match counts, after trimming a trailing separator so
        // "C:\Users\x\Documents\" equals the folder path; folders below a special folder pass.
        if (string.Equals(structPath.TrimEnd(Path.DirectorySeparatorChar), currentFolder, StringComparison.InvariantCultureIgnoreCase))
        {
          errmsg = "the directory to be deleted matches with the special folder " + sf.ToString();
          folder = currentFolder;
          return false;
        }
      }

      return true;
    }
  }
}
