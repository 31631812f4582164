// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): where the runtime keeps its shared state.
// A profile is read from HKLM\Software\Zendelor\Jalnevo\DCore\Profiles\<role>\<profile> (values Connector, ConnectorType,
// ConnectorVersion, DocLevelCount; subkey ConnectorProfile: Root, QueueDirectory, Queue). Queues, jobs, documents and the
// configuration live in folders below Root, so that separate programs hand jobs to each other. Without a Root value the
// folder named by the environment variable ZENDELOR_DCORE_ROOT is used.
using System;
using System.IO;
using System.Threading;
using Microsoft.Win32;

namespace Zendelor.DCore.Interop
{
    internal sealed class Profile
    {
        public string Path = "";
        public string Role = "";
        public string Name = "";
        public string Connector = "ConnectorFS.Connector";
        public string ConnectorType = "FS";
        public string ConnectorVersion = "1.0";
        public string Root;
        public string QueueDirectory;
        public string InputQueue = "";
        public int DocLevelCount = 3;

        public string DocumentDirectory { get { return Store.Dir(System.IO.Path.Combine(Root, "Documents")); } }
        public string ConfigDirectory { get { return Store.Dir(System.IO.Path.Combine(Root, "Config")); } }
        public string LogDirectory { get { return Store.Dir(System.IO.Path.Combine(Root, "Log")); } }
        public string PrivateQueueDirectory { get { return Store.Dir(System.IO.Path.Combine(QueueDirectory, "_private")); } }

        /// <summary>Reads a profile given as "\HKEY_LOCAL_MACHINE\Software\...\Profiles\Role\Name" (or the part below Profiles).</summary>
        public static Profile Read(string profilePath)
        {
            if (string.IsNullOrEmpty(profilePath)) throw new ArgumentException("Invalid profile: no profile path given");
            string p = profilePath.Replace('/', '\\').Trim('\\');
            const string hive = "HKEY_LOCAL_MACHINE\\";
            if (p.StartsWith(hive, StringComparison.OrdinalIgnoreCase)) p = p.Substring(hive.Length);
            if (p.IndexOf("\\DCore\\Profiles\\", StringComparison.OrdinalIgnoreCase) < 0) p = @"Software\Zendelor\Jalnevo\DCore\Profiles\" + p;
            while (p.Contains("\\\\")) p = p.Replace("\\\\", "\\");
            var prof = new Profile { Path = p };
            string[] parts = p.Split('\\');
            prof.Name = parts[parts.Length - 1];
            prof.Role = parts.Length > 1 ? parts[parts.Length - 2] : "";
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(p))
            {
                if (key == null) throw new ArgumentException("Invalid profile: " + profilePath + " not found");
                prof.Connector = Convert.ToString(key.GetValue("Connector", prof.Connector));
                prof.ConnectorType = Convert.ToString(key.GetValue("ConnectorType", prof.ConnectorType));
                prof.ConnectorVersion = Convert.ToString(key.GetValue("ConnectorVersion", prof.ConnectorVersion));
                prof.DocLevelCount = Convert.ToInt32(key.GetValue("DocLevelCount", prof.DocLevelCount));
                using (RegistryKey cp = key.OpenSubKey("ConnectorProfile"))
                {
                    if (cp != null)
                    {
                        prof.Root = Convert.ToString(cp.GetValue("Root", null));
                        prof.QueueDirectory = Convert.ToString(cp.GetValue("QueueDirectory", null));
                        prof.InputQueue = Convert.ToString(cp.GetValue("Queue", ""));
                    }
                }
            }
            if (!Usable(prof.Root)) prof.Root = Environment.GetEnvironmentVariable("ZENDELOR_DCORE_ROOT");
            if (!Usable(prof.Root)) throw new ArgumentException("Invalid profile: no root folder (set ConnectorProfile\\Root or ZENDELOR_DCORE_ROOT)");
            if (!Usable(prof.QueueDirectory)) prof.QueueDirectory = System.IO.Path.Combine(prof.Root, "Queues");
            Store.Dir(prof.Root); Store.Dir(prof.QueueDirectory);
            return prof;
        }

        private static bool Usable(string s) { return !string.IsNullOrEmpty(s) && s.IndexOf('%') < 0; }
    }

    internal static class Store
    {
        private static int counter;

        public static string Dir(string path) { Directory.CreateDirectory(path); return path; }

        public static string NewId()
        {
            return DateTime.UtcNow.ToString("yyyyMMddHHmmssfff") + "_" + System.Diagnostics.Process.GetCurrentProcess().Id + "_" + Interlocked.Increment(ref counter);
        }

        /// <summary>The next document number of a root (the engine's object ids are numbers), counted in the file NextDocId below it.</summary>
        public static int NewDocId(Profile p)
        {
            if (p == null) return Interlocked.Increment(ref counter);
            string f = System.IO.Path.Combine(p.Root, "NextDocId"), lk = f + ".lock";
            for (int i = 0; ; i++)
            {
                try { new FileStream(lk, FileMode.CreateNew).Dispose(); }
                catch (IOException)
                {
                    if (i > 500 || File.GetLastWriteTimeUtc(lk) < DateTime.UtcNow.AddSeconds(-10)) { try { File.Delete(lk); } catch (IOException) { } }
                    Thread.Sleep(10);
                    continue;
                }
                try
                {
                    int n = (File.Exists(f) ? int.Parse(File.ReadAllText(f).Trim()) : 0) + 1;
                    File.WriteAllText(f, n.ToString());
                    return n;
                }
                finally { File.Delete(lk); }
            }
        }

        /// <summary>Writes a file so that readers in other processes never see half of it.</summary>
        public static void WriteAtomic(string path, string text)
        {
            string tmp = path + "." + Guid.NewGuid().ToString("N") + ".tmp";
            File.WriteAllText(tmp, text);
            if (File.Exists(path)) File.Delete(path);
            File.Move(tmp, path);
        }

        public static string SafeName(string s)
        {
            foreach (char c in System.IO.Path.GetInvalidFileNameChars()) s = s.Replace(c, '_');
            return s;
        }
    }
}
