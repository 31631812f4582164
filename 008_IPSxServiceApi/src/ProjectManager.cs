/*
 * Acts as the root of a hierarchy that holds managed projects, their versions and batches, and the
 * access-control data. Projects are read from a repository folder on disk, or fetched through a
 * remote service. A local settings.xml decides whether batches are stored as files or in an ODBC
 * database. Other processes share the same folders, so disk reads and writes are serialized by
 * named global mutexes: one for the project listing, one for the batch listing, and one per
 * project, version or batch id. The sync methods reconcile the observable UI collections with
 * freshly loaded data by id, keeping only authorized items. Queries return results only after Load
 * or Download has filled the project collection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Odbc;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Media;
using System.Xml;
using System.Xml.Linq;
using WPFLocalizeExtension.Engine;
using IPSxControls;
using IPSxCore;
using IPSxCore.Extensions;
using Microsoft.Win32;

namespace IPSxServiceApi
{

    /// <summary>
    /// Built only through the static Load and Download factories, because the constructor is
    /// private. The instance is the top of the hierarchy, so its Parent is always null.
    /// </summary>
    public class ProjectManager : HierarchicalData
    {
        /// <summary>
        /// Passed to Except and Intersect in SyncManagedBatches and SyncAll. These comparers, not
        /// reference equality, decide whether a freshly loaded item and an item already in a UI
        /// collection count as the same entry.
        /// </summary>
        private readonly BatchIdComparer batchIdComparer = new BatchIdComparer();
        private readonly ProjectTOIdComparer projectTOIdComparer = new ProjectTOIdComparer();

        /// <summary>
        /// Holds one rule that grants the Everyone SID full control. The constructor builds it, and
        /// every named mutex here receives it, so processes running under other accounts can open
        /// and wait on the same mutex.
        /// </summary>
        private MutexSecurity securitySettings;

        /// <summary>
        /// LoadProjects and LoadBatchesFromFs read the _cancellationToken field at each check.
        /// Cancel trips the source and InitCancel swaps in a fresh one.
        /// </summary>
        private CancellationTokenSource _cancellationTokenSource;
        private CancellationToken _cancellationToken;

        /// <summary>
        /// Running totals over all projects. UpdateCounters refills both, and WriteStatistics
        /// rebuilds fullCounter as a side effect.
        /// </summary>
        private readonly BatchCounter dailyCounter = new BatchCounter();
        private readonly BatchCounter fullCounter = new BatchCounter();

        /// <summary>
        /// When set, SaveConfiguration stops after saving the project and settings and skips
        /// groups, users and the footprint. Nothing here clears it again.
        /// </summary>
        private bool readOnly = false;

        public void SetReadOnly()
        {
            readOnly = true;
        }

        /// <summary>
        /// Passes the collection straight to the Dashboard created in the constructor.
        /// </summary>
        public void UpdateAllBatches(ManagedProjectCollection managedProjects)
        {
            Dashboard.UpdateAllBatches(managedProjects);
        }

        /// <summary>
        /// Resets both totals before summing, so calling it again never counts a project twice.
        /// Each project contributes its today counter to dailyCounter and its full counter to
        /// fullCounter. The result is whatever Dashboard.UpdateCounters returns.
        /// </summary>
        public bool UpdateCounters(ManagedProjectCollection managedProjects)
        {
            dailyCounter.Reset();
            fullCounter.Reset();

            foreach (ManagedProject managedProject in managedProjects)
            {
                dailyCounter.Append(managedProject.GetBatchCounter(true));
                fullCounter.Append(managedProject.GetBatchCounter(false));
            }

            return Dashboard.UpdateCounters();
        }

        /// <summary>
        /// Returns the live field rather than a copy, so a later UpdateCounters or WriteStatistics
        /// call changes what the caller holds.
        /// </summary>
        public BatchCounter GetBatchCounter(bool today)
        {
            return today ?
                dailyCounter :
                fullCounter;
        }

        /// <summary>
        /// Writes an XML report under RepositoryPath/Temp/Stats. The file name comes from the
        /// current time in yyyyMMdd_HHmmss form with no extension, so two calls in the same second
        /// target the same file. The returned path lets the caller open or send it. With a non-null
        /// tokenSource, cancellation is checked after each project. An OperationCanceledException
        /// then leaves the writer disposed and the file partly written.
        /// </summary>
        public string WriteStatistics(CancellationTokenSource tokenSource)
        {
            var filename = DateTime.Now.ToString("yyyyMMdd_HHmmss");
            var baseDir = Path.Combine(RepositoryPath, "Temp", "Stats");

            if (!Directory.Exists(baseDir))
                Directory.CreateDirectory(baseDir);

            var p = Path.Combine(baseDir, filename);

            // Clones the shared writer settings so that turning off NewLineOnAttributes affects
            // only this report and not other users of the shared instance.
            var settings = IPSxCore.Extensions.Xml.Settings.Clone();
            settings.NewLineOnAttributes = false;

            using (XmlWriter writer = XmlWriter.Create(p, settings))
            {
                var now = DateTime.Now;
                writer.WriteStartElement("Statistics");
                writer.WriteAttributeString("date", now.ToShortDateString());

                writer.WriteStartElement("Projects");
                // fullCounter is emptied here and rebuilt inside the loop, so after the call it
                // holds exactly the sum of the projects just written.
                fullCounter.Reset();

                foreach (ManagedProject managedProject in ManagedProjects)
                {
                    BatchCounter projectCounter = managedProject.GetBatchCounter(false);

                    writer.WriteStartElement("Project");
                    writer.WriteAttributeString("name", managedProject.Name);
                    writer.WriteAttributeString("bpd", managedProject.ProcessesPerDay);
                    writer.WriteAttributeString("ipd", managedProject.Ipd);
                    writer.WriteAttributeString("ipm", managedProject.Ipm);
                    writer.WriteAttributeString("avgIpm", managedProject.AvgIpm);
                    // Each Project element gets its per-project counter as a child element named
                    // Total.
                    projectCounter.Write(writer, "Total");
                    writer.WriteEndElement();

                    fullCounter.Append(managedProject.GetBatchCounter(false));

                    if (null != tokenSource)
                        tokenSource.Token.ThrowIfCancellationRequested();
                }
                // Closes the Projects element first, so the overall Total sits next to Projects
                // directly under Statistics.
                writer.WriteEndElement();
                fullCounter.Write(writer, "Total");

                writer.WriteEndElement();
            }

            return p;
        }

        /// <summary>
        /// Setting null is accepted silently. Any other value throws InvalidCastException, which
        /// keeps the manager at the top of the hierarchy.
        /// </summary>
        public override IHierarchicalData Parent
        {
            get { return null; }
            set
            {
                if (null != value)
                    throw new InvalidCastException(Babl.GetString("ProjectManagerParentError"));
            }
        }

        /// <summary>
        /// Fixed text. The setter is empty so bindings that write back do nothing.
        /// </summary>
        public override string DisplayName { get { return "Project Manager"; } set { } }

        public override ImageSource Icon
        {
            // Returns null when the resource is missing or is not an ImageSource, because the code
            // uses TryFindResource with an 'as' cast.
            get { return Application.Current.TryFindResource("ProjectsSmallImage") as ImageSource; }
        }

        public static string DefaultRepositoryPath { get { return SystemVariables.DefaultRepositoryPath; } }

        /// <summary>
        /// Returns an empty string when no default repository is configured. Otherwise it returns
        /// the LocalProjects folder under it. RepositoryPath falls back to this value.
        /// </summary>
        public static string LocalRepositoryPath
        {
            get
            {
                if (string.IsNullOrEmpty(DefaultRepositoryPath))
                    return string.Empty;

                return Path.Combine(DefaultRepositoryPath, "LocalProjects");
            }
        }

        /// <summary>
        /// Unlike LocalRepositoryPath, this has no empty check: an empty default yields the
        /// relative path "ProjectManager".
        /// </summary>
        public static string ProjectManagerPath { get { return Path.Combine(DefaultRepositoryPath, "ProjectManager"); } }

        public static string CurrentUserFilePath { get { return Path.Combine(ProjectManagerPath, "CurrentUser"); } }

        /// <summary>
        /// The order matters. The repository path must be set before LoadLocalSettings, because
        /// settings.xml is looked up under it. Settings must be read before the ODBC check, because
        /// they decide UseDb. Projects are loaded last, once the storage mode is final. The all
        /// flag is passed down to decide whether versions and batches are loaded too.
        /// </summary>
        public static ProjectManager Load(string repositoryPath, AccessControl accessControl, bool all = true)
        {
            var projectManager = new ProjectManager();
            if (null != accessControl)
                accessControl.Attach(projectManager);

            projectManager.RepositoryPath = repositoryPath;
            projectManager.LoadLocalSettings();

            // CheckOdbc uses the committed ConnectionString and fails when the connection throws
            // or any of the four required tables is missing. Failure is reported to the user, and
            // the application continues in file mode rather than aborting.
            if (projectManager.UseDb)
            {
                projectManager.CheckOdbc();
                if (!projectManager.ConnectionIsValid)
                {
                    CMessageBox.Show(string.Format("{0}\n{1}",
                        projectManager.ErrorMessage,
                 "Please check your settings. The application will run with ODBC storage disabled"),
                        Babl.GetString("Error"),
                        eMessageBoxButton.OK,
                        eMessageBoxImage.Error);

                    // The UseDb setter also resets the UI copy. Once UseDb is false,
                    // SaveLocalSettings no longer writes the connection string, so the file stays
                    // in file mode on later starts.
                    projectManager.UseDb = false;
                    projectManager.SaveLocalSettings();
                }
            }

            projectManager.LoadManagedProjects(all);

            return projectManager;
        }

        /// <summary>
        /// 30000 milliseconds, the wait used for every mutex and Monitor.TryEnter here. Timeout
        /// exposes the same value publicly.
        /// </summary>
        const int TIMEOUT = 30000;
        public const int Timeout = TIMEOUT;

        public bool EmailOnError { get; set; }
        public bool EmailOnBatchError { get; set; }
        /// <summary>
        /// SaveLocalSettings writes this service as a child of the Settings element, and
        /// LoadLocalSettings reads it back through Read when it meets an EmailService element.
        /// </summary>
        EmailService _emailService = new EmailService();
        public EmailService EmailService { get { return _emailService; } }

        /// <summary>
        /// Rewrites settings.xml from scratch with one Settings element. Booleans are written with
        /// ToString, which bool.TryParse reads back. The log level is stored as its integer value.
        /// StatsLastReset uses the invariant culture.
        /// </summary>
        private void SaveLocalSettings()
        {
            string path = Path.Combine(RepositoryPath, "settings.xml");

            XmlWriter writer = null;

            try
            {
                FileIO.PrepareWrite(path);

                writer = XmlWriter.Create(path, IPSxCore.Extensions.Xml.Settings);

                writer.WriteStartElement("Settings");
                writer.WriteAttributeString("useDb", UseDb.ToString());
                // The connection string is written only in database mode. LoadLocalSettings
                // likewise reads it only when useDb parses as true.
                if (UseDb)
                    writer.WriteAttributeString("connectionString", ConnectionString);

                writer.WriteAttributeString("serverPort", ServerPort.ToString());
                writer.WriteAttributeString("serverDelay", ServerDelay.ToString());
                writer.WriteAttributeString("serverTasks", ServerTasks.ToString());
                writer.WriteAttributeString("serverLogLevel", ((int)LogLevel).ToString());
                writer.WriteAttributeString("emailOnError", EmailOnError.ToString());
                writer.WriteAttributeString("emailOnBatchError", EmailOnBatchError.ToString());
                writer.WriteAttributeString("statsLastReset", StatsLastReset.ToString(CultureInfo.InvariantCulture));

                EmailService.Write(writer);

                writer.WriteEndElement();
            }
            finally
            {
                // Disposing in finally closes the file even when a write throws. Disposing the
                // XmlWriter also closes any element still open.
                if (null != writer)
                    writer.Dispose();
            }
        }

        /// <summary>
        /// UseDb and ConnectionString are reset first, so a file without those attributes leaves
        /// the manager in file mode. The other fields keep their current values when an attribute
        /// is missing or fails to parse. A missing file is created with the current defaults.
        /// Example: serverDelay="0" or serverDelay="abc" both leave the delay at its default of
        /// 1000.
        /// </summary>
        public void LoadLocalSettings()
        {
            UseDb = false;
            ConnectionString = string.Empty;

            string path = Path.Combine(RepositoryPath, "settings.xml");
            if (File.Exists(path))
            {
                XmlReader reader = XmlReader.Create(path);
                reader.MoveToContent();
                // Records the depth of the root element. The loop below stops once reading climbs
                // back to this level after the root's children.
                int targetLevel = reader.Depth;

                do
                {
                    if (reader.NodeType == XmlNodeType.Element)
                    {
                        if (reader.Name.Equals("Settings", StringComparison.InvariantCultureIgnoreCase))
                        {
                            // useDb is parsed first because the next step reads connectionString
                            // only when UseDb has become true.
                            string value = reader.GetAttribute("useDb");
                            bool val;
                            if (!string.IsNullOrEmpty(value) && bool.TryParse(value, out val))
                                UseDb = val;

                            if (UseDb)
                                ConnectionString = reader.GetAttribute("connectionString");

                            DateTime dateTime;
                            int val2 = 0;

                            value = reader.GetAttribute("serverPort");
                            // Any parsed integer is accepted for the port, including zero or
                            // negative values, because there is no range check here unlike the
                            // delay and task count.
                            if (!string.IsNullOrEmpty(value) && int.TryParse(value, out val2))
                                ServerPort = val2;

                            value = reader.GetAttribute("serverDelay");
                            // Only positive values replace the backing fields, so a zero or
                            // negative delay or task count in the file keeps the built-in default.
                            if (!string.IsNullOrEmpty(value) && int.TryParse(value, out val2))
                                if (val2 > 0)
                                    _serverDelay = val2;

                            value = reader.GetAttribute("serverTasks");
                            if (!string.IsNullOrEmpty(value) && int.TryParse(value, out val2))
                                if (val2 > 0)
                                    _serverTasks = val2;

                            value = reader.GetAttribute("serverLogLevel");
                            // The integer is cast to LogLevel without a range check, so an
                            // undefined number is stored as is.
                            if (!string.IsNullOrEmpty(value) && int.TryParse(value, out val2))
                                _logLevel = (LogLevel)val2;

                            value = reader.GetAttribute("emailOnError");
                            if (!string.IsNullOrEmpty(value) && bool.TryParse(value, out val))
                                EmailOnError = val;

                            value = reader.GetAttribute("emailOnBatchError");
                            if (!string.IsNullOrEmpty(value) && bool.TryParse(value, out val))
                                EmailOnBatchError = val;

                            value = reader.GetAttribute("statsLastReset");
                            // The value goes through the StatsLastReset setter, which raises a
                            // change notification only when the date differs.
                            if (!string.IsNullOrEmpty(value) && DateTime.TryParse(value, out dateTime))
                                StatsLastReset = dateTime;
                        }
                        else if (reader.Name.Equals("EmailService", StringComparison.InvariantCultureIgnoreCase))
                            _emailService.Read(reader);
                    }
                }
                while (reader.Read() && reader.Depth > targetLevel);

                reader.Close();
            }
            else
                SaveLocalSettings();
        }

        /// <summary>
        /// Applies the storage change held in MigrationType and returns false on failure, with
        /// ErrorMessage set by InitOdbc or MigrateToDb. For ToDb, the missing tables are created,
        /// the batches are copied, and only then are UseDb and ConnectionString committed.
        /// Committing also syncs the UI copies, so UpdateMigrationType lands on None and the ToFs
        /// block below is skipped.
        /// </summary>
        private bool Migrate()
        {
            if (MigrationType == MigrationType.None)
                return true;

            if (MigrationType == MigrationType.ToDb)
            {
                InitOdbc(UiConnectionString);
                // InitOdbc never throws; it reports failure only through ConnectionIsValid. That
                // flag must therefore be checked after each step before the new mode is committed.
                if (!ConnectionIsValid)
                    return false;

                MigrateToDb(UiConnectionString);
                if (!ConnectionIsValid)
                    return false;

                UseDb = true;
                ConnectionString = UiConnectionString;

                UpdateMigrationType();
            }
            if (MigrationType == MigrationType.ToFs)
            {
                MigrateToFs();
                // File mode needs no data copy, because MigrateToFs does nothing; switching the
                // flag is enough.
                UseDb = false;

                UpdateMigrationType();
            }
            return true;
        }

        /// <summary>
        /// Extracts a project archive under the project-listing mutex, so LoadProjects in this or
        /// another process never lists a half-extracted folder. A missing archive or a 30-second
        /// timeout returns silently without extracting.
        /// </summary>
        public void UnzipManagedProjects(string zipFilePath, string targetPath)
        {
            if (!File.Exists(zipFilePath))
                return;

            bool createdNew;
            // The Global prefix puts the mutex in the machine-wide namespace, so services and
            // desktop sessions share it. securitySettings lets every account open it.
            using (var mutex = new Mutex(false, @"Global\ipsx-projectlisting", out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(TIMEOUT, false);
                        if (!hasHandle)
                            return;
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    FileIO.Extract(zipFilePath,
                        targetPath,
                        CopyFlags.CreateLogDirectory | CopyFlags.OverWrite | CopyFlags.Sync);
                }
                finally
                {
                    // Releases only after a successful wait, because ReleaseMutex on a mutex this
                    // thread does not own throws.
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Loads from disk first, then calls UpdateCurrentProject(false), so the current project is
        /// refreshed against the new collection.
        /// </summary>
        public void LoadManagedProjects(bool all)
        {
            LoadProjects(all);
            ManagedProjectServiceFacade.UpdateCurrentProject(false);
        }

        /// <summary>
        /// Builds a manager for remote mode. No repository path, settings file or access control is
        /// read or attached here, so Users stays null and FindUser resolves only the built-in
        /// users.
        /// </summary>
        public static ProjectManager Download(IProjectManagerRemoteService service)
        {
            var projectManager = new ProjectManager();
            projectManager.UpdateManagedProjects(service);

            return projectManager;
        }

        public void UpdateManagedProjects(IProjectManagerRemoteService service)
        {
            DownloadProjects(service);
            ManagedProjectServiceFacade.UpdateCurrentProject(false);
        }
        /// <summary>
        /// These three timestamps start at DateTime.MinValue, so any real file time compares as
        /// newer.
        /// </summary>
        public DateTime lastGroupsWriteTime = DateTime.MinValue;
        public DateTime lastUsersWriteTime = DateTime.MinValue;
        public DateTime lastPermissionsWriteTime = DateTime.MinValue;

        /// <summary>
        /// Guards swapping _managedProjects and _managedProjectsTo and reading them through the
        /// property getters. It covers only the reference, not iteration over the collections.
        /// </summary>
        private object projectsLock = new object();

        /// <summary>
        /// Port 8080 is the default before settings are read. The project collection starts empty
        /// and owned by this instance, so FindProject and the sync methods work before any load.
        /// InitCancel runs last so the first LoadProjects has a live token to check.
        /// </summary>
        private ProjectManager()
        {
            ServerPort = 8080;
            Dashboard = new Dashboard(this);

            AllBatches = new ObservableCollectionEx<ManagedBatch>();
            AllProjects = new ObservableCollectionEx<ManagedProjectTO>();
            ProjectBatches = new ObservableCollectionEx<ManagedBatch>();

            Logs = new Logs(this);

            securitySettings = new MutexSecurity();
            // WorldSid is the Everyone group. Full control lets processes under other accounts
            // wait on and release the shared mutexes.
            var allowEveryoneRule = new MutexAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), MutexRights.FullControl, AccessControlType.Allow);
            securitySettings.AddAccessRule(allowEveryoneRule);

            _managedProjects = new ManagedProjectCollection(this);

            _emailService = new EmailService();

            InitCancel();
        }

        /// <summary>
        /// Disposes the previous source and installs a new token. After Cancel, this call is needed
        /// before loading again; otherwise every LoadProjects throws OperationCanceledException at
        /// its first check, since the old token stays canceled.
        /// </summary>
        public void InitCancel()
        {
            _cancellationTokenSource?.Dispose();

            _cancellationTokenSource = new CancellationTokenSource();
            _cancellationToken = _cancellationTokenSource.Token;
        }

        /// <summary>
        /// Trips the current token. Loads in progress throw OperationCanceledException at their
        /// next check, and Load and LoadManagedProjects pass that exception to their caller.
        /// </summary>
        public void Cancel()
        {
            _cancellationTokenSource.Cancel();
        }

        public Dashboard Dashboard { get; private set; }
        public Logs Logs { get; private set; }

        /// <summary>
        /// Defaults used until settings.xml supplies positive values. The delay is 1000, the task
        /// count comes from TaskManager.DefaultTasks, and the statistics reset time is the
        /// construction time.
        /// </summary>
        int _serverDelay = 1000;
        int _serverTasks = TaskManager.DefaultTasks;
        DateTime _statsLastReset = DateTime.Now;

        /// <summary>
        /// Compares the UI choice with the committed state. Example: committed database mode with
        /// "DSN=a" and UI "dsn=A" gives None, because the comparison ignores case. UI database mode
        /// with a different string gives ToDb. UI file mode while committed to the database gives
        /// ToFs.
        /// </summary>
        private void UpdateMigrationType()
        {
            if (_uiUseDb)
                if (!_useDb || !string.Equals(_uiConnectionString, _connectionString, StringComparison.InvariantCultureIgnoreCase))
                    MigrationType = MigrationType.ToDb;
                else
                    MigrationType = MigrationType.None;
            else
                MigrationType = _useDb ? MigrationType.ToFs : MigrationType.None;
        }

        bool _useDb;

        /// <summary>
        /// The setter writes both the committed flag and its UI copy, so after loading or migrating
        /// the UI shows the real state and no migration is pending.
        /// </summary>
        public bool UseDb
        {
            get { return _useDb; }
            private set
            {
                _useDb = value;
                _uiUseDb = value;
            }
        }

        /// <summary>
        /// Read-only views of values that only LoadLocalSettings changes, through the backing
        /// fields.
        /// </summary>
        public int ServerDelay { get { return _serverDelay; } }
        public int ServerTasks { get { return _serverTasks; } }

        /// <summary>
        /// The pending UI choice. It differs from _useDb only while a migration is being prepared.
        /// </summary>
        bool _uiUseDb;
        LogLevel _logLevel = LogLevel.Error;

        public int ServerPort { get; private set; }
        /// <summary>
        /// Skips notification when the value is unchanged, so reading the same date back from
        /// settings raises no event.
        /// </summary>
        public DateTime StatsLastReset
        {
            get { return _statsLastReset; }
            set
            {
                if (_statsLastReset == value)
                    return;

                _statsLastReset = value;
                OnPropertyChanged("StatsLastReset");
            }
        }

        public LogLevel LogLevel { get { return _logLevel; } private set { _logLevel = value; } }
        /// <summary>
        /// Integer view for binding. The value is cast to LogLevel without validation, and
        /// notification is raised under this property's name only.
        /// </summary>
        public int ServerLogLevelAsInteger
        {
            get { return (int)LogLevel; }
            set
            {
                if ((int)LogLevel == value)
                    return;

                LogLevel = (LogLevel)value;
                OnPropertyChanged("ServerLogLevelAsInteger");
            }
        }

        /// <summary>
        /// Each change recomputes MigrationType, which is what CanDoMigration reports to the UI.
        /// </summary>
        public bool UiUseDb
        {
            get { return _uiUseDb; }
            set
            {
                if (_uiUseDb == value)
                    return;

                _uiUseDb = value;
                UpdateMigrationType();

                OnPropertyChanged("UiUseDb");
            }
        }

        string _connectionString = string.Empty;
        string _uiConnectionString = @"DSN=<Database Name>";

        /// <summary>
        /// Also overwrites the UI copy, so the text box shows the committed string after loading or
        /// migrating. LoadLocalSettings sets this to empty before reading the file.
        /// </summary>
        public string ConnectionString
        {
            get { return _connectionString; }
            private set
            {
                _connectionString = value;
                _uiConnectionString = value;
            }
        }

        /// <summary>
        /// Changing the text recomputes MigrationType, so editing only the connection string while
        /// in database mode is enough to request ToDb.
        /// </summary>
        public string UiConnectionString
        {
            get { return _uiConnectionString; }
            set
            {
                if (_uiConnectionString == value)
                    return;

                _uiConnectionString = value;
                UpdateMigrationType();

                OnPropertyChanged("UiConnectionString");
            }
        }

        string _errorMessage = "";
        bool _connectionIsValid = false;

        /// <summary>
        /// Set by UiTestOdbc, CheckOdbc, InitOdbc and MigrateToDb. Raises notification only when
        /// the text changes.
        /// </summary>
        public string ErrorMessage
        {
            get { return _errorMessage; }
            private set
            {
                if (_errorMessage == value)
                    return;

                _errorMessage = value;
                OnPropertyChanged("ErrorMessage");
            }
        }

        /// <summary>
        /// Each ODBC method sets this first and updates it on success or failure. Callers read it
        /// right after the call instead of catching exceptions.
        /// </summary>
        public bool ConnectionIsValid
        {
            get { return _connectionIsValid; }
            private set
            {
                if (_connectionIsValid == value)
                    return;

                _connectionIsValid = value;
                OnPropertyChanged("ConnectionIsValid");
            }
        }

        MigrationType _migrationType;

        /// <summary>
        /// Written by UpdateMigrationType and by outside callers. Migrate acts on it and
        /// DoMigration shows it through CanDoMigration.
        /// </summary>
        public MigrationType MigrationType
        {
            get { return _migrationType; }
            set { _migrationType = value; }
        }

        public bool CanDoMigration()
        {
            return MigrationType != MigrationType.None;
        }

        /// <summary>
        /// Runs from the UI. It tests the connection, asks for confirmation, requires the three
        /// named processes to be absent, migrates, and saves settings only on success. Each failure
        /// path ends in a message box. Example: two instances of the first named process produce
        /// "There are 2 instances ...", and the other two processes are then not checked.
        /// </summary>
        public void DoMigration()
        {
            // The test creates and drops a table with the UI connection string, so it proves the
            // account may change the schema, which migration needs.
            UiTestOdbc();
            if (!ConnectionIsValid)
            {
                CMessageBox.Show(ErrorMessage,
                        Babl.GetString("Error"),
                        eMessageBoxButton.OK,
                        eMessageBoxImage.Error);

                return;
            }

            var message = "The storage mode for managed batches is about to change.\nYou must close any running MelmeNex instances, and stop IPSxService and IPSxProjectServer services.\nProceed anyway ?";

            if (CMessageBox.Show(message,
                    Babl.GetString("Warning"),
                        eMessageBoxButton.YesNo,
                        eMessageBoxImage.Warning) != eMessageBoxResult.Yes)
            {
                // Declining puts the UI fields back to the committed values. Both setters
                // recompute MigrationType, which returns to None.
                UiConnectionString = _connectionString;
                UiUseDb = _useDb;

                return;
            }

            // GetProcessesByName matches the process name without extension on the local machine
            // only. The checks run in sequence, so the first running process found decides the
            // message.
            int count = System.Diagnostics.Process.GetProcessesByName("MelmeNex").Length;
            if (count == 0)
            {
                count = System.Diagnostics.Process.GetProcessesByName("IPSxService").Length;
                if (count == 0)
                {
                    count = System.Diagnostics.Process.GetProcessesByName("IPSxServer").Length;
                    if (count == 0)
                    {
                        // SaveLocalSettings runs only when Migrate succeeded, so a failed
                        // migration leaves settings.xml in the old mode.
                        if (Migrate())
                        {
                            SaveLocalSettings();
                            return;
                        }

                        message = ErrorMessage;
                    }
                    else
                        message = @"The ProjectServer service is still running. Please stop the service and retry";
                }
                else
                    message = @"The IPSxService service is still running. Please stop the service and retry";
            }
            else if (count > 1)
                message = @"There are " + count + " instances of MelmeNex currently running. Please close all MelmeNex instances and retry";
            else
                message = @"An instance of MelmeNex is currently running. Please close MelmeNex and retry";

            CMessageBox.Show(message,
                Babl.GetString("Error"),
                eMessageBoxButton.OK,
                eMessageBoxImage.Error);
        }

        /// <summary>
        /// Sets ConnectionIsValid false first, so an exception at any step leaves it false with the
        /// exception text in ErrorMessage. Success shows "Ok". The connection is disposed in
        /// finally on every path.
        /// </summary>
        public void UiTestOdbc()
        {
            OdbcConnection connection = null;
            ConnectionIsValid = false;

            try
            {
                connection = new OdbcConnection(UiConnectionString);
                connection.Open();

                OdbcCommand cmd = connection.CreateCommand();
                cmd.CommandText = "create table ipsxodbctest (id int)";
                cmd.ExecuteNonQuery();

                cmd.CommandText = "drop table ipsxodbctest";
                cmd.ExecuteNonQuery();

                connection.Close();
                ErrorMessage = "Ok";
                ConnectionIsValid = true;
            }
            catch (Exception e)
            {
                ErrorMessage = e.Message;
                ConnectionIsValid = false;
            }
            finally
            {
                if (null != connection)
                    connection.Dispose();
            }
        }

        /// <summary>
        /// Copies every batch of every loaded project into the database. For each batch, its old
        /// rows are deleted from batches, logs and stats, the locks table is emptied, its history
        /// entries are inserted into logs, and then the batch row is inserted. The commands run one
        /// at a time without a transaction, so an exception leaves the earlier deletes and inserts
        /// in place and only sets ConnectionIsValid false.
        /// </summary>
        private void MigrateToDb(string connectionString)
        {
            OdbcConnection connection = null;

            // Starts valid; only the catch block clears it. Migrate relies on that after this
            // call.
            ConnectionIsValid = true;
            ErrorMessage = string.Empty;

            try
            {
                connection = new OdbcConnection(connectionString);
                connection.Open();

                OdbcCommand cmd = connection.CreateCommand();

                //migrate only managed projects
                foreach (ManagedProject managedProject in ManagedProjects)
                {
                    foreach (ManagedBatch batch in managedProject.Batches)
                    {
                        //purge db batch
                        cmd.CommandText = "delete from batches where guid=?";
                        // ODBC binds '?' markers by position, not by parameter name. The
                        // parameters must be added in column order, and Clear is needed after each
                        // execution because cmd is reused for the next statement.
                        cmd.Parameters.Add(new OdbcParameter("guid", OdbcType.Char, 36)).Value = batch.Id.ToString();
                        cmd.ExecuteNonQuery();
                        cmd.Parameters.Clear();

                        //purge db logs
                        cmd.CommandText = "delete from logs where batch_guid=?";
                        cmd.Parameters.Add(new OdbcParameter("batch_guid", OdbcType.Char, 36)).Value = batch.Id.ToString();
                        cmd.ExecuteNonQuery();
                        cmd.Parameters.Clear();

                        //purge db stats
                        cmd.CommandText = "delete from stats where batch_guid=?";
                        cmd.Parameters.Add(new OdbcParameter("batch_guid", OdbcType.Char, 36)).Value = batch.Id.ToString();
                        cmd.ExecuteNonQuery();
                        cmd.Parameters.Clear();

                        // This deletes every row of locks, not just this batch's rows, and it runs
                        // once for each batch migrated.
                        cmd.CommandText = "delete from locks";
                        cmd.ExecuteNonQuery();

                        //workflow
                        foreach (HistoryLogEntry log in batch.HistoryLog)
                        {
                            cmd.CommandText = "insert into logs(activity_guid, user_guid, user_name, start_date, status, comment_text, batch_guid) values(?, ?, ?, ?, ?, ?, ?)";

                            cmd.Parameters.Add(new OdbcParameter("activity_guid", OdbcType.Char, 36)).Value = log.ActivityRef.ToString();
                            cmd.Parameters.Add(new OdbcParameter("user_guid", OdbcType.Char, 36)).Value = log.UserRef.ToString();
                            cmd.Parameters.Add(new OdbcParameter("user_name", OdbcType.VarChar, 100)).Value = log.UserName;
                            // The history entry's Start value is bound as an ODBC DateTime,
                            // matching the datetime start_date column that InitOdbc creates.
                            cmd.Parameters.Add(new OdbcParameter("start_date", OdbcType.DateTime)).Value = log.Start;
                            cmd.Parameters.Add(new OdbcParameter("status", OdbcType.VarChar, 100)).Value = log.Status.ToString();
                            cmd.Parameters.Add(new OdbcParameter("comment_text", OdbcType.VarChar, 1000)).Value = log.Comment;
                            cmd.Parameters.Add(new OdbcParameter("batch_guid", OdbcType.Char, 36)).Value = batch.Id.ToString();

                            cmd.ExecuteNonQuery();
                            cmd.Parameters.Clear();
                        }

                        cmd.CommandText = "insert into batches(guid, project_guid, substitute_guid, version_guid, name, description, autocheckout) values(?, ?, ?, ?, ?, ?, ?)";

                        cmd.Parameters.Add(new OdbcParameter("guid", OdbcType.Char, 36)).Value = batch.Id.ToString();
                        cmd.Parameters.Add(new OdbcParameter("project_guid", OdbcType.Char, 36)).Value = managedProject.Id.ToString();
                        cmd.Parameters.Add(new OdbcParameter("substitute_guid", OdbcType.Char, 36)).Value = batch.SubstituteId.ToString();
                        cmd.Parameters.Add(new OdbcParameter("version_guid", OdbcType.Char, 36)).Value = batch.VersionRef.ToString();
                        cmd.Parameters.Add(new OdbcParameter("name", OdbcType.VarChar, 100)).Value = batch.Name;
                        cmd.Parameters.Add(new OdbcParameter("description", OdbcType.VarChar, 1000)).Value = batch.Description;
                        // Stored as 'T' or 'F', matching the char(1) default 'F' in the table that
                        // InitOdbc creates.
                        cmd.Parameters.Add(new OdbcParameter("autocheckout", OdbcType.Char, 1)).Value = batch.AutoCheckout ? 'T' : 'F';

                        cmd.ExecuteNonQuery();
                        cmd.Parameters.Clear();
                    }
                }
            }
            catch (Exception e)
            {
                ConnectionIsValid = false;
                ErrorMessage = e.Message;
            }
            finally
            {
                if (null != connection)
                    connection.Dispose();
            }
        }

        private void MigrateToFs()
        {
            //no need to do anything
            //fallback to default is automatic
        }

        /// <summary>
        /// Verifies the committed connection: it must open, and each of batches, logs, locks and
        /// stats must appear exactly once in the table schema. Example: if logs is visible in two
        /// schemas the lookup returns 2 rows and the check fails. The &amp;= keeps the result false
        /// once any table fails.
        /// </summary>
        public void CheckOdbc()
        {
            OdbcConnection connection = null;

            ConnectionIsValid = true;
            ErrorMessage = string.Empty;

            try
            {
                bool foundRequiredTables = true;

                connection = new OdbcConnection(ConnectionString);
                connection.Open();

                string[] arr = { "batches", "logs", "locks", "stats" };
                foreach (string s in arr)
                {
                    // For the ODBC tables collection, the restriction slots are catalog, schema
                    // and table name. Only the name is fixed here so any catalog or schema
                    // matches.
                    string[] restrictions = null;
                    restrictions = new string[3];
                    restrictions[0] = null;
                    restrictions[1] = null;
                    restrictions[2] = s;

                    using (DataTable dt = GetTables(connection, restrictions))
                    {
                        foundRequiredTables &= dt.Rows.Count == 1;
                    }
                }

                ConnectionIsValid = foundRequiredTables;
                if (!foundRequiredTables)
                    ErrorMessage = "Some required tables are missing from the specified datasource";

            }
            catch (Exception e)
            {
                ConnectionIsValid = false;
                ErrorMessage = e.Message;
            }
            finally
            {
                if (null != connection)
                    connection.Dispose();
            }
        }

        // Mono's System.Data lacks the ODBC metadata resource, so GetSchema throws there; the
        // tables of the current database are then read from information_schema.
        static DataTable GetTables(OdbcConnection connection, string[] restrictions)
        {
            try
            {
                return connection.GetSchema("tables", restrictions);
            }
            catch (ArgumentNullException)
            {
                var cmd = connection.CreateCommand();
                cmd.CommandText = "select table_name as TABLE_NAME from information_schema.tables where table_schema = database()";
                if (null != restrictions && null != restrictions[2])
                {
                    cmd.CommandText += " and table_name = ?";
                    cmd.Parameters.Add("@table_name", OdbcType.VarChar, 64).Value = restrictions[2];
                }
                var dt = new DataTable("Tables");
                using (var reader = cmd.ExecuteReader())
                    dt.Load(reader);
                return dt;
            }
        }

        /// <summary>
        /// Ensures the four tables exist in the target database, creating only those that are
        /// missing. Table names are matched case-insensitively. An empty database leaves all four
        /// flags false, so all four tables are created. The DDL uses MySQL syntax (character set
        /// utf8), matching the database() call in GetTables. Errors only set ConnectionIsValid and
        /// ErrorMessage.
        /// </summary>
        public void InitOdbc(string connectionString)
        {
            OdbcConnection connection = null;

            ConnectionIsValid = true;
            ErrorMessage = string.Empty;

            try
            {
                connection = new OdbcConnection(connectionString);
                connection.Open();

                bool hasAllTables;

                bool batchesTable = false;
                bool logsTable = false;
                bool locksTable = false;
                bool statsTable = false;

                using (DataTable dt = GetTables(connection, null))
                {
                    if (0 == dt.Rows.Count)
                        hasAllTables = false;
                    else
                    {
                        foreach (DataRow row in dt.Rows)
                        {
                            batchesTable |= string.Equals(row["TABLE_NAME"].ToString(), "batches", StringComparison.InvariantCultureIgnoreCase);
                            logsTable |= string.Equals(row["TABLE_NAME"].ToString(), "logs", StringComparison.InvariantCultureIgnoreCase);
                            locksTable |= string.Equals(row["TABLE_NAME"].ToString(), "locks", StringComparison.InvariantCultureIgnoreCase);
                            statsTable |= string.Equals(row["TABLE_NAME"].ToString(), "stats", StringComparison.InvariantCultureIgnoreCase);
                        }

                        // The non-short-circuit & combines all four flags. The create step below
                        // relies on each flag individually.
                        hasAllTables = batchesTable & logsTable & locksTable & statsTable;
                    }
                }

                if (!hasAllTables)
                {
                    OdbcCommand createCommand = connection.CreateCommand();
                    if (!batchesTable)
                    {
                        createCommand.CommandText = @"create table batches (guid char(36), project_guid char(36), substitute_guid char(36), version_guid char(36), name varchar(100) character set utf8 default '', description varchar(1000) character set utf8 default '', autocheckout char(1) default 'F')";
                        createCommand.ExecuteNonQuery();
                    }
                    if (!logsTable)
                    {
                        createCommand.CommandText = @"create table logs (activity_guid char(36), user_guid char(36), user_name varchar(100) character set utf8 default '', start_date datetime, status varchar(100) character set utf8 default '', comment_text varchar(1000) character set utf8 default '', batch_guid char(36))";
                        createCommand.ExecuteNonQuery();
                    }
                    if (!locksTable)
                    {
                        createCommand.CommandText = @"create table locks (guid char(36), data varchar(1000))";
                        createCommand.ExecuteNonQuery();
                    }
                    if (!statsTable)
                    {
                        createCommand.CommandText = @"create table stats (batch_guid char(36), data varchar(100))";
                        createCommand.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception e)
            {
                ConnectionIsValid = false;
                ErrorMessage = e.Message;
            }
            finally
            {
                if (null != connection)
                    connection.Dispose();
            }
        }

        string _repositoryPath;

        /// <summary>
        /// An unset or empty path falls back to LocalRepositoryPath and is cached once it is
        /// non-empty. If the default is also empty, the fallback is tried again on each read.
        /// </summary>
        public string RepositoryPath
        {
            get
            {
                if (string.IsNullOrEmpty(_repositoryPath))
                    _repositoryPath = LocalRepositoryPath;

                return _repositoryPath;
            }
            set
            {
                _repositoryPath = value;
            }
        }

        /// <summary>
        /// Project definitions live here as &lt;id&gt;.ipmx, with matching .stat and .error files
        /// beside them and a folder per project holding its Versions.
        /// </summary>
        public string ProjectsPath { get { return Path.Combine(RepositoryPath, "Projects"); } }

        public PermissionCollection Permissions { get { return AccessControl.Permissions; } }
        public GroupCollection Groups { get { return AccessControl.Groups; } }
        public UserCollection Users { get { return null == AccessControl ? null : AccessControl.Users; } }   // loaded without an access control: no users

        /// <summary>
        /// Cached group lists built on first read. Each is cleared by ResetAuthorizeGroups or by
        /// assigning anything to its property, and rebuilt on the next get.
        /// </summary>
        GroupCollection _groupsAllExport;
        GroupCollection _groupsAll;
        GroupCollection _groupsAllValidation;
        GroupCollection _groupsAllCapture;

        /// <summary>
        /// Clears every cache and raises notification for each, so bound lists read the property
        /// again and get rebuilt with current groups and settings.
        /// </summary>
        public void ResetAuthorizeGroups()
        {
            _groupsAll = null;
            OnPropertyChanged("GroupsAll");

            _groupsAllValidation = null;
            OnPropertyChanged("GroupsAllValidation");

            _groupsAllExport = null;
            OnPropertyChanged("GroupsAllExport");

            _groupsAllCapture = null;
            OnPropertyChanged("GroupsAllCapture");
        }

        /// <summary>
        /// Always starts with the all-users group and the defined groups. On a server, the server
        /// group is added when background processing is licensed, and the service group is always
        /// added. On a client, the service group needs background processing and the server group
        /// needs remote mode. Example: a client with both gets all-users, the groups, service,
        /// server.
        /// </summary>
        public GroupCollection GroupsAllExport
        {
            get
            {
                if (null != _groupsAllExport)
                    return _groupsAllExport;

                _groupsAllExport = new GroupCollection();
                _groupsAllExport.Add(Group.AllUserGroup);

                foreach (Group group in Groups)
                    _groupsAllExport.Add(group);

                if (SystemVariables.IsServer)
                {
                    if (Feature.HasBackgroundProcessing())
                        _groupsAllExport.Add(Group.ServerGroup);

                    _groupsAllExport.Add(Group.ServiceGroup);
                }
                else
                {
                    if (Feature.HasBackgroundProcessing())
                        _groupsAllExport.Add(Group.ServiceGroup);

                    if (ManagedProjectServiceSettings.Settings.UseRemoteServer)
                        _groupsAllExport.Add(Group.ServerGroup);
                }

                return _groupsAllExport;
            }

            // The assigned value is ignored; any assignment just drops the cache.
            set
            {
                _groupsAllExport = null;
            }
        }

        /// <summary>
        /// Always includes the service group. The server group is added when running as server or
        /// when the remote server is in use.
        /// </summary>
        public GroupCollection GroupsAll
        {
            get
            {
                if (null != _groupsAll)
                    return _groupsAll;

                _groupsAll = new GroupCollection();
                _groupsAll.Add(Group.AllUserGroup);

                foreach (Group group in Groups)
                    _groupsAll.Add(group);

                _groupsAll.Add(Group.ServiceGroup);

                if (SystemVariables.IsServer || ManagedProjectServiceSettings.Settings.UseRemoteServer)
                    _groupsAll.Add(Group.ServerGroup);

                return _groupsAll;
            }

            set
            {
                _groupsAll = null;
            }
        }

        /// <summary>
        /// Same as GroupsAll except that the server group is never offered.
        /// </summary>
        public GroupCollection GroupsAllValidation
        {
            get
            {
                if (null != _groupsAllValidation)
                    return _groupsAllValidation;

                _groupsAllValidation = new GroupCollection();
                _groupsAllValidation.Add(Group.AllUserGroup);

                foreach (Group group in Groups)
                    _groupsAllValidation.Add(group);

                _groupsAllValidation.Add(Group.ServiceGroup);

                return _groupsAllValidation;
            }

            set
            {
                _groupsAllValidation = null;
            }
        }

        /// <summary>
        /// On a server, the server group depends on the ServerAccess feature. On a client, it
        /// depends only on remote mode.
        /// </summary>
        public GroupCollection GroupsAllCapture
        {
            get
            {
                if (null != _groupsAllCapture)
                    return _groupsAllCapture;

                _groupsAllCapture = new GroupCollection();
                _groupsAllCapture.Add(Group.AllUserGroup);

                foreach (Group group in Groups)
                    _groupsAllCapture.Add(group);

                _groupsAllCapture.Add(Group.ServiceGroup);

                if (SystemVariables.IsServer)
                {
                    if (Feature.IsActivated(FeatureType.ServerAccess))
                        _groupsAllCapture.Add(Group.ServerGroup);
                }
                else if (ManagedProjectServiceSettings.Settings.UseRemoteServer)
                    _groupsAllCapture.Add(Group.ServerGroup);

                return _groupsAllCapture;
            }

            set
            {
                _groupsAllCapture = null;
            }
        }

        /// <summary>
        /// Returns null if the lock is not obtained within 30 seconds, so callers must handle null.
        /// The internal setter assigns without taking the lock.
        /// </summary>
        public ObservableCollectionEx<ManagedProjectTO> ManagedProjectsTo
        {
            get
            {
                ObservableCollectionEx<ManagedProjectTO> result;

                if (Monitor.TryEnter(projectsLock, TIMEOUT))
                {
                    try
                    {
                        result = _managedProjectsTo;
                    }
                    finally
                    {
                        Monitor.Exit(projectsLock);
                    }
                }
                else
                {
                    return null;
                }

                return result;
            }

            internal set
            {
                _managedProjectsTo = value;
            }
        }

        /// <summary>
        /// Reads the field directly without projectsLock and returns an empty array when there are
        /// no projects. The order is the collection's enumeration order.
        /// </summary>
        public Guid[] ManagedProjectIds
        {
            get
            {
                var arr = new List<Guid>();
                if (null != _managedProjects && _managedProjects.Any())
                    foreach (var _project in _managedProjects)
                        arr.Add(_project.Id);

                return arr.ToArray();
            }
        }

        /// <summary>
        /// Like ManagedProjectsTo, this yields null on a lock timeout, and FindProject and similar
        /// lookups then throw on the null source. The lock covers only reading the reference;
        /// enumeration happens after it is released.
        /// </summary>
        public ManagedProjectCollection ManagedProjects
        {
            get
            {
                ManagedProjectCollection result;

                if (Monitor.TryEnter(projectsLock, TIMEOUT))
                {
                    try
                    {
                        result = _managedProjects;
                    }
                    finally
                    {
                        Monitor.Exit(projectsLock);
                    }
                }
                else
                {
                    return null;
                }

                return result;
            }

            internal set
            {
                _managedProjects = value;
            }
        }

        /// <summary>
        /// Resets only the in-memory statistics. ResetProjectStats also writes the .stat file.
        /// </summary>
        public void ResetStatistics(Guid projectId)
        {
            ManagedProject project = FindProject(projectId);
            if (null != project)
                project.ResetStatistics();
        }

        /// <summary>
        /// UI-facing collections. SyncAll keeps AllProjects and AllBatches in step with loaded
        /// data, updating matching items in place so existing bindings keep their objects.
        /// </summary>
        public ObservableCollectionEx<ManagedBatch> AllBatches { get; private set; }

        public ObservableCollectionEx<ManagedProjectTO> AllProjects { get; private set; }

        public ObservableCollectionEx<ManagedBatch> ProjectBatches { get; private set; }

        #region Projects
        string _managedProjectsPath;

        /// <summary>
        /// Defaults to ManagedProjects under RepositoryPath and is cached on first read. Assigning
        /// null or empty restores the default.
        /// </summary>
        public string ManagedProjectsPath
        {
            get
            {
                if (string.IsNullOrEmpty(_managedProjectsPath))
                    _managedProjectsPath = Path.Combine(RepositoryPath, "ManagedProjects");

                return _managedProjectsPath;
            }
            set
            {
                _managedProjectsPath = value;
            }
        }

        string _managedProjectsToPath;

        public string ManagedProjectsToPath
        {
            get
            {
                if (string.IsNullOrEmpty(_managedProjectsToPath))
                    _managedProjectsToPath = Path.Combine(RepositoryPath, "ManagedProjectsTO");

                return _managedProjectsToPath;
            }
            set
            {
                _managedProjectsToPath = value;
            }
        }

        private ObservableCollectionEx<ManagedProjectTO> _managedProjectsTo;
        private ManagedProjectCollection _managedProjects;

        public System.Windows.Visibility RemoteVisibility
        {
            get
            {
                return ManagedProjectServiceSettings.Settings.UseRemoteServer ?
                    System.Windows.Visibility.Visible :
                    System.Windows.Visibility.Collapsed;
            }
        }
        #endregion

        /// <summary>
        /// Rebuilds the authorized view of the given projects. A project is kept if its invoice
        /// flag is licensed, its share flag suits the mode, the user may act on an activity or
        /// administers, and no earlier kept local project has the same name. AllProjects is then
        /// diffed by id: missing entries are removed, matching ones updated in place, and new ones
        /// added. The kept projects' batches are passed on to SyncManagedBatches.
        /// </summary>
        public void SyncAll(ManagedProjectCollection managedProjects)
        {
            // This checks the manager's own collection and returns when it is null, for example on
            // a lock timeout, even though the loop iterates the parameter.
            if (null == ManagedProjects)
                return;

            var projectsTo = new List<ManagedProjectTO>();
            var batches = new List<ManagedBatch>();

            Feature.UpdateVolume();

            foreach (var project in managedProjects)
            {
                // A project without the invoice flag passes this step; an invoice project needs
                // some invoice feature to be licensed.
                bool projectIsAuthorized = !project.Invoice || Feature.HasAnyInvoice();

                if (projectIsAuthorized)
                {
                    // Outside the Jalnevo assembly, a project is kept only when its share flag
                    // matches the remote-server setting. Shared projects appear only in remote
                    // mode, and local ones only in local mode.
                    if (!string.Equals(SystemVariables.AssemblyName, "IPSxForJalnevo"))
                        projectIsAuthorized = ManagedProjectServiceSettings.Settings.UseRemoteServer == project.ShareProject;
                    else if (ManagedProjectServiceSettings.Settings.UseJalnevoServer && string.Equals(SystemVariables.AssemblyName, "IPSxForJalnevo"))
                        projectIsAuthorized = project.ShareProject;
                }

                // A project passes when at least one activity is authorized for the current user,
                // or when the user holds the Administrate permission.
                if (projectIsAuthorized)
                    projectIsAuthorized = project.Activities.Any(a => a.IsAuthorized) || SecurityManager.HasPermissions("Administrate");


                // Compares names case-sensitively against the projects kept so far, so the first
                // local project with a given name wins. Example: two local projects named "A" keep
                // only the one enumerated first. Shared projects are never blocked by this check.
                if (projectIsAuthorized)
                    projectIsAuthorized = !projectsTo.Any(a => !a.ShareProject && string.Equals(a.Name, project.Name));

                if (projectIsAuthorized)
                    projectsTo.Add(new ManagedProjectTO(project, this));

                // Batches get their project reference set before collection, so code below and the
                // UI can reach the owning project.
                if (projectIsAuthorized && null != project.Batches)
                    foreach (var batch in project.Batches)
                    {
                        batch.SetProjectRef(project);
                        batches.Add(batch);
                    }
            }

            var managedProjectsToArray = projectsTo.ToArray();
            var allProjectsArray = AllProjects.ToArray();

            // Except returns the items of its first sequence that have no match in the second.
            // Intersect returns the first sequence's items, here the freshly built ones, which
            // then update the existing UI objects found by id.
            var removedProjects = allProjectsArray.Except(managedProjectsToArray, projectTOIdComparer);
            var newProjects = managedProjectsToArray.Except(allProjectsArray, projectTOIdComparer);
            var commonProjects = managedProjectsToArray.Intersect(allProjectsArray, projectTOIdComparer);

            foreach (var projectTo in removedProjects)
                AllProjects.Remove(projectTo);

            foreach (var projectCommon in commonProjects)
            {
                var existingProject = allProjectsArray.FirstOrDefault(t => t.Id == projectCommon.Id);
                if (null != existingProject)
                    existingProject.Update(projectCommon);
            }

            // For one specific assembly or root folder, only new projects are filtered by name and
            // culture. When Right(2) of the user default culture name is "US", the four non-US
            // invoice names are skipped. Otherwise the two "US" variants are skipped. Projects
            // already in AllProjects are still updated above whatever their name.
            if (SystemVariables.AssemblyName == "VelvaNia File" || SystemVariables.AppRootDir == "VelvaNia File")
            {
                foreach (var projectTo in newProjects)
                    if ((projectTo.Name.Equals("03. Invoice-Date", StringComparison.CurrentCultureIgnoreCase) ||
                        projectTo.Name.Equals("04. Invoice-Supplier", StringComparison.CurrentCultureIgnoreCase) ||
                        projectTo.Name.Equals("05. Invoice-Date 2 VAT", StringComparison.CurrentCultureIgnoreCase) ||
                        projectTo.Name.Equals("06. Invoice-Supplier 2 VAT", StringComparison.CurrentCultureIgnoreCase))
                        && Culture.GetUserDefaultCulture().Name.Right(2).Equals("US")) { }
                    else
                    {
                        if (!(projectTo.Name.Equals("03. Invoice-Date US", StringComparison.CurrentCultureIgnoreCase) ||
                            projectTo.Name.Equals("04. Invoice-Supplier US", StringComparison.CurrentCultureIgnoreCase))
                            || Culture.GetUserDefaultCulture().Name.Right(2).Equals("US"))
                        {
                            AllProjects.Add(projectTo);
                        }
                    }
            }
            else
            {
                foreach (var projectTo in newProjects)
                {
                    AllProjects.Add(projectTo);
                }
            }


            // withComplete is true, so completed batches stay visible in AllBatches.
            SyncManagedBatches(batches, AllBatches, true);
        }

        /// <summary>
        /// Makes targetBatches match the authorized subset of sourceBatches, by id. Batches absent
        /// from the source are removed. Matching ones are removed when the user is neither
        /// administrator nor authorized, also removed when completed and withComplete is false, and
        /// otherwise updated. New batches are added under the same rules. Matching batches with no
        /// current activity are left untouched, and new ones with none are not added. A null
        /// argument does nothing.
        /// </summary>
        public void SyncManagedBatches(IEnumerable<ManagedBatch> sourceBatches, IList<ManagedBatch> targetBatches, bool withComplete)
        {
            if (null == sourceBatches || null == targetBatches)
                return;

            // Both sides are copied to arrays first so that removing from targetBatches does not
            // disturb the lazy Except and Intersect queries that run over them.
            var sourceBatchesArray = sourceBatches.ToArray();
            var targetBatchesArray = targetBatches.ToArray();

            var removedItems = targetBatchesArray.Except(sourceBatchesArray, batchIdComparer);
            var newItems = sourceBatchesArray.Except(targetBatchesArray, batchIdComparer);
            var commonItems = sourceBatchesArray.Intersect(targetBatchesArray, batchIdComparer);

            foreach (var targetBatch in removedItems)
            {
                targetBatches.Remove(targetBatch);
            }

            foreach (var batchCommon in commonItems)
            {
                var existingBatch = targetBatchesArray.FirstOrDefault(t => t.Id == batchCommon.Id);

                if (null != existingBatch)
                {
                    var activity = batchCommon.CurrentActivity;
                    var status = batchCommon.CurrentActivityStatus;

                    if (null != activity)
                    {
                        //keep track off authorized activities
                        bool doUpdate = false;

                        // Losing authorization removes the existing UI item instead of updating
                        // it, so a batch moved to an activity the user cannot see disappears from
                        // the list.
                        if (!SecurityManager.HasPermissions("Administrate") && !activity.IsAuthorized && !activity.IsServiceAuthorized)
                            targetBatches.Remove(existingBatch);
                        else
                        {
                            if (ActivityStatus.Completed == status)
                            {
                                if (withComplete)
                                    doUpdate = true;
                                else
                                    targetBatches.Remove(existingBatch);
                            }
                            else
                            {
                                doUpdate = true;
                            }

                            if (doUpdate)
                                existingBatch.Update(batchCommon);
                        }
                    }
                }
            }

            foreach (ManagedBatch managedBatch in newItems)
            {
                if (null != managedBatch)
                {
                    Activity activity = managedBatch.CurrentActivity;
                    ActivityStatus status = managedBatch.CurrentActivityStatus;

                    if (null != activity)
                        if (SecurityManager.HasPermissions("Administrate") || activity.IsAuthorized || activity.IsServiceAuthorized)
                            if (ActivityStatus.Completed != status || withComplete)
                                targetBatches.Add(managedBatch);
                }

            }
        }

        /// <summary>
        /// Source of Users, Groups and Permissions. When it is not attached, only Users guards
        /// against null.
        /// </summary>
        public AccessControl AccessControl { get; internal set; }

        /// <summary>
        /// Writes users under the current RepositoryPath through the attached access control.
        /// </summary>
        public void SaveUsers()
        {
            SaveUsers(RepositoryPath);
        }

        public void SaveUsers(string repositoryPath)
        {
            AccessControl.SaveUsers(repositoryPath);
        }

        public void SavePermissions(string repositoryPath)
        {
            AccessControl.SavePermissions(repositoryPath);
        }

        private void SaveGroups()
        {
            SaveGroups(RepositoryPath);
        }

        public void SaveGroups(string repositoryPath)
        {
            AccessControl.SaveGroups(repositoryPath);
        }

        /// <summary>
        /// Does nothing for an unknown id. Otherwise it resets in memory, then writes the .stat
        /// file so other processes see the reset.
        /// </summary>
        public void ResetProjectStats(Guid projectId)
        {
            ManagedProject project = FindProject(projectId);
            if (null == project)
                return;

            project.ResetStatistics();

            CommitProjectStats(projectId);
        }

        /// <summary>
        /// Writes Projects/&lt;id&gt;.stat under the per-project mutex that SaveProject and
        /// LoadProject also use, so a reader never sees a half-written file. A 30-second timeout
        /// throws TimeoutException. Errors while writing are swallowed, so a failed write returns
        /// normally.
        /// </summary>
        public void CommitProjectStats(Guid projectId)
        {
            ManagedProject managedProject = FindProject(projectId);
            if (null == managedProject)
                return;

            XmlWriter writer = null;
            var managedProjectFile = Path.ChangeExtension(Path.Combine(RepositoryPath, "Projects", projectId.ToString()), "stat");

            var lowerManagedProjectId = projectId.ToString().ToLower();
            // Guid.ToString already gives lowercase text. ToLower keeps the name identical to the
            // one built from lowercased file names elsewhere, since mutex names are
            // case-sensitive.
            var cookie = @"Global\" + lowerManagedProjectId;
            bool createdNew;
            using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            throw new TimeoutException(Babl.GetString("TimeoutMutexError"));
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    try
                    {
                        writer = XmlWriter.Create(managedProjectFile, IPSxCore.Extensions.Xml.Settings);

                        managedProject.WriteStatistics(writer);

                        writer.Close();
                    }
                    catch (Exception)
                    {
                    }
                    finally
                    {
                        if (null != writer)
                            writer.Dispose();
                    }
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Writes Projects/&lt;id&gt;.ipmx under the project's mutex, then the last version under
        /// that version's own mutex. The project write is tried up to 5 times, 100 milliseconds
        /// apart; after the fifth failure the method goes on without throwing, with only warnings
        /// logged. Errors in the version write do propagate. The version step is skipped when the
        /// project has no versions or no last version.
        /// </summary>
        public void SaveProject(ManagedProject managedProject)
        {
            XmlWriter writer = null;
            var managedProjectLocation = Path.Combine(RepositoryPath, "Projects", managedProject.Id.ToString());
            var managedProjectFile = Path.ChangeExtension(managedProjectLocation, "ipmx");

            var lowerManagedProjectId = managedProject.Id.ToString().ToLower();
            var cookie = @"Global\" + lowerManagedProjectId;
            bool createdNew;
            using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            throw new TimeoutException(Babl.GetString("TimeoutMutexError"));
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    // We lock the file to prevent concurrent write from service or GUI
                    for (int i = 0; i < 5; i++)
                    {
                        try
                        {
                            FileIO.PrepareWrite(managedProjectFile, CopyFlags.CreateLogDirectory);
                            writer = XmlWriter.Create(managedProjectFile, IPSxCore.Extensions.Xml.Settings);

                            managedProject.Write(writer);

                            break;
                        }
                        catch (Exception ex)
                        {
                            Log.TraceWarning(ex.ToString());

                            // Could be an error due to 2 service or 2 guis pulling status
                            // Just retry in a while ... 
                            Thread.Sleep(100);
                        }
                        finally
                        {
                            // Disposing in finally on every attempt closes the file, so a retry
                            // can reopen it. On success, break still runs this finally, which
                            // flushes the written project.
                            writer?.Dispose();
                        }
                    }
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }

            if (null == managedProject.Versions)
                return;

            var lastVersion = managedProject.LastVersion;
            if (null == lastVersion)
                return;

            var versionFile = Path.Combine(managedProjectLocation, "Versions", lastVersion.Id.ToString());
            versionFile = Path.ChangeExtension(versionFile, "ipmx");

            lowerManagedProjectId = lastVersion.Id.ToString().ToLower();
            cookie = @"Global\" + lowerManagedProjectId;
            using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            throw new TimeoutException(Babl.GetString("TimeoutMutexError"));
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    try
                    {
                        FileIO.PrepareWrite(versionFile);
                        writer = XmlWriter.Create(versionFile, IPSxCore.Extensions.Xml.Settings);

                        lastVersion.Write(writer);
                    }
                    finally
                    {
                        if (null != writer)
                            writer.Dispose();
                    }
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Order matters. The project is saved first, then settings. In remote mode or read-only
        /// mode the method stops there, because access control is then not this process's to write.
        /// Otherwise groups and users are saved, a footprint is taken as the new baseline for
        /// change tracking, and the group caches are rebuilt.
        /// </summary>
        public void SaveConfiguration(ManagedProject current)
        {
            if (null != current)
            {
                current.Touch();
                SaveProject(current);
            }

            SaveLocalSettings();

            if (ManagedProjectServiceSettings.Settings.UseRemoteServer)
                return;

            if (readOnly)
                return;

            SaveGroups();
            SaveUsers();

            this.AccessControl.TakeFootPrint();

            ResetAuthorizeGroups();
        }

        /// <summary>
        /// Saves only the parts whose deep change check reports changes. It takes a new footprint
        /// after each save, so the next check compares against what was just written.
        /// </summary>
        public void SaveAccessControlChanges()
        {
            var users = AccessControl.Users;
            if (users.HasChangesDeep())
            {
                SaveUsers();
                users.TakeFootPrintDeep();
            }

            var groups = AccessControl.Groups;
            if (groups.HasChangesDeep())
            {
                SaveGroups();
                groups.TakeFootPrintDeep();
            }
        }

        /// <summary>
        /// Static, so it is shared by every manager in the process. CurrentPermissions is computed
        /// from it.
        /// </summary>
        public static User CurrentUser { get; set; }

        /// <summary>
        /// Copies the ruler unit and language onto CurrentUser, and the ruler unit into
        /// UserSettings.Current. A null argument is ignored, but CurrentUser itself must already be
        /// set.
        /// </summary>
        public static void UpdateUser(User user)
        {
            if (null == user)
                return;

            CurrentUser.RulerUnit = user.RulerUnit;
            CurrentUser.Language = user.Language;

            UserSettings.Current.RulerUnit = user.RulerUnit;
        }

        /// <summary>
        /// Returns null for an unknown id. It throws if ManagedProjects yields null after a lock
        /// timeout, because FirstOrDefault rejects a null source.
        /// </summary>
        public ManagedProject FindProject(Guid projectId)
        {
            return ManagedProjects
                .FirstOrDefault(project => project.Id.Equals(projectId));
        }

        /// <summary>
        /// Walks up the hierarchy from the batch, so it needs no manager instance and works for any
        /// batch attached under a project.
        /// </summary>
        public static ManagedProject FindProject(ManagedBatch batch)
        {
            return batch.FindAncestorOfType<ManagedProject>();
        }

        /// <summary>
        /// Returns the first project whose versions contain the id. Projects without a Versions
        /// collection are skipped, because FindVersion returns null for them.
        /// </summary>
        public ManagedProject FindVersionProject(Guid versionId)
        {
            return ManagedProjects.
                FirstOrDefault(managedProject =>
                {
                    return null != FindVersion(managedProject, versionId);
                });
        }

        /// <summary>
        /// The built-in users are recognized by id before the list is searched, so they resolve
        /// even when no access control is attached. Any other id returns null when Users is null or
        /// has no match.
        /// </summary>
        public User FindUser(Guid userId)
        {
            if (User.IsAutomaticUser(userId))
                return User.AutomaticUser;

            if (User.IsAnonymousUser(userId))
                return User.AnonymousUser;

            if (User.IsServerUser(userId))
                return User.ServerUser;

            if (User.IsAutoSyncUser(userId))
                return User.AutoSyncUser;

            return null == Users ? null : Users.FirstOrDefault(user => user.Id.Equals(userId));
        }

        /// <summary>
        /// Returns the given fallback user when the id is unknown.
        /// </summary>
        public User FindUser(Guid userId, User user)
        {
            return FindUser(userId) ?? user;
        }

        /// <summary>
        /// Name and domain are compared case-insensitively. With the default empty domain, a user
        /// whose Domain is null is not found, because string.Compare ranks null before the empty
        /// string.
        /// </summary>
        public User FindUser(string name, string domain = "")
        {
            if (null == Users || string.IsNullOrEmpty(name))
                return null;

            return Users.
                FirstOrDefault(user => string.Compare(user.Name, name, StringComparison.InvariantCultureIgnoreCase) == 0 &&
                    string.Compare(user.Domain, domain, StringComparison.InvariantCultureIgnoreCase) == 0);
        }

        /// <summary>
        /// Materialized with ToList so every lookup runs once, now. Unknown ids yield null entries
        /// in the same positions; FindGroups and FindPermissions behave alike.
        /// </summary>
        public IEnumerable<User> FindUsers(IEnumerable<Guid> userIds)
        {
            return userIds.Select(userId => FindUser(userId)).ToList();
        }

        public Group FindGroup(Guid groupId)
        {
            return Groups.
                FirstOrDefault(group => group.Id.Equals(groupId));
        }

        public IEnumerable<Group> FindGroups(IEnumerable<Guid> groupIds)
        {
            return groupIds.Select(groupId => FindGroup(groupId)).ToList();
        }

        public Permission FindPermission(Guid permissionId)
        {
            return Permissions.
                FirstOrDefault(permission => permission.Id.Equals(permissionId));
        }

        public IEnumerable<Permission> FindPermissions(IEnumerable<Guid> permissionIds)
        {
            return permissionIds.Select(permissionId => FindPermission(permissionId)).ToList();
        }

        /// <summary>
        /// Requires the project to exist; an unknown id throws NullReferenceException instead of
        /// returning null.
        /// </summary>
        public ActivityCollection GetManagedProjectActivities(Guid projectId)
        {
            var managedProject = FindProject(projectId);
            return managedProject.Activities;
        }

        public Activity FindActivity(Guid activityId, Guid managedProjectId)
        {
            var managedProject = FindProject(managedProjectId);
            if (null == managedProject)
                return null;

            return managedProject.Activities.
                FirstOrDefault(activity => activity.Id.Equals(activityId));
        }

        /// <summary>
        /// Collects members from each user's Memberships rather than from the group's own list.
        /// break adds each user at most once.
        /// </summary>
        public IEnumerable<Guid> FindGroupMembers(Guid groupId)
        {
            var users = new List<Guid>();

            foreach (User user in Users)
            {
                foreach (Guid membershipId in user.Memberships)
                {
                    if (membershipId.Equals(groupId))
                    {
                        users.Add(user.Id);
                        break;
                    }
                }
            }

            return users;
        }

        /// <summary>
        /// Only adds memberships; it removes none and does not check whether the group id is
        /// already present. Unknown member ids are skipped.
        /// </summary>
        public void SetGroupMembers(Guid groupId, IEnumerable<Guid> memberIds)
        {
            foreach (Guid memberId in memberIds)
            {
                var member = FindUser(memberId);
                if (null != member)
                {
                    if (null != member.Memberships)
                        member.Memberships.Add(groupId);
                }
            }
        }

        /// <summary>
        /// Uses the group's Members list, unlike FindGroupMembers. An unknown group id gives an
        /// empty list.
        /// </summary>
        public IEnumerable<Guid> FindNonMembersOfGroup(Guid groupId)
        {
            var users = new List<Guid>();
            Group group = FindGroup(groupId);

            foreach (User user in Users)
                if (null != group && !group.Members.Contains(user.Id))
                    users.Add(user.Id);

            return users;
        }

        public IEnumerable<Guid> FindGroupsThatUserIsNotMember(User user)
        {
            var groupsNotMemberOfIds = new List<Guid>();

            foreach (Group group in Groups)
                if (!user.Memberships.Contains(group.Id))
                    groupsNotMemberOfIds.Add(group.Id);

            return groupsNotMemberOfIds;
        }

        /// <summary>
        /// The activity must exist; an unknown activity or project throws NullReferenceException
        /// here.
        /// </summary>
        public IEnumerable<Guid> FindUnauthorizedGroups(Guid activityId, Guid managedProjectId)
        {
            var activity = FindActivity(activityId, managedProjectId);
            var unauthorizedGroupIds = new List<Guid>();

            foreach (Group group in Groups)
                if (!activity.AuthorizedGroupRefs.Contains(group.Id))
                    unauthorizedGroupIds.Add(group.Id);

            return unauthorizedGroupIds;
        }

        /// <summary>
        /// Unions the active permissions of every group the user belongs to, skipping unknown
        /// groups and inactive entries. The Contains check keeps each permission id once.
        /// </summary>
        public IEnumerable<Guid> FindUserPermissions(Guid userId)
        {
            var permissionIds = new List<Guid>();
            User user = FindUser(userId);

            if (null != user && null != user.Memberships)
            {
                foreach (Guid groupId in user.Memberships)
                {
                    Group group = FindGroup(groupId);

                    if (null != group && null != group.Permissions)
                    {
                        foreach (GroupPermission permission in group.GroupPermissions)
                        {
                            if (null != permission)
                                if (permission.Active && !permissionIds.Contains(permission.PermissionId))
                                    permissionIds.Add(permission.PermissionId);
                        }
                    }
                }
            }

            return permissionIds;
        }

        public IEnumerable<ManagedBatch> FindManagedProjectBatches(Guid projectId)
        {
            var managedProject = FindProject(projectId);

            return managedProject.Batches;
        }

        /// <summary>
        /// A batch is included when some group authorized for its current activity is the all-users
        /// id or a group whose Members contains the user. FirstOrDefault returns Guid.Empty when
        /// nothing matches, which excludes the batch. The query is lazy and runs on enumeration.
        /// The project and each batch's current activity must be non-null.
        /// </summary>
        public IEnumerable<ManagedBatch> FindUserManagedProjectBatches(Guid userId, Guid projectId)
        {
            var managedProject = FindProject(projectId);

            return managedProject.Batches.
                Where(batch =>
                {
                    var authorizedGroups = batch.CurrentActivity.AuthorizedGroupRefs.
                        FirstOrDefault(g =>
                        {
                            var group = FindGroup(g);
                            return g == Group.AllUserId || (null != group && group.Members.Contains(userId));
                        });

                    return authorizedGroups != Guid.Empty;
                });
        }

        public Version FindVersion(Guid projectId, Guid versionId)
        {
            var projectManager = FindProject(projectId);
            if (null == projectManager)
                return null;

            return FindVersion(projectManager, versionId);
        }

        public static Version FindVersion(ManagedProject managedProject, Guid versionId)
        {
            if (null == managedProject)
                return null;

            var versions = managedProject.Versions;
            if (null == versions)
                return null;

            return versions.
                FirstOrDefault(version =>
                    version.Id.Equals(versionId));
        }

        /// <summary>
        /// Searches projects in order and stops at the first match. Returns null when no project
        /// holds the version.
        /// </summary>
        public Version FindVersion(Guid versionId)
        {
            Version version = null;
            foreach (ManagedProject managedProject in ManagedProjects)
            {
                if (null != (version = FindVersion(managedProject, versionId)))
                    break;
            }

            return version;
        }

        public static ManagedBatch FindBatch(ManagedProject managedProject, Guid batchId)
        {
            if (null == managedProject)
                return null;

            var batches = managedProject.Batches;
            if (null == batches)
                return null;

            return batches.
                FirstOrDefault(batch =>
                    batch.Id.Equals(batchId));
        }

        /// <summary>
        /// A project already present with the same id is detached first, then the new one is
        /// attached by setting its Parent to the collection. Returns null when the collection is
        /// unavailable after a lock timeout.
        /// </summary>
        public ManagedProject AddProject(ManagedProject managedProject)
        {
            if (null == ManagedProjects)
                return null;

            var existingManagedProject = ManagedProjects.FirstOrDefault(p => p.Id == managedProject.Id);
            if (null != existingManagedProject)
                existingManagedProject.Parent = null;

            managedProject.Parent = ManagedProjects;

            return managedProject;
        }

        public void AddVersion(string description, Guid projectId)
        {
        }

        /// <summary>
        /// The target collection is passed to each constructor, which receives the new object's
        /// owner. The users and groups collections come from the attached access control.
        /// </summary>
        public User AddUser(string name, string password, UserStatus status, ObservableCollection<Guid> memberships)
        {
            return new User(name, password, status, memberships, Users);
        }

        public Group AddGroup(string name, string description, ObservableCollection<Guid> permissions)
        {
            return new Group(name, description, permissions, Groups);
        }

        public void AddPermission(string name, string description)
        {
            new Permission(name, description, Permissions);
        }

        /// <summary>
        /// The users sequence is enumerated twice, once by Count and once by the loop, so it must
        /// give the same items both times.
        /// </summary>
        public void AddUsersToGroup(Group group, IEnumerable<User> users)
        {
            var array = new Guid[users.Count()];
            var i = 0;
            foreach (var u in users)
                array[i++] = u.Id;

            AddUsersToGroup(group, array);
        }

        /// <summary>
        /// Goes one user at a time through AddGroupMembershipsToUser, which also refreshes the
        /// group's member list on each call.
        /// </summary>
        public void AddUsersToGroup(Group group, IEnumerable<Guid> userIds)
        {
            foreach (Guid userId in userIds)
                AddGroupMembershipsToUser(userId, new Guid[] { group.Id });
        }

        public void AddUsersToGroup(Guid groupId, IEnumerable<User> users)
        {
            AddUsersToGroup(FindGroup(groupId), users);
        }

        public void AddUsersToGroup(Guid groupId, IEnumerable<Guid> userIds)
        {
            AddUsersToGroup(FindGroup(groupId), userIds);
        }

        public void AddUserToGroup(Group group, User user)
        {
            AddUsersToGroup(group, new Guid[] { user.Id });
        }

        public void AddUserToGroup(Guid groupId, User user)
        {
            AddUsersToGroup(groupId, new Guid[] { user.Id });
        }

        public void AddUserToGroup(Group group, Guid userId)
        {
            AddUsersToGroup(group, new Guid[] { userId });
        }

        public void AddUserToGroup(Guid groupId, Guid userId)
        {
            AddUsersToGroup(groupId, new Guid[] { userId });
        }

        /// <summary>
        /// Replaces Memberships with a new collection, the old ids followed by the new ones,
        /// without removing duplicates. Each listed group then refreshes its Members. The user and
        /// every group must exist, or a NullReferenceException is thrown.
        /// </summary>
        public void AddGroupMembershipsToUser(Guid userId, IEnumerable<Guid> groupIds)
        {
            User user = FindUser(userId);

            user.Memberships = new ObservableCollection<Guid>(user.Memberships.Concat(groupIds));

            foreach (var groupId in groupIds)
                FindGroup(groupId).RefreshMembers();
        }

        public void AddGroupMembershipToUser(User user, Group group)
        {
            AddGroupMembershipsToUser(user.Id, new Guid[] { group.Id });
        }

        /// <summary>
        /// Reads one project under its per-project mutex and returns null on timeout, a missing
        /// .ipmx file or any exception, which is logged. Statistics from &lt;id&gt;.stat and the
        /// first line of &lt;id&gt;.error are applied after the definition. The projects collection
        /// is passed to the ManagedProject constructor.
        /// </summary>
        public ManagedProject LoadProject(Guid id, ManagedProjectCollection projects)
        {
            var managedProjectLocation = Path.Combine(ProjectsPath, id.ToString());
            var managedProjectFile = Path.ChangeExtension(managedProjectLocation, "ipmx");

            ManagedProject managedProject = null;

            var lowerManagedProjectId = id.ToString().ToLower();
            var cookie = @"Global\" + lowerManagedProjectId;
            bool createdNew;
            using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
            {
                var hasHandle = false;
                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(TIMEOUT, false);
                        if (!hasHandle)
                            return null;
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    if (!File.Exists(managedProjectFile))
                        return null;

                    var reader = XmlReader.Create(managedProjectFile);

                    // A fresh reader has Depth 0 and is not on an empty element, so targetLevel
                    // becomes -1. Because depth is never below zero, the loop reads to the end of
                    // the file and the last ManagedProject element wins.
                    int targetLevel = reader.Depth;
                    if (!reader.IsEmptyElement)
                        targetLevel -= 1;

                    reader.MoveToContent();
                    do
                    {
                        if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("ManagedProject", StringComparison.InvariantCultureIgnoreCase))
                            managedProject = new ManagedProject(reader, projects);
                    }
                    while (reader.Read() && reader.Depth > targetLevel);

                    reader.Close();

                    managedProjectFile = Path.ChangeExtension(managedProjectLocation, "stat");
                    if (File.Exists(managedProjectFile))
                    {
                        reader = XmlReader.Create(managedProjectFile);

                        managedProject.ReadStatistics(reader);

                        reader.Close();
                    }

                    managedProjectFile = Path.ChangeExtension(managedProjectLocation, "error");
                    if (File.Exists(managedProjectFile))
                        using (var fs = File.Open(managedProjectFile, FileMode.Open, FileAccess.Read))
                        using (var sr = new StreamReader(fs))
                        {
                            var line = sr.ReadLine();
                            // Only the first line of the error file is used, and it is passed
                            // through TranslateErrorMessage.
                            managedProject.ErrorMessage = TranslateErrorMessage(line);
                        }
                }
                catch (Exception ex)
                {
                    Log.TraceException(ex);
                    return null;
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }

            return managedProject;
        }

        /// <summary>
        /// The line has the form key|extra|argument. Example: "Key|disk|42" takes the text
        /// Babl.TryGetString finds for Key (or "Key" itself), fills {0} with 42, and appends "
        /// (disk)". With a single part, only the message is returned. An empty extra part adds no
        /// parentheses. A format error falls back to the unformatted message, and parts after the
        /// third are ignored.
        /// </summary>
        public static string TranslateErrorMessage(string line)
        {
            if (string.IsNullOrEmpty(line))
                return string.Empty;

            var errorMessage = line.Split('|');
            var parsedMessage = string.Empty;
            string message;

            if (!Babl.TryGetString(errorMessage[0], out message))
                message = errorMessage[0];

            var length = errorMessage.Length;
            if (length == 1)
                return message;

            var extra = string.Empty;
            if (!string.IsNullOrEmpty(errorMessage[1]))
                extra = " (" + errorMessage[1] + ")";

            if (length > 2)
            {
                try
                {
                    parsedMessage = string.Format(message, errorMessage[2]);
                }
                catch
                {
                    parsedMessage = message;
                }
            }

            return (length > 2 ? parsedMessage : message) + extra;
        }

        /// <summary>
        /// Loading happens in a separate collection. The .ipmx listing is read under the
        /// project-listing mutex, and projects are loaded after it is released. The new collection
        /// replaces the current one under projectsLock, with the old one detached. A timeout, a
        /// missing folder or a listing error returns early and keeps the old collection. If
        /// projectsLock is not obtained within 30 seconds, the loaded collection is dropped.
        /// </summary>
        private void LoadProjects(bool all)
        {
            _cancellationToken.ThrowIfCancellationRequested();

            var managedProjects = new ManagedProjectCollection(null);

            // We lock the directory to prevent from concurrent write from service or GUI
            List<string> files;

            bool createdNew;
            using (var mutex = new Mutex(false, @"Global\ipsx-projectlisting", out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(TIMEOUT, false);
                        if (!hasHandle)
                            return;
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    if (!Directory.Exists(ProjectsPath))
                        return;

                    files = new List<string>(Directory.GetFiles(ProjectsPath, "*.ipmx"));
                }
                catch (Exception)
                {
                    return;
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }

            if (null != files && files.Any())
            {
                foreach (var file in files)
                {
                    _cancellationToken.ThrowIfCancellationRequested();

                    var guidStr = Path.GetFileNameWithoutExtension(file);
                    Guid id;
                    var parsed = Guid.TryParse(guidStr, out id);
                    // Files whose name is not a Guid are skipped without notice.
                    if (!parsed)
                        continue;

                    var managedProject = LoadProject(id, managedProjects);
                    if (null != managedProject)
                        if (all)
                        {
                            // With all set, versions are loaded only when versioning is on, but
                            // batches are always loaded.
                            if (ManagedProjectServiceFacade.Versionning)
                                LoadVersions(managedProject);

                            LoadBatches(managedProject);
                        }
                }
            }

            if (Monitor.TryEnter(projectsLock, TIMEOUT))
                try
                {
                    if (null != _managedProjects)
                        _managedProjects.Parent = null;

                    managedProjects.Parent = this;
                    _managedProjects = managedProjects;
                }
                finally
                {
                    Monitor.Exit(projectsLock);
                }
        }

        /// <summary>
        /// Returns null when the project has no Versions collection. Otherwise the version files
        /// are read into a new collection, the old versions are detached and the new ones attached
        /// under a Monitor lock on the project. It returns whatever project.Versions holds
        /// afterwards.
        /// </summary>
        private VersionCollection LoadVersions(ManagedProject project)
        {
            if (null == project)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectFoundError"), project.Id));

            var vs = project.Versions;
            if (null == vs)
                return null;

            var versionsPath = Path.Combine(ProjectsPath, project.Id.ToString(), "Versions");
            var versions = new VersionCollection();

            LoadVersionsFromFileSystem(versions, versionsPath);

            if (Monitor.TryEnter(project, TIMEOUT))
                try
                {
                    project.SetVersionsParent(null);
                    versions.Parent = project;
                }
                finally
                {
                    Monitor.Exit(project);
                }

            return project.Versions;
        }

        public VersionCollection LoadVersions(Guid projectId)
        {
            ManagedProject project = FindProject(projectId);
            return LoadVersions(project);
        }

        /// <summary>
        /// Parses the project file again with a detached ManagedProject to get fresh activities,
        /// then swaps them into the live project under its Monitor lock. Returns null on mutex
        /// timeout, a missing file or a parse error.
        /// </summary>
        private ActivityCollection LoadActivities(ManagedProject project)
        {
            if (null == project)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectFoundError"), project.Id));

            ActivityCollection activities = null;

            var projectId = project.Id;

            var projectFile = Path.ChangeExtension(Path.Combine(ProjectsPath, projectId.ToString()), "ipmx");

            var lowerManagedProjectId = projectId.ToString().ToLower();
            var cookie = @"Global\" + lowerManagedProjectId;
            bool createdNew;
            using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
            {
                var hasHandle = false;
                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            return null;
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    if (!File.Exists(projectFile))
                        return null;

                    var reader = XmlReader.Create(projectFile);

                    int targetLevel = reader.Depth;
                    if (!reader.IsEmptyElement)
                        targetLevel -= 1;

                    reader.MoveToContent();
                    do
                    {
                        if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("ManagedProject", StringComparison.InvariantCultureIgnoreCase))
                        {
                            var mp = new ManagedProject(reader, null);
                            activities = mp.Activities;
                        }
                    }
                    while (reader.Read() && reader.Depth > targetLevel);

                    reader.Close();
                }
                catch (Exception)
                {
                    return null;
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }

            if (Monitor.TryEnter(project, TIMEOUT))
                try
                {
                    project.SetActivitiesParent(null);
                    activities.Parent = project;
                }
                finally
                {
                    Monitor.Exit(project);
                }

            return activities;
        }

        /// <summary>
        /// Fills the project's existing Batches collection from the database or from files,
        /// depending on the committed UseDb.
        /// </summary>
        private BatchCollection LoadBatches(ManagedProject project)
        {
            if (null == project)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectFoundError"), project.Id));

            var batches = project.Batches;
            if (UseDb)
                LoadBatchesFromDb(batches, project);
            else
                LoadBatchesFromFs(batches, project);

            return batches;
        }

        public ActivityCollection LoadActivities(Guid projectId)
        {
            var project = FindProject(projectId);
            return LoadActivities(project);
        }

        public BatchCollection LoadBatches(Guid projectId)
        {
            var project = FindProject(projectId);
            return LoadBatches(project);
        }

        /// <summary>
        /// In file mode, a missing Batches/&lt;project&gt;/&lt;batch&gt;.ipmx returns null before
        /// the project lookup. An unknown project then throws rather than returning null.
        /// </summary>
        public ManagedBatch LoadBatch(Guid projectId, Guid batchId)
        {
            if (!UseDb &&
                !File.Exists(Path.Combine(RepositoryPath,
                    "Batches",
                    projectId.ToString(),
                    batchId + ".ipmx")))
                return null;

            var project = FindProject(projectId);
            if (null == project)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectFoundError"), projectId));

            var batchesPath = Path.Combine(RepositoryPath, "Batches", projectId.ToString());
            return LoadBatchFromStorage(batchesPath, batchId,
                project.Batches, project);
        }

        /// <summary>
        /// Chooses the id source according to the committed storage mode.
        /// </summary>
        public Guid[] GetBatchIds(Guid projectId)
        {
            if (!UseDb)
                return GetBatchIdsFromStorage(projectId);

            return GetBatchIdsFromDb(projectId);
        }

        /// <summary>
        /// Ids come out in file write order, oldest first. When there are no files or the listing
        /// fails, the result is null rather than an empty array.
        /// </summary>
        private Guid[] GetBatchIdsFromStorage(Guid projectId)
        {
            var files = GetBatchFiles(projectId);
            if (null == files || !files.Any())
                return null;

            var result = new List<Guid>();

            foreach (var file in files.OrderBy(f => f.LastWriteTime))
            {
                var guidStr = Path.GetFileNameWithoutExtension(file.FullName);
                Guid id;
                var parsed = Guid.TryParse(guidStr, out id);
                if (parsed)
                    result.Add(id);
            }

            return result.ToArray();
        }

        public BatchSnapshot[] GetBatchSnapshots(Guid projectId)
        {
            var result = new List<BatchSnapshot>();

            // File names carry the state as dot-separated parts, for example "<id>.ac.capture.ready.3"
            // or "<id>.cs.complete".
            var parentDirectoryInfo = new DirectoryInfo(Path.Combine(RepositoryPath, "Batches", projectId.ToString()));
            if (!parentDirectoryInfo.Exists)
                return new BatchSnapshot[0];

            var fileInfos = parentDirectoryInfo.GetFiles("*.*");
            // Only .ipmx files drive the outer loop. The full listing fileInfos is kept so that
            // each batch's companion signal files can be found by their id prefix.
            var orderedFileInfos = fileInfos.OrderBy(f => f.LastWriteTime).ToArray();

            foreach (var fileInfo in orderedFileInfos)
            {
                var guidTokens = fileInfo.Name.Split('.');

                // The extension test is case-sensitive, and lock, ac and cs files are skipped
                // here, because they are read as companions of their .ipmx file.
                if (guidTokens.Length < 2 || !string.Equals(guidTokens[1], "ipmx"))
                    continue;

                Guid batchId;
                var parsed = Guid.TryParse(guidTokens[0], out batchId);
                if (!parsed)
                    continue;

                var hasLock = false;
                var activityIndex = 0;
                var activityStatus = ActivityStatus.None;
                var contentState = ContentState.Empty;
                var activityVersion = 0;
                var ticks = 0L;
                var hasActivity = false;
                var hasContentState = false;

                // Compares the first 36 characters, the length of a hyphenated Guid string, to
                // gather every file belonging to this batch.
                foreach (var file in fileInfos.Where(fi => string.Equals(fi.Name.Substring(0, 36), guidTokens[0], StringComparison.InvariantCultureIgnoreCase)))
                {
                    var extensions = file.Name.Split('.');
                    var extension = extensions[1];

                    if (string.Equals(extension, "lock", StringComparison.InvariantCultureIgnoreCase))
                    {
                        hasLock = true;
                    }
                    else if (!hasActivity && string.Equals(extension, "ac", StringComparison.InvariantCultureIgnoreCase))
                    {
                        if (extensions.Length == 5)
                        {
                            switch (extensions[2].ToLower())
                            {
                                case "capture":
                                    activityIndex = 0;
                                    break;
                                case "validation":
                                    activityIndex = 1;
                                    break;
                                default:
                                    activityIndex = 2;
                                    break;
                            }

                            switch (extensions[3].ToLower())
                            {
                                case "ready":
                                    activityStatus = ActivityStatus.Ready;
                                    break;
                                case "inprogress":
                                    activityStatus = ActivityStatus.InProgress;
                                    break;
                                case "completed":
                                    activityStatus = ActivityStatus.Completed;
                                    break;
                                case "discarded":
                                    activityStatus = ActivityStatus.Discarded;
                                    break;
                                default:
                                    activityStatus = ActivityStatus.None;
                                    break;
                            }

                            int.TryParse(extensions[4], out activityVersion);
                            // The ac file's write time becomes a Windows file time, which ends up
                            // in the snapshot.
                            ticks = file.LastWriteTimeUtc.ToFileTimeUtc();

                            hasActivity = true;
                        }
                    }
                    else if (!hasContentState && string.Equals(extension, "cs", StringComparison.InvariantCultureIgnoreCase) && extensions.Length == 3)
                    {
                        switch (extensions[2].ToLower())
                        {
                            case "empty":
                                contentState = ContentState.Empty;
                                break;
                            case "complete":
                                contentState = ContentState.Complete;
                                break;
                            case "requested":
                                contentState = ContentState.Requested;
                                break;
                            case "deleted":
                                contentState = ContentState.Deleted;
                                break;
                            case "canceled":
                                contentState = ContentState.Canceled;
                                break;
                            default:
                                contentState = ContentState.Failed;
                                break;
                        }

                        hasContentState = true;
                    }
                }

                // Without an ac file, the batch is reloaded and its signal rewritten through
                // SaveManagedBatchState. hasActivity stays false, so this call still leaves the
                // batch out and a later call picks it up.
                if (!hasActivity)
                {
                    var batch = LoadBatch(projectId, batchId);
                    if (null == batch)
                    {
                        Log.TraceError("Batch {0}: unable to recreate signal file! ({1})", batchId, fileInfo.FullName);
                    }
                    else
                    {
                        SaveManagedBatchState(batch);
                        Log.TraceWarning("Batch {0}: signal file recreated", batchId);
                    }
                }

                if (!hasContentState)
                    Log.TraceError("Batch {0}: no content state file! ({1})", batchId, fileInfo.FullName);

                // A snapshot needs both signals. A batch missing either one is only logged.
                if (hasActivity && hasContentState)
                    result.Add(new BatchSnapshot(batchId, activityIndex, activityStatus, contentState, hasLock, activityVersion, ticks));
            }

            return result.ToArray();
        }

        /// <summary>
        /// Lists the batch files under the batch-listing mutex. Returns null on timeout, a missing
        /// folder or a listing error, which GetBatchIdsFromStorage treats as no batches.
        /// </summary>
        private List<FileInfo> GetBatchFiles(Guid projectId)
        {
            var batchesPath = Path.Combine(RepositoryPath, "Batches", projectId.ToString());

            // We lock the directory to prevent from concurrent write from service or GUI
            List<FileInfo> fileInfos;

            bool createdNew;
            using (var mutex = new Mutex(false, @"Global\ipsx-batchlisting", out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            return null;
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    if (!Directory.Exists(batchesPath))
                        return null;
                    var directoryInfo = new DirectoryInfo(batchesPath);
                    fileInfos = new List<FileInfo>(directoryInfo.GetFiles("*.ipmx"));
                }
                catch (Exception)
                {
                    return null;
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }

            return fileInfos;
        }

        private Guid[] GetBatchIdsFromDb(Guid projectId)
        {
            return null;
        }

        /// <summary>
        /// Builds a batch from the reader's current row. The lock owner still comes from a .lock
        /// file in the batch folder. Completion comes from the stats table through its own
        /// connection, which opens while the caller's reader is still in use. A non-string value in
        /// data reaches SetCompletion as null through the 'as' cast.
        /// </summary>
        private ManagedBatch CreateBatchFromDb(string batchesPath, string connectionString,
            OdbcDataReader reader, BatchCollection parent, ManagedProject project)
        {
            var managedBatch = new ManagedBatch(ConnectionString, reader, parent, project);

            var lockData = new LockData();
            var lockFile = Path.ChangeExtension(Path.Combine(batchesPath, managedBatch.Id.ToString()), "lock");
            if (lockData.Read(lockFile, this))
            {
                if (lockData.IsOwned)
                {
                    var user = FindUser(lockData.Owner);
                    // FindUser may return null for an owner no longer known, and that null is
                    // assigned as the owner.
                    managedBatch.Owner = user;
                }
            }

            using (var connection = new OdbcConnection(ConnectionString))
            {
                connection.Open();

                var command = connection.CreateCommand();
                command.CommandText = "select data from stats where batch_guid=?";
                command.Parameters.Add("@batch_guid", OdbcType.Char, 36).Value = managedBatch.Id.ToString();
                var data = command.ExecuteScalar();

                if (null != data)
                    managedBatch.SetCompletion(data as string);
            }

            return managedBatch;
        }

        /// <summary>
        /// Writes the batch's signal files under its per-batch mutex, so GetBatchSnapshots and
        /// other processes never see a partial state. The access rule is built locally with the
        /// same Everyone grant as the shared field. A 30-second timeout throws TimeoutException.
        /// </summary>
        public void SaveManagedBatchState(ManagedBatch batch)
        {
            var lowerBatchId = batch.Id.ToString().ToLower();
            var cookie = @"Global\" + lowerBatchId;
            var securitySettings = new MutexSecurity();
            var allowEveryoneRule = new MutexAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), MutexRights.FullControl, AccessControlType.Allow);
            securitySettings.AddAccessRule(allowEveryoneRule);

            bool createdNew;
            using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
            {
                var hasHandle = false;
                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            throw new TimeoutException(Babl.GetString("TimeoutMutexError"));
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    batch.WriteSignal(this);
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Returns null when parent is null or the batch folder is missing; the folder check
        /// applies in database mode too. A mutex timeout, a missing database row or any read error
        /// is logged as a warning and yields null. In file mode, the lock owner, the content state
        /// and the first line of the .stat file are applied after the batch is read.
        /// </summary>
        private ManagedBatch LoadBatchFromStorage(string batchesPath, Guid batchId,
            BatchCollection parent, ManagedProject project)
        {
            if (null == parent)
                return null;

            if (!Directory.Exists(batchesPath))
                return null;

            ManagedBatch managedBatch;

            var managedBatchFile = Path.Combine(batchesPath, batchId.ToString());
            managedBatchFile = Path.ChangeExtension(managedBatchFile, "ipmx");

            var lowerBatchId = batchId.ToString().ToLower();
            var cookie = @"Global\" + lowerBatchId;
            bool createdNew;
            using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            throw new TimeoutException(Babl.GetString("TimeoutMutexError"));
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    if (UseDb)
                    {
                        using (var connection = new OdbcConnection(ConnectionString))
                        {
                            connection.Open();
                            var cmd = connection.CreateCommand();
                            cmd.CommandText = "select guid, name, description, substitute_guid, version_guid, autocheckout from batches where guid=?";
                            cmd.Parameters.Add("@guid", OdbcType.Char, 36).Value = batchId.ToString();

                            using (var reader = cmd.ExecuteReader())
                                if (reader.HasRows && reader.Read())
                                    managedBatch = CreateBatchFromDb(batchesPath, ConnectionString,
                                        reader, parent, project);
                                else
                                    throw new Exception(Babl.GetString("BatchCollectionNullError"));

                            // Returning inside the using blocks still runs the finally below, so
                            // the mutex is released.
                            return managedBatch;
                        }
                    }

                    managedBatch = parent.ReadBatch(managedBatchFile, batchId, project);

                    if (null != managedBatch)
                    {
                        //lock
                        var lockFile = Path.ChangeExtension(managedBatchFile, "lock");
                        if (File.Exists(lockFile))
                        {
                            var lockData = new LockData();
                            if (lockData.Read(lockFile, this))
                                if (lockData.IsOwned)
                                {
                                    var user = FindUser(lockData.Owner);
                                    managedBatch.Owner = user;
                                }
                        }

                        //content state
                        managedBatch.ReadContentState(this);

                        //completion
                        var completionFile = Path.ChangeExtension(managedBatchFile, "stat");
                        if (File.Exists(completionFile))
                        {
                            string line;
                            using (var fs = File.Open(completionFile, FileMode.Open, FileAccess.Read))
                            using (var sr = new StreamReader(fs))
                                line = sr.ReadLine();

                            managedBatch.SetCompletion(line);
                        }
                    }
                }
                catch (Exception ex)
                {
                    Log.TraceWarning(ex.ToString());
                    return null;
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }

            return managedBatch;
        }

        /// <summary>
        /// The batch-listing mutex is held only while the query runs; the reader outlives it. Each
        /// row is then turned into a batch under its own mutex, and rows whose mutex times out are
        /// skipped. An empty result returns early. The reader and connection are disposed in the
        /// outer finally on every path.
        /// </summary>
        private void LoadBatchesFromDb(BatchCollection batches, ManagedProject project)
        {
            OdbcConnection connection = null;
            OdbcDataReader reader = null;

            if (null == batches)
                throw new Exception(Babl.GetString("BatchCollectionNullError"));

            var batchesPath = Path.Combine(RepositoryPath, "Batches", project.Id.ToString());

            try
            {
                // We lock the directory to prevent from concurrent write from service or GUI

                bool createdNew;
                using (var mutex = new Mutex(false, @"Global\ipsx-batchlisting", out createdNew, securitySettings))
                {
                    var hasHandle = false;

                    try
                    {
                        try
                        {
                            hasHandle = mutex.WaitOne(Timeout, false);
                            if (!hasHandle)
                                return;
                        }
                        catch (AbandonedMutexException)
                        {
                            hasHandle = true;
                        }

                        connection = new OdbcConnection(ConnectionString);
                        connection.Open();
                        var cmd = connection.CreateCommand();
                        cmd.CommandText = "select guid, name, substitute_guid, version_guid, description, autocheckout from batches where batches.project_guid=?";
                        cmd.Parameters.Add("@project_guid", OdbcType.Char, 36).Value = project.Id.ToString();

                        reader = cmd.ExecuteReader();

                        if (null == reader || !reader.HasRows)
                            return;
                    }
                    finally
                    {
                        if (hasHandle)
                            mutex.ReleaseMutex();
                    }
                }

                // read each managed batch
                while (reader.Read())
                {
                    // Lowercasing the stored guid text gives the same mutex name that file-based
                    // code builds for this batch.
                    var guidStr = reader.GetString(reader.GetOrdinal("guid")).ToLower();
                    var cookie = @"Global\" + guidStr;

                    bool createdNewMutex;
                    using (var mutex = new Mutex(false, cookie, out createdNewMutex, securitySettings))
                    {
                        var hasHandle = false;

                        try
                        {
                            try
                            {
                                hasHandle = mutex.WaitOne(Timeout, false);
                                // continue leaves through the finally block, which releases
                                // nothing because hasHandle is false, and moves on to the next
                                // row.
                                if (!hasHandle)
                                    continue;
                            }
                            catch (AbandonedMutexException)
                            {
                                hasHandle = true;
                            }

                            CreateBatchFromDb(batchesPath, ConnectionString, reader, batches, project);
                        }
                        finally
                        {
                            if (hasHandle)
                                mutex.ReleaseMutex();
                        }
                    }
                }
            }
            finally
            {
                if (null != reader)
                    reader.Dispose();

                if (null != connection)
                    connection.Dispose();
            }
        }

        /// <summary>
        /// Lists .ipmx files under the batch-listing mutex, then reads them newest first, each
        /// under its own batch mutex. Cancellation is checked before each file, outside the try, so
        /// it propagates instead of being swallowed. Any other error skips that one batch silently.
        /// </summary>
        private void LoadBatchesFromFs(BatchCollection batches, ManagedProject project)
        {
            _cancellationToken.ThrowIfCancellationRequested();

            if (null == batches)
                throw new Exception(Babl.GetString("BatchCollectionNullError"));

            var batchesPath = Path.Combine(RepositoryPath, "Batches", project.Id.ToString());
            List<FileInfo> files;

            // We lock the directory to prevent from concurrent write from service or GUI

            bool createdNew;
            using (var mutex = new Mutex(false, @"Global\ipsx-batchlisting", out createdNew, securitySettings))
            {
                var hasHandle = false;

                try
                {
                    try
                    {
                        hasHandle = mutex.WaitOne(Timeout, false);
                        if (!hasHandle)
                            return;
                    }
                    catch (AbandonedMutexException)
                    {
                        hasHandle = true;
                    }

                    if (!Directory.Exists(batchesPath))
                        return;
                    var directoryInfo = new DirectoryInfo(batchesPath);
                    files = new List<FileInfo>(directoryInfo.GetFiles("*.ipmx"));
                }
                catch (Exception)
                {
                    return;
                }
                finally
                {
                    if (hasHandle)
                        mutex.ReleaseMutex();
                }
            }

            if (null == files || !files.Any())
                return;

            // read each managed batch
            foreach (var file in files.OrderByDescending(file => file.LastWriteTime).Select(file => file.FullName).ToArray())
            {
                _cancellationToken.ThrowIfCancellationRequested();

                // The file name is lowercased for the mutex name, so it matches the name other
                // writers build from the Guid whatever the file name's case.
                var guidStr = Path.GetFileNameWithoutExtension(file).ToLower();
                var cookie = @"Global\" + guidStr;

                bool createdNewMutex;

                using (var mutex = new Mutex(false, cookie, out createdNewMutex, securitySettings))
                {
                    var hasHandle = false;

                    try
                    {
                        try
                        {
                            hasHandle = mutex.WaitOne(Timeout, false);
                            if (!hasHandle)
                                continue;
                        }
                        catch (AbandonedMutexException)
                        {
                            hasHandle = true;
                        }

                        Guid guid;
                        // Parsed after the mutex is taken. A name that is not a Guid skips the
                        // file.
                        var parsed = Guid.TryParse(Path.GetFileNameWithoutExtension(file), out guid);
                        if (!parsed)
                            continue;

                        var managedBatch = batches.ReadBatch(file, guid, project);

                        if (null != managedBatch)
                        {
                            //lock
                            var lockFile = Path.ChangeExtension(file, "lock");
                            if (File.Exists(lockFile))
                            {
                                var lockData = new LockData();
                                if (lockData.Read(lockFile, this))
                                    if (lockData.IsOwned)
                                    {
                                        var user = FindUser(lockData.Owner);
                                        managedBatch.Owner = user;
                                    }
                            }

                            //content state
                            managedBatch.ReadContentState(this);

                            //completion
                            var completionFile = Path.ChangeExtension(file, "stat");
                            if (File.Exists(completionFile))
                            {
                                string line;
                                using (var fs = File.Open(completionFile, FileMode.Open, FileAccess.Read))
                                using (var sr = new StreamReader(fs))
                                    line = sr.ReadLine();

                                managedBatch.SetCompletion(line);
                            }
                        }
                    }
                    catch (Exception)
                    {
                        continue;
                    }
                    finally
                    {
                        if (hasHandle)
                            mutex.ReleaseMutex();
                    }
                }
            }
        }

        /// <summary>
        /// Reads version files newest first, each under its own mutex, passing each reader to
        /// VersionCollection.ReadVersion. A missing folder leaves the collection empty. Timeouts,
        /// files deleted meanwhile and read errors skip the version concerned.
        /// </summary>
        private void LoadVersionsFromFileSystem(VersionCollection versions, string versionsPath)
        {
            if (null == versions)
                throw new Exception(Babl.GetString("VersionCollectionNullError"));

            if (!Directory.Exists(versionsPath))
                return;

            var parentDirectoryInfo = new DirectoryInfo(versionsPath);
            var selection = parentDirectoryInfo.EnumerateFiles("*.ipmx").
                OrderByDescending(file => file.LastWriteTime).Select(file => file.FullName).ToArray();

            foreach (string fileName in selection)
            {
                var guidStr = Path.GetFileNameWithoutExtension(fileName).ToLower();
                var cookie = @"Global\" + guidStr;

                bool createdNew;
                using (var mutex = new Mutex(false, cookie, out createdNew, securitySettings))
                {
                    var hasHandle = false;
                    try
                    {
                        try
                        {
                            hasHandle = mutex.WaitOne(Timeout, false);
                            if (!hasHandle)
                                continue;
                        }
                        catch (AbandonedMutexException)
                        {
                            hasHandle = true;
                        }

                        if (!File.Exists(fileName))
                            continue;

                        var reader = XmlReader.Create(fileName);
                        int targetLevel = reader.Depth;

                        if (!reader.IsEmptyElement)
                            targetLevel -= 1;

                        reader.MoveToContent();

                        VersionCollection.ReadVersion(reader, versions);

                        reader.Close();
                    }
                    catch (Exception)
                    {
                        continue;
                    }
                    finally
                    {
                        if (hasHandle)
                            mutex.ReleaseMutex();
                    }
                }
            }
        }

        /// <summary>
        /// Builds a new collection from the remote service, taking each listed project with its
        /// versions (when versioning is on) and its batches. The new collection replaces the
        /// current one under projectsLock. An exception from the service propagates and leaves the
        /// current collection in place.
        /// </summary>
        private void DownloadProjects(IProjectManagerRemoteService service)
        {
            var managedProjects = new ManagedProjectCollection(null);
            foreach (ManagedProjectTO managedProjectTo in service.Projects)
            {
                //download managedprojects from server
                var managedProject = service.GetManagedProject(managedProjectTo.Id, false);
                managedProject.Parent = managedProjects; //will force rebuilding of project's to file

                if (ManagedProjectServiceFacade.Versionning)
                    DownloadVersions(service, managedProject);

                DownloadBatches(service, managedProject);
            }

            if (Monitor.TryEnter(projectsLock, TIMEOUT))
                try
                {
                    if (null != _managedProjects)
                        _managedProjects.Parent = null;

                    managedProjects.Parent = this;
                    _managedProjects = managedProjects;
                }
                finally
                {
                    Monitor.Exit(projectsLock);
                }
        }

        /// <summary>
        /// Unlike LoadVersions, a project without a Versions collection throws here. The downloaded
        /// collection is attached under the project's Monitor lock.
        /// </summary>
        private VersionCollection DownloadVersions(IProjectManagerRemoteService service, ManagedProject project)
        {
            if (null == project)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectFoundError"), project.Id));

            if (null == project.Versions)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectVersionError"), project.Id));

            var versions = service.GetVersionCollection(project.Id);

            if (Monitor.TryEnter(project, TIMEOUT))
                try
                {
                    project.SetVersionsParent(null);
                    versions.Parent = project;
                }
                finally
                {
                    Monitor.Exit(project);
                }

            return project.Versions;
        }

        /// <summary>
        /// The service's collection replaces the project's batches under a Monitor lock on the
        /// project. If that lock is not obtained within 30 seconds, the downloaded collection is
        /// still returned but not attached.
        /// </summary>
        public BatchCollection DownloadBatches(IProjectManagerRemoteService service, ManagedProject project)
        {
            if (null == project)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectFoundError"), project.Id));

            var batches = new BatchCollection();
            batches = service.GetBatchCollection(project.Id);

            if (Monitor.TryEnter(project, TIMEOUT))
                try
                {
                    project.SetBatchesParent(null);
                    batches.Parent = project;
                }
                finally
                {
                    Monitor.Exit(project);
                }

            return batches;
        }

        /// <summary>
        /// The project must already be loaded; an unknown id throws.
        /// </summary>
        public void DownloadBatches(IProjectManagerRemoteService service, Guid projectId)
        {
            var project = FindProject(projectId);
            if (null == project)
                throw new Exception(string.Format(Babl.GetString("ManagedProjectFoundError"), projectId));

            // The batch list is cleared and replaced by the downloaded collection.
            project.Batches.Clear();
            DownloadBatches(service, project);
        }

        /// <summary>
        /// Maps the user's permission ids to names, skipping ids not found in Permissions. The set
        /// keeps each name once, and a null user gives an empty set.
        /// </summary>
        public HashSet<string> GetUserPermissions(User user)
        {
            var result = new HashSet<string>();
            if (null != user && null != user.Permissions)
            {
                foreach (var p in user.Permissions)
                {
                    var permission = FindPermission(p);
                    if (null != permission)
                        result.Add(permission.Name);
                }
            }

            return result;
        }


        HashSet<string> _currentPermissions;

        /// <summary>
        /// Computed from the static CurrentUser on first read and then cached per instance. Setting
        /// CurrentUser later changes nothing until this property is assigned, for example null to
        /// force recomputation.
        /// </summary>
        public HashSet<string> CurrentPermissions { get { return _currentPermissions ?? (_currentPermissions = GetUserPermissions(CurrentUser)); } set { _currentPermissions = value; } }

        /// <summary>
        /// Gives one role per activity named exactly Capture, Validation or Exportation whose
        /// authorized groups include a group of the current user. Other names are ignored and each
        /// role appears once. Example: membership in the groups of Capture and Validation gives
        /// Capture and Validation. With no current user or an unknown project, the list is empty.
        /// </summary>
        public List<Role> GetRoles(Guid projectId)
        {
            var result = new List<Role>();
            if (null == CurrentUser)
                return result;

            var project = FindProject(projectId);
            if (null == project)
                return result;

            foreach (var activity in project.Activities)
                foreach (var guid in activity.AuthorizedGroupRefs)
                {
                    if (CurrentUser.Memberships.Contains(guid))
                    {
                        var role = Role.None;
                        switch (activity.Name)
                        {
                            case "Capture":
                                role = Role.Capture;
                                break;
                            case "Validation":
                                role = Role.Validation;
                                break;
                            case "Exportation":
                                role = Role.Exportation;
                                break;
                        }

                        if (role != Role.None)
                            if (!result.Contains(role))
                                result.Add(role);
                    }
                }

            return result;
        }
    }
}
