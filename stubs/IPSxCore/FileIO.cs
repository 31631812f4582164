// Stands in for the product's missing core IPSxCore: file helpers (copy, extract, delete, move with retries) and the system variables the service and API read.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;

namespace IPSxCore
{
    [Flags]
    public enum CopyFlags
    {
        None = 0, Overwrite = 1, OverWrite = Overwrite, Recursive = 2, NolevelNav = 4, DontReplace = 8,
        DestinationDirectoryIsValid = 16, CreateLogDirectory = 32, Sync = 64, Create = 128, CreateDirectory = 256, NoOverWrite = 512
    }

    public static partial class FileIO
    {
        public static string GetTempPath()
        {
            string path = Path.Combine(Path.GetTempPath(), "IPSx");
            Directory.CreateDirectory(path);
            return path;
        }

        /// <summary>Makes the folder of a file that is about to be written; an existing file is removed first (with DontReplace too: its callers then copy onto the path).</summary>
        public static bool PrepareWrite(string path, CopyFlags flags = CopyFlags.Overwrite, int retries = 0)
        {
            string dir = Path.GetDirectoryName(Path.GetFullPath(path));
            Directory.CreateDirectory(dir);
            if (File.Exists(path)) return TryDelete(path);
            return true;
        }

        public static bool TryDelete(string path)
        {
            try
            {
                if (File.Exists(path)) File.Delete(path);
                else if (Directory.Exists(path)) Directory.Delete(path, true);
                return true;
            }
            catch (Exception ex) { Log.TraceException(ex, "TryDelete " + path); return false; }
        }

        /// <summary>Deletes the files matching the pattern below the folder, then the folders left empty.</summary>
        public static bool TryDeleteDirectory(string path, string pattern = "*.*")
        {
            if (!Directory.Exists(path)) return true;
            try
            {
                foreach (var f in Directory.GetFiles(path, pattern, SearchOption.AllDirectories)) File.Delete(f);
                foreach (var d in Directory.GetDirectories(path, "*", SearchOption.AllDirectories).OrderByDescending(d => d.Length))
                    if (!Directory.EnumerateFileSystemEntries(d).Any()) Directory.Delete(d);
                if (!Directory.EnumerateFileSystemEntries(path).Any()) Directory.Delete(path);
                return true;
            }
            catch (Exception ex) { Log.TraceException(ex, "TryDeleteDirectory " + path); return false; }
        }

        public static bool TryMove(string source, string destination, bool overwrite = true, bool createDirectory = true, int retries = 0)
        {
            for (int i = 0; ; i++)
            {
                try
                {
                    if (createDirectory) Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(destination)));
                    if (overwrite && File.Exists(destination)) File.Delete(destination);
                    File.Move(source, destination);
                    return true;
                }
                catch (IOException ex)
                {
                    if (i >= retries) { Log.TraceException(ex, "TryMove " + source); return false; }
                    Thread.Sleep(200);
                }
            }
        }

        /// <summary>Copies a folder's files and subfolders; files whose extension is listed are left out.</summary>
        public static bool CopyFiles(string source, string destination, CopyFlags flags = CopyFlags.Overwrite | CopyFlags.Recursive, string[] excludeExtensions = null)
        {
            if (!Directory.Exists(source)) return false;
            foreach (var file in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                if (Excluded(file, excludeExtensions)) continue;
                string target = Path.Combine(destination, file.Substring(source.TrimEnd('/', '\\').Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(file, target, (flags & CopyFlags.DontReplace) == 0);
            }
            return true;
        }

        /// <summary>Unpacks a zip into a folder; NolevelNav drops the archive's top folder; entries whose extension is listed are left out.</summary>
        public static bool Extract(string zipPath, string destination, CopyFlags flags = CopyFlags.Overwrite, object progress = null, string[] excludeExtensions = null)
        {
            using (var zip = ZipFile.OpenRead(zipPath))
            {
                string[] names = zip.Entries.Select(e => e.FullName.Replace('\\', '/')).ToArray();
                string top = null;
                if ((flags & CopyFlags.NolevelNav) != 0 && names.Length > 0 && names.All(n => n.Contains('/')))
                {
                    string first = names[0].Substring(0, names[0].IndexOf('/') + 1);
                    if (names.All(n => n.StartsWith(first, StringComparison.Ordinal))) top = first;
                }
                Directory.CreateDirectory(destination);
                foreach (var e in zip.Entries)
                {
                    string name = e.FullName.Replace('\\', '/');
                    if (top != null) name = name.Substring(top.Length);
                    if (name.Length == 0 || name.EndsWith("/") || Excluded(name, excludeExtensions)) continue;
                    string target = Path.GetFullPath(Path.Combine(destination, name));
                    if (!target.StartsWith(Path.GetFullPath(destination), StringComparison.Ordinal)) continue;
                    if (File.Exists(target) && (flags & CopyFlags.Overwrite) == 0) continue;
                    Directory.CreateDirectory(Path.GetDirectoryName(target));
                    e.ExtractToFile(target, true);
                }
            }
            return true;
        }

        private static bool Excluded(string file, string[] extensions)
        {
            if (extensions == null) return false;
            string ext = Path.GetExtension(file).TrimStart('.');
            string name = Path.GetFileName(file);
            return extensions.Any(x => string.Equals(x, ext, StringComparison.OrdinalIgnoreCase) || string.Equals(x, name, StringComparison.OrdinalIgnoreCase));
        }
    }

    public static partial class SystemVariables
    {
        /// <summary>The edition, set by the host (e.g. "IPSxForJalnevo"); from IPSX_EDITION, else "IPSx".</summary>
        public static string AppRootDir { get; set; } = Environment.GetEnvironmentVariable("IPSX_EDITION") ?? "IPSx";
        public static string AssemblyName { get; set; } = Environment.GetEnvironmentVariable("IPSX_EDITION") ?? "IPSx";
        /// <summary>The repository folder; from IPSX_REPOSITORY, else below the common application data.</summary>
        public static string DefaultRepositoryPath { get; set; } = Environment.GetEnvironmentVariable("IPSX_REPOSITORY")
            ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "IPSx", "Repository");
        public static bool IsService { get; set; }
        /// <summary>The folder of the current project, against which its relative paths resolve.</summary>
        public static string ProjectDirectory { get; set; } = "";
        public static string TempDir { get; set; } = Path.Combine(Path.GetTempPath(), "IPSx");
        public static string ApplicationName { get; set; } = "IPSx";
        public static bool IsServer { get; set; }
        public static string ProjectName { get; set; }
        public static string InstallDir { get; set; } = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>The data folder beside the repository (&lt;repository&gt;/../Data).</summary>
        public static string GetDataDir() { return Path.Combine(Path.GetDirectoryName(Path.GetFullPath(DefaultRepositoryPath).TrimEnd('/', '\\')), "Data"); }
        /// <summary>A user's project icon &lt;data&gt;/Icons/&lt;name&gt;.png; null if there is none.</summary>
        public static string FindProjectCustomIcon(string name) { return Existing(Path.Combine(GetDataDir(), "Icons", name + ".png")); }
        /// <summary>A shipped project icon &lt;install&gt;/Icons/Large/&lt;name&gt;.png; null if there is none.</summary>
        public static string FindProjectLargeIcon(string name) { return Existing(Path.Combine(InstallDir, "Icons", "Large", name + ".png")); }
        private static string Existing(string path) { return File.Exists(path) ? path : null; }
        /// <summary>The folder scan configurations are unpacked into.</summary>
        public static string GetProjectDir() { return Directory.CreateDirectory(Path.Combine(FileIO.GetTempPath(), "Projects")).FullName; }
    }
}
