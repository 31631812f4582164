// The missing part of IPSxServiceApi: the project services over a repository (ProjectManagerService, in process for the
// local repository and behind the project server's WCF endpoints), the local service and the project server's client.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;
using IPSxCore;

namespace IPSxServiceApi
{
    /// <summary>
    /// Whatever holds a session's token, the string that each call of ProjectManagerService takes
    /// first and passes to CheckToken.
    /// </summary>
    public interface IIdentificationTokenSource
    {
        string Token { get; }
    }

    public partial class IManagedProjectService : IIdentificationTokenSource
    {
        /// <summary>
        /// Set by the derived services: "local" for the in-process one, the server's token after
        /// Login for the remote one, and null again after Logout.
        /// </summary>
        public virtual string Token { get; protected set; }
        /// <summary>
        /// These base members throw NotSupportedException, so only a service that overrides them
        /// can list, fetch or delete projects.
        /// </summary>
        public virtual void UpdateManagedProjects() { throw new NotSupportedException(); }
        public virtual ManagedProject GetManagedProject(Guid projectId) { throw new NotSupportedException(); }
        /// <summary>The project; reload reads it again from the service first.</summary>
        public virtual ManagedProject GetManagedProject(Guid projectId, bool reload)
        {
            // The reload runs before the lookup because the lookup is virtual and, in the shown
            // overrides, reads state that UpdateManagedProjects rebuilds.
            if (reload) UpdateManagedProjects();
            return GetManagedProject(projectId);
        }
        public virtual Task DeleteManagedProject(Guid projectId) { throw new NotSupportedException(); }
    }

    /// <summary>The file and project operations on one repository folder.</summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, IncludeExceptionDetailInFaults = true, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public partial class ProjectManagerService : IProjectServiceHttp, IProjectServiceMtom
    {
        public ProjectManagerService(ProjectManager configuration) { CurrentConfiguration = configuration; }

        public ProjectManager CurrentConfiguration { get; private set; }

        /// <summary>
        /// The trailing "/" makes Uri treat the root as a folder; without it the root's last
        /// segment would be dropped. Example: root C:\repo and path C:\repo\Projects\a b.ipmx give
        /// "Projects/a%20b.ipmx", which unescapes to "Projects\a b.ipmx" on Windows.
        /// </summary>
        public static string MakeRelativePath(string root, string path)
        {
            var r = new Uri(Path.GetFullPath(root).TrimEnd('/', '\\') + "/");
            return Uri.UnescapeDataString(r.MakeRelativeUri(new Uri(Path.GetFullPath(path))).ToString()).Replace('/', Path.DirectorySeparatorChar);
        }

        /// <summary>
        /// Returns null for a missing file, otherwise 32 uppercase hex digits of the file's MD5.
        /// Init uses the null to tell whether the server has a file.
        /// </summary>
        public static string ComputeFingerPrint(string path)
        {
            if (!File.Exists(path)) return null;
            using (var md5 = MD5.Create())
            using (var fs = File.OpenRead(path))
                return BitConverter.ToString(md5.ComputeHash(fs)).Replace("-", "");
        }

        /// <summary>The local repository needs no log-in: any user gets a token.</summary>
        public virtual string Login(string userName, string password) { return Guid.NewGuid().ToString(); }
        /// <summary>
        /// The local repository keeps no sessions, so there is nothing to end.
        /// </summary>
        public virtual void Logout(string token) { }
        /// <summary>Refuses a call without a valid session; the local repository takes every call.</summary>
        protected virtual void CheckToken(string token) { }

        /// <summary>
        /// Turns a repository-relative path, with either kind of separator, into a full path under
        /// the repository root. It throws UnauthorizedAccessException when the resolved path does
        /// not start with the root, as for "..\..\x".
        /// </summary>
        private string FullPath(string relative)
        {
            string root = Path.GetFullPath(CurrentConfiguration.RepositoryPath);
            string full = Path.GetFullPath(Path.Combine(root, relative.Replace('\\', Path.DirectorySeparatorChar)));
            if (!full.StartsWith(root, StringComparison.Ordinal)) throw new UnauthorizedAccessException(relative);
            return full;
        }

        /// <summary>
        /// The projects are read again from disk on every call, so the result shows files changed
        /// since the last call.
        /// </summary>
        public ManagedProjectTO[] GetProjects(string token)
        {
            CheckToken(token);
            CurrentConfiguration.LoadManagedProjects(true);
            return CurrentConfiguration.ManagedProjects.Select(p => new ManagedProjectTO(p, CurrentConfiguration)).ToArray();
        }

        public string GetManagedProject(string token, Guid projectId)
        {
            CheckToken(token);
            // Gives the raw XML text of <ProjectsPath>/<id>.ipmx, or null when there is none; the
            // remote client parses that text into a ManagedProject.
            string file = Path.Combine(CurrentConfiguration.ProjectsPath, projectId + ".ipmx");
            return File.Exists(file) ? File.ReadAllText(file) : null;
        }

        public BatchSnapshot[] GetBatchSnapshots(string token, Guid projectId)
        {
            CheckToken(token);
            return CurrentConfiguration.GetBatchSnapshots(projectId);
        }

        /// <summary>The files below the folder, as paths relative to it; null when the folder does not exist.</summary>
        public string[] ListContentDir(string token, string path) { return ListContentDir(token, path, "*"); }

        /// <summary>
        /// Searches subfolders too. A missing folder gives null, while an existing empty one gives
        /// an empty array.
        /// </summary>
        public string[] ListContentDir(string token, string path, string pattern)
        {
            CheckToken(token);
            string dir = FullPath(path);
            if (!Directory.Exists(dir)) return null;
            return Directory.GetFiles(dir, pattern, SearchOption.AllDirectories).Select(f => MakeRelativePath(dir, f)).ToArray();
        }

        public string GetFingerPrint(string token, string filePath) { CheckToken(token); return ComputeFingerPrint(FullPath(filePath)); }

        public long GetFileDateTime(string token, string filePath) { CheckToken(token); return File.GetLastWriteTimeUtc(FullPath(filePath)).Ticks; }

        public void DeleteFile(string token, string filePath) { CheckToken(token); FileIO.TryDelete(FullPath(filePath)); }

        /// <summary>
        /// Removes both the project's .ipmx file and its folder of the same id. The loaded project
        /// list is left as it is; ManagedProjectLocalService reloads it after this call.
        /// </summary>
        public void DeleteManagedProject(string token, Guid projectId)
        {
            CheckToken(token);
            FileIO.TryDelete(Path.Combine(CurrentConfiguration.ProjectsPath, projectId + ".ipmx"));
            FileIO.TryDelete(Path.Combine(CurrentConfiguration.ProjectsPath, projectId.ToString()));
        }

        /// <summary>The batch of the project with that id; a new batch, at the project's first activity and ready, when it has none.</summary>
        public ManagedBatch CreateManagedBatch(string token, string batchName, Guid projectId, Guid batchId)
        {
            // An existing batch with that id is returned before anything is built, so repeated
            // calls with the same batchId give the same batch rather than a second one.
            CheckToken(token);
            var project = CurrentConfiguration.FindProject(projectId);
            if (project == null)
                throw new Exception(string.Format(WPFLocalizeExtension.Engine.Babl.GetString("ManagedProjectFoundError"), projectId));
            var batch = ProjectManager.FindBatch(project, batchId);
            if (batch != null) return batch;
            // The new batch starts at the project's first activity (null when it has none) and
            // refers to the project's last version, or Guid.Empty when there is none.
            batch = new ManagedBatch
            {
                Id = batchId, Name = batchName, Description = string.Empty, SubstituteId = batchId,
                VersionRef = project.LastVersion == null ? Guid.Empty : project.LastVersion.Id, AutoCheckout = project.AutoCheckout,
                CurrentActivity = project.Activities.FirstOrDefault(), CurrentActivityStatus = ActivityStatus.Ready,
                ContentState = ContentState.Empty, HistoryLog = new List<HistoryLogEntry>()
            };
            batch.Parent = project.Batches;
            // The batch is written and its state saved before it is returned.
            batch.Write(CurrentConfiguration);
            CurrentConfiguration.SaveManagedBatchState(batch);
            return batch;
        }

        /// <summary>Adds the project to the repository, or replaces the one of the same id, and saves it (&lt;id&gt;.ipmx, its last version).</summary>
        public void CreateManagedProject(string token, ManagedProject template)
        {
            // The folder created here is <ProjectsPath>/<id>, the same folder that
            // DeleteManagedProject removes.
            CheckToken(token);
            CurrentConfiguration.AddProject(template);
            CurrentConfiguration.SaveProject(template);
            Directory.CreateDirectory(Path.Combine(CurrentConfiguration.ProjectsPath, template.Id.ToString()));
        }

        /// <summary>Deletes the batch's files (&lt;repository&gt;/Batches/&lt;project&gt;/&lt;batch&gt;* and its folder) and takes it out of its project.</summary>
        public void DeleteManagedBatch(string token, Guid batchId)
        {
            // The call does not give the batch's project, so each project folder under Batches is
            // searched for <batchId>.* files and a <batchId> folder.
            CheckToken(token);
            string batches = Path.Combine(CurrentConfiguration.RepositoryPath, "Batches");
            if (Directory.Exists(batches))
                foreach (var dir in Directory.GetDirectories(batches))
                {
                    foreach (var file in Directory.GetFiles(dir, batchId + ".*")) FileIO.TryDelete(file);
                    FileIO.TryDelete(Path.Combine(dir, batchId.ToString()));
                }
            // The batch is also removed from every loaded project that holds it, without reloading
            // from disk.
            foreach (var project in CurrentConfiguration.ManagedProjects)
            {
                var batch = ProjectManager.FindBatch(project, batchId);
                if (batch != null) project.Batches.Remove(batch);
            }
        }

        /// <summary>
        /// Missing folders on the path are created first. File.Create replaces any existing file of
        /// that name.
        /// </summary>
        public void Upload(UploadData data)
        {
            CheckToken(data.Token);
            string file = FullPath(data.Path);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            using (var fs = File.Create(file)) data.stream.CopyTo(fs);
        }

        public DownloadData Download(DownloadParameters parameters)
        {
            CheckToken(parameters.Token);
            // The whole file is read into memory before it is returned.
            return new DownloadData { stream = new MemoryStream(File.ReadAllBytes(FullPath(parameters.Path))) };
        }

        /// <summary>
        /// The Task itself serves as the IAsyncResult, and the callback receives it. EndDownload
        /// casts it back; Result waits for the download to finish and rethrows a failure wrapped in
        /// an AggregateException.
        /// </summary>
        public IAsyncResult BeginDownload(DownloadParameters parameters, AsyncCallback callback, object state)
        {
            var t = Task.Run(() => Download(parameters));
            if (callback != null) t.ContinueWith(x => callback(x));
            return t;
        }

        public DownloadData EndDownload(IAsyncResult result) { return ((Task<DownloadData>)result).Result; }
    }

    /// <summary>The projects of the local repository (&lt;repository&gt;/LocalProjects), served in process.</summary>
    public partial class ManagedProjectLocalService
    {
        /// <summary>
        /// Serves the local repository for the current user.
        /// </summary>
        public ManagedProjectLocalService() : this(ProjectManager.CurrentUser) { }

        public ManagedProjectLocalService(User user)
        {
            User = user;
            // A fixed token is enough here because the local service's CheckToken accepts every
            // token.
            Token = "local";
            ProjectManagerService = new ProjectManagerService(ProjectManager.Load(ProjectManager.LocalRepositoryPath, new AccessControl(), true));
            Available = true;
        }

        public User User { get; private set; }
        public ProjectManagerService ProjectManagerService { get; private set; }

        public override void UpdateManagedProjects()
        {
            // Each refresh replaces the collection rather than clearing it, so anything bound to
            // the old one keeps the old list.
            Projects = new ObservableCollectionEx<ManagedProjectTO>();
            foreach (var p in ProjectManagerService.GetProjects(Token)) Projects.Add(p);
        }

        public override ManagedProject GetManagedProject(Guid projectId) { return ProjectManagerService.CurrentConfiguration.FindProject(projectId); }

        /// <summary>
        /// The Task is created but not started, so nothing is deleted until the caller starts it.
        /// After the files go, the projects are reloaded so the list no longer shows the project.
        /// </summary>
        public override Task DeleteManagedProject(Guid projectId)
        {
            return new Task(() =>
            {
                ProjectManagerService.DeleteManagedProject(Token, projectId);
                ProjectManagerService.CurrentConfiguration.LoadManagedProjects(true);
            });
        }

        public BatchSnapshot[] GetBatchSnapshots(Guid projectId) { return ProjectManagerService.GetBatchSnapshots(Token, projectId); }
    }

    /// <summary>A project service on another machine: a session is opened, logged in and initialised before use.</summary>
    public partial class ManagedProjectRemoteService
    {
        /// <summary>Why the last connection or log-in failed; empty when it did not.</summary>
        public string ConnectionError { get; protected set; } = string.Empty;
        /// <summary>The project services over the local copy of the server's configuration (&lt;repository&gt;/Server: its users, groups and permissions).</summary>
        public ProjectManagerService ProjectManagerService { get; protected set; }
        /// <summary>
        /// These defaults fail or do nothing. A working client overrides them, and its calls go
        /// Open, Login, then Init.
        /// </summary>
        public virtual bool Open() { return false; }
        public virtual bool Login(string userName, string password) { return false; }
        public virtual bool Init() { return false; }
        public virtual void Logout() { }
        public virtual void Close(bool logout) { }
    }

    /// <summary>The client of a project server: its HTTP endpoint &lt;server&gt;/IPSxService/http and its file endpoint …/mtom.</summary>
    public partial class ProjectManagerRemoteService
    {
        /// <summary>
        /// Each of these four is set by Open, which must run before any call that uses a channel.
        /// The factories are kept so that Close can abort them.
        /// </summary>
        private readonly ManagedProjectServer _server;
        private ChannelFactory<IProjectServiceHttp> _httpFactory;
        private ChannelFactory<IProjectServiceMtom> _mtomFactory;
        private IProjectServiceHttp _http;
        private IProjectServiceMtom _mtom;

        public ProjectManagerRemoteService(ManagedProjectServer server) { _server = server; }

        public string CurrentUsername { get; private set; }

        /// <summary>
        /// The message size limit is raised to int.MaxValue so that large files fit in one message.
        /// Both sending and receiving time out after five minutes.
        /// </summary>
        public static BasicHttpBinding Binding()
        {
            return new BasicHttpBinding { MaxReceivedMessageSize = int.MaxValue, SendTimeout = TimeSpan.FromMinutes(5), ReceiveTimeout = TimeSpan.FromMinutes(5) };
        }

        public static string BaseAddress(string host, int port) { return "http://" + host + ":" + port + "/IPSxService/"; }

        public override bool Open()
        {
            // The server's Name is used as the host when no Host is set.
            string address = BaseAddress(string.IsNullOrEmpty(_server.Host) ? _server.Name : _server.Host, _server.Port);
            _httpFactory = new ChannelFactory<IProjectServiceHttp>(Binding(), new EndpointAddress(address + "http"));
            _mtomFactory = new ChannelFactory<IProjectServiceMtom>(Binding(), new EndpointAddress(address + "mtom"));
            _http = _httpFactory.CreateChannel();
            _mtom = _mtomFactory.CreateChannel();
            // Nothing is sent to the server here. The channels connect on their first call, so a
            // server that cannot be reached shows up only in Login.
            return true;
        }

        public override bool Login(string userName, string password)
        {
            // A refused log-in leaves the session that is open, if any.
            string token = null;
            try { token = _http.Login(userName, password); }
            catch (Exception ex) { ConnectionError = ex.Message; }
            // A failed call keeps the exception's message. A null token with no message so far is
            // reported as "Login refused".
            if (token == null) { if (ConnectionError.Length == 0) ConnectionError = "Login refused"; return false; }
            Token = token;
            CurrentUsername = userName;
            return true;
        }

        public override bool Init()
        {
            // Needs the token from Login, since the project list is fetched with it.
            UpdateManagedProjects();
            // The server's configuration (its users, groups and permissions) is fetched through its file service into
            // <repository>/Server; a file the server lacks goes from there too.
            string folder = System.IO.Path.Combine(SystemVariables.DefaultRepositoryPath, "Server");
            var transfer = new ProjectAsyncService(this, null, _http, _mtom);
            // Each of the three access-control files is downloaded only when the server gives a
            // fingerprint for it.
            foreach (var name in new[] { AccessControl.UsersFileName, AccessControl.GroupsFileName, AccessControl.PermissionsFileName })
                if (transfer.GetFingerPrint(name) != null) transfer.Download(name, Path.Combine(folder, name), CancellationToken.None);
                else FileIO.TryDelete(Path.Combine(folder, name));
            // Built only after the three files are in place, so that it loads the server's users,
            // groups and permissions from that folder.
            ProjectManagerService = new ProjectManagerService(folder);
            return true;
        }

        public override void Logout()
        {
            // The server is told only when a session exists; both the token and the user name are
            // cleared either way.
            if (Token != null) _http.Logout(Token);
            Token = null; CurrentUsername = null;
        }

        public override void Close(bool logout)
        {
            if (logout) Logout();
            // Abort closes the channels at once without waiting for pending calls. A factory is
            // null when Open never ran.
            if (_httpFactory != null) _httpFactory.Abort();
            if (_mtomFactory != null) _mtomFactory.Abort();
        }

        public override void UpdateManagedProjects()
        {
            Projects = new ObservableCollectionEx<ManagedProjectTO>();
            // A null answer from the server counts as no projects.
            foreach (var p in _http.GetProjects(Token) ?? new ManagedProjectTO[0]) Projects.Add(p);
        }

        public override ManagedProject GetManagedProject(Guid projectId)
        {
            string xml = _http.GetManagedProject(Token, projectId);
            if (xml == null) return null;
            using (var r = XmlReader.Create(new StringReader(xml)))
            {
                // Moves past the XML declaration to the root element before ManagedProject reads
                // it.
                r.MoveToContent();
                return new ManagedProject(r, null);
            }
        }

        /// <summary>Copies the project's files from the server into the local repository (&lt;repository&gt;/LocalProjects/Projects/&lt;id&gt;).</summary>
        public string DownloadProjectFiles(ManagedProject managedProject)
        {
            // Uses the same channels as the rest of this client and cannot be cancelled.
            return new ProjectAsyncService(this, null, _http, _mtom).DownloadProjectFiles(managedProject, CancellationToken.None);
        }

        /// <summary>
        /// Asks the server for the snapshots of the project's batches, using this session's token.
        /// </summary>
        public BatchSnapshot[] GetBatchSnapshots(Guid projectId) { return _http.GetBatchSnapshots(Token, projectId); }
    }
}
