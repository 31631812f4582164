/*
 * Each test starts a station for a new user against a repository and a cache below its own root.
 * It then exports a project named Invoices into the service and opens it. Dispose closes the
 * project and restores the repository path, cache and current user saved in the fields. Scan
 * builds a batch tree in memory. CheckIn registers the batch, runs the check-in task and ends it,
 * which the check-out and lock tests need before they start. Results are checked as files in the
 * project's Batches folder and through GetManagedBatch.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using IDRSNET;
using IPSxCore;
using IPSxServiceApi;
using Xunit;

// Batch check-in and check-out through the facade on the local service over a repository below the temp folder: a scanned
// batch (two documents of two pages, fields, images in memory) lands in the repository as <batch>.idx/.dat, its folder of
// images and its .stat, and is read back by a check-out; a cancelled check-in changes nothing; another user's lock refuses it.
[Collection("ManagedProjectFacade")]
public class BatchCheckInTests : IDisposable
{
    readonly string _root = Path.Combine(Path.GetTempPath(), "ipsx-checkin-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// The static values the constructor replaces, kept so Dispose can put them back for the other
    /// tests of the collection.
    /// </summary>
    readonly string _oldRepository = SystemVariables.DefaultRepositoryPath;
    readonly object _oldCache = SystemVariables.CacheDirectory;
    readonly User _oldUser = ProjectManager.CurrentUser;
    readonly User _anna = new User(Guid.NewGuid(), "anna", Group.AllUserId);
    readonly ManagedProject _project;

    public BatchCheckInTests()
    {
        SystemVariables.DefaultRepositoryPath = Path.Combine(_root, "Repository");
        SystemVariables.CacheDirectory = Path.Combine(_root, "Cache");
        Directory.CreateDirectory(ProjectManager.LocalRepositoryPath);
        // Starts the station as the user in the field above; that user owns the locks this class
        // takes.
        ManagedProjectFacadeTests.StartStation(_anna);

        string dir = Path.Combine(SystemVariables.GetDataDir(), "Projects", "Invoices");
        Directory.CreateDirectory(dir);
        // A minimal project.ipsx in a folder named after the display name passed to
        // ExportToService below.
        File.WriteAllText(Path.Combine(dir, "project.ipsx"), "<Project version=\"7\" />");
        _project = ManagedProjectServiceFacade.ExportToService(new Project { DisplayName = "Invoices" }, null);
        Assert.True(ManagedProjectServiceFacade.OpenProject(_project.Id, "Invoices"));
    }

    public void Dispose()
    {
        ManagedProjectServiceFacade.CloseProject();
        SystemVariables.DefaultRepositoryPath = _oldRepository;
        SystemVariables.CacheDirectory = _oldCache;
        ProjectManager.CurrentUser = _oldUser;
        try { Directory.Delete(_root, true); } catch (IOException) { }
    }

    string Batches { get { return Path.Combine(ProjectManager.LocalRepositoryPath, "Batches", _project.Id.ToString()); } }

    static Node Add(Node parent, Node child) { child.Parent = parent; parent.Children.Add(child); return child; }

    static Field TextField(string name, object value) { return new Field(new FieldDescriptor(name), value); }

    // A batch as the station scans it: its scanning folder, documents with fields, pages with a field and an image each.
    Node Scan(string name)
    {
        // The batch's scanning folder is under the test root; the check-in test asserts that it is
        // gone afterwards.
        var batch = new Node(ItemType.Batch, name, new Folder());
        ((Item)batch.Item).ScanningContext = new ScanningContext { DirectoryName = Path.Combine(_root, "Scan", name) };
        batch.Fields.Add(TextField("Branch", "12 March"));
        for (int d = 1; d <= 2; d++)
        {
            var doc = Add(batch, new Node(ItemType.Document, "Invoice " + d, new Folder()));
            // Document d gets the amount 100.5 × d and day d of the month as its due date, so
            // document 2 reads back as 201.0 and day 2.
            doc.Fields.Add(new Field(new FieldDescriptor("Amount", new FieldType(BaseType.TypeDecimal), null), 100.5m * d));
            doc.Fields.Add(new Field(new FieldDescriptor("Due", new FieldType(BaseType.TypeDate), null), new DateTime(2024, 3, d)));
            for (int p = 1; p <= 2; p++)
            {
                var page = Add(doc, new Node(ItemType.Page, "Page " + p, new Page()));
                page.Fields.Add(TextField("VerifyComment", d + "." + p));
                // Each page gets a 40 by 30 bitmap in its own colour, held in memory; the four
                // pages make the four image files.
                var bmp = new Bitmap(40, 30);
                using (var g = Graphics.FromImage(bmp)) g.Clear(Color.FromArgb(40 * d, 60 * p, 90));
                Add(page, new Node(ItemType.Child, "front", new IPSxCore.Image(new CImage(Idrs.Instance, bmp))));
            }
        }
        return batch;
    }

    Node CheckIn(Node batch)
    {
        ManagedProjectServiceFacade.UpdateManagedProjectBatch(batch);     // registered, its capture completed
        // BatchCheckIn returns a task that has not started. The caller starts it and waits, which
        // also lets the cancel test cancel it before it starts.
        var task = ManagedProjectServiceFacade.BatchCheckIn(batch);
        task.Start();
        task.Wait();
        // EndBatchCheckIn is given the managed batch as read back after the task.
        ManagedProjectServiceFacade.EndBatchCheckIn(ManagedProjectServiceFacade.GetManagedBatch(((Item)batch.Item).Guid));
        return batch;
    }

    static Guid Id(Node node) { return ((Item)node.Item).Guid; }

    [Fact]
    public void ScannedBatchIsCheckedInIntoTheRepository()
    {
        Node batch = CheckIn(Scan("Batch 1"));
        Guid id = Id(batch);

        // Four image files, one per page, in the batch's folder.
        string[] images = Directory.GetFiles(Path.Combine(Batches, id.ToString()));
        Assert.Equal(4, images.Length);
        // The .stat file holds the total size of .idx, .dat and the images, a semicolon and the
        // image count, for example "<size>;4".
        long size = new FileInfo(Path.Combine(Batches, id + ".idx")).Length + new FileInfo(Path.Combine(Batches, id + ".dat")).Length
            + images.Sum(f => new FileInfo(f).Length);
        Assert.Equal(size + ";4", File.ReadAllText(Path.Combine(Batches, id + ".stat")));
        Assert.True(File.Exists(Path.Combine(Batches, id + ".cs.complete")));
        Assert.True(File.Exists(Path.Combine(Batches, id + ".ac.capture.completed.1")));
        Assert.False(Directory.Exists(Path.Combine(_root, "Scan", "Batch 1")));      // the station's copy is gone
        ManagedBatch read = ManagedProjectServiceFacade.GetManagedBatch(id);
        Assert.True(read.CheckedIn);
        Assert.Equal(4, (int)read.ImageCount);
        Assert.Equal(size, (long)read.Size);
    }

    [Fact]
    public void CheckedInBatchIsCheckedOutWithItsTreeFieldsAndImages()
    {
        Guid id = Id(CheckIn(Scan("Batch 1")));
        var root = new Node("Master");

        // Checks the batch out into a new root node as the current user; this task too must be
        // started before Wait.
        var task = ManagedProjectServiceFacade.LocalService.BatchCheckOut(ManagedProjectServiceFacade.ManagedProject.Id, ManagedProjectServiceFacade.GetManagedBatch(id), root);
        task.Start();
        task.Wait();

        Node batch = Assert.Single(root.Children);
        Assert.True(batch.IsLocked && batch.IsCheckedIn);
        Assert.True(ManagedProjectServiceFacade.CanUnlockBatch(id));                  // the lock is anna's
        Assert.Equal(new[] { "Invoice 1", "Invoice 2" }, batch.Children.Select(d => d.Name));
        Assert.Equal("12 March", batch.Fields.Single().Value);
        Node doc = batch.Children[1];
        Assert.Equal(new object[] { 201.0m, new DateTime(2024, 3, 2) }, doc.Fields.Select(f => f.Value));
        Node page = doc.Children[1];
        Assert.Equal("2.2", page.Fields.Single().Value);
        var image = (IPSxCore.Image)page.Children.Single().Item;
        // The checked-out image is a copy under the cache directory, in a folder named by the
        // batch id, with the same bytes as the repository file.
        Assert.Equal(Path.Combine((string)SystemVariables.CacheDirectory, id.ToString(), image.FileName), image.PathOnDisk);
        Assert.Equal(File.ReadAllBytes(Path.Combine(Batches, id.ToString(), image.FileName)), File.ReadAllBytes(image.PathOnDisk));
        using (var bmp = new Bitmap(image.PathOnDisk)) Assert.Equal(40, bmp.Width);
    }

    [Fact]
    public void CancelledCheckInLeavesTheRepositoryAsItWas()
    {
        Node batch = Scan("Batch 1");
        Guid id = Id(batch);
        ManagedProjectServiceFacade.UpdateManagedProjectBatch(batch);
        // A snapshot of the Batches folder after registration, compared again after the cancel.
        string[] before = Directory.GetFileSystemEntries(Batches);

        var task = ManagedProjectServiceFacade.BatchCheckIn(batch);
        // Cancelling before Start leaves the task canceled, and the repository keeps its empty
        // state marker.
        ManagedProjectServiceFacade.CancelBatchCheckIn();

        Assert.True(task.IsCanceled);
        Assert.Equal(before, Directory.GetFileSystemEntries(Batches));
        Assert.True(File.Exists(Path.Combine(Batches, id + ".cs.empty")));
        Assert.False(ManagedProjectServiceFacade.GetManagedBatch(id).CheckedIn);

        ManagedProjectServiceFacade.EndBatchCheckIn(null);                          // a new check-in runs again
        task = ManagedProjectServiceFacade.BatchCheckIn(batch);
        task.Start();
        task.Wait();
        Assert.True(File.Exists(Path.Combine(Batches, id + ".cs.complete")));
    }

    [Fact]
    public void BatchCheckedOutByAnotherUserIsRefused()
    {
        Guid id = Id(CheckIn(Scan("Batch 1")));
        ManagedBatch managed = ManagedProjectServiceFacade.GetManagedBatch(id);
        // Locks the batch for the station's user, so the second service's check-out below has to
        // fail.
        Assert.True(ManagedProjectServiceFacade.TryLockBatch(managed));              // anna works on it
        var bert = new ManagedProjectLocalService(new User(Guid.NewGuid(), "bert", Group.AllUserId));
        var root = new Node("Master");

        var task = bert.BatchCheckOut(_project.Id, managed, root);
        task.Start();
        // The refusal is raised inside the task, so Wait wraps the UserException in an
        // AggregateException.
        var refused = Assert.Throws<AggregateException>(() => task.Wait());

        Assert.IsType<UserException>(refused.InnerException);
        Assert.Equal("This batch is being processed in another application", refused.InnerException.Message);
        // Nothing is added to the root, and no index file is copied to the cache.
        Assert.Empty(root.Children);
        Assert.False(File.Exists(Path.Combine((string)SystemVariables.CacheDirectory, id + ".idx")));
    }
}
