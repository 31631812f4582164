using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// A repository below the temp folder filled through the facade (versions of a project, batches with their state, locks
// and completion) is read back by a ProjectManager loaded afresh, with and without an access control.
[Collection("ManagedProjectFacade")]
public class RepositoryVersionsTests : IDisposable
{
    readonly string _root = Path.Combine(Path.GetTempPath(), "ipsx-versions-" + Guid.NewGuid().ToString("N"));
    readonly string _oldRepository = SystemVariables.DefaultRepositoryPath;
    readonly User _oldUser = ProjectManager.CurrentUser;
    readonly User _anna;

    public RepositoryVersionsTests()
    {
        SystemVariables.DefaultRepositoryPath = Path.Combine(_root, "Repository");
        Directory.CreateDirectory(ProjectManager.LocalRepositoryPath);
        // anna is a user of the repository (users.xml), as the Project Manager saves it.
        var admin = Load(new AccessControl(), false);
        _anna = admin.AddUser("anna", "secret", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
        admin.SaveUsers();
        ManagedProjectFacadeTests.StartStation(_anna);
    }

    public void Dispose()
    {
        ManagedProjectServiceFacade.CloseProject();
        ManagedProjectServiceFacade.Versionning = false;
        SystemVariables.DefaultRepositoryPath = _oldRepository;
        ProjectManager.CurrentUser = _oldUser;
        try { Directory.Delete(_root, true); } catch (IOException) { }
    }

    static ProjectManager Load(AccessControl accessControl, bool all)
    {
        return ProjectManager.Load(ProjectManager.LocalRepositoryPath, accessControl, all);
    }

    // The designed project <data>/Projects/<name> saved into the repository (a new project, or a new save of existing).
    static ManagedProject Export(string name, ManagedProject existing)
    {
        string dir = Path.Combine(SystemVariables.GetDataDir(), "Projects", name);
        Directory.CreateDirectory(dir);
        File.WriteAllText(Path.Combine(dir, "project.ipsx"), "<Project version=\"7\" />");
        return ManagedProjectServiceFacade.ExportToService(new Project { DisplayName = name }, existing);
    }

    // A batch scanned and checked in (content complete, 2 images of 2048 bytes), locked by anna.
    static ManagedBatch ScannedBatch(string name)
    {
        ManagedBatch batch = ManagedProjectServiceFacade.CreateManagedBatchSync(name, Guid.NewGuid());
        batch.ContentState = ContentState.Complete;
        batch.Size = 2048L;
        batch.ImageCount = 2;
        ManagedProjectServiceFacade.UpdateManagedBatch(batch);
        Assert.True(ManagedProjectServiceFacade.TryLockBatch(batch));
        return batch;
    }

    [Fact]
    public void VersionsAndBatchesAreReadBackByANewManager()
    {
        ManagedProjectServiceFacade.Versionning = true;
        ManagedProject created = Export("Invoices", null);
        Export("Invoices", created);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));
        ManagedBatch scanned = ScannedBatch("Batch 1");
        ManagedBatch waiting = ManagedProjectServiceFacade.CreateManagedBatchSync("Batch 2", Guid.NewGuid());
        ManagedProjectServiceFacade.UpdateActivity(waiting, ActivityStatus.Completed, _anna.Id, "scanned", true);
        // A batch file another program left half written is not listed; the others are.
        File.WriteAllText(Path.Combine(ProjectManager.LocalRepositoryPath, "Batches", created.Id.ToString(), Guid.NewGuid() + ".ipmx"), "<ManagedBatch");

        ManagedProject project = Load(new AccessControl(), true).FindProject(created.Id);

        Assert.Equal(created.Versions.Select(v => v.Id).OrderBy(id => id), project.Versions.Select(v => v.Id).OrderBy(id => id));
        Assert.Equal(2, project.Versions.Count);
        Assert.All(project.Versions, v => Assert.Equal(_anna.Id, v.Author));
        Assert.Equal(created.LastVersion.Id, project.LastVersion.Id);
        Assert.Equal(2, project.Batches.Count);
        ManagedBatch first = project.Batches.Single(b => b.Id == scanned.Id);
        Assert.Equal("Batch 1", first.Name);
        Assert.Equal("Capture", first.CurrentActivity.Name);
        Assert.Equal(ContentState.Complete, first.ContentState);
        Assert.Equal(2048L, (long)first.Size);
        Assert.Equal(2, (int)first.ImageCount);
        Assert.Equal("anna", first.OwnerName);
        Assert.Equal(project.LastVersion.Id, (Guid)first.VersionRef);
        ManagedBatch second = project.Batches.Single(b => b.Id == waiting.Id);
        Assert.Equal("Validation", second.CurrentActivity.Name);
        Assert.Equal(ActivityStatus.Ready, second.CurrentActivityStatus);
        Assert.False(second.CheckedOut);
        Assert.Equal("scanned", (string)((System.Collections.Generic.List<HistoryLogEntry>)second.HistoryLog).Single().Comment);
    }

    // Listed without its batches and versions (all = false), a project gets them on asking; without versioning the
    // repository's versions are not read.
    [Fact]
    public void BatchesAreReadOnAskingAndVersionsOnlyWithVersioning()
    {
        ManagedProjectServiceFacade.Versionning = true;
        ManagedProject created = Export("Invoices", null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));
        ManagedBatch scanned = ScannedBatch("Batch 1");

        var pm = Load(new AccessControl(), false);
        Assert.Empty(pm.FindProject(created.Id).Batches);
        Assert.Empty(pm.FindProject(created.Id).Versions);
        Assert.Equal(scanned.Id, pm.LoadBatches(created.Id).Single().Id);
        Assert.Equal(created.LastVersion.Id, pm.LoadVersions(created.Id).Single().Id);

        ManagedProjectServiceFacade.Versionning = false;
        ManagedProject project = Load(new AccessControl(), true).FindProject(created.Id);
        Assert.Null(project.Versions);
        Assert.Equal(scanned.Id, project.Batches.Single().Id);
    }

    // Loaded without an access control (no users), the repository still lists a batch locked by one of its users, with
    // its state and completion and its owner unknown; the built-in users are known.
    [Fact]
    public void RepositoryWithoutAccessControlListsABatchLockedByAUser()
    {
        ManagedProject created = Export("Invoices", null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));
        ManagedBatch scanned = ScannedBatch("Batch 1");

        var pm = Load(null, true);
        Assert.Null(pm.Users);
        Assert.Null(pm.FindUser(_anna.Id));
        Assert.Same(User.AutoSyncUser, pm.FindUser(User.AutoSyncUserId));
        ManagedBatch listed = pm.FindProject(created.Id).Batches.Single();
        Assert.Equal(scanned.Id, listed.Id);
        Assert.Null(listed.Owner);
        Assert.Equal(ContentState.Complete, listed.ContentState);
        Assert.Equal(2, (int)listed.ImageCount);
        ManagedBatch read = pm.LoadBatch(created.Id, scanned.Id);
        Assert.NotNull(read);
        Assert.Equal(ContentState.Complete, read.ContentState);
        Assert.Equal("Anonymous", new ManagedProjectTO(pm.FindProject(created.Id), pm).CreationUser);   // its creator unknown
    }
}
