/*
 * Drives the COM-facing storage manager against a temporary folder made for each test instance and
 * deleted in Dispose. OpenWom prepares a WOM server under that folder, opens "WOM" storage and
 * selects the "Main" repository root. The file-group tests build on it: upload, list, fetch and
 * purge; a group whose name is a prefix of another; a failed upload. The last test saves a
 * universe through the plain XFS manager and opens it again through the COM manager as a project
 * instance.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Zendelor.Configuration.Framework;
using Zendelor.Configuration.XClassify;
using Xunit;

public class CManagerComTests : IDisposable
{
    /// <summary>
    /// A GUID in "N" format (32 hex digits, no hyphens) gives every test its own folder, so no
    /// files are shared between tests.
    /// </summary>
    readonly string _root = Path.Combine(Path.GetTempPath(), "xcom_" + Guid.NewGuid().ToString("N"));

    public CManagerComTests() { Directory.CreateDirectory(_root); }

    public void Dispose()
    {
        if (Directory.Exists(_root)) Directory.Delete(_root, true);
    }

    /// <summary>
    /// Calls run in the order Prepare, OpenStorage, SetRepositoryRoot, and each test gets a new
    /// manager that it disposes itself.
    /// </summary>
    IStorageManagerCOM OpenWom()
    {
        WomServer.Prepare(_root);
        IStorageManagerCOM com = new CManagerCOM();
        com.OpenStorage("WOM", null);
        com.SetRepositoryRoot("Main");
        return com;
    }

    [Fact]
    public void FileGroupIsUploadedListedFetchedAndPurged()
    {
        // 300 KiB (307200 bytes) of random content, seeded with 1 so every run uploads the same
        // bytes.
        byte[] big = new byte[300 * 1024];
        new Random(1).NextBytes(big);
        string a = Path.Combine(_root, "a.bin"), b = Path.Combine(_root, "b.txt"), got = Path.Combine(_root, "out", "a.bin");
        File.WriteAllBytes(a, big);
        File.WriteAllText(b, "b");
        IStorageManagerCOM com = OpenWom();
        com.UploadFileGroup("grp", new object[] { "a.bin", "b.txt" }, new object[] { a, b });
        // The list gives back the member names in the order they were uploaded.
        Assert.Equal(new object[] { "a.bin", "b.txt" }, (object[])com.GetFileGroupList("grp"));
        // Only a.bin is fetched, into an "out" folder that the test does not create beforehand.
        com.GetFileGroup("grp", new object[] { "a.bin" }, new object[] { got });
        Assert.Equal(big, File.ReadAllBytes(got));
        com.PurgeFileGroup("grp");
        // After a purge the group list is null, not an empty array.
        Assert.Null(com.GetFileGroupList("grp"));
        ((IDisposable)com).Dispose();
    }

    [Fact]
    public void StoringAGroupLeavesAGroupWhoseNameItBegins()
    {
        string a = Path.Combine(_root, "a.txt");
        File.WriteAllText(a, "a");
        IStorageManagerCOM com = OpenWom();
        // "forms" is a prefix of "forms_old"; the older group must still list its file after
        // "forms" is stored.
        com.UploadFileGroup("forms_old", new object[] { "a.txt" }, new object[] { a });
        com.UploadFileGroup("forms", new object[] { "a.txt" }, new object[] { a });
        Assert.Equal(new object[] { "a.txt" }, (object[])com.GetFileGroupList("forms_old"));
        ((IDisposable)com).Dispose();
    }

    [Fact]
    public void UploadWithAMissingFileFailsAndDropsTheOldGroup()
    {
        string a = Path.Combine(_root, "a.txt");
        File.WriteAllText(a, "a");
        IStorageManagerCOM com = OpenWom();
        com.UploadFileGroup("grp", new object[] { "a.txt" }, new object[] { a });
        // The second upload names a path that does not exist.
        COMException x = Assert.Throws<COMException>(() => com.UploadFileGroup("grp", new object[] { "a.txt" }, new object[] { a + ".gone" }));
        // The HRESULT is above int.MaxValue, so it is cast unchecked to match the negative
        // ErrorCode.
        Assert.Equal(unchecked((int)0x80040701), x.ErrorCode);
        // The earlier good upload of "grp" is gone as well, not kept.
        Assert.Null(com.GetFileGroupList("grp"));
        ((IDisposable)com).Dispose();
    }

    [Fact]
    public void ProjectInstanceIsTheStoredUniverse()
    {
        string uni = Path.Combine(_root, "uni");
        // The universe is written through the plain IStorageManager and later read through the COM
        // manager with the same XFS root.
        IStorageManager sm = new CManager();
        sm.OpenStorage("XFS");
        sm.SetRepositoryRoot(uni);
        using (DDRoot dd = new DDRoot("U", uni, sm)) dd.Save();
        IStorageManagerCOM com = new CManagerCOM();
        com.OpenStorage("XFS", null);
        com.SetRepositoryRoot(uni);
        // The root type is named by the string "DDRoot"; the wrapper's ConfigRoot is cast back to
        // read the saved name.
        using (ConfigRootWrapper w = com.OpenProjectInstance(uni, "DDRoot"))
            Assert.Equal("U", ((DDRoot)w.ConfigRoot).Name);
        ((IDisposable)com).Dispose();
    }
}
