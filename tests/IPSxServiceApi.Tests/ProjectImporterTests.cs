/*
 * Tests ProjectImporter.ExtractProject on a zip built in the test. The zip holds a project folder
 * "Invoices" with a nested sample file, an entry whose path climbs out with "..", and a file at
 * the root. Because a project named "Invoices" already exists, the import is named "Invoices1" and
 * unpacked to Projects/Invoices1. The climbing entry and the root file are not written. Dispose
 * deletes the folder.
 */
using System;
using System.IO;
using System.IO.Compression;
using IPSxServiceApi;
using Xunit;

public class ProjectImporterTests : IDisposable
{
    /// <summary>
    /// xUnit creates a new instance for each test, so each test gets its own folder.
    /// </summary>
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ipsx-import-tests-" + Guid.NewGuid().ToString("N"));

    public void Dispose() { try { Directory.Delete(_dir, true); } catch (IOException) { } }

    [Fact]
    public void ExportedProjectIsUnpackedUnderAFreeNameAndEntriesLeavingItAreSkipped()
    {
        Directory.CreateDirectory(_dir);
        string zip = Path.Combine(_dir, "export.zip");
        using (var z = ZipFile.Open(zip, ZipArchiveMode.Create))
        {
            using (var w = new StreamWriter(z.CreateEntry("Invoices/project.ipsx").Open())) w.Write("<Project version=\"7\"/>");
            using (var w = new StreamWriter(z.CreateEntry("Invoices/Samples/page1.txt").Open())) w.Write("sample");
            // After the project folder, this path climbs two levels, which would land at
            // _dir/evil.txt; the assertion further down checks that nothing was written there.
            using (var w = new StreamWriter(z.CreateEntry("Invoices/../../evil.txt").Open())) w.Write("x");
            using (var w = new StreamWriter(z.CreateEntry("readme.txt").Open())) w.Write("root files are skipped");
        }
        string projects = Path.Combine(_dir, "Projects");
        // The same list goes to the constructor and to ExtractProject; its "Invoices" entry makes
        // the importer pick "Invoices1".
        var existing = new[] { new ManagedProjectTO { Name = "Invoices" } };

        string dest;
        // The free name is returned, and the folder it was unpacked to comes back through dest.
        string name = new ProjectImporter(existing).ExtractProject(zip, projects, existing, out dest);

        Assert.Equal("Invoices1", name);
        Assert.Equal(Path.Combine(projects, "Invoices1"), dest);
        Assert.True(File.Exists(Path.Combine(dest, "project.ipsx")));
        Assert.Equal("sample", File.ReadAllText(Path.Combine(dest, "Samples", "page1.txt")));
        Assert.False(File.Exists(Path.Combine(_dir, "evil.txt")));
        Assert.False(File.Exists(Path.Combine(projects, "readme.txt")));
    }
}
