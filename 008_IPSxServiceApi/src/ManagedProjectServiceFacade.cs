/*
 * Static facade that the rest of the program calls to open, lock, load and delete managed projects
 * and batches, and to log against them. It keeps the open project in shared static state
 * (ManagedProject, ProjectOpen, HasManagedProject) and routes each call to the service returned by
 * FindProjectService, which is LocalService for every project id. The static constructor registers
 * LocalService at index 0 of Services, while SetRemoteService logs into the configured server and
 * registers it at index 1. Most batch and project calls read ManagedProject.Id, so OpenProject or
 * SetManagedProject must run first.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using System.IO;
using IPSxCore;
using System.Threading;
using System.Collections.Generic;
using System.ServiceModel;
using WPFLocalizeExtension.Engine;
using System.ComponentModel;
using IPSxControls;

namespace IPSxServiceApi
{
    public class ManagedProjectServiceFacade
    {
        public delegate void RaiseException(Exception e);
        /// <summary>
        /// UpdateManagedProjectBatch calls this with false once the batch has been created.
        /// </summary>
        public delegate void SetIsCreatingFct(bool value);

        public static ReposType ReposType = ReposType.Client;
        public static bool AllowGuest = true;
        public static bool AllowAutoLogon = false;
        public static bool Versionning;

        public static bool ProjectOpen { get; set; }
        public static bool BatchCheckedOut { get; set; }

        /// <summary>
        /// Registered services in order: LocalService at index 0 once enabled, then a remote
        /// service at index 1. UpdateManagedProjects and GetAllProjects walk this list.
        /// </summary>
        private static readonly ObservableCollectionEx<IManagedProjectService> Services =
            new ObservableCollectionEx<IManagedProjectService>();

        private static ManagedProject _managedProject;
        /// <summary>
        /// Mirrors whether _managedProject is non-null; HasManagedProject checks that the two
        /// agree.
        /// </summary>
        private static bool _hasManagedProject;
        private string _currentUsername;

        /// <summary>
        /// The project id is not read, so every lookup returns LocalService. Even after
        /// SetRemoteService registers a remote service, per-project calls still go to the local
        /// one.
        /// </summary>
        private static IManagedProjectService FindProjectService(Guid projectId)
        {
            return LocalService;
        }

        /// <summary>
        /// Refreshes the open project from its service. It does nothing, keeping the old object,
        /// when no project is open or the service is unavailable.
        /// </summary>
        public static void UpdateCurrentProject(bool reload)
        {
            ManagedProject p = ManagedProject;

            if (p == null)
                return;

            Guid projectId = p.Id;
            IManagedProjectService service = FindProjectService(projectId);
            if (service == null)
                return;

            if (!service.Available)
                return;

            ManagedProject = service.GetManagedProject(projectId, reload);
        }

        /// <summary>
        /// Unlike OpenProject, this takes no lock and asks no service; ProjectOpen simply follows
        /// whether a project was given.
        /// </summary>
        public static void SetManagedProject(ManagedProject project)
        {
            ManagedProject = project;
            ProjectOpen = project != null;
        }

        /// <summary>
        /// Reports problems to the user with a message box and returns null, so callers only need a
        /// null check. The unavailable-service message has the project name appended directly.
        /// </summary>
        private static ManagedProjectLocalService FindService(Guid projectId, string projectName)
        {
            ManagedProjectLocalService service = FindProjectService(projectId) as ManagedProjectLocalService;
            if (service == null)
            {
                CMessageBox.Show(Babl.GetString("NoProjectError"), Babl.GetString("Error"), eMessageBoxButton.OK, eMessageBoxImage.Error);
                return null;
            }
            if (service.Available)
                return service;
            CMessageBox.Show(Babl.GetString("ServiceUnavailableManagedProjectError")+projectName, Babl.GetString("Error"), eMessageBoxButton.OK, eMessageBoxImage.Error);
            return null;
        }

        /// <summary>
        /// Takes an exclusive lock on the project without opening it. If the lock is refused, it
        /// shows ManagedProjectLockedError formatted with the project name.
        /// </summary>
        public static bool LockProject(Guid projectId, string projectName)
        {
            ManagedProjectLocalService service = FindService(projectId, projectName);
            if (service == null)
                return false;            
            ManagedProject managedProject = service.GetManagedProject(projectId, false);
            if (service.TryLockProject(managedProject, true))
                return true;
            CMessageBox.Show(string.Format(Babl.GetString("ManagedProjectLockedError"), projectName), Babl.GetString("Error"), eMessageBoxButton.OK, eMessageBoxImage.Error);
            return false;
        }   

        /// <summary>
        /// Closes any open project first, then reloads the project from the service and locks it,
        /// exclusively only when lockProject is true. ManagedProject and ProjectOpen change only
        /// after the lock succeeds.
        /// </summary>
        public static bool OpenProject(Guid projectId, string projectName, bool lockProject = false)
        {
            if (ProjectOpen && ManagedProject != null)
                CloseProject(lockProject);

            ManagedProjectLocalService service = FindService(projectId, projectName);
            if (service == null)
                return false;

            ManagedProject managedProject = service.GetManagedProject(projectId, true);
            if (!service.TryLockProject(managedProject, lockProject))
            {
                CMessageBox.Show(string.Format(Babl.GetString("ManagedProjectLockedError"), projectName), Babl.GetString("Error"), eMessageBoxButton.OK, eMessageBoxImage.Error);                
                return false;
            }

            ManagedProject = managedProject;
            ProjectOpen = true;

            return true;
        }

        /// <summary>
        /// Releases the lock and clears the open project. It throws when the service is
        /// unavailable, leaving ManagedProject and ProjectOpen set.
        /// </summary>
        public static void CloseProject(bool lockProject = false)
        {
            if (ManagedProject == null)
                return;

            Guid prjId = ManagedProject.Id;
            IManagedProjectService service = FindProjectService(prjId);
            if (service != null)
            {
                if (service.Available)
                {
                    service.TryUnlockProject(ManagedProject);
                    ManagedProject = null;
                    ProjectOpen = false;
                }
                else
                    throw new Exception(Babl.GetString("ServiceUnavailableManagedProjectError") + prjId + Babl.GetString("ManagedProjectOpenError"));
            }
            else
                ManagedProject = null;
        }

        public static Action CloseCallback { get; set; }

        /// <summary>
        /// Runs before any static member is first used, so LocalService exists and is registered in
        /// Services from the start.
        /// </summary>
        static ManagedProjectServiceFacade()
        {
            SetLocalService(true);
        }

        public static ManagedProjectLocalService LocalService { get; private set; }

        /// <summary>
        /// Disabling only unregisters the service. LocalService itself is kept, so
        /// FindProjectService and ProjectManagerService still reach it.
        /// </summary>
        public static void SetLocalService(bool enable)
        {
            if (enable)
            {
                if (LocalService == null)
                    LocalService = new ManagedProjectLocalService();               

                if (!Services.Contains(LocalService))
                    Services.Insert(0, LocalService);
            }
            else if (LocalService != null && Services.Contains(LocalService))
            {
                Services.Remove(LocalService);
            }
        }

        public static ManagedProjectRemoteService RemoteService { get; private set; }

        /// <summary>
        /// Builds a remote service for settings.CurrentServer in strict order: resolve the server,
        /// check it is reachable, open the service, log in with the stored credentials, then Init.
        /// Each step runs only when all earlier ones succeeded, and any exception counts as
        /// failure.
        /// </summary>
        public static void SetRemoteService(bool enable)
        {
            ManagedProjectServiceSettings settings = ManagedProjectServiceSettings.Settings;
            bool success = true;
            bool needLogout = false;
            ManagedProjectRemoteService service = null;
            try
            {
                if (enable)
                {
                    ManagedProjectServer currentServer = settings.CurrentServer;
                    success = (currentServer != null);
                    if (success)
                    {
                        currentServer.Init();

                        currentServer.CheckAvailability();
                        success = currentServer.Available;
                    }

                    if (success)
                        service = new ProjectManagerRemoteService(currentServer);

                    if (success)
                        success = service.Open();

                    if (success)
                    {
                        // Set before Login so that a refused login still closes the session that
                        // Open started.
                        needLogout = true;
                        success = service.Login(settings.CurrentServerUsername, settings.CurrentServerPassword);
                    }

                    if (success)
                        success = service.Init();

                    if (success)
                    {
                        RemoteService = service;
                        // With only LocalService registered, the new service is appended at index
                        // 1. With two or more services, it replaces whatever sits at index 1.
                        if (Services.Count < 2 && !Services.Contains(service))
                            Services.Add(service);
                        else
                            Services[1] = service;
                    }
                }
                else
                {
                    if (RemoteService != null && Services.Contains(RemoteService))
                    {
                        // Logs out before unregistering so the server session ends.
                        RemoteService.Logout();
                        Services.Remove(RemoteService);
                    }
                    RemoteService = null;
                }
            }
            catch (Exception e)
            {
                IPSxCore.Log.TraceInformation("CheckRemoteService raises an exception: {0}", e.Message);
                success = false;
            }
            // On failure, a newly opened session is closed, and the service currently held in
            // RemoteService is unregistered and cleared (callers take a null RemoteService as the
            // failure).
            if (success)
                return;
            if (needLogout)
                service.Close(false);
            if (RemoteService == null)
                return;
            if (Services.Contains(RemoteService))
                Services.Remove(RemoteService);
            RemoteService = null;
        }

        /// <summary>
        /// Runs the same chain as SetRemoteService up to Login, then logs straight out. Nothing is
        /// registered and RemoteService is untouched, so this only tests the stored server and
        /// credentials.
        /// </summary>
        public static bool CheckRemoteService()
        {
            ManagedProjectServiceSettings settings = ManagedProjectServiceSettings.Settings;

            ManagedProjectRemoteService service = null;
            ManagedProjectServer currentServer = settings.CurrentServer;
            bool success = (currentServer != null);
            try
            {
                if (success)
                {
                    currentServer.Init();

                    currentServer.CheckAvailability();
                    success = currentServer.Available;
                }

                if (success)
                    service = new ProjectManagerRemoteService(currentServer);

                if (success)
                    success = service.Open();
                
                if (success)
                    success = service.Login(settings.CurrentServerUsername, settings.CurrentServerPassword);

                if (success)
                    service.Logout();
            }
            catch (Exception e)
            {
                IPSxCore.Log.TraceException(e, "CheckRemoteService");
                success = false;
            }

            return success;
        }

        /// <summary>
        /// Needs an open project, because it reads ManagedProject.Id.
        /// </summary>
        public static IManagedProjectService CurrentService
        {
            get
            {
                return FindProjectService(ManagedProject.Id);
            }
        }

        public static ProjectManagerService ProjectManagerService
        {
            get
            {
                return LocalService.ProjectManagerService;
            }
        }

        /// <summary>
        /// Setting goes through HasManagedProject, whose setter accepts only the value matching the
        /// new _managedProject, so the two fields stay in step.
        /// </summary>
        public static ManagedProject ManagedProject
        {
            get
            {
                return _managedProject;
            }
            private set
            {
                _managedProject = value;
                HasManagedProject = _managedProject != null;
            }
        }
        /// <summary>
        /// The getter throws InvalidStateError when the flag and the field disagree. The setter
        /// throws when value disagrees with _managedProject, so setting it can never change whether
        /// a project is held.
        /// </summary>
        public static bool HasManagedProject
        {
            get
            {
                if (_hasManagedProject && _managedProject == null || !_hasManagedProject && _managedProject != null)
                    throw new Exception(Babl.GetString("InvalidStateError"));

                return _managedProject != null;
            }
            set
            {
                if (value && _managedProject == null || !value && _managedProject != null)
                    throw new Exception(Babl.GetString("InvalidStateError"));

                _hasManagedProject = value;
            }
        }

        /// <summary>
        /// Uses the cached copy at &lt;data dir&gt;/Projects/&lt;DisplayName&gt;/project.ipsx when
        /// its modification date, compared in UTC, equals ManagedProject.ModificationDateTime. It
        /// asks the service to load otherwise, including when the file is missing or its date is
        /// DateTime.MinValue.
        /// </summary>
        public static Task<Project> LoadProject()
        {
            bool isRemote = true;
            Project uncompressedProject = null;
            string projectDir = Path.Combine(SystemVariables.GetDataDir(), @"Projects", ManagedProject.DisplayName);
            if (File.Exists(Path.Combine(projectDir, @"project.ipsx")))
            {
                uncompressedProject = new Project(null, true);
                uncompressedProject.FilePath = Path.Combine(projectDir, @"project.ipsx");

                DateTime modificationDateTime = uncompressedProject.GetModificationDate();
                if (modificationDateTime != DateTime.MinValue)
                    isRemote = DateTime.Compare(modificationDateTime.ToUniversalTime(), ManagedProject.ModificationDateTime.ToUniversalTime()) != 0;
            }

            Task<Project> projectTask;
            if (isRemote)
            {
                projectTask = FindProjectService(ManagedProject.Id).LoadProject();
            }
            else
            {
                // Created but not started; the caller must start or run it to get the cached
                // project.
                projectTask = new Task<Project>(() => uncompressedProject, TaskCreationOptions.AttachedToParent);
            }

            return projectTask;
        }

        public static void CancelLoadProject()
        {            
            FindProjectService(ManagedProject.Id).CancelTask();
        }

        /// <summary>
        /// Releases the project lock through LocalService once loading is over, while marking the
        /// project as open.
        /// </summary>
        public static void EndLoadProject()
        {
            LocalService.TryUnlockProject(ManagedProject);
            ProjectOpen = true;
        }

        public static VersionCollection GetVersions()
        {
            if (ManagedProject == null)
                throw new Exception(Babl.GetString("CurrentManagedProjectError"));

            VersionCollection versions = FindProjectService(ManagedProject.Id).GetVersionCollection(ManagedProject.Id);
            versions.Parent = ManagedProject;
            return versions;
        }

        /// <summary>
        /// Fetches the batch from the service when reload is true (the default) or when the batch
        /// is not in ManagedProject.Batches. Only reload false with a local match returns the
        /// in-memory object.
        /// </summary>
        public static ManagedBatch GetManagedBatch(Guid batchId, bool reload = true)
        {
            if (ManagedProject == null)
                throw new Exception(Babl.GetString("CurrentManagedProjectError"));

            ManagedBatch batch;

            ManagedBatch localBatch = ManagedProject.Batches.LockedToArray().FirstOrDefault(b => b.Id.Equals(batchId));
            if (reload || localBatch == null)
            {
                IManagedProjectService service = FindProjectService(ManagedProject.Id);
                if (service == null)
                    throw new Exception(Babl.GetString("CurrentServiceError"));
                batch = service.GetManagedBatch(ManagedProject.Id, batchId);
            }
            else
                batch = localBatch;
            return batch;
        }

        /// <summary>
        /// Does nothing when no project is open, unlike the Cancel and End calls below, which read
        /// ManagedProject.Id directly.
        /// </summary>
        public static void InitCancel()
        {
            if (ManagedProject != null)
                FindProjectService(ManagedProject.Id).InitCancel();
        }

        public static void CancelBatchCheckout()
        {
            FindProjectService(ManagedProject.Id).CancelBatchCheckOut();
        }

        public static void CancelBatchDelete()
        {
            FindProjectService(ManagedProject.Id).CancelDeleteManagedBatch();
        }

        public static Task BatchDelete(Guid batchId)
        {
            return FindProjectService(ManagedProject.Id).DeleteManagedBatch(batchId);
        }

        public static void EndBatchDelete()
        {
            FindProjectService(ManagedProject.Id).EndDeleteManagedBatch();
        }

        /// <summary>
        /// RunSynchronously runs the task on this thread and throws if it was already started, so
        /// DeleteManagedBatch has to return an unstarted task.
        /// </summary>
        public static void BatchDeleteSync(Guid batchId)
        {
            var tDelete = BatchDelete(batchId);
            tDelete.RunSynchronously();
        }

        /// <summary>
        /// Skips a null or non-batch node, the case of no open project, and a node that is both
        /// locked and checked in. Otherwise it deletes by the item's guid and blocks until done.
        /// </summary>
        public static void BatchDeleteSync(Node node)
        {
            if (node == null || node.Type != ItemType.Batch)
            {
                return;
            }

            if (ManagedProject == null)
                return;

            if (node.IsLocked && node.IsCheckedIn)
            {
                return;
            }

            BatchDeleteSync(node.Item.Guid);
        }

        public static void CancelProjectDelete()
        {
            FindProjectService(ManagedProject.Id).CancelDeleteManagedProject();
        }

        /// <summary>
        /// Picks the service with the given id, not the open project's id.
        /// </summary>
        public static Task ProjectDelete(Guid projectId)
        {
            return FindProjectService(projectId).DeleteManagedProject(projectId);
        }

        public static void EndProjectDelete()
        {
            FindProjectService(ManagedProject.Id).EndDeleteManagedProject();
        }

        public static void ProjectDeleteSync(Guid projectId)
        {
            var tDelete = ProjectDelete(projectId);
            tDelete.RunSynchronously();
        }

        public static void CancelBatchCheckIn()
        {
            FindProjectService(ManagedProject.Id).CancelBatchCheckIn();
        }

        public static Task BatchCheckIn(Node batchNode)
        {
            return FindProjectService(ManagedProject.Id).BatchCheckIn(ManagedProject, batchNode);
        }

        public static void UpdateActivity(ManagedBatch batch, ActivityStatus status, Guid userId, string comment, bool nextActivity)
        {
            FindProjectService(ManagedProject.Id).UpdateManagedBatch(batch, status, userId, comment, nextActivity);
        }

        /// <summary>
        /// Asks LocalService directly instead of going through FindProjectService, which gives the
        /// same service.
        /// </summary>
        public static bool CanLockBatch(Guid batchId)
        {
            return LocalService.CanLockBatch(batchId);
        }

        public static bool CanUnlockBatch(Guid batchId)
        {
            return FindProjectService(ManagedProject.Id).CanUnlockBatch(batchId);
        }

        public static bool TryUnlockBatch(ManagedBatch batch, bool force = false)
        {
            return FindProjectService(ManagedProject.Id).TryUnlockBatch(batch, force);
        }

        public static bool TryLockBatch(ManagedBatch batch)
        {
            return FindProjectService(ManagedProject.Id).TryLockBatch(batch);
        }

        public static bool CanLockProject(Guid projectId, bool exclusive)
        {
            return FindProjectService(projectId).CanLockProject(projectId, exclusive);
        }

        public static bool CanUnlockProject(Guid projectId)
        {
            return FindProjectService(projectId).CanUnlockProject(projectId);
        }

        public static bool TryUnlockProject(ManagedProject project, bool force = false)
        {
            return FindProjectService(project.Id).TryUnlockProject(project, force);
        }

        public static bool TryLockProject(ManagedProject project, bool exclusive)
        {
            return FindProjectService(project.Id).TryLockProject(project, exclusive);
        }
            
        /// <summary>
        /// Reads ManagedProject, so a project must be open. Without a batch, the batch name,
        /// activity and status are sent as null.
        /// </summary>
        public static void Log(string message, ManagedBatch batch)
        {
            IManagedProjectService service = FindProjectService(ManagedProject.Id); 

            if (batch == null)
            {
                service.Log(message, ManagedProject.Name, null, null, null);
            }
            else
            {
                service.Log(message, ManagedProject.Name, batch.Name, batch.CurrentActivityLocalizedName, batch.CurrentActivityStatusDisplayName);                 
            }
        }

        /// <summary>
        /// Variant for an explicit project that returns silently when no service is found.
        /// </summary>
        public static void Log(string message, ManagedProject project, ManagedBatch batch)
        {
            IManagedProjectService service = FindProjectService(project.Id);
            if (service == null)
                return;

            if (batch == null)
            {
                service.Log(message, project.Name, null, null, null);
            }
            else
            {
                service.Log(message, project.Name, batch.Name, batch.CurrentActivityLocalizedName, batch.CurrentActivityStatusDisplayName);
            }
        }

        public static void EndBatchCheckIn(ManagedBatch batch)
        {
            FindProjectService(ManagedProject.Id).EndBatchCheckIn();
        }

        /// <summary>
        /// Creates the batch under the open project and returns it directly rather than as a task.
        /// </summary>
        public static ManagedBatch CreateManagedBatchSync(string batchName, Guid batchId)
        {
            return FindProjectService(ManagedProject.Id).CreateManagedBatchSync(batchName, ManagedProject.Id, batchId);
        }

        public static void WriteCounter(string name, int counter)
        {
            FindProjectService(ManagedProject.Id).WriteCounter(ManagedProject, name, counter);
        }

        public static int ReadCounter(string type, IndexingType indexingType)
        {
            return FindProjectService(ManagedProject.Id).ReadCounter(ManagedProject, type, indexingType);
        }

        public static int ReadCounter(string type, out string date, IndexingType indexingType)
        {
            return FindProjectService(ManagedProject.Id).ReadCounter(ManagedProject, type, out date, indexingType);
        }

        /// <summary>
        /// Publishes a Project to LocalService as a managed project. When none is given, it builds
        /// a new ManagedProject and passes create as true to PutProject; otherwise it refreshes and
        /// touches the given one. It then locks, creates, uploads, clears the project error and
        /// unlocks, in that order, blocking on each task.
        /// </summary>
        public static ManagedProject ExportToService(Project project, ManagedProject managedProject)
        {
            IManagedProjectService service = LocalService;
            bool create = false;            

            if(managedProject == null)
            {
                create = true;
                managedProject = new ManagedProject(project);
            }
            else
            {
                managedProject.UpdateFromCProject(project);
                managedProject.Touch(project);
            }

            if(SystemVariables.IsServer)
            {
                // On a server installation, every exported project is marked as shared.
                managedProject.ShareProject = true;
            }

            if (Versionning)
                new Version(managedProject, false);

            bool lockOK = false;
            DateTime start = DateTime.Now;
            // Retries the exclusive lock every 100 ms for up to 5 seconds (about 50 tries), then
            // fails with LockProjectError.
            while ((DateTime.Now - start).TotalMilliseconds < 5000)
            {
                if (service.TryLockProject(managedProject, true))
                {
                    lockOK = true;
                    break;
                }
                Thread.Sleep(100);
            }
            if (!lockOK)
                throw new Exception(Babl.GetString("LockProjectError"));

            // RunSynchronously requires that CreateManagedProject and PutProject return unstarted
            // tasks.
            service.CreateManagedProject(managedProject).RunSynchronously();
            service.EndCreateManagedProject();

            service.PutProject(managedProject, project, create).RunSynchronously();
            // Same call that DeleteProjectError makes for the open project.
            service.GetProjectError(managedProject.Id, true);

            service.TryUnlockProject(managedProject);

            // Keeps the open project's name in step when the exported project is the one currently
            // open.
            if (ManagedProject != null && ManagedProject.Id == managedProject.Id)
                ManagedProject.Name = managedProject.Name;

            return managedProject;
        }

        /// <summary>
        /// Returns null rather than a task when the service is null or not registered in Services,
        /// so callers must check before waiting on it.
        /// </summary>
        public static Task CreateManagedProject(IManagedProjectService service, ManagedProject template)
        {
            if (service == null || !Services.Contains(service))
                return null;
            return service.CreateManagedProject(template);
        }

        public static Task PutProject(ManagedProject managedProject, Project project, bool isNew)
        {            
            return FindProjectService(managedProject.Id).PutProject(managedProject, project, isNew);
        }

        public static void UpdateManagedProjects()
        {
            foreach (IManagedProjectService service in Services)
            {
                if (service.Available)
                    service.UpdateManagedProjects();
            }
        }

        /// <summary>
        /// Refreshes every available service first, then merges their project lists. Projects
        /// flagged Invoice are left out unless Feature.HasAnyInvoice returns true.
        /// </summary>
        public static List<ManagedProjectTO> GetAllProjects()
        {
            bool withInvoice = Feature.HasAnyInvoice();
            List<ManagedProjectTO> projects = new List<ManagedProjectTO>();
            UpdateManagedProjects();
            foreach (IManagedProjectService service in Services)
            {
                if (service.Available)
                {
                    foreach (ManagedProjectTO project in service.Projects)
                    {
                        if (project.Invoice && !withInvoice)
                            continue;
                        projects.Add(project);
                    }
                }
            }
            return projects;
        }

        /// <summary>
        /// Each UpdateManagedBatch overload returns silently when no project is open, unlike
        /// UpdateActivity, which reads ManagedProject directly.
        /// </summary>
        public static void UpdateManagedBatch(ManagedBatch managedBatch)
        {
            if (ManagedProject == null)
                return;
            FindProjectService(ManagedProject.Id).UpdateManagedBatch(managedBatch);
        }

        public static void UpdateManagedBatch(ManagedBatch managedBatch, ActivityStatus status, Guid userId,
            string comment, bool nextActivity)
        {
            if (ManagedProject == null)
                return;
            FindProjectService(ManagedProject.Id).UpdateManagedBatch(managedBatch, status, userId, comment, nextActivity);
        }

        public static void UpdateManagedBatch(ManagedBatch managedBatch, ActivityStatus status, Guid userId,
            string comment, string activity, bool sequenced)
        {
            if (ManagedProject == null)
                return;
            FindProjectService(ManagedProject.Id).UpdateManagedBatch(managedBatch, status, userId, comment, activity,
                sequenced);
        }

        public static void UpdateManagedBatch(ManagedBatch managedBatch, int completionMax, int completionValue)
        {
            if (ManagedProject == null)
                return;
            FindProjectService(ManagedProject.Id).UpdateManagedBatch(managedBatch, completionMax, completionValue);
        }

        /// <summary>
        /// Sets ManagedProject first because the last call reads its Id. ProjectOpen is not changed
        /// here.
        /// </summary>
        public static void EndCreateProject(ManagedProject managedProject)
        {
            ManagedProject = managedProject;
            UpdateManagedProjects();
            FindProjectService(ManagedProject.Id).EndCreateManagedProject();
        }

        public static void DeleteProjectError()
        {
            FindProjectService(ManagedProject.Id).GetProjectError(ManagedProject.Id, true);
        }

        /// <summary>
        /// Falls back to "guest" when no name is set, and stores it.
        /// </summary>
        public string CurrentUsername
        {
            get
            {
                if (string.IsNullOrEmpty(_currentUsername))
                    _currentUsername = "guest";
                return _currentUsername;
            }
        }

        /// <summary>
        /// Creates the batch, and when it has pages and its current activity is a capture,
        /// completes that activity for ProjectManager.CurrentUser with an empty comment.
        /// setIsCreating(false) runs last, so it is skipped if creation throws.
        /// </summary>
        public static void UpdateManagedProjectBatch(Guid batchId, string batchName, bool hasPages, SetIsCreatingFct setIsCreating = null)
        {
            ManagedBatch managedBatch = ManagedProjectServiceFacade.CreateManagedBatchSync(batchName, batchId);
            if (hasPages && managedBatch.CurrentActivity.IsCapture)
            {
                ManagedProjectServiceFacade.UpdateManagedBatch(managedBatch, ActivityStatus.Completed, ProjectManager.CurrentUser.Id, "",
                    false);
            }
            if (setIsCreating != null)
                setIsCreating(false);
        }

        /// <summary>
        /// Applies the same guards as BatchDeleteSync(Node), except that the type is read from
        /// node.Item. It then passes the node's name and HasPages result on.
        /// </summary>
        public static void UpdateManagedProjectBatch(Node node, SetIsCreatingFct setIsCreating = null)
        {
            if (node == null || node.Item.Type != ItemType.Batch)
            {
                return;
            }

            if (ManagedProject == null)
                return;

            if (node.IsLocked && node.IsCheckedIn)
            {
                return;
            }

            UpdateManagedProjectBatch(node.Item.Guid, node.Name, node.HasPages(), setIsCreating);
        }
    }
}
