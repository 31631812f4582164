/*
 * Exercises DCoreAPI against a store folder and registry that the tests build themselves. Scan
 * configurations are published, listed, downloaded and deleted per application id. Batches are
 * written through the StartBatch, StartDocument, WritePage, EndPage, EndDocument and EndBatch
 * sequence, and a workflow controller then takes each one from its queue as a tree of SuperDoc
 * nodes. The static constructor sets environment variables and registry keys once for the run.
 * Each test instance gets its own store, whose Config.xml defines client 1 and the properties of
 * each document level, and connects; Dispose disconnects. All tests share that static environment,
 * so the collection turns off parallel runs.
 */
using System;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using IDRSNET;
using IPSxCore;
using IPSxServiceApi;
using Microsoft.Win32;
using Xunit;
using Zendelor.DCore.Interop;
using Image = IPSxCore.Image;

[CollectionDefinition("DCore", DisableParallelization = true)]
public class DCoreCollection { }

/// <summary>DCoreAPI on the runtime stand-in: a registry (files under Mono) with the I4X profiles and a store made per test run below Tmp.</summary>
[Collection("DCore")]
public class DCoreAPITests : IDisposable
{
    /// <summary>
    /// Shared by every instance of the class. The domain-unload handler deletes it when the test
    /// run ends.
    /// </summary>
    static readonly string Tmp = Path.Combine(Path.GetTempPath(), "ipsx-api-tests-" + Guid.NewGuid().ToString("N"));
    const string Profiles = @"Software\BRAROZOJalnevo\Jalnevo\DCore\Profiles\";

    static DCoreAPITests()
    {
        AppDomain.CurrentDomain.DomainUnload += (s, e) => { try { Directory.Delete(Tmp, true); } catch (IOException) { } };
        // Sends the Mono registry into files under Tmp, so the keys created below land in the test
        // folder.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Tmp, "registry"));
        Environment.SetEnvironmentVariable("IPSX_REPOSITORY", Path.Combine(Tmp, "repository"));
        foreach (string p in new[] { "I4X_UNL_WOM", "I4X_Service_WOM", "I4X_60_WOM" })
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(Profiles + @"I4X\" + p))
                k.SetValue("ConnectorType", "FS");
        // The Test\Workflow profile names the queue that the controller attached in the batch
        // tests reads from.
        using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Test\Workflow\ConnectorProfile"))
            k.SetValue("Queue", "QWFC");
    }

    public DCoreAPITests()
    {
        string store = Path.Combine(Tmp, "store-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(store, "Config"));
        // Declares client 1, whose name GetApplicationName returns, and which property exists on
        // which document level. Batch and document fields are matched against this list, a page's
        // ImagePath field arrives as FImagePath, and an unlisted property such as Region is
        // refused.
        File.WriteAllText(Path.Combine(store, "Config", "Config.xml"),
            "<Config><Clients><Client Id=\"1\" Name=\"Sales\"/></Clients><DocLevels Count=\"4\">" +
            "<Level Index=\"3\"><Property Name=\"Customer\"/></Level><Level Index=\"1\"><Property Name=\"Amount\"/></Level>" +
            "<Level Index=\"0\"><Property Name=\"FImagePath\"/></Level></DocLevels></Config>");
        // A fresh store for each test, so queues and scan configurations don't carry over from one
        // test to the next.
        Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", store);
        Assert.True(DCoreAPI.Connect());
    }

    public void Dispose() { DCoreAPI.Disconnect(); }

    /// <summary>
    /// Builds a zip whose only top folder is the project name, holding a project definition and a
    /// counters file. The download test checks that counters is left out.
    /// </summary>
    static string ProjectZip(string name)
    {
        string dir = Path.Combine(Tmp, "zip-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(dir, name));
        File.WriteAllText(Path.Combine(dir, name, "project.ipsx"), "<Project version=\"7\"/>");
        File.WriteAllText(Path.Combine(dir, name, "counters"), "3");
        string zip = dir + ".zip";
        ZipFile.CreateFromDirectory(dir, zip);
        return zip;
    }

    static Node NewNode(string name, params Field[] fields)
    {
        var n = new Node(name);
        n.Fields.AddRange(fields);
        return n;
    }

    /// <summary>
    /// A 40x30 page filled with one colour, wrapped as a core Image over an IDRS image.
    /// </summary>
    static Image Page(Color colour)
    {
        var bmp = new Bitmap(40, 30);
        using (var g = Graphics.FromImage(bmp)) g.Clear(colour);
        return new Image(new CImage(Idrs.Instance, bmp));
    }

    [Fact]
    public void PublishedScanConfigurationIsListedAndDownloadedWithoutCounters()
    {
        // Published under the display name "Sales - Invoices". The listing gives the name without
        // the "Sales - " part, while the download folder keeps the full name.
        DCoreAPI.SetScanConfiguration(1, "Sales - Invoices", ProjectZip("Invoices"));

        var listed = DCoreAPI.ExploreScanConfigurations(1).Single();
        Assert.Equal("Invoices", listed.Name);
        Assert.Equal(1, listed.JalnevoApplicationID);

        // publishing again under the same name keeps its id
        DCoreAPI.SetScanConfiguration(1, "Sales - Invoices", ProjectZip("Invoices"));
        Assert.Equal(listed.Id, DCoreAPI.ExploreScanConfigurations(1).Single().Id);

        string dest = Path.Combine(Tmp, "dl-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dest);
        string folder = DCoreAPI.DownloadFilesScanConfigurationFiles(1, "Invoices", listed.Id.ToString(), dest);
        Assert.Equal(Path.Combine(dest, "Sales - Invoices"), folder);
        Assert.True(File.Exists(Path.Combine(folder, "project.ipsx")));
        Assert.False(File.Exists(Path.Combine(folder, "counters")));

        Assert.True(DCoreAPI.DeleteScanConfiguration(1, "Invoices", listed.Id.ToString()));
        // Once the only configuration is deleted, the listing is null, not an empty sequence.
        Assert.Null(DCoreAPI.ExploreScanConfigurations(1));
    }

    [Fact]
    public void ScanConfigurationsOfAnUnknownApplicationAreNull()
    {
        Assert.Null(DCoreAPI.ExploreScanConfigurations(7));
        Assert.Equal("Sales", DCoreAPI.GetApplicationName(1));
    }

    [Fact]
    public void BatchOfTwoPagesArrivesAsSuperDocInTheWorkflowQueue()
    {
        var api = new DCoreAPI();
        // Priority is sent as a batch field but comes out as the SuperDoc's Priority property.
        // ClientId is added from the application id passed here.
        api.StartBatch(NewNode("Batch 1", new Field(new FieldDescriptor("Customer"), "Meier AG"), new Field(new FieldDescriptor("Priority"), "7")), 1);
        api.StartDocument(NewNode("Doc 1", new Field(new FieldDescriptor("Amount"), "12.50")));
        // The image array has three slots, and only the first is filled.
        api.WritePage(NewNode("P1", new Field(new FieldDescriptor("ImagePath"), "p1.tif")), new[] { Page(Color.White), null, null }, false, ImageSide.Front);
        api.EndPage();
        api.WritePage(NewNode("P2"), new[] { Page(Color.Red), null, null }, false, ImageSide.Front);
        api.EndPage();
        api.EndDocument();
        api.EndBatch();

        var wf = new ControllerClass();
        wf.Attach(@"Test\Workflow");
        wf.Connect();
        try
        {
            Assert.True(wf.GetJob());
            SuperDoc batch = wf.CurrentJob.SuperDoc;
            Assert.Equal("Batch 1", batch.Name);
            Assert.Equal("Meier AG", batch["Customer"]);
            Assert.Equal(1, Convert.ToInt32(batch["ClientId"]));
            Assert.Equal(7, batch.Priority);
            Assert.Equal(EDocState.crStateScanned, batch.State);
            // One intermediate SuperDoc level sits between the batch and its document.
            SuperDoc unit = batch.Children.Cast<SuperDoc>().Single();
            SuperDoc doc = unit.Children.Cast<SuperDoc>().Single();
            Assert.Equal("12.50", doc["Amount"]);
            var pages = doc.Children.Cast<SuperDoc>().ToList();
            Assert.Equal(2, pages.Count);
            Assert.Equal("p1.tif", pages[0]["FImagePath"]);
            // The second page's front image is stored as raw bytes, and their first two bytes are
            // checked.
            var front = (byte[])((Sheet)pages[1].ClassData).FrontPage[EImageTag.TagSCBImageObject];
            Assert.Equal(new byte[] { 0xFF, 0xD8 }, front.Take(2).ToArray());   // a JPEG
            Assert.Equal(100, wf.CurrentJob.Command);
        }
        finally { wf.Detach(); }
    }

    [Fact]
    public void BitonalPageAfterAColourDocumentKeepsItsImage()
    {
        var api = new DCoreAPI();
        api.StartBatch(NewNode("Batch 1"), 1);
        api.StartDocument(NewNode("Doc 1"));
        api.WritePage(NewNode("P1"), new[] { Page(Color.Red), null, null }, false, ImageSide.Front);
        api.EndPage();
        api.EndDocument();
        api.StartDocument(NewNode("Doc 2"));
        // A 1-bit indexed bitmap following a colour document. The test checks that its image
        // object is still stored.
        api.WritePage(NewNode("P2"), new[] { new Image(new CImage(Idrs.Instance, new Bitmap(40, 30, System.Drawing.Imaging.PixelFormat.Format1bppIndexed))), null, null }, false, ImageSide.Front);
        api.EndPage();
        api.EndDocument();
        api.EndBatch();

        var wf = new ControllerClass();
        wf.Attach(@"Test\Workflow");
        wf.Connect();
        try
        {
            Assert.True(wf.GetJob());
            SuperDoc doc2 = wf.CurrentJob.SuperDoc.Children.Cast<SuperDoc>().Single().Children.Cast<SuperDoc>().Last();
            SuperDoc page = doc2.Children.Cast<SuperDoc>().Single();
            Assert.NotNull(((Sheet)page.ClassData).FrontPage[EImageTag.TagSCBImageObject]);
        }
        finally { wf.Detach(); }
    }

    [Fact]
    public void BatchWithAnUndefinedPropertyIsRefusedBeforeAnythingIsStored()
    {
        var api = new DCoreAPI();
        // Region is not declared in Config.xml, so StartBatch throws and the message names the
        // property.
        var ex = Assert.Throws<InvalidOperationException>(() => api.StartBatch(NewNode("B", new Field(new FieldDescriptor("Region"), "North")), 1));
        Assert.Contains("Region", ex.Message);
        // A batch field named QueueId is refused as well.
        Assert.Throws<InvalidOperationException>(() => api.StartBatch(NewNode("B", new Field(new FieldDescriptor("QueueId"), "x")), 1));
        // Neither refused batch left a file in the workflow queue folder, whether or not that
        // folder was created.
        Assert.Empty(Directory.Exists(Path.Combine(Environment.GetEnvironmentVariable("ZENDELOR_DCORE_ROOT"), "Queues", "QWFC"))
            ? Directory.GetFiles(Path.Combine(Environment.GetEnvironmentVariable("ZENDELOR_DCORE_ROOT"), "Queues", "QWFC")) : new string[0]);
    }
}
