using System;
using System.Collections.Generic;
using System.IO;
using IPSxCore;
using IPSxPlugin;
using Xunit;

public class IndexFieldExportTests
{
    static UserException Export(string baseDirectory, Folder batch = null)
    {
        typeof(ConnectorDrareNoFactory).ToString();
        IPSxServiceApi.Project.Current = new IPSxServiceApi.Project();
        PluginFactory factory = PluginManager.GetFactory("ConnectorDrareNo");
        var settings = (ConnectorDrareNoSettings)factory.CreateSettings();
        settings.Target = "DrareNo.FTP.dll";
        settings.BaseDirectory = baseDirectory;
        Plugin plugin = factory.CreateInstance(null);
        var context = plugin.Begin(settings);
        context.Stream = new StreamContext();
        var notes = new FieldDescriptor("Notes") { IsMultiLines = true, IsMultiValues = true };
        var fields = new FieldCollection { new Field(new FieldDescriptor("Invoice"), "4711"), new Field(notes, "a;b") };
        context.Stream.Global.Batch = batch ?? new Folder { Name = "Batch 1", IndexingType = new IndexingType("Batch"), Fields = fields };
        context.Stream.Global.Summary.DestinationsCount = 1;
        try { return Assert.Throws<UserException>(() => plugin.Run(context)); }
        finally { plugin.Free(context); }
    }

    // The connector (065): a batch with index fields is exported as far as the registration check, which refuses.
    [Fact]
    public void BatchWithIndexFieldsIsExportedUpToTheRegistrationCheck()
    {
        Assert.Equal("Not registered", Export(AppDomain.CurrentDomain.BaseDirectory).Message);

        // where the connector can't be loaded the check is never reached: the fields are sent, then the batch's start fails with the load's error
        string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ipsx-fields-" + Guid.NewGuid().ToString("N"))).FullName;
        try { Assert.StartsWith("The connector " + Path.Combine(dir, "DrareNo.FTP.dll"), Export(dir).Message); }
        finally { Directory.Delete(dir, true); }
    }

    // A batch typed as the field-entry panel does it, stored and read back as check-in and check-out do, is exported
    // with the connector's other settings at their defaults up to the registration check (with no connector: its fields are sent,
    // then the batch's start fails with the load's error).
    [Fact]
    public void StoredTypedBatchIsExportedUpToTheRegistrationCheck()
    {
        var type = new IndexingType("Delivery");
        type.Fields.Add(new FieldDescriptor("Branch"));
        var batch = new Node(ItemType.Batch, "Delivery 7", new Folder());
        ((Folder)batch.Item).SetKind(type);
        ((FieldCollection)((Folder)batch.Item).Fields)[0].SetUserValue(batch, "12 March");
        string path = Path.Combine(Path.GetTempPath(), "ipsx-export-" + Guid.NewGuid().ToString("N"));
        string none = Directory.CreateDirectory(path + "-none").FullName;                  // a folder without the connector
        var types = TypesContext.BatchTypes;
        TypesContext.SetIndexingTypes(ItemType.Batch, new List<IndexingType> { type });   // the loaded project's types
        try
        {
            Storage.Save(batch, path);
            var stored = (Folder)Storage.Load(path).Item;
            Assert.Equal("Not registered", Export(AppDomain.CurrentDomain.BaseDirectory, stored).Message);
            Assert.StartsWith("The connector " + Path.Combine(none, "DrareNo.FTP.dll"), Export(none, stored).Message);
        }
        finally { TypesContext.BatchTypes = types; File.Delete(path + ".idx"); File.Delete(path + ".dat"); Directory.Delete(none); }
    }
}
