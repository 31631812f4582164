/*
 * Exercises the XFS persistence provider through IPersistenceProvider, with each test working
 * under its own temporary repository root. A provider is created by reflection and given the root
 * with SetRepositoryRoot. Writing then runs CreateObject, WriteHeader, one WriteItem per item and
 * CloseObject. Reading runs OpenObject, GetHeader, GetItemList or GetItemData, and CloseObject.
 * The tests pin the catalog file name root.xcc, the header round trip, the reading of an older
 * serialised header, replacement of an existing object, the refusal of calls made out of order or
 * on a missing object, and removal.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Zendelor.Configuration.Framework;
using Zendelor.Configuration.ProviderXFS;
using Xunit;

public class PersistProviderXFSTests : IDisposable
{
    /// <summary>
    /// xUnit creates a fresh instance for each test, so each test writes under its own uniquely
    /// named folder and cannot see another test's objects.
    /// </summary>
    readonly string _root = Path.Combine(Path.GetTempPath(), "xfs_" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        // The existence check lets a test that left nothing on disk finish without an exception
        // from Directory.Delete.
        if (Directory.Exists(_root)) Directory.Delete(_root, true);
    }

    // Created the way the storage manager does: by type name from the assembly "ProviderXFS".
    static IPersistenceProvider CreateProvider()
    {
        Assembly a = Assembly.Load("ProviderXFS");
        // The argument list holds one element, an empty object array, so the provider's
        // constructor receives an empty array rather than no argument at all.
        object o = a.CreateInstance("Zendelor.Configuration.ProviderXFS.PersistProviderXFS", false,
            BindingFlags.Default, null, new object[] { new object[0] }, null, null);
        return (IPersistenceProvider)o;
    }

    [Fact]
    public void ObjectWrittenWithGZipHeaderIsReadBack()
    {
        string obj = Path.Combine(_root, "universe");
        var p = CreateProvider();
        p.SetRepositoryRoot(_root);
        p.CreateObject(obj);
        // Every header field gets a non-default value, so a read-back that dropped or swapped any
        // of them would fail the asserts below.
        var h = new ObjectHeader { managerFormat = 2, customFormat = 3, compressionSettings = CompressionSettings.GZip, storageStrategy = PreferredStorageStrategy.serial };
        p.WriteHeader(h);
        p.WriteItem("root::name", new byte[] { 1, 2, 3 }, 3);
        p.WriteItem("root::guid", new byte[] { 9, 8 }, 2);
        p.CloseObject();

        // The catalog is expected as root.xcc inside the object's own folder, not as a file named
        // after the object.
        Assert.True(File.Exists(Path.Combine(obj, "root.xcc")));
        Assert.True(p.ObjectExists(obj));
        p.OpenObject(obj);
        ObjectHeader read = p.GetHeader();
        Assert.Equal(CompressionSettings.GZip, read.compressionSettings);
        Assert.Equal(PreferredStorageStrategy.serial, read.storageStrategy);
        Assert.Equal(2, read.managerFormat);
        Assert.Equal(3, read.customFormat);
        // Items come back in the order they were written, name before guid, not sorted.
        Assert.Equal(new[] { "root::name", "root::guid" }, p.GetItemList().ToArray());
        // Reading guid before name shows that items are fetched by name in any order.
        Assert.Equal(new byte[] { 9, 8 }, p.GetItemData("root::guid"));
        Assert.Equal(new byte[] { 1, 2, 3 }, p.GetItemData("root::name"));
        // While an object is open for reading, the provider reports ObjectReading.
        Assert.Equal(ProviderState.ObjectReading, p.State);
        p.CloseObject();
        p.CloseStorage();
    }

    [Fact]
    public void UncompressedHeaderStaysUncompressed()
    {
        string obj = Path.Combine(_root, "plain");
        var p = CreateProvider();
        p.SetRepositoryRoot(_root);
        p.CreateObject(obj);
        p.WriteHeader(new ObjectHeader { compressionSettings = CompressionSettings.uncompressed });
        p.CloseObject();
        p.OpenObject(obj);
        Assert.Equal(CompressionSettings.Uncompressed, p.GetHeader().compressionSettings);
        // An object that has a header but no WriteItem calls reports no items.
        Assert.False(p.ItemsExist());
        p.CloseObject();
    }

    [Fact]
    public void RewrittenObjectHoldsOnlyItsNewItems()
    {
        string obj = Path.Combine(_root, "rewritten");
        var p = CreateProvider();
        p.SetRepositoryRoot(_root);
        p.CreateObject(obj);
        p.WriteHeader(new ObjectHeader());
        p.WriteItem("a", new byte[] { 1 }, 1);
        p.WriteItem("b", new byte[] { 2 }, 1);
        p.CloseObject();

        var q = CreateProvider();   // a fresh provider on the existing object
        q.SetRepositoryRoot(_root);
        // CreateObject on a folder that already holds an object starts it over, so the earlier
        // items a and b must not survive.
        q.CreateObject(obj);
        q.WriteHeader(new ObjectHeader());
        q.WriteItem("a", new byte[] { 3 }, 1);
        // ItemsExist already counts the item written to the current, still open object.
        Assert.True(q.ItemsExist());
        q.CloseObject();
        q.OpenObject(obj);
        // Only a remains, with its new value; b from the first write is gone.
        Assert.Equal(new[] { "a" }, q.GetItemList().ToArray());
        Assert.Equal(new byte[] { 3 }, q.GetItemData("a"));
        q.CloseObject();
    }

    [Fact]
    public void CatalogOfTheOlderHeaderStillReadsAndAnotherTypeIsRefused()
    {
        string obj = Path.Combine(_root, "old");
        Directory.CreateDirectory(obj);
        // Header is built by reflection and filled field by field, with providerFormat 1 and a
        // nested ObjectHeader, so that a catalog can be made without the provider's writer.
        object h = Activator.CreateInstance(typeof(PersistProviderXFS).Assembly.GetType("Zendelor.Configuration.ProviderXFS.Header"));
        h.GetType().GetField("providerFormat").SetValue(h, 1);
        h.GetType().GetField("projectHeader").SetValue(h, new ObjectHeader { customFormat = 7, compressionSettings = CompressionSettings.GZip });
        // The catalog is serialised with BinaryFormatter straight into root.xcc; OpenObject must
        // deserialise this Header and take the nested ObjectHeader from it.
        using (var f = File.Create(Path.Combine(obj, "root.xcc")))
            new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(f, h);
        var p = CreateProvider();
        p.SetRepositoryRoot(_root);
        p.OpenObject(obj);
        Assert.Equal(7, p.GetHeader().customFormat);
        Assert.Equal(CompressionSettings.GZip, p.GetHeader().compressionSettings);
        p.CloseObject();

        // The same catalog file is overwritten with a serialised list of strings, an object of a
        // type other than Header.
        using (var f = File.Create(Path.Combine(obj, "root.xcc")))
            new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(f, new System.Collections.Generic.List<string> { "x" });
        // The provider, reused after CloseObject, is expected to let the SerializationException
        // escape rather than return a header.
        Assert.Throws<System.Runtime.Serialization.SerializationException>(() => p.OpenObject(obj));
    }

    [Fact]
    public void ItemBeforeHeaderIsRefused()
    {
        var p = CreateProvider();
        p.SetRepositoryRoot(_root);
        p.CreateObject(Path.Combine(_root, "o"));
        // WriteItem before WriteHeader is refused with InvalidOperationException; the CloseObject
        // that follows shows the object can still be closed afterwards.
        Assert.Throws<InvalidOperationException>(() => p.WriteItem("a", new byte[1], 1));
        p.CloseObject();
    }

    [Fact]
    public void OpeningBeforeRepositoryRootOrMissingObjectFails()
    {
        var p = CreateProvider();
        // Without SetRepositoryRoot, OpenObject fails with InvalidOperationException, even on a
        // folder that exists.
        Assert.Throws<InvalidOperationException>(() => p.OpenObject(_root));
        p.SetRepositoryRoot(_root);
        // ObjectExists answers false for a missing object without throwing, while OpenObject on
        // the same path throws IOException.
        Assert.False(p.ObjectExists(Path.Combine(_root, "none")));
        Assert.Throws<IOException>(() => p.OpenObject(Path.Combine(_root, "none")));
    }

    [Fact]
    public void RemovedObjectNoLongerExists()
    {
        string obj = Path.Combine(_root, "gone");
        var p = CreateProvider();
        p.SetRepositoryRoot(_root);
        p.CreateObject(obj);
        p.WriteHeader(new ObjectHeader());
        p.WriteItem("x", new byte[] { 1 }, 1);
        p.CloseObject();
        p.RemoveObject(obj);
        Assert.False(p.ObjectExists(obj));
        // GetObjectSize reports -1 for an object that no longer exists.
        Assert.Equal(-1, p.GetObjectSize(obj));
    }
}
