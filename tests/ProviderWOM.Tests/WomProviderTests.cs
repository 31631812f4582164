/*
 * Stores and reads projects through CManager, opened either on the WOM provider or on the FSCACHE
 * layer over WOM. The server is a folder made by WomServer.Prepare under each test's own temp
 * root, which Dispose deletes. The repository string selects a config space, optionally prefixed
 * with "::" by a client name or a "#"-id.
 */
using System;
using System.IO;
using Zendelor.Configuration.Framework;
using Zendelor.Configuration.XClassify;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class WomProviderTests : IDisposable
{
    readonly string _root = Path.Combine(Path.GetTempPath(), "xwom_" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        if (Directory.Exists(_root)) Directory.Delete(_root, true);
    }

    /// <summary>
    /// Opens the named provider with args as its options, then selects the repository root, such as
    /// "Main" or a client-prefixed root.
    /// </summary>
    static IStorageManager Open(string provider, string repository, params object[] args)
    {
        IStorageManager sm = new CManager();
        sm.OpenStorage(provider, args);
        sm.SetRepositoryRoot(repository);
        return sm;
    }

    /// <summary>
    /// A project is written as a header plus one item "a::b". ObjectClosedWithoutHeaderIsDropped
    /// shows that a project closed without a header is not kept.
    /// </summary>
    static void Store(IStorageManager sm, string name, string value)
    {
        object id = sm.CreateProject(name);
        sm.WriteHeader(id, new ObjectHeader());
        sm.WriteItem(id, "a::b", (object)value);
        sm.CloseProject(id);
    }

    [Fact]
    public void ObjectStoredInAConfigSpaceIsListedAndReadBack()
    {
        WomServer.Prepare(_root);
        using (IStorageManager sm = Open("WOM", "Main"))
        {
            Store(sm, "proj", "hello");
            Assert.Equal(new[] { "proj" }, sm.GetProjectList());
            object id = sm.OpenProject("proj");
            Assert.Equal("hello", sm.GetItemDataAsObject(id, "a::b"));
            sm.CloseProject(id);
        }
    }

    [Fact]
    public void ClientSeesOnlyItsOwnObjects()
    {
        WomServer.Prepare(_root, "ACME");
        // Objects stored under the client's name are not visible in the shared "Main" but are
        // found through "#1::Main". An unknown client name is refused with ArgumentException.
        using (IStorageManager acme = Open("WOM", "ACME::Main"))
            Store(acme, "proj", "x");
        using (IStorageManager shared = Open("WOM", "Main"))
            Assert.Empty(shared.GetProjectList());
        using (IStorageManager byId = Open("WOM", "#1::Main"))
            Assert.True(byId.ProjectExists("proj"));
        Assert.Throws<ArgumentException>(() => Open("WOM", "OTHER::Main"));
    }

    [Fact]
    public void UnknownConfigSpaceIsRejected()
    {
        WomServer.Prepare(_root);
        Assert.Throws<ArgumentException>(() => Open("WOM", "Nowhere"));
    }

    [Fact] // a removed object's data rows stay behind, so the id of its root row must not come back for the next object
    public void ObjectStoredAfterTheNewestWasPurgedKeepsOnlyItsOwnItems()
    {
        WomServer.Prepare(_root);
        using (IStorageManager sm = Open("WOM", "Main"))
        {
            Store(sm, "old", "first");
            sm.PurgeProject("old");
            Store(sm, "new", "second");
            object id = sm.OpenProject("new");
            // Reading "second" rather than "first" for a::b shows that the leftover rows of the
            // purged object were not picked up.
            Assert.Equal("second", sm.GetItemDataAsObject(id, "a::b"));
            sm.CloseProject(id);
        }
    }

    [Fact]
    public void ObjectClosedWithoutHeaderIsDropped()
    {
        WomServer.Prepare(_root);
        using (IStorageManager sm = Open("WOM", "Main"))
        {
            sm.CloseProject(sm.CreateProject("empty"));
            Assert.False(sm.ProjectExists("empty"));
        }
    }

    [Fact]
    public void CacheReadsTheWomObjectFromALocalCopy()
    {
        WomServer.Prepare(_root);
        using (IStorageManager sm = Open("WOM", "Main"))
            Store(sm, "proj", "cached");
        string cache = Path.Combine(_root, "cache");
        // The args array is one element, itself an object[] of option name and value that names
        // the cache folder.
        using (IStorageManager sm = Open("FSCACHE::WOM", "Main", (object)new object[] { "FSCACHE::Location", cache }))
        {
            object id = sm.OpenProject("proj");
            Assert.Equal("cached", sm.GetItemDataAsObject(id, "a::b"));
            sm.CloseProject(id);
            // One read leaves a single cached folder below Main. The cached view refuses new
            // projects with InvalidOperationException.
            Assert.Single(Directory.GetDirectories(Path.Combine(cache, "Main")));
            Assert.Throws<InvalidOperationException>(() => sm.CreateProject("new"));
        }
    }

    [Fact] // a copy into a file that exists already fails, and leaves no half-written cached object behind
    public void FailedCopyToAFileLeavesNoHalfCachedObject()
    {
        WomServer.Prepare(_root);
        using (IStorageManager sm = Open("WOM", "Main"))
            Store(sm, "proj", "cached");
        string file = Path.Combine(_root, "proj.dat");
        File.WriteAllText(file, "");
        using (CManager sm = (CManager)Open("FSCACHE::WOM", "Main", (object)new object[] { "FSCACHE::Location", Path.Combine(_root, "cache") }))
        {
            // The copy refuses an existing target file. After deletion the same call returns a
            // positive value, so the failed attempt left nothing in the cache that blocks it.
            Assert.Throws<IOException>(() => sm.GetProjectDataAsFile("proj", file));
            File.Delete(file);
            Assert.True(sm.GetProjectDataAsFile("proj", file) > 0);
        }
    }
}
