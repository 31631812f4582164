using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxPlugin;
using Xunit;

// 065's send of a document's file (Push and Copy), behind its registration check: the connector can't be loaded (its folder
// holds none), so the output's Initialize returns before the check and the send ends with the load's error. Before that the
// file is copied beside itself under the name it is sent with, and the progress shows that name.
public class ConnectorSendTests : IDisposable
{
    readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ipsx-send-" + Guid.NewGuid().ToString("N"))).FullName;
    Plugin _plugin;

    public void Dispose() { try { Directory.Delete(_dir, true); } catch (IOException) { } }

    IPluginContext Begin(string filename, bool eliminateCounter = false)
    {
        typeof(ConnectorDrareNoFactory).ToString();
        IPSxServiceApi.Project.Current = new IPSxServiceApi.Project();
        PluginFactory factory = PluginManager.GetFactory("ConnectorDrareNo");
        var settings = (ConnectorDrareNoSettings)factory.CreateSettings();
        settings.Target = "DrareNo.FTP.dll";
        settings.BaseDirectory = _dir;
        settings.EliminateCounterForSingleDocument = eliminateCounter;
        if (filename != null) settings.Filename = new IPSxCore.Expression.StringExpression(filename);
        _plugin = factory.CreateInstance(null);
        IPluginContext context = _plugin.Begin(settings);
        context.Stream = new StreamContext();
        context.Stream.Global.Summary.DestinationsCount = 1;
        return context;
    }

    string LoadError { get { return "The connector " + Path.Combine(_dir, "DrareNo.FTP.dll"); } }

    // A batch typed as the field-entry panel does it, checked in and out (Storage), sends each of its documents under
    // the connector's file name expression of the batch's and the document's names and fields.
    [Fact]
    public void StoredBatchSendsTheNamesOfTheBatchAndOfEachDocument()
    {
        var loads = new IndexingType("Loads");
        loads.Fields.Add(new FieldDescriptor("Carrier"));
        var delivery = new IndexingType("Delivery");
        delivery.Fields.Add(new FieldDescriptor("Branch"));
        var batchTypes = TypesContext.BatchTypes;
        var documentTypes = TypesContext.DocumentTypes;
        TypesContext.SetIndexingTypes(ItemType.Batch, new List<IndexingType> { loads });   // the loaded project's types
        TypesContext.SetIndexingTypes(ItemType.Document, new List<IndexingType> { delivery });
        try
        {
            var batch = new Node(ItemType.Batch, "LD-0001", new Folder());
            ((Folder)batch.Item).SetKind(loads);
            ((FieldCollection)((Folder)batch.Item).Fields)[0].SetUserValue(batch, "Hansa");
            foreach (string branch in new[] { "North", "South", "East" })
            {
                var document = new Node(ItemType.Document, "Delivery_000" + (batch.Children.Count + 1), new Folder()) { Parent = batch };
                batch.Children.Add(document);
                ((Folder)document.Item).SetKind(delivery);
                ((FieldCollection)((Folder)document.Item).Fields)[0].SetUserValue(document, branch);
            }
            Storage.Save(batch, Path.Combine(_dir, "LD-0001"));
            Node stored = Storage.Load(Path.Combine(_dir, "LD-0001"));
            string file = Path.Combine(_dir, "batch.pdf");   // the batch's output file
            File.WriteAllText(file, "%PDF-1.4");

            var sent = new List<string>();
            foreach (Node document in stored.Children)
            {
                IPluginContext context = Begin("Batch.Name + \"-\" + Loads.Carrier + \"-\" + Document.Name + \"-\" + Delivery.Branch");
                context.Stream.Global.Document = (Folder)document.Item;
                context.Stream.Global.Variables["OutBatchPath"] = file;
                Assert.StartsWith(LoadError, Assert.Throws<UserException>(() => _plugin.End(context)).Message);
                sent.Add(Progress.PageName);
            }

            var names = new[] { "LD-0001-Hansa-Delivery_0001-North.pdf", "LD-0001-Hansa-Delivery_0002-South.pdf", "LD-0001-Hansa-Delivery_0003-East.pdf" };
            Assert.Equal(names, sent);
            Assert.All(names, n => Assert.True(File.Exists(Path.Combine(_dir, n))));
        }
        finally { TypesContext.BatchTypes = batchTypes; TypesContext.DocumentTypes = documentTypes; }
    }

    // A stream of one image with its output file, in a document of its own, sends the file (named after the
    // document, its counter kept) up to the connector, with no exception of the core on the way.
    [Fact]
    public void StreamOfOneImageSendsItsFile()
    {
        IPluginContext context = Begin(null, true);
        var document = new Node(ItemType.Document, "Invoice_0003", new Folder());
        ((Folder)document.Item).SetKind(new IndexingType("Invoice"));
        context.Stream.Global.Document = (Folder)document.Item;
        context.Stream.LastImage = true;
        string image = Path.Combine(_dir, "Scan_0007.jpg");
        File.WriteAllBytes(image, new byte[] { 0xFF, 0xD8, 0xFF, 0xD9 });
        context.Stream.Global.Variables["OutImagePath"] = image;

        Assert.StartsWith(LoadError, Assert.Throws<UserException>(() => _plugin.Run(context)).Message);
        Assert.Equal("Invoice_0007.jpg", Progress.PageName);
        Assert.Equal(ProgressPhase.Created, Progress.Phase);
        Assert.True(File.Exists(Path.Combine(_dir, "Invoice_0007.jpg")));
    }

    // A stream of three documents of no batch, their pages made as the README makes them (no side), starts each
    // document and page and names each file; the last image sends them (the connector's load error ends the send after the
    // first, under its document's name).
    [Fact]
    public void DocumentsWhosePagesHaveNoSideAreEachStartedAndSent()
    {
        IPluginContext context = Begin("Document.Name");
        foreach (string name in new[] { "Invoice_0001", "Invoice_0002", "Invoice_0003" })
        {
            var document = new Node(ItemType.Document, name, new Folder());
            ((Folder)document.Item).SetKind(new IndexingType("Invoice"));
            var page = new Node(ItemType.Page, "Page 1", new Page()) { Parent = document };
            page.Children.Add(new Node(ItemType.Child, "front", new Image()) { Parent = page });
            context.Stream.Global.Document = (Folder)document.Item;
            context.Stream.Global.Page = (Page)page.Item;
            string image = Path.Combine(_dir, "Scan" + name.Substring(7) + ".jpg");
            File.WriteAllBytes(image, new byte[] { 0xFF, 0xD8, 0xFF, 0xD9 });
            context.Stream.Global.Variables["OutImagePath"] = image;
            context.Stream.LastImage = name.EndsWith("3");
            if (!context.Stream.LastImage) _plugin.Run(context);
        }

        Assert.StartsWith(LoadError, Assert.Throws<UserException>(() => _plugin.Run(context)).Message);
        Assert.Equal("Invoice_0001.jpg", Progress.PageName);
        Assert.True(File.Exists(Path.Combine(_dir, "Invoice_0001.jpg")));
    }

    // A de-DE project's date and decimal fields are sent as the user typed them, whatever the process's culture.
    [Fact]
    public void DeDeDateAndDecimalAreSentAsTyped()
    {
        IPluginContext context = Begin(null);
        Culture project = Culture.Current;
        System.Globalization.CultureInfo process = System.Threading.Thread.CurrentThread.CurrentCulture;
        try
        {
            Culture.Current = new Culture("de-DE");
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");
            var type = new IndexingType("Invoice");
            type.Fields.Add(new FieldDescriptor("Date", new FieldType(BaseType.TypeDate), null));
            type.Fields.Add(new FieldDescriptor("Total", new FieldType(BaseType.TypeDecimal), null));
            var document = new Node(ItemType.Document, "Invoice_0001", new Folder());
            ((Folder)document.Item).SetKind(type);
            var fields = (FieldCollection)((Folder)document.Item).Fields;
            fields[0].SetUserValue(document, "28.10.2026");
            fields[1].SetUserValue(document, "1234,50");
            var send = context.GetType().GetMethod("GetFieldValue", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            Assert.Equal(new[] { "28.10.2026", "1234,50" }, fields.Select(f => (string)send.Invoke(context, new object[] { f, context.Settings })));
        }
        finally { Culture.Current = project; System.Threading.Thread.CurrentThread.CurrentCulture = process; }
    }
}
