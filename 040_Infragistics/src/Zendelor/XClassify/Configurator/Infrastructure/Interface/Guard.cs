using System;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Security.Principal;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	public static class Guard
	{
    /// <summary>
    /// Checks the argument value to be non-null
    /// </summary>
    /// <param name="argumentValue">Value of the argument to check</param>
    /// <param name="argumentName">Name of the argument</param>
    public static void ArgumentNotNull(object argumentValue, string argumentName)
    {
      Microsoft.Practices.CompositeUI.Utility.Guard.ArgumentNotNull(argumentValue, argumentName);
    }

    /// <summary>
    /// Checks the argument value to be non-null and not empty
    /// </summary>
    /// <param name="argumentValue">Value of the argument to check</param>
    /// <param name="argumentName">Name of the argument</param>
    public static void ArgumentNotNullOrEmptyString(string argumentValue, string argumentName)
    {
      Microsoft.Practices.CompositeUI.Utility.Guard.ArgumentNotNullOrEmptyString(argumentValue, argumentName);
    }

    /// <summary>
    /// Check to ensure an enum can be converted to a value within the range of the enum.
    /// </summary>
    /// <param name="enumType">The type of the Enum.</param>
    /// <param name="value">The value to validate</param>
    /// <param name="argumentName">Name of the argument</param>
    public static void EnumValueIsDefined(Type enumType, object value, string argumentName)
    {
      Microsoft.Practices.CompositeUI.Utility.Guard.EnumValueIsDefined(enumType, value, argumentName);
    }

    /// <summary>
    /// Checks a type to be assignable from another type.
    /// </summary>
    /// <remarks>Call <b>after</b> Guard.ArgumentNotNull in case the provided type can be null</remarks>
    /// <param name="assignee">The type assignability will be checked against.</param>
    /// <param name="providedType">The type assignability will be checked for.</param>
    /// <param name="argumentName">The name of the argument that was provided.</param>
    public static void TypeIsAssignableFromType(Type assignee, Type providedType, string argumentName)
    {
      Microsoft.Practices.CompositeUI.Utility.Guard.TypeIsAssignableFromType(assignee, providedType, argumentName);
    }

    /// <summary>
    /// The temp directory is worked out once, from the folder of a newly created temp file; that
    /// call also leaves an empty file behind in it.
    /// </summary>
    private static string _tempDir = Path.GetDirectoryName(System.IO.Path.GetTempFileName());
 
    /// <summary>
    /// Throws if the directory must not be deleted.
    /// </summary>
    public static void ThrowIfDirectoryCanNotBeDeleted(string directoryPath)
    {
	    string msg;
      string folder;
      if (!directoryCanBeDeleted(directoryPath, out msg, out folder))
      {
				Trace.WriteLine("XClassify.Configurator.Guard.ThrowIfDirectoryCanNotBeDeleted fails for " + directoryPath);
        // A refusal is reported as DirectoryNotFoundException, with the reason and the offending
        // folder joined by a colon.
        throw new DirectoryNotFoundException(msg + ":" + folder);
	    }
    }

    /// <summary>
    /// Checks whether the directory may be deleted.
    /// </summary>
    public static bool DirectoryCanBeDeleted(string directoryPath)
    {
	    string msg;
      string folder;
      bool directoryOkToDelete = directoryCanBeDeleted(directoryPath, out msg, out folder);
      if (!directoryOkToDelete)
      {
				Trace.WriteLine("XClassify.Configurator.Guard.DirectoryCanBeDeleted fails for " + directoryPath);

			}
      return directoryOkToDelete;
    }

    private static bool directoryCanBeDeleted(string directoryPath, out string errmsg, out string folder)
    {
	    errmsg = null;
      folder = null;

	    // Checks run in order, and the first one that matches sets the message and the folder and
	    // returns false.
	    if (string.IsNullOrEmpty(directoryPath))
      {
        errmsg = "directory path is empty";
		    return false;
	    }

      directoryPath = directoryPath.Trim();
      // Paths shorter than three characters after trimming are refused, for example "C:" or "\".
      if (directoryPath.Length < 3)
	    {
        errmsg = "directory path is too short";
        folder = directoryPath;
        return false;
      }

      DirectoryInfo directoryInfo = new DirectoryInfo(directoryPath);
      // Relative paths are made full against the current directory before the checks that follow.
      directoryPath = directoryInfo.FullName;

      string[] fragments = directoryPath.Split(Path.DirectorySeparatorChar);
      if (fragments.Length < 2)
      {
        errmsg = "directory path contains too few items";
        folder = directoryPath;
        return false;
      }

      // After splitting "C:\" into "C:" and an empty string, the second part is empty, so a drive
      // root is refused here.
      if (fragments[1].Length < 1)
      {
        errmsg = "directory path specifies a full drive";
        folder = directoryPath;
        return false;
      }

      directoryPath = directoryPath.TrimEnd(Path.DirectorySeparatorChar);
      string checkdir = Environment.CurrentDirectory;
      // This is a prefix test: the directory in use, or any directory above it, is refused, and so
      // is any sibling whose name extends the same prefix.
      if (checkdir.StartsWith(directoryPath, StringComparison.InvariantCultureIgnoreCase))
      {
        errmsg = "can not delete the current directory";
				folder = checkdir;
        return false; // we are running from here ...
      }

      // The parent of the system directory is the OS root, for example the Windows folder;
      // everything below it is refused.
      checkdir = new DirectoryInfo(Environment.SystemDirectory).Parent.FullName;
      if (directoryPath.StartsWith(checkdir, StringComparison.InvariantCultureIgnoreCase))
      {
        errmsg = "can not delete the directory within the system directory";
				folder = checkdir;
        return false; // the OS is here...
      }
      if (string.Equals(directoryPath, _tempDir, StringComparison.InvariantCultureIgnoreCase))
	    {
        errmsg = "the directory to be deleted is a user tempdir";
        folder = _tempDir;
        return false; // the temp folder is not deleted because unknwon third party processes may run from there
      }

      // Only an exact match with a special folder is refused here; subfolders of special folders
      // still pass.
      foreach (Environment.SpecialFolder specialFolder in Enum.GetValues(typeof(Environment.SpecialFolder)))
	    {
        checkdir = Environment.GetFolderPath(specialFolder);
        if (string.Equals(directoryPath, checkdir, StringComparison.InvariantCultureIgnoreCase))
	      {
          errmsg = "the directory to be deleted matches with the special folder " + specialFolder.ToString();
          folder = checkdir;
			    return false; // none of the special directories
        }
      }

      return true;
    }

  }
}
