/*
 * Tests that save a project definition to project.ipsx and read it back, edit, rename and load it,
 * refuse bad project files, and open a published scan configuration through DCoreAPI. The static
 * constructor runs once for the class. It sets up the shared temp folder's cleanup and the
 * registry profiles. Each test instance then writes its own store with a Config.xml, points the
 * root environment variable at it and connects. Dispose disconnects and unloads the current
 * project, so the next test starts with Project.Current empty. NewProject builds the same
 * definition for every test, and ProjectFile gives each saved copy a folder of its own.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml;
using IPSxCore;
using IPSxServiceApi;
using Microsoft.Win32;
using Xunit;

/// <summary>The project definition (project.ipsx) written and read back, and opened from the runtime stand-in's scan configurations.</summary>
[Collection("DCore")]
public class ProjectDefinitionTests : IDisposable
{
    /// <summary>
    /// One folder per run below the system temp folder, used by the static constructor and by every
    /// instance; the Guid keeps two runs on one machine apart.
    /// </summary>
    static readonly string Tmp = Path.Combine(Path.GetTempPath(), "ipsx-project-tests-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// The allowed values handed to AddParameter for the ShowLogs parameter of NewProject.
    /// </summary>
    static readonly string[] YesNo = { "Yes", "No" };

    static ProjectDefinitionTests()
    {
        // Only an IOException is swallowed, so an unload with the folder in use or already gone
        // goes on; any other exception is not caught here.
        AppDomain.CurrentDomain.DomainUnload += (s, e) => { try { Directory.Delete(Tmp, true); } catch (IOException) { } };
        // A registry path already given by the environment is kept; only when none is set does it
        // go below Tmp, which the unload handler deletes.
        if (Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") == null)
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Tmp, "registry"));
        // Each of the three profiles gets ConnectorType "FS"; CreateSubKey opens a key that
        // already exists, so a later run only writes the same value again.
        foreach (string p in new[] { "I4X_UNL_WOM", "I4X_Service_WOM", "I4X_60_WOM" })
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\BRAROZOJalnevo\Jalnevo\DCore\Profiles\I4X\" + p))
                k.SetValue("ConnectorType", "FS");
    }

    public ProjectDefinitionTests()
    {
        // A new store for each test instance, so the Config.xml written here and anything the
        // connection writes there stay with this test.
        string store = Path.Combine(Tmp, "store-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(store, "Config"));
        // One client, 1 "Sales", and two document levels: level 3 with Customer, VerifyDate and
        // Amount, and level 0 with FImagePath, Barcode1 and Remark.
        // ApplicationConfigsListTheLevelsPropertiesWithTheirTypes reads these back, and the scan
        // configuration test publishes under client 1.
        File.WriteAllText(Path.Combine(store, "Config", "Config.xml"),
            "<Config><Clients><Client Id=\"1\" Name=\"Sales\"/></Clients><DocLevels Count=\"4\">" +
            "<Level Index=\"3\"><Property Name=\"Customer\"/><Property Name=\"VerifyDate\" VarType=\"7\"/><Property Name=\"Amount\" VarType=\"5\"/></Level>" +
            "<Level Index=\"0\"><Property Name=\"FImagePath\"/><Property Name=\"Barcode1\"/><Property Name=\"Remark\"/></Level></DocLevels></Config>");
        // Set on every instance, because each test has its own store and Connect runs right after
        // with the variable already in place.
        Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", store);
        Assert.True(DCoreAPI.Connect());
    }

    /// <summary>
    /// UnloadCurrent returns false when no project is loaded, as the first test shows, so this also
    /// runs after a test that already unloaded its project.
    /// </summary>
    public void Dispose() { DCoreAPI.Disconnect(); Project.UnloadCurrent(); }

    /// <summary>A project of two document types with fields, a batch type, a page type, an image operation, an input and an output type.</summary>
    static Project NewProject()
    {
        // Description and the Mode option are read back after loading, so they must survive
        // SaveAs.
        var p = new Project { Description = "Supplier invoices" };
        p.Options["Mode"] = "fast";
        // The document types are built in the parent's collection, and after loading they come
        // back in this order: Invoice, then CreditNote.
        var invoice = new DocumentDefinition(p.Documents) { DisplayName = "Invoice", IsDefault = true };
        invoice.Fields.Add(new FieldDescriptor("Number", null) { Label = "Invoice number" });
        invoice.Fields.Add(new FieldDescriptor("Total", Types.Currency, null));
        var note = new DocumentDefinition(p.Documents) { DisplayName = "CreditNote" };
        note.Fields.Add(new FieldDescriptor("Reason", null) { IsReadOnly = true });
        // Not marked as default here; once the project is read back, the only batch type is the
        // default.
        var batch = new BatchDefinition(null, p.Batches) { DisplayName = "Daily" };
        batch.Fields.Add(new FieldDescriptor("Supplier", null));
        new PageDefinition(null, p.Pages);   // no reader: an empty page type
        p.Pages[0].DisplayName = "Front";
        p.Pages[0].EnableFingerPrint = true;
        // These image operations are asserted after loading only under the edition named in
        // WrittenProjectIsReadBackWithItsDefinitions.
        p.ImageOperations.Rotation = ImageOperations.RotationEnum.Rotate90;
        p.ImageOperations.Deskew = true;
        p.InputTypes.Add(new InputType("InputScan"));
        p.InputType = p.InputTypes[0];
        // The only output type; after loading its format id is "pdf" and its single destination
        // shows "FTP".
        var output = new OutputType(p.OutputTypes) { DisplayName = "Archive", Format = new OutputFormat("pdf"), Filename = new IPSxCore.Expression.StringExpression("Invoice.Number") };
        output.AddDestination(new OutputDestination("ConnectorDrareNo", "FTP"));
        p.Parameters.AddParameter("ShowLogs", "Yes", YesNo, true);
        return p;
    }

    static string ProjectFile(string name)
    {
        // Every call makes a fresh folder, and the last folder name becomes the project's name.
        // For example, ProjectFile("Invoices") gives Tmp/projects-<guid>/Invoices/project.ipsx,
        // which loads with DisplayName "Invoices".
        return Path.Combine(Tmp, "projects-" + Guid.NewGuid().ToString("N"), name, "project.ipsx");
    }

    [Fact]
    public void WrittenProjectIsReadBackWithItsDefinitions()
    {
        // AssemblyName is process-wide, so the old value is kept and put back in the finally
        // block, even when an assertion fails.
        string edition = SystemVariables.AssemblyName;
        SystemVariables.AssemblyName = "IRISmart File";   // the edition that keeps the image operations in the definition
        try
        {
            string file = ProjectFile("Invoices");
            var written = NewProject();
            written.SaveAs(file);
            // The counters are set after SaveAs and written on their own by WriteCounters; loading
            // finds 12 and 5 again.
            written.BatchCounterValue = 12;
            written.SetCounter(ItemType.Document, "Invoice", 5);
            written.WriteCounters();

            // Loading with true makes the project Project.Current, which the first assertion
            // checks.
            var p = new Project(file, true);

            Assert.Same(p, Project.Current);
            Assert.Equal("Invoices", p.DisplayName);
            Assert.Equal("Supplier invoices", p.Description);
            Assert.Equal("fast", p.Options["Mode"]);
            Assert.Equal(new[] { "Invoice", "CreditNote" }, p.Documents.Select(d => d.DisplayName));
            Assert.True((bool)p.Documents[0].IsDefault);
            Assert.Equal(new[] { "Number", "Total" }, p.Documents[0].Fields.Select(f => f.Name));
            Assert.Equal("Invoice number", (string)p.Documents[0].Fields[0].Label);
            Assert.Equal(BaseType.Currency, p.Documents[0].Fields[1].Type.BaseType);
            Assert.True((bool)p.Documents[1].Fields[0].IsReadOnly);
            Assert.Equal("Supplier", ((FieldDescriptorCollection)p.Batches.Single().Fields).Single().Name);
            Assert.True((bool)p.Batches[0].IsDefault);   // the only batch type becomes the default
            Assert.Equal("Front", p.Pages.Single().DisplayName);
            Assert.Equal(ImageOperations.RotationEnum.Rotate90, p.ImageOperations.Rotation);
            Assert.True(p.ImageOperations.Deskew);
            Assert.Equal("InputScan", p.InputType.Name);
            var output = p.OutputTypes.Single();
            Assert.Equal("pdf", (string)output.Format.Id);
            Assert.Equal("FTP", (string)output.Destinations.Single().DisplayName);
            Assert.Equal("Yes", p.GetParameter("ShowLogs"));
            // AutoSelectInvalid is never set by NewProject, yet it reads "No" after loading.
            Assert.Equal("No", p.GetParameter("AutoSelectInvalid"));   // parameters a project always gets
            Assert.Equal(12, (int)p.BatchCounterValue);
            Assert.Equal(5, p.GetCounter(ItemType.Document, "Invoice"));
            // A second, separate Project filled by LoadFrom from the same file finds the same two
            // document types.
            var copy = new Project();
            copy.LoadFrom(file);
            Assert.Equal(2, copy.Documents.Count);

            // the footprint taken after loading: unchanged until the definition changes
            Assert.False(p.HasChanges());
            // Both checks compare against the footprint taken at load time, so nothing has changed
            // yet.
            Assert.False(p.HasLimitedChanges());
            // Adding one field to the second document type is enough to make both checks report a
            // change.
            p.Documents[1].Fields.Add(new FieldDescriptor("Date", Types.DateTime, null));
            Assert.True(p.HasChanges());
            Assert.True(p.HasLimitedChanges());

            // The first unload finds the project and returns true; the second finds none and
            // returns false.
            Assert.True(Project.UnloadCurrent());
            Assert.Null(Project.Current);
            Assert.False(Project.UnloadCurrent());
        }
        finally { SystemVariables.AssemblyName = edition; }
    }

    [Fact]
    public void LoadedProjectRegistersItsPageTypes()
    {
        string file = ProjectFile("Pages");
        NewProject().SaveAs(file);
        var p = new Project(file, true);

        // Loading fills TypesContext.PageTypes with one entry per page type, so the only page,
        // "Front", is listed.
        Assert.Equal(new[] { "Front" }, TypesContext.PageTypes.Select(t => (string)t.Name));
        // The page's IndexingType is the very object that was registered, not a copy with the same
        // name.
        Assert.Same(p.Pages[0].IndexingType, TypesContext.PageTypes.Single());
    }

    [Fact]
    public void CancelledEditRestoresTheSavedDefinition()
    {
        string file = ProjectFile("Orders");
        NewProject().SaveAs(file);
        var p = new Project(file, true);

        p.BeginEdit();
        p.Description = "changed";
        p.Documents.RemoveAt(1);
        // The edited definition is saved inside the edit, before it is cancelled.
        p.Save();
        p.CancelEdit();

        // CancelEdit restores the in-memory definition to what it was at BeginEdit.
        Assert.Equal("Supplier invoices", p.Description);
        Assert.Equal(2, p.Documents.Count);
        p.EndEdit();
        // A fresh load of the file also finds two document types, so the removal saved during the
        // edit does not stay on disk after the cancel.
        Assert.Equal(2, new Project(file, true).Documents.Count);
    }

    [Fact]
    public void RenamedProjectMovesToItsNewFolder()
    {
        string name = "Renamed-" + Guid.NewGuid().ToString("N");
        // The project lives in the real project directory, not in Tmp, because Rename moves it to
        // GetProjectDir()/name; the finally block deletes the new folder.
        string file = Path.Combine(SystemVariables.GetProjectDir(), "Old-" + Guid.NewGuid().ToString("N"), "project.ipsx");
        NewProject().SaveAs(file);
        var p = new Project(file, true);
        try
        {
            p.Rename(name, false);

            string moved = Path.Combine(SystemVariables.GetProjectDir(), name, "project.ipsx");
            // After the rename, FilePath points at the moved file.
            Assert.Equal(moved, p.FilePath);
            // The old folder is gone, not just emptied of its file.
            Assert.False(Directory.Exists(Path.GetDirectoryName(file)));
            // Reading the moved file shows the new name, because the name comes from the folder.
            Assert.Equal(name, new Project(moved, true).DisplayName);
        }
        finally { FileIO.TryDelete(Path.Combine(SystemVariables.GetProjectDir(), name)); }
    }

    [Fact]
    public void RenameWhoseCacheFolderCannotMoveLeavesTheProjectWhereItWas()
    {
        string name = "Renamed-" + Guid.NewGuid().ToString("N");
        string file = Path.Combine(SystemVariables.GetProjectDir(), "Old-" + Guid.NewGuid().ToString("N"), "project.ipsx");
        NewProject().SaveAs(file);
        var p = new Project(file, true);
        // CacheRootDirectory is process-wide; it is pointed at a fresh folder under Tmp for this
        // test and restored in the finally block.
        object cacheRoot = SystemVariables.CacheRootDirectory;
        SystemVariables.CacheRootDirectory = Path.Combine(Tmp, "cache-" + Guid.NewGuid().ToString("N"));
        try
        {
            // The project's cache lives in the "Old" folder of the cache root, so a rename has to
            // move that folder as well.
            p.Cache = Path.Combine(Directory.CreateDirectory(Path.Combine(SystemVariables.CacheRootDirectory, "Old")).FullName, "cache.xml");
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(SystemVariables.CacheRootDirectory, name)).FullName, "taken.txt"), "");   // the cache name is taken

            // The rename fails with some IOException when the cache folder cannot move to a name
            // that is already taken.
            Assert.ThrowsAny<IOException>(() => p.Rename(name, false));

            // After the failure the project keeps its old path, its file stays, and no folder with
            // the new name is left behind.
            Assert.Equal(file, p.FilePath);
            Assert.True(File.Exists(file));
            Assert.False(Directory.Exists(Path.Combine(SystemVariables.GetProjectDir(), name)));
        }
        finally { SystemVariables.CacheRootDirectory = cacheRoot; FileIO.TryDelete(Path.Combine(SystemVariables.GetProjectDir(), name)); }
    }

    [Fact]
    public void ProjectFilesOfANewerVersionOrBrokenAreRefused()
    {
        string newer = ProjectFile("Newer");
        Directory.CreateDirectory(Path.GetDirectoryName(newer));
        // A version of 8 is refused, and the exception message names the version found.
        File.WriteAllText(newer, "<Project version=\"8\" guid=\"" + Guid.NewGuid() + "\"/>");
        var ex = Assert.Throws<InvalidProjectVersionException>(() => new Project(newer, true));
        Assert.Contains("8", ex.Message);

        string unversioned = ProjectFile("Unversioned");
        Directory.CreateDirectory(Path.GetDirectoryName(unversioned));
        // A file with no version attribute is refused as well.
        File.WriteAllText(unversioned, "<Project/>");
        Assert.Throws<InvalidProjectVersionException>(() => new Project(unversioned, true));

        string broken = ProjectFile("Broken");
        Directory.CreateDirectory(Path.GetDirectoryName(broken));
        // Unclosed XML: the constructor passes on the XmlException, while the collection loader
        // below turns the same file into null.
        File.WriteAllText(broken, "<Project version=\"7\"><DocumentDefinitions>");
        Assert.ThrowsAny<XmlException>(() => new Project(broken, true));
        Assert.Null(ProjectCollection.Instance.Load(broken, true, true));   // the loader's catchProblem: logged, no project
    }

    [Fact]
    public void PublishedScanConfigurationOpensAsSharedProjectWithItsDefinitions()
    {
        User user = ProjectManager.CurrentUser;
        // Four process-wide values change for this test; all four are put back in the finally
        // block.
        string root = SystemVariables.AppRootDir, edition = SystemVariables.AssemblyName, repository = SystemVariables.DefaultRepositoryPath;
        ProjectManager.CurrentUser = new User(Guid.NewGuid(), "anna");
        SystemVariables.DefaultRepositoryPath = Path.Combine(Tmp, "repository");
        SystemVariables.AppRootDir = SystemVariables.AssemblyName = "IPSxForJalnevo";   // the edition whose projects are scan configurations
        try
        {
            string file = ProjectFile("Invoices");
            NewProject().SaveAs(file);
            string zip = Path.Combine(Tmp, Guid.NewGuid().ToString("N") + ".zip");
            // With the base folder included, the zip holds Invoices/project.ipsx, with the project
            // folder as its top entry.
            ZipFile.CreateFromDirectory(Path.GetDirectoryName(file), zip, CompressionLevel.Fastest, true);
            // Published under client 1, the "Sales" client of Config.xml, with the name "Sales -
            // Invoices".
            DCoreAPI.SetScanConfiguration(1, "Sales - Invoices", zip);
            // Exactly one configuration is listed for client 1 after publishing, and its Id is
            // used to open and delete it.
            var config = DCoreAPI.ExploreScanConfigurations(1).Single();
            string dest = Path.Combine(Tmp, "scan-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dest);

            // The configuration is asked for by client, project name and the configuration id as a
            // string, with dest as the folder to open it in.
            ManagedProject managed = DCoreAPI.GetScanConfiguration(1, "Invoices", config.Id.ToString(), dest);

            Assert.NotNull(managed);
            Assert.Equal("Sales - Invoices", managed.Name);
            Assert.Equal(config.Id, managed.Id);
            Assert.Equal(1, managed.JalnevoApplicationID);
            // A configuration opened this way is a shared project that carries the configuration's
            // name, id and client.
            Assert.True(managed.ShareProject);
            // the definition is kept in the repository's project folder of the configuration's id
            string saved = Path.Combine(ProjectManager.LocalRepositoryPath, "Projects", config.Id.ToString(), "project.ipsx");
            // Loading the saved definition shows that the document types from the zip survived,
            // and that the client id was written into it.
            var project = new Project(saved, true);
            Assert.Equal(new[] { "Invoice", "CreditNote" }, project.Documents.Select(d => d.DisplayName));
            Assert.Equal(1, project.JalnevoApplicationID);
            Assert.Null(project.GetParameter("ScanAfterValidation"));   // not in this edition
            // The configuration is deleted before the finally block restores the edition and the
            // repository path.
            DCoreAPI.DeleteScanConfiguration(1, "Invoices", config.Id.ToString());
        }
        finally { SystemVariables.AppRootDir = root; SystemVariables.AssemblyName = edition; SystemVariables.DefaultRepositoryPath = repository; ProjectManager.CurrentUser = user; }
    }

    [Fact]
    public void ApplicationConfigsListTheLevelsPropertiesWithTheirTypes()
    {
        // Level 3 holds Customer, VerifyDate and Amount; the listing has two entries, each paired
        // with its base type.
        var batch = DCoreAPI.ExploreApplicationConfigs(1, 3).ToList();
        Assert.Equal(new[] { "Customer", "Amount" }, batch.Select(p => p.Key));   // VerifyDate is not for deployment
        Assert.Equal(new[] { BaseType.TypeString, BaseType.TypeDouble }, batch.Select(p => p.Value).ToArray());

        // document level: only barcodes and image paths, a path without its side letter
        Assert.Equal(new[] { "ImagePath", "Barcode1" }, DCoreAPI.ExploreApplicationConfigs(1, 0).Select(p => p.Key));
    }
}
