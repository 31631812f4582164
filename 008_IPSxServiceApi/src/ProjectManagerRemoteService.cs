// The missing part of IPSxServiceApi: the project server client's batch calls, written from the service's synchronisation.
// The server's batch files (Batches/<project>/<batch>.ipmx and its signal files .cs.*, .ac.*, .lock, .stat) are mirrored in
// <repository>/Server, where the local service's own batch calls read and write them: each call fetches the batch's files
// from the server first and sends back what changed. The batch content travels with UploadBatchSync/DownloadBatchSync.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class ProjectManagerRemoteService
    {
        private ManagedProjectLocalService _mirror;
        private readonly Dictionary<Guid, Guid> _projectOfBatch = new Dictionary<Guid, Guid>();

        /// <summary>File transfers with the server (its HTTP and MTOM endpoints) under this session's token.</summary>
        public ProjectAsyncService AsyncService { get { return new ProjectAsyncService(this, null, _http, _mtom); } }

        /// <summary>The local service's batch calls over the mirror of the server's files.</summary>
        private ManagedProjectLocalService Mirror
        {
            get
            {
                if (_mirror == null)
                    _mirror = new ManagedProjectLocalService(ProjectManager.CurrentUser ?? User.AutoSyncUser,
                        ProjectManagerService ?? new ProjectManagerService(Path.Combine(SystemVariables.DefaultRepositoryPath, "Server")));
                return _mirror;
            }
        }

        private ProjectManager MirrorConfiguration { get { return Mirror.ProjectManagerService.CurrentConfiguration; } }

        private static string RemoteBatchesDir(Guid projectId) { return Path.Combine("Batches", projectId.ToString()); }

        private string MirrorBatchesDir(Guid projectId) { return Path.Combine(MirrorConfiguration.RepositoryPath, RemoteBatchesDir(projectId)); }

        /// <summary>The batch's own files (.ipmx, .lock, .stat and the signal files .cs.*, .ac.*), not its content, which the
        /// batch transfers leave out by the same names.</summary>
        private static bool IsBatchFile(string name)
        {
            string extension = Path.GetExtension(name).ToLowerInvariant();
            return extension == ".ipmx" || extension == ".lock" || extension == ".stat" || name.Contains(".cs.") || name.Contains(".ac.");
        }

        /// <summary>The server's files &lt;batch&gt;.* of the project's batch folder that describe the batch.</summary>
        private string[] RemoteBatchFiles(Guid projectId, Guid batchId)
        {
            var files = _http.ListContentDir(Token, RemoteBatchesDir(projectId), batchId + ".*") ?? new string[0];
            return files.Where(f => f.IndexOfAny(new[] { '/', '\\' }) < 0 && IsBatchFile(f)).ToArray();
        }

        private string[] MirrorBatchFiles(Guid projectId, Guid batchId)
        {
            return Directory.GetFiles(MirrorBatchesDir(projectId), batchId + ".*").Where(f => IsBatchFile(Path.GetFileName(f))).ToArray();
        }

        /// <summary>Makes the mirror's files of the batch the server's; the project's .ipmx comes along the first time.</summary>
        private void Pull(Guid projectId, Guid batchId)
        {
            _projectOfBatch[batchId] = projectId;
            var configuration = MirrorConfiguration;
            var transfer = AsyncService;
            if (configuration.FindProject(projectId) == null)
            {
                string ipmx = Path.Combine("Projects", projectId + ".ipmx");
                transfer.Download(ipmx, Path.Combine(configuration.RepositoryPath, ipmx), CancellationToken.None);
                configuration.LoadManagedProjects(true);
            }
            string mirrorDir = MirrorBatchesDir(projectId);
            Directory.CreateDirectory(mirrorDir);
            var remote = RemoteBatchFiles(projectId, batchId);
            foreach (var file in MirrorBatchFiles(projectId, batchId).Where(f => !remote.Contains(Path.GetFileName(f)))) File.Delete(file);
            foreach (var file in remote)   // a file the mirror has already is not fetched again
                transfer.Download(Path.Combine(RemoteBatchesDir(projectId), file), Path.Combine(mirrorDir, file), CancellationToken.None);
        }

        /// <summary>Makes the server's files of the batch those of the mirror: deletes what the mirror no longer has, uploads what changed.</summary>
        private void Push(Guid projectId, Guid batchId)
        {
            string mirrorDir = MirrorBatchesDir(projectId);
            var local = MirrorBatchFiles(projectId, batchId).Select(Path.GetFileName).ToArray();
            foreach (var file in RemoteBatchFiles(projectId, batchId).Except(local))
                _http.DeleteFile(Token, Path.Combine(RemoteBatchesDir(projectId), file));
            var transfer = AsyncService;
            foreach (var file in local)
                transfer.Upload(Path.Combine(mirrorDir, file), Path.Combine(RemoteBatchesDir(projectId), file), CancellationToken.None);
        }

        private Guid ProjectOf(Guid batchId)
        {
            Guid projectId;
            if (!_projectOfBatch.TryGetValue(batchId, out projectId))
                throw new InvalidOperationException("Batch " + batchId + " was not read from the server");
            return projectId;
        }

        /// <summary>The server's batch; null when the server has none.</summary>
        public override ManagedBatch GetManagedBatch(Guid projectId, Guid batchId)
        {
            Pull(projectId, batchId);
            return Mirror.GetManagedBatch(projectId, batchId);
        }

        public override ManagedBatch CreateManagedBatchSync(string batchName, Guid projectId, Guid batchId)
        {
            Pull(projectId, batchId);
            ManagedBatch batch = Mirror.CreateManagedBatchSync(batchName, projectId, batchId);
            Push(projectId, batchId);
            return batch;
        }

        public override void UpdateManagedBatch(ManagedBatch batch, ActivityStatus status, Guid userId, string comment, bool nextActivity = false)
        {
            Guid projectId = ProjectOf(batch.Id);
            Mirror.UpdateManagedBatch(batch, status, userId, comment, nextActivity);
            Push(projectId, batch.Id);
        }

        public void SaveManagedBatchState(ManagedBatch batch)
        {
            Guid projectId = ProjectOf(batch.Id);
            Mirror.SaveManagedBatchState(batch);
            Push(projectId, batch.Id);
        }

        /// <summary>The content state the server holds now for the batch.</summary>
        public ContentState LoadManagedBatchState(ManagedBatch batch)
        {
            Pull(ProjectOf(batch.Id), batch.Id);
            return Mirror.LoadManagedBatchState(batch);
        }

        /// <summary>Takes the server's lock of the batch for this client; false when another user holds it.</summary>
        public override bool TryLockBatch(Guid projectId, ManagedBatch batch)
        {
            Pull(projectId, batch.Id);
            bool locked = Mirror.TryLockBatch(projectId, batch);
            if (locked) Push(projectId, batch.Id);
            return locked;
        }

        public override bool TryUnlockBatch(Guid projectId, ManagedBatch batch, bool force = false)
        {
            Pull(projectId, batch.Id);
            bool unlocked = Mirror.TryUnlockBatch(projectId, batch, force);
            Push(projectId, batch.Id);
            return unlocked;
        }

        public override bool CanUnlockBatch(Guid batchId)
        {
            Pull(ProjectOf(batchId), batchId);
            return Mirror.CanUnlockBatch(batchId);
        }

        /// <summary>Deletes the batch on the server (its files and folder) and in the mirror (unstarted task).</summary>
        public override Task DeleteManagedBatch(Guid batchId)
        {
            return new Task(() =>
            {
                AsyncService.DeleteManagedBatch(batchId, CancellationToken.None).RunSynchronously();
                Guid projectId;
                if (_projectOfBatch.TryGetValue(batchId, out projectId) && Directory.Exists(MirrorBatchesDir(projectId)))
                    foreach (var file in Directory.GetFiles(MirrorBatchesDir(projectId), batchId + ".*")) File.Delete(file);
            });
        }

        /// <summary>Sends the batch's content (&lt;batch&gt;.* and the batch folder of the local repository) to the server; the bytes sent.</summary>
        public long UploadBatchSync(Guid projectId, Guid batchId) { return AsyncService.UploadBatchSync(projectId, batchId, CancellationToken.None); }

        /// <summary>Fetches the batch's content from the server into the local repository; the bytes received.</summary>
        public long DownloadBatchSync(Guid projectId, Guid batchId) { return AsyncService.DownloadBatchSync(projectId, batchId, CancellationToken.None); }
    }

    public partial class ManagedProjectLocalService
    {
        /// <summary>The local service's batch calls over another repository (the remote service's mirror of the server's files).</summary>
        public ManagedProjectLocalService(User user, ProjectManagerService projectManagerService)
        {
            User = user;
            Token = "local";
            ProjectManagerService = projectManagerService;
        }
    }
}
