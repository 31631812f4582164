// The missing part of IPSxServiceApi: the project and batch calls of a project service (IManagedProjectService) and
// their local form over the repository folder (ManagedProjectLocalService), written from the facade's and the service's calls.
// Project locks: <repository>/Projects/<project>.lock, a line "<user id> exclusive|shared" per holder. Batch locks:
// <repository>/Batches/<project>/<batch>.lock with the owner's id. Counters: <repository>/Projects/<project>/counters.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using IPSxCore;

namespace IPSxServiceApi
{
    public partial class IManagedProjectService
    {
        public virtual bool Available { get; set; }
        public virtual ManagedBatch GetManagedBatch(Guid projectId, Guid batchId) { throw new NotSupportedException(); }
        public virtual ActivityCollection GetActivityCollection(Guid projectId) { throw new NotSupportedException(); }
        public virtual VersionCollection GetVersionCollection(Guid projectId) { throw new NotSupportedException(); }
        public virtual Task<Project> LoadProject() { throw new NotSupportedException(); }
        public virtual void InitCancel() { }
        public virtual void CancelTask() { }
        public virtual void CancelBatchCheckOut() { CancelTask(); }
        public virtual void CancelBatchCheckIn() { CancelTask(); }
        public virtual void CancelDeleteManagedBatch() { CancelTask(); }
        public virtual void CancelDeleteManagedProject() { CancelTask(); }
        public virtual void EndDeleteManagedBatch() { InitCancel(); }
        public virtual void EndDeleteManagedProject() { InitCancel(); }
        public virtual void EndBatchCheckIn() { InitCancel(); }
        public virtual void EndCreateManagedProject() { InitCancel(); UpdateManagedProjects(); }
        public virtual Task DeleteManagedBatch(Guid batchId) { throw new NotSupportedException(); }
        public virtual Task BatchCheckIn(ManagedProject project, Node batchNode) { throw new NotSupportedException(); }
        public virtual Task BatchCheckOut(Guid projectId, ManagedBatch batch, Node rootNode) { throw new NotSupportedException(); }
        public virtual void UpdateManagedBatch(ManagedBatch batch) { throw new NotSupportedException(); }
        public virtual void UpdateManagedBatch(ManagedBatch batch, ActivityStatus status, Guid userId, string comment, bool nextActivity = false) { throw new NotSupportedException(); }
        public virtual void UpdateManagedBatch(ManagedBatch batch, ActivityStatus status, Guid userId, string comment, string activity, bool sequenced) { throw new NotSupportedException(); }
        public virtual void UpdateManagedBatch(ManagedBatch batch, int completionMax, int completionValue) { throw new NotSupportedException(); }
        public virtual ManagedBatch CreateManagedBatchSync(string batchName, Guid projectId, Guid batchId) { throw new NotSupportedException(); }
        public virtual bool CanLockBatch(Guid batchId) { throw new NotSupportedException(); }
        public virtual bool CanUnlockBatch(Guid batchId) { throw new NotSupportedException(); }
        public bool TryLockBatch(ManagedBatch batch) { return TryLockBatch(ManagedProjectServiceFacade.ManagedProject.Id, batch); }
        public virtual bool TryLockBatch(Guid projectId, ManagedBatch batch) { throw new NotSupportedException(); }
        public bool TryUnlockBatch(ManagedBatch batch, bool force = false) { return TryUnlockBatch(ManagedProjectServiceFacade.ManagedProject.Id, batch, force); }
        public virtual bool TryUnlockBatch(Guid projectId, ManagedBatch batch, bool force = false) { throw new NotSupportedException(); }
        public virtual bool CanLockProject(Guid projectId, bool exclusive) { throw new NotSupportedException(); }
        public virtual bool CanUnlockProject(Guid projectId) { throw new NotSupportedException(); }
        public virtual bool TryLockProject(ManagedProject project, bool exclusive) { throw new NotSupportedException(); }
        public virtual bool TryUnlockProject(ManagedProject project, bool force = false) { throw new NotSupportedException(); }
        public virtual void Log(string message, string projectName, string batchName, string activityName, string statusName) { throw new NotSupportedException(); }
        public virtual void WriteCounter(ManagedProject project, string name, int counter) { throw new NotSupportedException(); }
        public virtual Task CreateManagedProject(ManagedProject template) { throw new NotSupportedException(); }
        public virtual Task PutProject(ManagedProject managedProject, Project project, bool isNew) { throw new NotSupportedException(); }
        public virtual string GetProjectError(Guid projectId, bool delete) { throw new NotSupportedException(); }
    }

    public partial class ManagedProjectLocalService
    {
        private CancellationTokenSource _cancel = new CancellationTokenSource();
        private ProjectAsyncService _async;

        private ProjectManager Configuration { get { return ProjectManagerService.CurrentConfiguration; } }

        /// <summary>The file transfers of the repository: copies within this machine.</summary>
        private ProjectAsyncService AsyncService
        {
            get { return _async ?? (_async = new ProjectAsyncService(this, Configuration, ProjectManagerService, ProjectManagerService)); }
        }

        public override void InitCancel() { _cancel = new CancellationTokenSource(); }
        public override void CancelTask() { _cancel.Cancel(); }

        #region Projects

        public override ActivityCollection GetActivityCollection(Guid projectId) { return Configuration.LoadActivities(projectId); }

        public override VersionCollection GetVersionCollection(Guid projectId) { return Configuration.LoadVersions(projectId); }

        /// <summary>The current managed project's definition, copied from the repository into the data folder (task not started).</summary>
        public override Task<Project> LoadProject() { return AsyncService.GetProject(_cancel.Token); }

        public override Task CreateManagedProject(ManagedProject template) { return AsyncService.CreateManagedProject(template, _cancel.Token); }

        /// <summary>Copies the project's files from &lt;data&gt;/Projects/&lt;name&gt; into the repository (task not started).</summary>
        public override Task PutProject(ManagedProject managedProject, Project project, bool isNew)
        {
            return AsyncService.PutProject(managedProject, project, isNew, _cancel.Token);
        }

        /// <summary>The project's error (first line of &lt;repository&gt;/Projects/&lt;id&gt;.error, translated); delete removes the file.</summary>
        public override string GetProjectError(Guid projectId, bool delete)
        {
            string file = Path.Combine(Configuration.ProjectsPath, projectId + ".error");
            if (!File.Exists(file)) return string.Empty;
            string line = File.ReadLines(file).FirstOrDefault();
            if (delete) FileIO.TryDelete(file);
            return ProjectManager.TranslateErrorMessage(line);
        }

        private string ProjectLockFile(Guid projectId) { return Path.Combine(Configuration.ProjectsPath, projectId + ".lock"); }

        /// <summary>Runs change on the holders of the project's lock (user id, exclusive) under the lock file itself; the
        /// holders it leaves are written back when it returns true.</summary>
        private bool WithProjectLock(Guid projectId, Func<Dictionary<Guid, bool>, bool> change)
        {
            string file = ProjectLockFile(projectId);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            for (int i = 0; ; i++)
            {
                try
                {
                    using (var fs = new FileStream(file, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None))
                    {
                        var holders = new Dictionary<Guid, bool>();
                        using (var sr = new StreamReader(fs, System.Text.Encoding.UTF8, false, 1024, true))
                        {
                            string line;
                            while ((line = sr.ReadLine()) != null)
                            {
                                var parts = line.Split(' ');
                                Guid id;
                                if (parts.Length == 2 && Guid.TryParse(parts[0], out id)) holders[id] = parts[1] == "exclusive";
                            }
                        }
                        if (!change(holders)) return false;
                        fs.SetLength(0);
                        using (var sw = new StreamWriter(fs))
                            foreach (var h in holders) sw.WriteLine(h.Key + " " + (h.Value ? "exclusive" : "shared"));
                        return true;
                    }
                }
                catch (IOException) when (i < 50) { Thread.Sleep(20); }
            }
        }

        private static bool Allows(Dictionary<Guid, bool> holders, Guid user, bool exclusive)
        {
            return !holders.Any(h => h.Key != user && (exclusive || h.Value));
        }

        /// <summary>Takes the project's lock for this user: an exclusive lock when no other user holds one, a shared one when
        /// no other user holds an exclusive one. A lock of the user's own is changed to the kind asked for.</summary>
        public override bool TryLockProject(ManagedProject project, bool exclusive)
        {
            bool locked = WithProjectLock(project.Id, holders =>
            {
                if (!Allows(holders, User.Id, exclusive)) return false;
                holders[User.Id] = exclusive;
                return true;
            });
            if (locked && exclusive) project.Owner = User;
            return locked;
        }

        /// <summary>Gives up this user's lock; force gives up every user's. False when the user held none.</summary>
        public override bool TryUnlockProject(ManagedProject project, bool force = false)
        {
            bool unlocked = WithProjectLock(project.Id, holders =>
            {
                bool held = holders.Remove(User.Id);
                if (force) { held |= holders.Count > 0; holders.Clear(); }
                return held;
            });
            if (unlocked) project.Owner = null;
            return unlocked;
        }

        public override bool CanLockProject(Guid projectId, bool exclusive)
        {
            bool can = false;
            WithProjectLock(projectId, holders => { can = Allows(holders, User.Id, exclusive); return false; });
            return can;
        }

        public override bool CanUnlockProject(Guid projectId)
        {
            bool can = false;
            WithProjectLock(projectId, holders => { can = holders.ContainsKey(User.Id); return false; });
            return can;
        }

        #endregion

        #region Batches

        public override Guid[] GetBatchIds(Guid projectId) { return Configuration.GetBatchIds(projectId) ?? new Guid[0]; }

        /// <summary>The batch as the repository holds it now; null when it has no such batch.</summary>
        public override ManagedBatch GetManagedBatch(Guid projectId, Guid batchId) { return Configuration.LoadBatch(projectId, batchId); }

        public override ManagedBatch CreateManagedBatchSync(string batchName, Guid projectId, Guid batchId)
        {
            return ProjectManagerService.CreateManagedBatch(Token, batchName, projectId, batchId);
        }

        /// <summary>Deletes the batch's files and takes it out of its project (task not started).</summary>
        public override Task DeleteManagedBatch(Guid batchId)
        {
            var token = _cancel.Token;
            return new Task(() =>
            {
                token.ThrowIfCancellationRequested();
                ProjectManagerService.DeleteManagedBatch(Token, batchId);
                if (ManagedProjectServiceFacade.ManagedProject != null)
                {
                    var batch = ProjectManager.FindBatch(ManagedProjectServiceFacade.ManagedProject, batchId);
                    if (batch != null) ManagedProjectServiceFacade.ManagedProject.Batches.Remove(batch);
                }
            }, token);
        }

        /// <summary>Stores the batch's content (its index, data and image files) in the repository; the batch is then checked
        /// in with its content complete (task not started).</summary>
        public override Task BatchCheckIn(ManagedProject project, Node batchNode)
        {
            var upload = AsyncService.BatchCheckInAsync(project, batchNode, _cancel.Token);
            return new Task(() =>
            {
                upload.RunSynchronously();
                upload.GetAwaiter().GetResult();
                var batch = ProjectManager.FindBatch(project, (Guid)batchNode.Item.Guid);
                batch.CheckedIn = true;
                batch.ContentState = ContentState.Complete;
                UpdateManagedBatch(batch);
            }, _cancel.Token);
        }

        /// <summary>Checks the batch out for this service's user: its lock is taken (refused with "BatchLockOtherApp" when another
        /// user holds it), then its content is read from the repository and put below rootNode (task not started).</summary>
        public override Task BatchCheckOut(Guid projectId, ManagedBatch batch, Node rootNode)
        {
            var download = AsyncService.BatchCheckOutAsync(projectId, batch.Id, rootNode, _cancel.Token);
            return new Task(() =>
            {
                if (!TryLockBatch(projectId, batch))
                    throw new UserException(WPFLocalizeExtension.Engine.Babl.GetString("BatchLockOtherApp"));
                download.RunSynchronously();
                download.GetAwaiter().GetResult();
            }, _cancel.Token);
        }

        public override void UpdateManagedBatch(ManagedBatch batch)
        {
            batch.Write(Configuration);
            Configuration.SaveManagedBatchState(batch);
        }

        /// <summary>Records the status of the batch's current activity (history line with user and comment); a completed
        /// activity with nextActivity moves the batch on to the project's next activity, ready.</summary>
        public override void UpdateManagedBatch(ManagedBatch batch, ActivityStatus status, Guid userId, string comment, bool nextActivity = false)
        {
            AddHistory(batch, status, userId, comment);
            var activities = ProjectActivities(batch);
            int index = activities == null ? -1 : activities.IndexOf(batch.CurrentActivity);
            if (nextActivity && status == ActivityStatus.Completed && index >= 0 && index + 1 < activities.Count)
            {
                batch.CurrentActivity = activities[index + 1];
                batch.CurrentActivityStatus = ActivityStatus.Ready;
            }
            else
                batch.CurrentActivityStatus = status;
            batch.ActivityVersion++;
            UpdateManagedBatch(batch);
        }

        /// <summary>Puts the batch at the named activity with that status.</summary>
        public override void UpdateManagedBatch(ManagedBatch batch, ActivityStatus status, Guid userId, string comment, string activity, bool sequenced)
        {
            var activities = ProjectActivities(batch);
            var target = activities == null ? null : activities.GetActivity(activity);
            if (target != null) batch.CurrentActivity = target;
            AddHistory(batch, status, userId, comment);
            batch.CurrentActivityStatus = status;
            batch.ActivityVersion++;
            UpdateManagedBatch(batch);
        }

        private ActivityCollection ProjectActivities(ManagedBatch batch)
        {
            var project = Configuration.FindProject(batch.ProjectRef);
            return project == null ? null : project.Activities;
        }

        private void AddHistory(ManagedBatch batch, ActivityStatus status, Guid userId, string comment)
        {
            if (batch.HistoryLog == null) batch.HistoryLog = new List<HistoryLogEntry>();
            var user = Configuration.FindUser(userId, userId == User.Id ? User : null);
            batch.HistoryLog.Add(new HistoryLogEntry
            {
                ActivityRef = batch.CurrentActivity == null ? Guid.Empty : batch.CurrentActivity.Id, UserRef = userId,
                UserName = user == null ? string.Empty : user.Name, Start = DateTime.Now, Status = status.ToString(), Comment = comment
            });
        }

        public void SaveManagedBatchState(ManagedBatch batch) { Configuration.SaveManagedBatchState(batch); }

        public ContentState LoadManagedBatchState(ManagedBatch batch) { return batch.ReadContentState(Configuration); }

        /// <summary>The batch's lock file, in the folder of whichever project has the batch; null when no project has it.</summary>
        private string BatchLockFile(Guid batchId)
        {
            string batches = Path.Combine(Configuration.RepositoryPath, "Batches");
            if (!Directory.Exists(batches)) return null;
            var dir = Directory.GetDirectories(batches).FirstOrDefault(d => Directory.GetFiles(d, batchId + ".*").Any());
            return dir == null ? null : Path.Combine(dir, batchId + ".lock");
        }

        /// <summary>False only when another user holds the batch's lock.</summary>
        public override bool CanLockBatch(Guid batchId)
        {
            var lockData = new LockData();
            string file = BatchLockFile(batchId);
            return file == null || !lockData.Read(file, Configuration) || ((Guid)lockData.Owner).Equals(User.Id);
        }

        /// <summary>True when this user holds the batch's lock.</summary>
        public override bool CanUnlockBatch(Guid batchId)
        {
            var lockData = new LockData();
            string file = BatchLockFile(batchId);
            return file != null && lockData.Read(file, Configuration) && ((Guid)lockData.Owner).Equals(User.Id);
        }

        /// <summary>TryLockBatch([projectId,] batch): takes the batch's lock file &lt;repository&gt;/Batches/&lt;project&gt;/&lt;batch&gt;.lock for this service's user; false when another user holds it.</summary>
        public override bool TryLockBatch(Guid projectId, ManagedBatch batch)
        {
            var dir = Path.Combine(Configuration.RepositoryPath, "Batches", projectId.ToString());
            var lockFile = Path.Combine(dir, batch.Id + ".lock");
            Directory.CreateDirectory(dir);
            var lockData = new LockData();
            if (!lockData.Read(lockFile, Configuration))
            {
                try
                {
                    using (var fs = new FileStream(lockFile, FileMode.CreateNew, FileAccess.Write))
                    using (var sw = new StreamWriter(fs))
                        sw.Write(User.Id.ToString());
                }
                catch (IOException)
                {
                    // another user took it first
                    if (!lockData.Read(lockFile, Configuration)) return false;
                    return ((Guid)lockData.Owner).Equals(User.Id);
                }
                batch.Owner = User;
                return true;
            }
            if (!((Guid)lockData.Owner).Equals(User.Id)) return false;
            batch.Owner = User;
            return true;
        }

        /// <summary>Removes the batch's lock when this user holds it, or whoever does with force; true when the batch is left unlocked.</summary>
        public override bool TryUnlockBatch(Guid projectId, ManagedBatch batch, bool force = false)
        {
            var lockFile = Path.Combine(Configuration.RepositoryPath, "Batches", projectId.ToString(), batch.Id + ".lock");
            var lockData = new LockData();
            if (lockData.Read(lockFile, Configuration) && !force && !((Guid)lockData.Owner).Equals(User.Id)) return false;
            if (!FileIO.TryDelete(lockFile)) return false;
            batch.Owner = null;
            return true;
        }

        #endregion

        #region Counters and log

        private string CountersFile(ManagedProject project) { return Path.Combine(Configuration.ProjectsPath, project.Id.ToString(), "counters"); }

        /// <summary>Stores the counter's value with today's date (&lt;Counter name value date/&gt; in the project's counters file).</summary>
        public override void WriteCounter(ManagedProject project, string name, int counter)
        {
            string file = CountersFile(project);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            using (var fs = OpenExclusive(file))
            {
                var doc = fs.Length == 0 ? new XDocument(new XElement("Counters")) : XDocument.Load(fs);
                var element = doc.Root.Elements("Counter").FirstOrDefault(e => (string)e.Attribute("name") == name);
                if (element == null) doc.Root.Add(element = new XElement("Counter", new XAttribute("name", name)));
                element.SetAttributeValue("value", counter.ToString(CultureInfo.InvariantCulture));
                element.SetAttributeValue("date", DateTime.Now.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
                fs.SetLength(0);
                doc.Save(fs);
            }
        }

        /// <summary>The counter of the type ("Batch", "Document"), or of one batch or document type (name "Type[name]"),
        /// and the date it was last written; 0 and no date for a counter never written.</summary>
        public override int ReadCounter(ManagedProject project, string type, out string date, IndexingType indexingType)
        {
            date = null;
            string name = indexingType == null ? type : type + "[" + indexingType.Name + "]";
            string file = CountersFile(project);
            if (!File.Exists(file)) return 0;
            XDocument doc;
            using (var fs = OpenExclusive(file)) doc = fs.Length == 0 ? null : XDocument.Load(fs);
            var element = doc == null ? null : doc.Root.Elements("Counter").FirstOrDefault(e => (string)e.Attribute("name") == name);
            if (element == null) return 0;
            date = (string)element.Attribute("date");
            return int.Parse((string)element.Attribute("value"), CultureInfo.InvariantCulture);
        }

        private static FileStream OpenExclusive(string file)
        {
            for (int i = 0; ; i++)
            {
                try { return new FileStream(file, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None); }
                catch (IOException) when (i < 50) { Thread.Sleep(20); }
            }
        }

        /// <summary>A line of the repository's history: user, project, batch, its activity and status, message.</summary>
        public override void Log(string message, string projectName, string batchName, string activityName, string statusName)
        {
            IPSxCore.Log.TraceInformation("{0} | {1} | {2} | {3} | {4} | {5}", User == null ? string.Empty : User.Name, projectName,
                batchName ?? string.Empty, activityName ?? string.Empty, statusName ?? string.Empty, message);
        }

        #endregion
    }
}
