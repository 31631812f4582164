/*
 * Tests ProjectManager's administration of a local repository placed below the temp folder. The
 * constructor swaps the process-wide repository path and service settings, and Dispose restores
 * them along with the signed-in user and the global permission set. Load builds a new
 * ProjectManager each time, so a second Load shows only what the first one wrote to the
 * repository. SaveProject creates a project with the default flow and gives capture and validation
 * to the groups passed in. The tests cover saving users, groups and permissions, which projects
 * and batches a user sees, settings, unpacking a zip, error texts and statistics.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// The repository path, the signed-in user and its permissions are the process's, as in the program: these tests run alone.
[CollectionDefinition("RepositoryAdministration", DisableParallelization = true)]
public class RepositoryAdministrationCollection { }

// Administration of a repository folder below the temp folder: users, groups and permissions saved and loaded again,
// the projects a user may see, error texts, and the statistics taken from the batches' signal files.
[Collection("RepositoryAdministration")]
public class RepositoryAdministrationTests : IDisposable
{
    readonly string _root = Path.Combine(Path.GetTempPath(), "ipsx-admin-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// Field initializers run before the constructor body, so these capture the values the
    /// constructor and the tests are about to replace.
    /// </summary>
    readonly string _oldRepository = SystemVariables.DefaultRepositoryPath;
    readonly User _oldUser = ProjectManager.CurrentUser;
    readonly ManagedProjectServiceSettings _oldSettings = ManagedProjectServiceSettings.Settings;

    public RepositoryAdministrationTests()
    {
        // Set first, because LocalRepositoryPath on the next line is read after this value is in
        // place.
        SystemVariables.DefaultRepositoryPath = _root;
        Directory.CreateDirectory(ProjectManager.LocalRepositoryPath);
        // Fresh default settings for each test; the old object is put back in Dispose.
        ManagedProjectServiceSettings.Settings = new ManagedProjectServiceSettings();   // a local repository, no project server
    }

    public void Dispose()
    {
        SystemVariables.DefaultRepositoryPath = _oldRepository;
        ProjectManager.CurrentUser = _oldUser;
        ManagedProjectServiceSettings.Settings = _oldSettings;
        // The permission set is process-wide and one test fills it, so it is cleared for the tests
        // that follow.
        SecurityManager.Permissions.Clear();
        try { Directory.Delete(_root, true); } catch (IOException) { }
    }

    static ProjectManager Load()
    {
        // Each call reads the repository again, with a new AccessControl.
        return ProjectManager.Load(ProjectManager.LocalRepositoryPath, new AccessControl(), false);
    }

    // A project with the default flow, capture and validation given to the groups named.
    static ManagedProject SaveProject(ProjectManager pm, string name, Guid capture, Guid validation)
    {
        var project = new ManagedProject { Id = Guid.NewGuid(), Name = name };
        // Init(null) creates the default activities, which GetActivity then finds by the names
        // "Capture" and "Validation"; other tests also use the project's Exportation.
        project.Activities.Init(null);
        project.Activities.GetActivity("Capture").AuthorizedGroup = capture;
        project.Activities.GetActivity("Validation").AuthorizedGroup = validation;
        // Written to the repository, so a later LoadManagedProjects finds the project.
        pm.SaveProject(project);
        return project;
    }

    [Fact]
    public void UsersGroupsAndPermissionsAreSavedAndLoadedAgain()
    {
        var pm = Load();
        pm.AddPermission("Administrate", "manages the repository");
        var administrate = pm.Permissions.Single();
        // The group carries the permission's Id, so its members get "Administrate" through the
        // group.
        var scanners = pm.AddGroup("Scanners", "scanning staff", new ObservableCollection<Guid> { administrate.Id });
        var anna = pm.AddUser("anna", "secret", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
        // Adding the user to the group also puts the user's id in the group's Members.
        pm.AddUserToGroup(scanners, anna);
        Assert.Contains(anna.Id, scanners.Members);
        var project = SaveProject(pm, "Invoices", scanners.Id, Group.SupervisorsId);

        // What the Project Manager's Save does: changed users and groups, then the permissions.
        Assert.True(pm.Users.HasChangesDeep());
        // Users and groups first, then the permissions; after both, no changes are pending.
        pm.SaveAccessControlChanges();
        pm.SavePermissions(pm.RepositoryPath);
        Assert.False(pm.Users.HasChangesDeep());
        Assert.False(pm.Groups.HasChangesDeep());

        // A new manager reads only what was saved, so the user's password and group membership
        // come from disk.
        var again = Load();
        var loaded = again.FindUser("anna");
        Assert.NotNull(loaded);
        Assert.Equal(anna.Id, loaded.Id);
        Assert.Equal("secret", loaded.Password);
        Assert.Equal(new[] { anna.Id }, again.FindGroupMembers(scanners.Id));
        Assert.Contains(anna.Id, again.FindGroup(scanners.Id).Members);
        Assert.Equal(new[] { "Administrate" }, again.GetUserPermissions(loaded));
        Assert.Equal(new[] { administrate.Id }, again.FindUserPermissions(anna.Id));

        // Projects have to be loaded before GetRoles. The roles are those of CurrentUser: the user
        // is in Scanners, so gets Capture, and validation still belongs to the supervisors.
        again.LoadManagedProjects(true);
        ProjectManager.CurrentUser = loaded;
        Assert.Equal(new[] { Role.Capture }, again.GetRoles(project.Id).ToArray());

        // Validation given to the group at another station: the activities are read again from the repository.
        project.Activities.GetActivity("Validation").AuthorizedGroup = scanners.Id;
        // Saved through the first manager, while the second still holds the activities it loaded;
        // LoadActivities reads them again for this project, and GetRoles then lists Validation
        // too.
        pm.SaveProject(project);
        again.LoadActivities(project.Id);
        Assert.Equal(new[] { Role.Capture, Role.Validation }, again.GetRoles(project.Id).ToArray());
    }

    [Fact]
    public void ProjectIsLoadedAgainWithItsAutoCheckout()
    {
        var pm = Load();
        var project = SaveProject(pm, "Invoices", Group.AllUserId, Group.SupervisorsId);
        // Changed after the first save and saved again, so the reloaded project has to show the
        // second save.
        project.AutoCheckout = true;
        pm.SaveProject(project);
        var again = Load();
        again.LoadManagedProjects(false);
        Assert.True(again.FindProject(project.Id).AutoCheckout);
    }

    // A project whose activities belong to a group is listed for its members and for an administrator
    // (a permission given through a group), and refused to anyone else; so are its batches, activity by activity.
    [Fact]
    public void ProjectIsListedOnlyForItsGroupsMembersAndAdministrators()
    {
        var pm = Load();
        pm.AddPermission("Administrate", "manages the repository");
        var admins = pm.AddGroup("Admins", "", new ObservableCollection<Guid> { pm.Permissions.Single().Id });
        var scanners = pm.AddGroup("Scanners", "", new ObservableCollection<Guid>());
        var anna = pm.AddUser("anna", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId, scanners.Id });
        var bob = pm.AddUser("bob", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
        var carl = pm.AddUser("carl", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId, admins.Id });
        var project = SaveProject(pm, "Invoices", scanners.Id, Group.SupervisorsId);
        pm.LoadManagedProjects(false);
        var loaded = pm.FindProject(project.Id);
        // One ready batch in each activity, so each user's view shows which activities count.
        var toCapture = new ManagedBatch { Id = Guid.NewGuid(), Name = "scan", CurrentActivity = loaded.Capture, CurrentActivityStatus = ActivityStatus.Ready };
        var toValidate = new ManagedBatch { Id = Guid.NewGuid(), Name = "check", CurrentActivity = loaded.Validation, CurrentActivityStatus = ActivityStatus.Ready };
        loaded.Batches.Add(toCapture);
        loaded.Batches.Add(toValidate);

        // A user who is only in all-users has no role and no permission, so syncing lists no
        // project.
        ProjectManager.CurrentUser = bob;
        Assert.Empty(pm.GetRoles(project.Id));
        pm.SyncAll(pm.ManagedProjects);
        Assert.Empty(pm.AllProjects);

        ProjectManager.CurrentUser = carl;
        // The admin group's permission placed in the global set lets this user see the project and
        // both batches without any role.
        SecurityManager.Permissions.UnionWith(pm.GetUserPermissions(carl));
        pm.SyncAll(pm.ManagedProjects);
        Assert.Equal(project.Id, pm.AllProjects.Single().Id);
        Assert.Equal(2, pm.AllBatches.Count);

        // Once the global set is cleared the same user sees nothing again, so visibility goes by
        // the global set and not by group membership alone.
        SecurityManager.Permissions.Clear();
        pm.SyncAll(pm.ManagedProjects);
        Assert.Empty(pm.AllProjects);

        // A Scanners member has the capture role only, so the project is listed with just the
        // batch waiting for capture.
        ProjectManager.CurrentUser = anna;
        Assert.Equal(new[] { Role.Capture }, pm.GetRoles(project.Id).ToArray());
        pm.SyncAll(pm.ManagedProjects);
        Assert.Equal("Invoices", pm.AllProjects.Single().Name);
        Assert.Equal(toCapture.Id, pm.AllBatches.Single().Id);
    }

    [Fact]
    public void UsersProjectBatchesAreThoseOfTheirGroups()
    {
        var pm = Load();
        var scanners = pm.AddGroup("Scanners", "", new ObservableCollection<Guid>());
        var anna = pm.AddUser("anna", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
        var bob = pm.AddUser("bob", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
        pm.AddUserToGroup(scanners, anna);
        // Both activities go to Scanners, so only its member gets the batch; the user in all-users
        // alone gets none.
        var project = SaveProject(pm, "Invoices", scanners.Id, scanners.Id);
        pm.LoadManagedProjects(false);
        var loaded = pm.FindProject(project.Id);
        var scan = new ManagedBatch { Id = Guid.NewGuid(), Name = "scan", CurrentActivity = loaded.Capture, CurrentActivityStatus = ActivityStatus.Ready };
        loaded.Batches.Add(scan);

        Assert.Same(scan, pm.FindUserManagedProjectBatches(anna.Id, project.Id).Single());
        Assert.Empty(pm.FindUserManagedProjectBatches(bob.Id, project.Id));
    }

    // The default flow: capture and validation for all users, exportation for the service.
    [Fact]
    public void UsersProjectBatchesIncludeThoseForAllUsers()
    {
        var pm = Load();
        var bob = pm.AddUser("bob", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });
        var project = SaveProject(pm, "Invoices", Group.AllUserId, Group.AllUserId);
        pm.LoadManagedProjects(false);
        var loaded = pm.FindProject(project.Id);
        // Of the two batches, only the one in capture is returned; the one in exportation belongs
        // to the service, not to a user.
        loaded.Batches.Add(new ManagedBatch { Id = Guid.NewGuid(), Name = "out", CurrentActivity = loaded.Exportation });
        loaded.Batches.Add(new ManagedBatch { Id = Guid.NewGuid(), Name = "scan", CurrentActivity = loaded.Capture });

        Assert.Equal("scan", pm.FindUserManagedProjectBatches(bob.Id, project.Id).Single().Name);
    }

    // The repository's settings: values out of range keep their defaults, the mail settings are kept on saving.
    [Fact]
    public void LocalSettingsAreReadAndSavedWithTheConfiguration()
    {
        // serverDelay="0" is out of range, so ServerDelay keeps its default of 1000, while port
        // 8095, three tasks and error mail are read as given.
        File.WriteAllText(Path.Combine(ProjectManager.LocalRepositoryPath, "settings.xml"),
            "<Settings useDb=\"False\" serverPort=\"8095\" serverDelay=\"0\" serverTasks=\"3\" emailOnError=\"True\">" +
            "<EmailService host=\"127.0.0.1\" to=\"ops@example.org\"/></Settings>");
        var pm = Load();
        Assert.Equal(8095, pm.ServerPort);
        Assert.Equal(1000, pm.ServerDelay);
        Assert.Equal(3, pm.ServerTasks);
        Assert.True(pm.EmailOnError);
        pm.AddUser("anna", "", default(UserStatus), new ObservableCollection<Guid> { Group.AllUserId });

        // Saving the configuration also writes the user added after loading, and keeps the
        // EmailService settings read from the file.
        pm.SaveConfiguration(null);

        var again = Load();
        Assert.Equal(8095, again.ServerPort);
        Assert.True(again.EmailOnError);
        Assert.Equal("ops@example.org", again.EmailService.Settings["to"]);
        Assert.NotNull(again.FindUser("anna"));
        Assert.False(again.Users.HasChangesDeep());
    }

    // Managed projects handed over as a zip (as the server's listing) are unpacked into the repository; no zip, nothing.
    [Fact]
    public void ManagedProjectsZipIsUnpackedIntoTheRepository()
    {
        // A second repository under the same root, whose projects folder is zipped without a base
        // folder.
        var source = ProjectManager.Load(Path.Combine(_root, "Source"), new AccessControl(), false);
        var project = SaveProject(source, "Invoices", Group.AllUserId, Group.AllUserId);
        string zip = Path.Combine(_root, "projects.zip");
        System.IO.Compression.ZipFile.CreateFromDirectory(source.ProjectsPath, zip);

        var pm = Load();
        // A zip that does not exist unpacks nothing and does not even create the projects folder.
        pm.UnzipManagedProjects(Path.Combine(_root, "none.zip"), pm.ProjectsPath);
        Assert.False(Directory.Exists(pm.ProjectsPath));
        pm.UnzipManagedProjects(zip, pm.ProjectsPath);
        pm.LoadManagedProjects(false);
        Assert.Equal("Invoices", pm.FindProject(project.Id).Name);
    }

    // A project's error file holds "key|extra|argument"; the key is a text of the string table or stays as it is.
    [Fact]
    public void ProjectErrorIsTranslated()
    {
        var pm = Load();
        var project = SaveProject(pm, "Invoices", Group.AllUserId, Group.AllUserId);
        // Only the first line counts: key BatchDownloadError, extra "disk full", argument
        // "Invoices 1", which is filled into the text with the extra in parentheses.
        File.WriteAllText(Path.Combine(pm.ProjectsPath, project.Id + ".error"), "BatchDownloadError|disk full|Invoices 1\nsecond line");
        pm.LoadManagedProjects(false);
        Assert.Equal("An error occurred while downloading batch 'Invoices 1'. (disk full)", pm.FindProject(project.Id).ErrorMessage);

        // An unknown key stays as it is, followed by the extra; the argument "5" is not used.
        Assert.Equal("NoSuchKey (disk full)", ProjectManager.TranslateErrorMessage("NoSuchKey|disk full|5"));
        // With no argument, the text keeps its {0} placeholder.
        Assert.Equal("An error occurred while downloading batch '{0}'. (disk full)", ProjectManager.TranslateErrorMessage("BatchDownloadError|disk full"));
        // A text wanting more arguments than the line gives is left unformatted.
        Assert.Equal("Batch (Title: \"{0}\", Documents: {1}, Date of creation: {2})", ProjectManager.TranslateErrorMessage("BatchShortInfo||Invoices 1"));
    }

    [Fact]
    public void StatisticsAreTakenFromTheBatchesWrittenAndReset()
    {
        var pm = Load();
        var project = SaveProject(pm, "Invoices", Group.AllUserId, Group.AllUserId);
        // Signal files as the batches leave them: one waiting for validation (on hold), one waiting but locked by
        // its validator, one waiting for capture.
        string batches = Path.Combine(ProjectManager.LocalRepositoryPath, "Batches", project.Id.ToString());
        Directory.CreateDirectory(batches);
        Guid onHold = Guid.NewGuid(), locked = Guid.NewGuid(), capture = Guid.NewGuid();
        // Three batches, each with an .ipmx file: one validation-ready batch with no lock, one
        // with a .lock file, and one ready for capture.
        foreach (var name in new[] { onHold + ".ipmx", onHold + ".ac.validation.ready.2", onHold + ".cs.complete",
                                     locked + ".ipmx", locked + ".ac.validation.ready.2", locked + ".cs.complete", locked + ".lock",
                                     capture + ".ipmx", capture + ".ac.capture.ready.1", capture + ".cs.complete" })
            File.WriteAllText(Path.Combine(batches, name), "");

        pm.LoadManagedProjects(false);
        // One snapshot for each of the three batches.
        Assert.Equal(3, pm.GetBatchSnapshots(project.Id).Length);
        pm.UpdateAllBatches(pm.ManagedProjects);
        // The first update finds new counts and returns true; the second finds nothing changed and
        // returns false.
        Assert.True(pm.UpdateCounters(pm.ManagedProjects));
        Assert.False(pm.UpdateCounters(pm.ManagedProjects));
        // Only the unlocked batch waiting for validation counts as on hold; the locked one and the
        // one waiting for capture do not. Both arguments give 1 here.
        Assert.Equal(1, pm.GetBatchCounter(false)[BatchStatus.OnHold]);
        Assert.Equal(1, pm.GetBatchCounter(true)[BatchStatus.OnHold]);
        // Committed, so that a later Load finds the on-hold count of 1 again.
        pm.CommitProjectStats(project.Id);

        // The statistics go to Temp/Stats in the repository, in a file named by eight digits, an
        // underscore and six digits, with no extension.
        var file = pm.WriteStatistics(null);
        Assert.Equal(Path.Combine(pm.RepositoryPath, "Temp", "Stats"), Path.GetDirectoryName(file));
        Assert.Matches(@"^\d{8}_\d{6}$", Path.GetFileName(file));
        var xml = XDocument.Load(file).Root;
        Assert.Equal("Invoices", (string)xml.Element("Projects").Element("Project").Attribute("name"));
        Assert.Equal("1", (string)xml.Element("Projects").Element("Project").Element("Total").Attribute("OnHold"));
        // The repository total equals the only project's count of 1.
        Assert.Equal("1", (string)xml.Element("Total").Attribute("OnHold"));

        // The committed statistics come back with the project; a reset is committed too.
        var again = Load();
        again.LoadManagedProjects(false);
        Assert.Equal(1, again.FindProject(project.Id).BatchOnHold);
        // The reset is committed as well, so the next Load reads 0.
        again.ResetProjectStats(project.Id);
        var reset = Load();
        reset.LoadManagedProjects(false);
        Assert.Equal(0, reset.FindProject(project.Id).BatchOnHold);
    }
}
