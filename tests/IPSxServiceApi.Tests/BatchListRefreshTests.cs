/*
 * Checks that syncing a project manager's projects a second time updates a batch already in
 * AllBatches in place, so the same object takes the new name, error status and image count of the
 * incoming batch with the same id. The repository path, current user and service settings are
 * process-wide statics. The constructor points them at a unique temp folder and fresh settings,
 * and Dispose restores the previous values and deletes the folder.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// The project manager's batch list refreshed again: a batch already listed takes the new state in place.
[Collection("RepositoryAdministration")]
public class BatchListRefreshTests : IDisposable
{
    /// <summary>
    /// A new folder name for each test instance keeps runs from reading each other's repository.
    /// </summary>
    readonly string _root = Path.Combine(Path.GetTempPath(), "ipsx-refresh-" + Guid.NewGuid().ToString("N"));
    readonly string _oldRepository = SystemVariables.DefaultRepositoryPath;
    readonly User _oldUser = ProjectManager.CurrentUser;
    readonly ManagedProjectServiceSettings _oldSettings = ManagedProjectServiceSettings.Settings;

    public BatchListRefreshTests()
    {
        SystemVariables.DefaultRepositoryPath = _root;
        Directory.CreateDirectory(ProjectManager.LocalRepositoryPath);
        ManagedProjectServiceSettings.Settings = new ManagedProjectServiceSettings();
    }

    public void Dispose()
    {
        SystemVariables.DefaultRepositoryPath = _oldRepository;
        ProjectManager.CurrentUser = _oldUser;
        ManagedProjectServiceSettings.Settings = _oldSettings;
        try { Directory.Delete(_root, true); } catch (IOException) { }
    }

    [Fact]
    public void AListedBatchTakesTheStateOfTheNextRefreshInPlace()
    {
        var pm = ProjectManager.Load(ProjectManager.LocalRepositoryPath, new AccessControl(), false);
        var scanners = pm.AddGroup("Scanners", "", new ObservableCollection<Guid>());
        // The current user is put in the same Scanners group that is then made the Capture
        // activity's authorized group.
        ProjectManager.CurrentUser = pm.AddUser("anna", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId, scanners.Id });
        var project = new ManagedProject { Id = Guid.NewGuid(), Name = "Invoices" };
        project.Activities.Init(null);
        project.Activities.GetActivity("Capture").AuthorizedGroup = scanners.Id;
        pm.SaveProject(project);
        pm.LoadManagedProjects(false);
        var loaded = pm.FindProject(project.Id);
        loaded.Batches.Add(new ManagedBatch { Id = Guid.NewGuid(), Name = "scan", CurrentActivity = loaded.Capture, CurrentActivityStatus = ActivityStatus.Ready });
        pm.SyncAll(pm.ManagedProjects);
        ManagedBatch listed = pm.AllBatches.Single();

        // Same id as the listed batch but a new object with a changed name, Error status and four
        // images. The asserts below expect the listed instance to be updated, not replaced.
        var again = new ManagedBatch { Id = listed.Id, Name = "scan 2", CurrentActivity = loaded.Capture, CurrentActivityStatus = ActivityStatus.Error, ImageCount = 4 };
        loaded.Batches.Clear();
        loaded.Batches.Add(again);
        pm.SyncAll(pm.ManagedProjects);

        Assert.Same(listed, pm.AllBatches.Single());
        Assert.Equal("scan 2", listed.Name);
        Assert.True(listed.IsOnError);
        Assert.Equal(4, (int)listed.ImageCount);
    }
}
