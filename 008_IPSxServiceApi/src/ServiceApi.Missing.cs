// The missing part of IPSxServiceApi, written from its callers (bodies of members no job here runs throw NotImplementedException).
using System;
using System.Collections.Generic;
using IPSxCore;
using IPSxCore.Expression;

namespace IPSxServiceApi
{
    public partial class AccessControl
    {
        public virtual dynamic SaveUsers(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SavePermissions(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SaveGroups(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TakeFootPrint(params object[] args) { throw new NotImplementedException(); }
        public UserCollection Users { get; set; } = new UserCollection();
        public virtual dynamic Attach(params object[] args) { throw new NotImplementedException(); }
        public GroupCollection Groups { get; set; } = new GroupCollection();
        public PermissionCollection Permissions { get; set; } = new PermissionCollection();
        public static dynamic Service { get; set; }
    }
    public partial class Activity : HierarchicalData
    {
        public virtual dynamic HasChanges(params object[] args) { throw new NotImplementedException(); }
        public List<Guid> AuthorizedGroupRefs { get; set; } = new List<Guid>();
    }
    public partial class ActivityCollection : HierarchicalDataCollection<Activity>
    {
        public ActivityCollection(params object[] args) { }
        public dynamic this[object key] { get { throw new NotImplementedException(); } set { throw new NotImplementedException(); } }
    }
    public partial class BatchCollection : HierarchicalDataCollection<ManagedBatch>
    {
        public BatchCollection(params object[] args) { }
        public virtual dynamic Update(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ReadBatch(params object[] args) { throw new NotImplementedException(); }
    }
    public enum BatchStatus { OnError, OnHold, Processed }
    public partial class Dashboard
    {
        public Dashboard(params object[] args) { }
        public virtual dynamic UpdateAllBatches(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic UpdateCounters(params object[] args) { throw new NotImplementedException(); }
    }
    public enum DataFlow {  }
    public partial class DocumentDefinition : IPSxCore.IndexingDefinition
    {
        public DocumentDefinition(params object[] args) { }
        public dynamic IsDefault { get; set; }
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
        public dynamic Condition { get; set; }
        public dynamic IndexingType { get; set; }
        public virtual dynamic Upgrade(params object[] args) { throw new NotImplementedException(); }
        public dynamic Images { get; set; }
        public IPSxCore.FieldDescriptorCollection Fields { get; set; }
        public virtual dynamic OnProjectPathChanged(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Group : HierarchicalData
    {
        public Group(params object[] args) { }
        public static dynamic AllUserGroup { get; set; }
        public static dynamic ServerGroup { get; set; }
        public static dynamic ServiceGroup { get; set; }
        public dynamic Members { get; set; }
        public dynamic Permissions { get; set; }
        public dynamic GroupPermissions { get; set; }
        public virtual dynamic RefreshMembers(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class GroupCollection : HierarchicalDataCollection<Group>
    {
        public GroupCollection(params object[] args) { }
        public virtual dynamic HasChangesDeep(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TakeFootPrintDeep(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class IManagedProjectErrorDispatcher
    {
    }
    public partial class IManagedProjectService
    {
        public virtual dynamic GetActivityCollection(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetManagedBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual Guid[] GetBatchIds(Guid projectId) { throw new NotImplementedException(); }
        public dynamic Available { get; set; }
        public virtual dynamic TryUnlockProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic LoadProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CancelTask(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetVersionCollection(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic InitCancel(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CancelBatchCheckOut(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CancelDeleteManagedBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic DeleteManagedBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic EndDeleteManagedBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CancelDeleteManagedProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic EndDeleteManagedProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CancelBatchCheckIn(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic BatchCheckIn(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic UpdateManagedBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CanUnlockBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TryUnlockBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TryLockBatch(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CanLockProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CanUnlockProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TryLockProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Log(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic EndBatchCheckIn(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CreateManagedBatchSync(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic WriteCounter(params object[] args) { throw new NotImplementedException(); }
        public virtual int ReadCounter(ManagedProject project, string type, IndexingType indexingType) { string d; return ReadCounter(project, type, out d, indexingType); }
        public virtual int ReadCounter(ManagedProject project, string type, out string date, IndexingType indexingType) { throw new NotImplementedException(); }
        public virtual dynamic CreateManagedProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic EndCreateManagedProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic PutProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetProjectError(params object[] args) { throw new NotImplementedException(); }
        public virtual ObservableCollectionEx<ManagedProjectTO> Projects { get; set; } = new ObservableCollectionEx<ManagedProjectTO>();
    }
    public partial class IProjectAsyncService
    {
    }
    public partial class IProjectManagerRemoteService
    {
        public dynamic Projects { get; set; }
        public virtual dynamic GetManagedProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetVersionCollection(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic GetBatchCollection(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class InputType
    {
        public InputType(params object[] args) { }
        public string Name { get; set; }
        public static System.Collections.ObjectModel.ObservableCollection<InputType> AllInputTypes { get; set; } = new System.Collections.ObjectModel.ObservableCollection<InputType>();
        public static dynamic GetDefaultInputTypes(params object[] args) { throw new NotImplementedException(); }
        public dynamic IsDefault { get; set; }
        public dynamic Settings { get; set; }
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Logs
    {
        public Logs(params object[] args) { }
    }
    public partial class ManagedBatch : HierarchicalData
    {
        public ManagedBatch(params object[] args) { }
        /// <summary>A batch from the current row of (guid, name, description, substitute_guid, version_guid, autocheckout); it takes the place of a batch of the same id in parent.</summary>
        public ManagedBatch(string connectionString, System.Data.Odbc.OdbcDataReader reader, BatchCollection parent, ManagedProject project)
        {
            Id = Guid.Parse(reader.GetString(0));
            Name = reader.IsDBNull(1) ? null : reader.GetString(1);
            Description = reader.IsDBNull(2) ? null : reader.GetString(2);
            SubstituteId = reader.IsDBNull(3) ? Guid.Empty : Guid.Parse(reader.GetString(3));
            VersionRef = reader.IsDBNull(4) ? Guid.Empty : Guid.Parse(reader.GetString(4));
            AutoCheckout = !reader.IsDBNull(5) && reader.GetString(5) == "T";
            if (parent == null) return;
            foreach (var old in parent.LockedToArray())
                if (old.Id.Equals(Id)) parent.Remove(old);
            Parent = parent;
        }
        public dynamic CurrentActivityStatusDisplayName { get; set; }
        public dynamic CurrentActivityLocalizedName { get; set; }
        public Activity CurrentActivity { get; set; }
        public dynamic Size { get; set; }
        public dynamic ImageCount { get; set; }
        public dynamic SubstituteId { get; set; }
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
        public dynamic CurrentActivityStatus { get; set; }
        public dynamic Owner { get; set; }
        /// <summary>Takes the completion line "size;image count" (.stat file or stats table); an empty or unreadable line changes nothing.</summary>
        public virtual void SetCompletion(string line)
        {
            var parts = (line ?? string.Empty).Split(';');
            long size;
            int images;
            if (parts.Length == 2 && long.TryParse(parts[0], System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out size) &&
                int.TryParse(parts[1], System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out images))
            {
                Size = size;
                ImageCount = images;
            }
        }
        public virtual dynamic WriteSignal(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ReadContentState(params object[] args) { throw new NotImplementedException(); }
        public dynamic HistoryLog { get; set; }
        public dynamic VersionRef { get; set; }
        public dynamic Description { get; set; }
        public dynamic AutoCheckout { get; set; }
        public virtual dynamic Update(params object[] args) { throw new NotImplementedException(); }
        public dynamic CheckedIn { get; set; }
        public dynamic IsOnError { get; set; }
        public dynamic IsReady { get; set; }
        public virtual dynamic SetProjectRef(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ManagedProjectLocalService : IManagedProjectService
    {
        /// <summary>TryLockBatch([projectId,] batch): takes the batch's lock file &lt;repository&gt;/Batches/&lt;project&gt;/&lt;batch&gt;.lock for this service's user; false when another user holds it.</summary>
        public override dynamic TryLockBatch(params object[] args)
        {
            var batch = (ManagedBatch)args[args.Length - 1];
            Guid projectId = args.Length > 1 ? (Guid)args[0] : ManagedProjectServiceFacade.ManagedProject.Id;
            var dir = System.IO.Path.Combine(ProjectManagerService.CurrentConfiguration.RepositoryPath, "Batches", projectId.ToString());
            var lockFile = System.IO.Path.Combine(dir, batch.Id + ".lock");
            System.IO.Directory.CreateDirectory(dir);
            var lockData = new LockData();
            if (!lockData.Read(lockFile, ProjectManagerService.CurrentConfiguration))
            {
                try
                {
                    using (var fs = new System.IO.FileStream(lockFile, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write))
                    using (var sw = new System.IO.StreamWriter(fs))
                        sw.Write(User.Id.ToString());
                }
                catch (System.IO.IOException)
                {
                    // another user took it first
                    if (!lockData.Read(lockFile, ProjectManagerService.CurrentConfiguration)) return false;
                    return ((Guid)lockData.Owner).Equals(User.Id);
                }
                batch.Owner = User;
                return true;
            }
            if (!((Guid)lockData.Owner).Equals(User.Id)) return false;
            batch.Owner = User;
            return true;
        }
        public virtual dynamic TryLockProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TryUnlockProject(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic CanLockBatch(params object[] args) { throw new NotImplementedException(); }
        public dynamic Available { get; set; }
        public virtual dynamic Log(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SaveManagedBatchState(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic LoadManagedBatchState(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ManagedProjectRemoteService : IManagedProjectService
    {
    }
    public partial class MangedProjectErrorArgs
    {
        public MangedProjectErrorArgs(params object[] args) { }
    }
    public enum MigrationType { None, ToDb, ToFs }
    public partial class PageDefinition : IPSxCore.IndexingDefinition
    {
        public dynamic Images { get; set; }
        public virtual dynamic GetImages(params object[] args) { throw new NotImplementedException(); }
        public dynamic IndexingType { get; set; }
        public dynamic Pages { get; set; }
        public dynamic Fields { get; set; }
        public virtual dynamic OnProjectPathChanged(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class PageDefinitionCollection : HierarchicalDataCollection<PageDefinition>
    {
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Read(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class Permission : HierarchicalData
    {
        public Permission(params object[] args) { }
    }
    public partial class PermissionCollection : HierarchicalDataCollection<Permission>
    {
        public PermissionCollection(params object[] args) { }
    }
    public partial class Project
    {
        public dynamic CurrentImage { get; set; }
        public dynamic Activities { get; set; }
        public dynamic Properties { get; set; }
        public virtual dynamic writeCustomVariables(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Clear(params object[] args) { throw new NotImplementedException(); }
        public dynamic Cache { get; set; }
        public dynamic flows { get; set; }
        public dynamic Context { get; set; }
        public virtual dynamic FingerprintIsEnabled(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ReadSettingsCounter(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SetCultureAsGlobal(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Refresh(params object[] args) { throw new NotImplementedException(); }
        public dynamic Upgrade { get; set; }
        public virtual dynamic FindByCode(params object[] args) { throw new NotImplementedException(); }
        public dynamic StatsBatchsCounter { get; set; }
        public dynamic StatsDocumentsCounter { get; set; }
        public virtual dynamic readCustomVariable(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Refactor(params object[] args) { throw new NotImplementedException(); }
        public dynamic ScriptTypes { get; set; }
        public dynamic OutputTypes { get; set; }
        public virtual string GetParameter(string name) { return Parameters == null ? null : (string)Parameters.FindParameter(name); }
        public dynamic Parameters { get; set; }
        public InputType InputType { get { return _inputType; } set { _inputType = value; } }
        public dynamic DataSourceTypes { get; set; }
        public IPSxCore.SettingsCollection Operations { get; set; }
        public virtual dynamic GetVariablesCustom(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ProjectManagerRemoteService : ManagedProjectRemoteService
    {
        public virtual dynamic UploadBatchSync(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic SaveManagedBatchState(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic LoadManagedBatchState(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic DownloadBatchSync(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class ProjectManagerService
    {
    }
    public enum ReposType { Client }
    public enum Role { None, Capture, Validation, Exportation }
    public enum ScanOperation { AppendSimple, InsertAfter, InsertBefore }
    public partial class User : HierarchicalData
    {
        public User(params object[] args) { }
        public dynamic RulerUnit { get; set; }
        public dynamic Language { get; set; }
        public dynamic Permissions { get; set; }
    }
    public partial class UserCollection : HierarchicalDataCollection<User>
    {
        public UserCollection(params object[] args) { }
        public virtual dynamic HasChangesDeep(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic TakeFootPrintDeep(params object[] args) { throw new NotImplementedException(); }
    }
    public enum UserStatus {  }
    public partial class Version : HierarchicalData
    {
        public Version(params object[] args) { }
        public dynamic Author { get; set; }
        public dynamic Date { get; set; }
        public virtual dynamic Write(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class VersionCollection : HierarchicalDataCollection<Version>
    {
        public VersionCollection(params object[] args) { }
        public virtual dynamic Update(params object[] args) { throw new NotImplementedException(); }
        public static dynamic ReadVersion(params object[] args) { throw new NotImplementedException(); }
    }
}
