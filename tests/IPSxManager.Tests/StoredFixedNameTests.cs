using System;
using System.Collections.Generic;
using System.IO;
using IPSxCore;
using IPSxPlugin;
using Xunit;

// A document the user named (Rename, not generated) keeps its fixed name through the batch storage (check-in and
// check-out), so 065 sends it under its whole name where it drops the counter of a generated one.
public class StoredFixedNameTests : IDisposable
{
    readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ipsx-fixed-" + Guid.NewGuid().ToString("N"))).FullName;

    public void Dispose() { try { Directory.Delete(_dir, true); } catch (IOException) { } }

    [Theory]
    [InlineData(false, "Contract_0002.pdf")]
    [InlineData(true, "Contract.pdf")]
    public void StoredDocumentIsSentUnderTheNameTheUserGave(bool generated, string sent)
    {
        var contract = new IndexingType("Contract");
        var document = new Node(ItemType.Document, "Document_0001", new Folder());
        ((Folder)document.Item).SetKind(contract);
        document.Rename("Contract_0002", generated, false);
        Storage.Save(document, Path.Combine(_dir, "stored"));
        var types = TypesContext.DocumentTypes;
        TypesContext.SetIndexingTypes(ItemType.Document, new List<IndexingType> { contract });   // the loaded project's types
        Folder stored;
        try { stored = (Folder)Storage.Load(Path.Combine(_dir, "stored")).Item; }
        finally { TypesContext.DocumentTypes = types; }
        stored.OutputPath = Path.Combine(_dir, "document.pdf");         // the document's output file
        File.WriteAllText(stored.OutputPath, "%PDF-1.4");

        typeof(ConnectorDrareNoFactory).ToString();
        IPSxServiceApi.Project.Current = new IPSxServiceApi.Project();
        PluginFactory factory = PluginManager.GetFactory("ConnectorDrareNo");
        var settings = (ConnectorDrareNoSettings)factory.CreateSettings();
        settings.Target = "DrareNo.FTP.dll";
        settings.BaseDirectory = _dir;                                   // holds no connector: behind the registration check
        settings.EliminateCounter = true;                                // as each run sets it for a batch of one document
        Plugin plugin = factory.CreateInstance(null);
        IPluginContext context = plugin.Begin(settings);
        context.Stream = new StreamContext();
        context.Stream.Global.Summary.DestinationsCount = 1;
        context.Stream.Global.Document = stored;

        Assert.StartsWith("The connector " + Path.Combine(_dir, "DrareNo.FTP.dll"), Assert.Throws<UserException>(() => plugin.End(context)).Message);
        Assert.Equal(sent, Progress.PageName);
    }
}
