using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IDRSNET;
using IPSxCore;
using IPSxPlugin;
using IPSxServiceApi;
using Xunit;

// What the designer's wizards make, saved in project.ipsx and loaded again (008 on the core), and 065's export where the
// program hosts the plug-in.
public class ProjectSaveLoadTests
{
    // Create-project wizard, image operations, naming: the types' naming, the operations that have no
    // factory here and a table field's columns come back from the file; a handler plug-in folder does not stop the load.
    [Fact]
    public void SavedProjectKeepsNamingOperationsAndTableColumns()
    {
        var project = new Project();
        var batch = new BatchDefinition { DisplayName = "Mail" };
        batch.IndexingType.Naming = new IPSxCore.Expression.StringExpression("\"Mail \" + Batch.Counters[Mail]");
        ((IHierarchicalData)batch).Parent = project.Batches;
        var invoice = new DocumentDefinition(project.Documents) { DisplayName = "Invoice" };
        var lines = new FieldDescriptor("Lines", new FieldType(BaseType.Void), null);
        lines.Add(new FieldDescriptor("Ref"));
        lines.Add(new FieldDescriptor("Amount", new FieldType(BaseType.Currency), null));
        invoice.Fields.Add(lines);
        new ExtractBlankSettings { Name = "ExtractBlank", Parent = project.Operations };
        var extract = ExtractDataFactory.MyCreateSettings();
        extract.Parent = project.Operations;
        extract.SetOption("action", "DocumentSeparation");
        new Zone("Barcode", Zone.AreaType.Bcr, new CIDRSRect(10, 20, 200, 60), 0, extract.Zones);
        var stack = new OperationStackSettings { Parent = project.Operations };
        stack.Stack.Add("Deskew", true);
        stack.AddRotation(90);
        string dir = Path.Combine(Path.GetTempPath(), "ipsx-saveload-" + Guid.NewGuid().ToString("N"), "Invoices");
        project.SaveAs(Path.Combine(dir, "project.ipsx"));
        Directory.CreateDirectory(Path.Combine(dir, "Plugins", "mcxxeStamp"));
        try
        {
            var loaded = new Project(Path.Combine(dir, "project.ipsx"), true);

            Assert.Equal("\"Mail \" + Batch.Counters[Mail]", (string)loaded.Batches.Single().IndexingType.Naming.Expression);
            var table = ((FieldDescriptorCollection)loaded.Documents.Single().Fields).Single();
            Assert.Equal("TableField", table.Type.Name);   // the type 065's export sends as a table
            Assert.Equal(new[] { "Ref", "Amount" }, table.Children.Select(c => c.Name));
            Assert.Equal(BaseType.Currency, table.Children[1].Type.BaseType);
            Assert.Equal(new[] { typeof(ExtractBlankSettings), typeof(ExtractSettings), typeof(OperationStackSettings) }, loaded.Operations.Select(o => o.GetType()));
            var zone = ((ExtractSettings)loaded.Operations[1]).Zones.Single();
            Assert.Equal(new[] { "Barcode", "200" }, new[] { zone.DisplayName, zone.BoundingRect.Right.ToString() });
            Assert.Equal("DocumentSeparation", loaded.Operations[1].Options["action"]);
            var elements = ((OperationStackSettings)loaded.Operations[2]).Stack.Elements;
            Assert.Equal(new[] { "Deskew", "Rotate" }, elements.Select(e => e.Settings.Name));
            Assert.Equal("90", elements[1].Settings.Options["Angle"]);
            Assert.Equal(new[] { "Page.IsBlank", "Image.Barcode" }, loaded.GetVariablesFromOperations().Select(v => (string)v.FullName));
            Assert.Empty(loaded.EventHandlers);
            Assert.False(loaded.HasChanges());
        }
        finally { Project.UnloadCurrent(); Directory.Delete(Path.GetDirectoryName(dir), true); }
    }

    // Where the plug-ins' assembly is not loaded (059's bin, where 008 re-saves a downloaded configuration), operations of
    // its types are written back as they were read: ExtractData with its zones, the stack with its operations.
    [Fact]
    public void OperationsOfATypeNotLoadedAreWrittenBackUnchanged()
    {
        var project = new Project();
        var extract = ExtractDataFactory.MyCreateSettings();
        extract.Parent = project.Operations;
        new Zone("Barcode", Zone.AreaType.Bcr, new CIDRSRect(10, 20, 200, 60), 0, extract.Zones);
        new OperationStackSettings { Parent = project.Operations }.AddRotation(90);
        string dir = Path.Combine(Path.GetTempPath(), "ipsx-unresolved-" + Guid.NewGuid().ToString("N"), "Invoices"), file = Path.Combine(dir, "project.ipsx");
        project.SaveAs(file);
        File.WriteAllText(file, File.ReadAllText(file).Replace(", IPSxPlugin\"", ", IPSxPluginNotHere\""));
        Func<string> operations = () => System.Xml.Linq.XDocument.Load(file).Descendants("Operations").First().ToString();
        string before = operations();
        try
        {
            new Project(file, true).Save();
            Assert.Contains("IPSxPluginNotHere", before);
            Assert.Equal(before, operations());
        }
        finally { Project.UnloadCurrent(); Directory.Delete(Path.GetDirectoryName(dir), true); }
    }

    // 008/059's stored batch (Storage.Save and Load, as the check-in and check-out write and read it): a table field comes
    // back with its columns and rows of cells, as 065's export sends it cell by cell.
    [Fact]
    public void StoredBatchKeepsATableFieldsCells()
    {
        var lines = new FieldDescriptor("Lines", new FieldType(BaseType.Void), null);
        lines.Add(new FieldDescriptor("Ref"));
        lines.Add(new FieldDescriptor("Amount", new FieldType(BaseType.TypeDecimal), null));
        var table = new Field(lines, null);
        table.AddFields(); table.CurrentFields[0].Value = "A"; table.CurrentFields[1].Value = 12.5m;
        table.AddFields(); table.CurrentFields[0].Value = "B";
        var batch = new Node(ItemType.Batch, "Batch 1", new Folder());
        batch.Fields.Add(table);
        string path = Path.Combine(Path.GetTempPath(), "ipsx-table-" + Guid.NewGuid().ToString("N"));
        Storage.Save(batch, path);
        try
        {
            Field loaded = Storage.Load(path).Fields.Single();
            Assert.Equal("TableField", loaded.Descriptor.Type.Name);
            var rows = Assert.IsType<List<List<Field>>>(loaded.Value);
            Assert.Equal(new object[] { "Ref", "A", "Amount", 12.5m, "Ref", "B", "Amount", null }, rows.SelectMany(r => r.SelectMany(c => new[] { c.Name, c.Value })));
            Assert.Same(loaded.Descriptor.Children[1], rows[1][1].Descriptor);
        }
        finally { File.Delete(path + ".idx"); File.Delete(path + ".dat"); }
    }

    // The connector (065) in the program: with the host application set before the plug-in is made, an export refused for one of
    // two destinations asks the host whether the others go on.
    [Fact]
    public void ExportUnderAHostAsksTheHostWhenADestinationFails()
    {
        typeof(ConnectorDrareNoFactory).ToString();
        Project.Current = new Project();
        var asked = new List<AppEvent>();
        Plugin.Application = new PluginApplication();
        Plugin.Application.Event += e => { asked.Add(e); e.Result = true; };   // the user cancels the other destinations
        PluginFactory factory = PluginManager.GetFactory("ConnectorDrareNo");
        var settings = (ConnectorDrareNoSettings)factory.CreateSettings();
        settings.Target = "DrareNo.FTP.dll";
        settings.BaseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        Plugin plugin = factory.CreateInstance(null);
        var context = plugin.Begin(settings);
        try
        {
            context.Stream = new StreamContext();
            var batchNode = new Node("Batch 1") { Type = ItemType.Batch };
            batchNode.Item = new Folder { Name = "Batch 1", Node = batchNode };
            context.Stream.Global.Document = new Folder { Name = "Invoice 1", Node = new Node("Invoice 1") { Type = ItemType.Document, Parent = batchNode } };
            context.Stream.Global.Variables["OutImagePath"] = Path.Combine(Path.GetTempPath(), "page.tif");
            context.Stream.Global.Summary.DestinationsCount = 2;

            Assert.Throws<IgnoreException>(() => plugin.Run(context));
            Assert.Equal("showCancel", asked.Single().Name);
        }
        finally { plugin.Free(context); Plugin.Application = null; Project.Current = null; }
    }
}
