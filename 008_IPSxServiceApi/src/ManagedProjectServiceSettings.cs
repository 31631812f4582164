// The missing part of IPSxServiceApi: where the project services come from (local repository, a project server, the
// Jalnevo runtime), kept in <repository>/ProjectManager/ServiceSettings.xml, and the project collection that loads project files.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Xml.Linq;
using IPSxCore;

namespace IPSxServiceApi
{
    public class ManagedProjectServiceSettings
    {
        private static ManagedProjectServiceSettings _settings;

        /// <summary>The settings of the current repository, read on first use.</summary>
        public static ManagedProjectServiceSettings Settings
        {
            get { return _settings ?? (_settings = Load(FilePath)); }
            set { _settings = value; }
        }

        public static string FilePath { get { return Path.Combine(SystemVariables.DefaultRepositoryPath ?? "", "ProjectManager", "ServiceSettings.xml"); } }

        public bool UseJalnevoServer { get; set; }
        public bool UseRemoteServer { get; set; }
        public bool UnlimitedSpeed { get; set; } = true;
        /// <summary>Seconds between two synchronisations of the service.</summary>
        public int SyncInterval { get; set; } = 60;
        public ManagedProjectServer CurrentServer { get; set; }
        public ObservableCollection<ManagedProjectServer> Servers { get; } = new ObservableCollection<ManagedProjectServer>();
        public string CurrentServerUsername { get; set; }
        public string CurrentServerPassword { get; set; }

        /// <summary>&lt;ServiceSettings useRemoteServer="True" server="host[:port]" username="…" password="…" …/&gt;; defaults where the file is missing.</summary>
        public static ManagedProjectServiceSettings Load(string path)
        {
            var s = new ManagedProjectServiceSettings();
            if (!File.Exists(path)) return s;
            var e = XDocument.Load(path).Root;
            s.UseJalnevoServer = (bool?)e.Attribute("useJalnevoServer") ?? false;
            s.UseRemoteServer = (bool?)e.Attribute("useRemoteServer") ?? false;
            s.UnlimitedSpeed = (bool?)e.Attribute("unlimitedSpeed") ?? true;
            s.SyncInterval = (int?)e.Attribute("syncInterval") ?? 60;
            s.CurrentServerUsername = (string)e.Attribute("username");
            s.CurrentServerPassword = (string)e.Attribute("password");
            foreach (var srv in e.Elements("Server")) s.Servers.Add(new ManagedProjectServer((string)srv.Attribute("name")));
            string current = (string)e.Attribute("server");
            if (!string.IsNullOrEmpty(current)) s.CurrentServer = new ManagedProjectServer(current);
            return s;
        }
    }

    /// <summary>Loads project definitions (project.ipsx).</summary>
    public class ProjectCollection
    {
        public static ProjectCollection Instance { get; } = new ProjectCollection();

        /// <summary>The project read from the file; with catchProblem a faulty file is logged and gives null.</summary>
        public Project Load(string path, bool isReadingReferences = true, bool catchProblem = false)
        {
            try
            {
                return new Project(path, isReadingReferences);
            }
            catch (Exception ex)
            {
                if (!catchProblem) throw;
                Log.TraceException(ex, "Load " + path);
                return null;
            }
        }
    }
}
