using System;
using System.IO;
using IPSxCore;
using IPSxPlugin;
using Xunit;

public class IndexFieldExportTests
{
    static UserException Export(string baseDirectory)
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
        context.Stream.Global.Batch = new Folder { Name = "Batch 1", IndexingType = new IndexingType("Batch"), Fields = fields };
        context.Stream.Global.Summary.DestinationsCount = 1;
        try { return Assert.Throws<UserException>(() => plugin.Run(context)); }
        finally { plugin.Free(context); }
    }

    // Job 20 (065): a batch with index fields is exported as far as the registration check, which refuses.
    [Fact]
    public void BatchWithIndexFieldsIsExportedUpToTheRegistrationCheck()
    {
        Assert.Equal("Not registered", Export(AppDomain.CurrentDomain.BaseDirectory).Message);

        // where the connector can't be loaded the check is never reached: the fields are sent, then the batch's start fails with the load's error
        string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ipsx-fields-" + Guid.NewGuid().ToString("N"))).FullName;
        try { Assert.StartsWith("The connector " + Path.Combine(dir, "DrareNo.FTP.dll"), Export(dir).Message); }
        finally { Directory.Delete(dir, true); }
    }
}
