using System;
using System.IO;
using System.Diagnostics;

namespace BRAROZO.X4D.LicenseServer.LicenseClient
{
    /// <summary>
    /// supplies static functions checking a specific condition -> exception if violated
    /// The name of the functions tells what is expected 
    /// </summary>
    internal static class Guard
    {
        /// <summary>
        /// checks the argument value. if null -> ArgumentNullException
        /// </summary>
        /// <param name="argumentValue"></param>
        /// <param name="argumentName"></param>
        public static void ArgumentNotNull(object argumentValue, string argumentName)
        {
            if (argumentValue == null)
            {
                throw new ArgumentNullException(argumentName);
            }
        }

        /// <summary>
        /// checks the argument value. if the trimmed value is empty -> ArgumentNullException or ArgumentException
        /// </summary>
        /// <param name="argumentValue"></param>
        /// <param name="argumentName"></param>
        public static void ArgumentNotNullOrEmptyString(string argumentValue, string argumentName)
        {
            if (String.IsNullOrEmpty(argumentValue))
                throw new ArgumentNullException(argumentName, "String can not be null or empty");

            if (argumentValue.Trim().Length == 0)
                throw new ArgumentException("String can not be null or empty", argumentName);
        }


        /// <summary>
        /// checks the directory. if the directory does not exist -> ArgumentException
        /// </summary>
        /// <param name="argumentValue"></param>
        /// <param name="argumentName"></param>
        public static void ArgumentIsAnExistingFolder(string argumentValue, string argumentName)
        {
            ArgumentNotNullOrEmptyString(argumentValue, argumentName);
            if (!Directory.Exists(argumentValue))
                throw new ArgumentException("Directory doesn't exist: " + argumentValue, argumentName);
        }

        private static string _tempDir = Path.GetDirectoryName(Path.GetTempFileName());
        private static bool directoryCanBeUsedForDataFiles(string directoryPath, out string errmsg, out string folder)
        {
            errmsg = null;
            folder = null;

            if (string.IsNullOrEmpty(directoryPath))
            {
                errmsg = "directory path is empty";
                return false;
            }

            string directory = directoryPath.Trim();

            if (directory.Length < 3)
            {
                errmsg = "directory path is too short" ;
                folder = directory;
                return false;
            }

            DirectoryInfo di = new DirectoryInfo(directory);
            directory = di.FullName;

            // C:\aa\bb\cc\
            string[] parts = directory.Split(Path.DirectorySeparatorChar);
            if (parts.Length < 2)
            {
                errmsg = "directory path contains too few items";
                folder = directory;
                return false;
            }

            if (parts[1].Length < 1)
            {
                errmsg = "directory path specifies a full drive";
                folder = directory;
                return false;
            }

            // bsp c:\program files ....
            string baseFolder = string.IsNullOrEmpty(Environment.SystemDirectory) ? null : new DirectoryInfo(Environment.SystemDirectory).Parent.FullName;
            if (baseFolder != null && directory.StartsWith(baseFolder, StringComparison.InvariantCultureIgnoreCase))
            {
                errmsg = "can not use the directory within the system directory";
                folder = baseFolder;
                return false;
            }

            if (String.Equals(directory, _tempDir, StringComparison.InvariantCultureIgnoreCase))
            {
                errmsg = "the directory is a user tempdir";
                folder = _tempDir;
                return false;
            }


            // bsp ... \ application data exclude usually for administrators, but for users
            foreach (Environment.SpecialFolder f in Enum.GetValues(typeof(Environment.SpecialFolder)))
            {
                baseFolder = Environment.GetFolderPath(f);
                if (String.Equals(directory, baseFolder, StringComparison.InvariantCultureIgnoreCase))
                {
                    errmsg = "the directory matches with the special folder " + f.ToString();
                    folder = baseFolder;
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// checks the directory. if the directory cannot be used for datafiles -> DirectoryNotFoundException
        /// </summary>
        /// <param name="directoryPath"></param>
        public static void ThrowIfDirectoryCanNotBeUsedForDataFiles(string directoryPath)
        {
            string errmsg, folder;
            if (!directoryCanBeUsedForDataFiles(directoryPath, out errmsg, out folder))
            {
                Trace.WriteLine("Zendelor.X4DConfigManager.Guard.ThrowIfDirectoryCanNotBeUsedForDataFiles fails for " + directoryPath);
                throw new DirectoryNotFoundException(errmsg + ":" + folder);
            }
        }

        /// <summary>
        /// checks the directory. if the directory cannot be used for datafiles -> false
        /// </summary>
        /// <param name="directoryPath"></param>
        public static bool DirectoryCanBeUsedForDataFiles(string directoryPath)
        {
            string folder, errmsg;
            bool ok = directoryCanBeUsedForDataFiles(directoryPath, out errmsg, out folder);
            if (!ok)
            {
                Trace.WriteLine("Zendelor.X4DConfigManager.Guard.DirectoryCanBeUsedForDataFiles fails for " + directoryPath);
            }
            return ok;
        }
    }
}
