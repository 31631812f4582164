/*
 * Drives the static ManagedProjectServiceFacade over a local service whose repository is a folder
 * under the temp path. The tests cover exporting a designed project into the repository with
 * versions, opening and loading it, project and batch locks between two users, batch creation,
 * activity moves and deletion, counters and trace log lines. The repository path, the current user
 * and the facade's service are process-wide statics. So the constructor sets the repository first
 * and then starts the station for the first user, and Dispose closes the open project, turns
 * versioning off, restores the previous path and user, and removes the folder. Each test exports a
 * designed project and opens it, because the other facade calls act on the opened project.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// The repository's static state (repository path, current user, the facade's local service) is the process's, as in the
// program: these tests run alone.
[CollectionDefinition("ManagedProjectFacade", DisableParallelization = true)]
public class ManagedProjectFacadeCollection { }

// The managed-project facade on the local service over a repository folder below the temp folder: a designed project
// saved into the repository (with versions), opened, locked and loaded; a batch created, locked, moved on, deleted;
// counters and log lines.
[Collection("ManagedProjectFacade")]
public class ManagedProjectFacadeTests : IDisposable
{
    /// <summary>
    /// Unique for each instance, so tests don't see each other's repository.
    /// </summary>
    readonly string _root = Path.Combine(Path.GetTempPath(), "ipsx-facade-" + Guid.NewGuid().ToString("N"));
    readonly string _oldRepository = SystemVariables.DefaultRepositoryPath;
    readonly User _oldUser = ProjectManager.CurrentUser;
    /// <summary>
    /// Two users, both in the all-users group. The lock tests give the second one its own local
    /// service so it acts as another station.
    /// </summary>
    readonly User _anna = new User(Guid.NewGuid(), "anna", Group.AllUserId);
    readonly User _bert = new User(Guid.NewGuid(), "bert", Group.AllUserId);
    /// <summary>
    /// One fixed date is written both into the project XML and onto the Project object, so the
    /// cached definition's date can match the managed project's.
    /// </summary>
    static readonly DateTime Modified = new DateTime(2024, 3, 1, 10, 30, 0, DateTimeKind.Utc);

    public ManagedProjectFacadeTests()
    {
        // What the program's start does before the facade is used: repository and user first.
        SystemVariables.DefaultRepositoryPath = Path.Combine(_root, "Repository");
        Directory.CreateDirectory(ProjectManager.LocalRepositoryPath);
        ManagedProjectFacadeTests.StartStation(_anna);
    }

    /// <summary>The station's start for the user: its local service is made for that user (the facade makes it once, so the
    /// test puts its own in place), with the repository set before.</summary>
    internal static void StartStation(User user)
    {
        ProjectManager.CurrentUser = user;
        // Closing first leaves no project open from an earlier user.
        ManagedProjectServiceFacade.CloseProject();
        // The local service is switched off, replaced through reflection by one built for this
        // user, and switched on again, so the facade uses it instead of the one it made earlier.
        ManagedProjectServiceFacade.SetLocalService(false);
        typeof(ManagedProjectServiceFacade).GetProperty("LocalService").SetValue(null, new ManagedProjectLocalService(user));
        ManagedProjectServiceFacade.SetLocalService(true);
    }

    public void Dispose()
    {
        ManagedProjectServiceFacade.CloseProject();
        ManagedProjectServiceFacade.Versionning = false;
        SystemVariables.DefaultRepositoryPath = _oldRepository;
        ProjectManager.CurrentUser = _oldUser;
        try { Directory.Delete(_root, true); } catch (IOException) { }
    }

    /// <summary>
    /// The designer's own folder for a project under the data directory, separate from the
    /// repository's Projects folder.
    /// </summary>
    string ProjectFolder(string name) { return Path.Combine(SystemVariables.GetDataDir(), "Projects", name); }

    static string ProjectXml(DateTime modified, string description)
    {
        // The round-trip "o" format carries the full date. The load test shifts this date to make
        // the cache stale.
        return "<Project version=\"7\" modifiedon=\"" + modified.ToString("o") + "\"><Description>" + description + "</Description></Project>";
    }

    // A designed project as the designer leaves it in <data>/Projects/<name>.
    Project Design(string name)
    {
        string dir = ProjectFolder(name);
        Directory.CreateDirectory(Path.Combine(dir, "Scripts"));
        File.WriteAllText(Path.Combine(dir, "project.ipsx"), ProjectXml(Modified, "first"));
        File.WriteAllText(Path.Combine(dir, "Scripts", "naming.cs"), "// naming");
        // Counters sit next to the definition but must not be copied into a version.
        File.WriteAllText(Path.Combine(dir, "counters"), "stays local");
        var project = new Project { DisplayName = name, Description = "Supplier invoices", CreationDateTime = Modified, ModificationDateTime = Modified };
        // ScriptTypes is set through dynamic binding when it is null, so the export has a
        // collection to work with.
        dynamic p = project;
        if (p.ScriptTypes == null) p.ScriptTypes = new ScriptTypeCollection();
        return project;
    }

    string RepositoryProjects { get { return Path.Combine(ProjectManager.LocalRepositoryPath, "Projects"); } }

    [Fact]
    public void DesignedProjectIsSavedIntoTheRepositoryWithANewVersionEachTime()
    {
        // With versioning on, each export adds an .ipmx file and a folder, both named by the new
        // version id, under the project's Versions folder.
        ManagedProjectServiceFacade.Versionning = true;
        var project = Design("Invoices");

        // With null as the existing project, the export creates a new managed project and copies
        // the design folder into its first version.
        ManagedProject created = ManagedProjectServiceFacade.ExportToService(project, null);

        string first = created.LastVersion.Id.ToString();
        string versionFolder = Path.Combine(RepositoryProjects, created.Id.ToString(), "Versions", first);
        Assert.True(File.Exists(Path.Combine(RepositoryProjects, created.Id + ".ipmx")));
        Assert.True(File.Exists(Path.Combine(RepositoryProjects, created.Id.ToString(), "Versions", first + ".ipmx")));
        Assert.Equal(ProjectXml(Modified, "first"), File.ReadAllText(Path.Combine(versionFolder, "project.ipsx")));
        Assert.True(File.Exists(Path.Combine(versionFolder, "Scripts", "naming.cs")));
        Assert.False(File.Exists(Path.Combine(versionFolder, "counters")));         // counters are not part of the definition
        Assert.False(ManagedProjectServiceFacade.CanUnlockProject(created.Id));     // the export's lock is given back

        // Saved again: a second version holds the changed definition, the first keeps its own.
        File.WriteAllText(Path.Combine(ProjectFolder("Invoices"), "project.ipsx"), ProjectXml(Modified, "second"));
        // Passing the created managed project exports into it instead of creating another one.
        ManagedProjectServiceFacade.ExportToService(project, created);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));
        VersionCollection versions = ManagedProjectServiceFacade.GetVersions();
        Assert.Equal(2, versions.Count);
        Assert.Equal(ProjectXml(Modified, "first"), File.ReadAllText(Path.Combine(versionFolder, "project.ipsx")));
        // versions.Max() is taken as the newest version, whose folder must hold the second
        // definition.
        Assert.Equal(ProjectXml(Modified, "second"), File.ReadAllText(Path.Combine(RepositoryProjects, created.Id.ToString(),
            "Versions", versions.Max().Id.ToString(), "project.ipsx")));
        Assert.Equal("Invoices", ManagedProjectServiceFacade.ManagedProject.Name);
        Assert.Equal("Supplier invoices", ManagedProjectServiceFacade.ManagedProject.Description);
    }

    [Fact]
    public void OpenedProjectIsLoadedFromItsCacheOrFromTheRepositoryAndClosed()
    {
        ManagedProject created = ManagedProjectServiceFacade.ExportToService(Design("Invoices"), null);

        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));
        Assert.Equal(created.Id, ManagedProjectServiceFacade.ManagedProject.Id);
        Assert.True(ManagedProjectServiceFacade.ProjectOpen);

        // The cached definition has the managed project's date: it is taken as it is.
        string cached = Path.Combine(ProjectFolder("Invoices"), "project.ipsx");
        // LoadProject returns a task that hasn't started. Here it is started with Start, and
        // further down it is run on this thread with RunSynchronously.
        var task = ManagedProjectServiceFacade.LoadProject();
        task.Start();
        Assert.Equal(cached, task.Result.FilePath);

        // Another date in the cache: the definition comes from the repository again.
        File.WriteAllText(cached, ProjectXml(Modified.AddDays(1), "edited elsewhere"));
        task = ManagedProjectServiceFacade.LoadProject();
        task.RunSynchronously();
        Assert.Equal(cached, task.Result.FilePath);
        Assert.Equal(ProjectXml(Modified, "first"), File.ReadAllText(cached));
        // Each load whose result was used is followed by EndLoadProject before the project is
        // closed.
        ManagedProjectServiceFacade.EndLoadProject();

        ManagedProjectServiceFacade.CloseProject();
        Assert.Null(ManagedProjectServiceFacade.ManagedProject);
        Assert.False(ManagedProjectServiceFacade.ProjectOpen);
    }

    [Fact]
    public void SavedDesignIsLoadedFromItsCacheAfterTheExport()
    {
        // Save marks the definition modified now; the export gives the managed project that date, so the copy is taken.
        string cached = Path.Combine(ProjectFolder("Orders"), "project.ipsx");
        var project = new Project { DisplayName = "Orders" };
        project.SaveAs(cached);
        ManagedProject created = ManagedProjectServiceFacade.ExportToService(project, null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Orders"));
        File.AppendAllText(cached, "<!-- kept -->");   // a copy from the repository would replace it

        var task = ManagedProjectServiceFacade.LoadProject();
        task.RunSynchronously();

        Assert.Equal(cached, task.Result.FilePath);
        Assert.EndsWith("<!-- kept -->", File.ReadAllText(cached));
        ManagedProjectServiceFacade.EndLoadProject();
    }

    [Fact]
    public void ProjectLockOfAnotherUserIsRespected()
    {
        ManagedProject created = ManagedProjectServiceFacade.ExportToService(Design("Invoices"), null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));      // shared lock of anna
        var bert = new ManagedProjectLocalService(_bert);
        // This is the facade's open instance, so the exclusive lock taken through the facade below
        // sets its Owner.
        ManagedProject project = ManagedProjectServiceFacade.ManagedProject;

        Assert.False(bert.TryLockProject(project, true));     // no exclusive lock beside anna's
        Assert.True(bert.TryLockProject(project, false));     // a shared one is given
        Assert.False(ManagedProjectServiceFacade.CanLockProject(created.Id, true));   // anna: bert shares it
        Assert.True(ManagedProjectServiceFacade.CanLockProject(created.Id, false));
        Assert.False(bert.TryUnlockProject(new ManagedProject { Id = Guid.NewGuid() })); // nothing of bert's there
        Assert.True(bert.TryUnlockProject(project));
        Assert.True(ManagedProjectServiceFacade.TryLockProject(project, true));   // anna alone: her lock turns exclusive
        Assert.False(bert.CanLockProject(created.Id, false));
        Assert.Same(_anna, project.Owner);
        ManagedProjectServiceFacade.CloseProject();
        // Closing the project releases the first user's lock entirely, so the other user can then
        // lock it exclusively.
        Assert.True(bert.CanLockProject(created.Id, true));
    }

    [Fact]
    public void BatchIsCreatedLockedMovedOnAndDeleted()
    {
        ManagedProject created = ManagedProjectServiceFacade.ExportToService(Design("Invoices"), null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));
        Guid id = Guid.NewGuid();
        // Batch state is kept per project under Batches in file names. There is the .ipmx
        // definition, an activity marker carrying activity, status and a trailing number that goes
        // from 0 to 1 when the batch moves on, and a .cs marker.
        string batches = Path.Combine(ProjectManager.LocalRepositoryPath, "Batches", created.Id.ToString());

        ManagedBatch batch = ManagedProjectServiceFacade.CreateManagedBatchSync("Batch 1", id);
        Assert.Equal("Capture", batch.CurrentActivity.Name);
        Assert.True(File.Exists(Path.Combine(batches, id + ".ipmx")));
        Assert.True(File.Exists(Path.Combine(batches, id + ".ac.capture.ready.0")));
        Assert.True(File.Exists(Path.Combine(batches, id + ".cs.empty")));
        Assert.Same(batch, ManagedProjectServiceFacade.CreateManagedBatchSync("Batch 1", id));   // registered once

        var bert = new ManagedProjectLocalService(_bert);
        Assert.True(ManagedProjectServiceFacade.TryLockBatch(batch));
        Assert.False(bert.TryLockBatch(created.Id, batch));
        Assert.False(bert.TryUnlockBatch(created.Id, batch));      // not his lock
        Assert.False(bert.CanLockBatch(id));
        Assert.True(ManagedProjectServiceFacade.CanUnlockBatch(id));

        // Completing Capture moves the batch to Validation with status Ready and records one
        // history entry holding the user, comment and status.
        ManagedProjectServiceFacade.UpdateActivity(batch, ActivityStatus.Completed, _anna.Id, "scanned", true);
        Assert.True(ManagedProjectServiceFacade.TryUnlockBatch(batch));
        Assert.True(bert.CanLockBatch(id));
        Assert.True(File.Exists(Path.Combine(batches, id + ".ac.validation.ready.1")));

        // Read back from the repository as a new object, not the instance returned by
        // CreateManagedBatchSync.
        ManagedBatch read = ManagedProjectServiceFacade.GetManagedBatch(id);
        Assert.NotSame(batch, read);
        Assert.Equal("Validation", read.CurrentActivity.Name);
        Assert.Equal(ActivityStatus.Ready, read.CurrentActivityStatus);
        HistoryLogEntry entry = Assert.Single((List<HistoryLogEntry>)read.HistoryLog);
        Assert.Equal("anna", (string)entry.UserName);
        Assert.Equal("scanned", (string)entry.Comment);
        Assert.Equal("Completed", (string)entry.Status);

        // Deleting removes every file whose name starts with the batch id and drops the batch from
        // the open project's list.
        ManagedProjectServiceFacade.BatchDeleteSync(id);
        Assert.Empty(Directory.GetFileSystemEntries(batches, id + "*"));
        Assert.DoesNotContain(ManagedProjectServiceFacade.ManagedProject.Batches, b => b.Id == id);
        Assert.Null(ManagedProjectServiceFacade.GetManagedBatch(id));
    }

    [Fact]
    public void CountersAreWrittenAndReadBackAndTheLogGetsItsLines()
    {
        ManagedProject created = ManagedProjectServiceFacade.ExportToService(Design("Invoices"), null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(created.Id, "Invoices"));

        // Writing Batch twice keeps only the last value, 13. An indexing type is written with its
        // name in brackets after the counter name.
        ManagedProjectServiceFacade.WriteCounter("Batch", 12);
        ManagedProjectServiceFacade.WriteCounter("Document[Invoice]", 5);
        ManagedProjectServiceFacade.WriteCounter("Batch", 13);
        string date;
        // The date comes back as today's local date in yyyy-MM-dd form, or null for a counter that
        // was never written.
        Assert.Equal(13, ManagedProjectServiceFacade.ReadCounter("Batch", out date, null));
        Assert.Equal(DateTime.Now.ToString("yyyy-MM-dd"), date);
        // The IndexingType overload reads Document[Invoice] and gets 5, while the null-type read
        // of plain Document gets 0.
        Assert.Equal(5, ManagedProjectServiceFacade.ReadCounter("Document", new IndexingType { Name = "Invoice" }));
        Assert.Equal(0, ManagedProjectServiceFacade.ReadCounter("Document", out date, null));   // never written
        Assert.Null(date);

        // Captures the trace output. It is removed in finally so the listener doesn't outlive the
        // test.
        var lines = new LinesListener();
        Trace.Listeners.Add(lines);
        try
        {
            ManagedBatch batch = ManagedProjectServiceFacade.CreateManagedBatchSync("Batch 7", Guid.NewGuid());
            ManagedProjectServiceFacade.Log("scan started", batch);
            ManagedProjectServiceFacade.Log("project opened", null);
        }
        finally { Trace.Listeners.Remove(lines); }
        Assert.Contains(lines.Lines, l => l.EndsWith("anna | Invoices | Batch 7 | Capture | Ready | scan started"));
        // Without a batch, the batch, activity and status columns stay empty between the
        // separators.
        Assert.Contains(lines.Lines, l => l.EndsWith("anna | Invoices |  |  |  | project opened"));
    }

    /// <summary>
    /// Both writes lock the list itself before adding, so concurrent trace calls can't corrupt it.
    /// </summary>
    class LinesListener : TraceListener
    {
        public readonly List<string> Lines = new List<string>();
        public override void Write(string message) { lock (Lines) Lines.Add(message); }
        public override void WriteLine(string message) { lock (Lines) Lines.Add(message); }
    }
}
