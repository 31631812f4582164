/*
 * Drives an import connector and a document output plugin through one shared StreamContext, the
 * way a host runs them. Each import run puts one inbox file's image on the stream. The test then
 * builds a document for that file, with a type, a Number field, a counter and a name from the
 * naming expression. The output run writes the document if the condition lets it through. The
 * constructor fills the inbox with two PNGs and points the temp directory and the current project
 * below a per-test folder, and Dispose resets both statics. The last test runs the connector alone
 * to see how it asks the application after a refused export to one of two destinations.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using IPSxCore;
using IPSxCore.Expression;
using IPSxPlugin;
using Xunit;

// A stream run as a host runs it: 065's import hands one file of a connector's folder per run, the host makes each file a
// document (type, field, counter, name by the naming expression), and 018's output writes the documents its condition keeps.
public class StreamRunTests : IDisposable
{
    /// <summary>
    /// xUnit creates one instance per test, so each test gets its own folder here, and Dispose
    /// deletes the whole tree.
    /// </summary>
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ipsx-stream-tests-" + Guid.NewGuid().ToString("N"));
    readonly string _inbox, _out;

    public StreamRunTests()
    {
        // The call's only effect is to load the connector's type, and with it its assembly, before
        // Run looks the factories up by name.
        typeof(ConnectorDrareNoFactory).ToString();
        // The inbox sits under a repository folder because the import config in Run names that
        // folder as the connection root and sets Folder to "/inbox" below it.
        _inbox = Directory.CreateDirectory(Path.Combine(_dir, "repository", "inbox")).FullName;
        _out = Directory.CreateDirectory(Path.Combine(_dir, "out")).FullName;
        // The output plugin writes into _out, which is the folder the assertions build their
        // expected paths from.
        SystemVariables.TempDir = _out;
        // A current project with a file path under the test folder; Dispose sets this static back
        // to null.
        IPSxServiceApi.Project.Current = new IPSxServiceApi.Project { FilePath = Path.Combine(Directory.CreateDirectory(Path.Combine(_dir, "project")).FullName, "project.ipsx") };
        Picture("a.png", 100);   // becomes the invoice
        Picture("b.png", 60);    // becomes the receipt
    }

    public void Dispose()
    {
        IPSxServiceApi.Project.Current = null;
        Plugin.Application = null;
        try { Directory.Delete(_dir, true); } catch (IOException) { }
    }

    /// <summary>
    /// Writes a white PNG of the given width and height 40 with a black square. The widths 100 and
    /// 60 let the first test tell which imported file each TIFF came from.
    /// </summary>
    void Picture(string name, int width)
    {
        using (var bitmap = new Bitmap(width, 40))
        {
            using (var g = Graphics.FromImage(bitmap)) { g.Clear(Color.White); g.FillRectangle(Brushes.Black, 5, 5, 20, 20); }
            bitmap.Save(Path.Combine(_inbox, name), ImageFormat.Png);
        }
    }

    /// <summary>
    /// Run pairs the n-th imported file with entry n - 1. The widths 100 then 60 read back in the
    /// first test show that a.png is imported first.
    /// </summary>
    static readonly (string Type, string Number)[] Documents = { ("Invoice", "A-17"), ("Receipt", "R-5") };

    /// <summary>Imports the inbox and outputs each file as a one-page TIFF document named by the naming expression; the documents' output paths.</summary>
    List<string> Run(BooleanExpression condition)
    {
        // The import is in input mode, with a target assembly and a config file whose connection
        // root is the parent of the inbox, so the folder "/inbox" resolves to it.
        var import = (ConnectorDrareNoSettings)PluginManager.GetFactory("ConnectorDrareNo").CreateSettings();
        import.Input = true;
        import.Target = "IPSxPlugin.Tests.dll";
        import.BaseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        import.ConfigFile = Path.Combine(_dir, "import.config");
        File.WriteAllText(import.ConfigFile, "<config target=\"IPSxPlugin.Tests.dll\"><connection root=\"" + Path.GetDirectoryName(_inbox) + "\"/></config>");
        import.Folder = "/inbox";
        // The output writes TIFF and keeps a document only when Condition allows it; the first
        // test passes null and every document is written.
        var output = (OutputSettings)PluginManager.GetFactory("OutputDocument").CreateSettings();
        output.FormatId = "tif";
        output.Condition = condition;
        // For the first document this gives "Invoice" + "_" + "A-17" + "_" + "1", that is
        // Invoice_A-17_1, the file name the first test expects.
        var naming = new IPSxCore.Expression.StringExpression("Document.Type + \"_\" + Document.Number + \"_\" + String(Document.Counter)");

        Plugin input = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null), writer = PluginManager.GetFactory("OutputDocument").CreateInstance(null);
        // Both plugins begin before any run. The finally block below ends and frees both contexts
        // when a run throws.
        IPluginContext inContext = input.Begin(import), outContext = writer.Begin(output);
        // Both contexts share one StreamContext. The image the import run puts on it is what the
        // output run writes, and the status the import sets is checked after each run.
        var stream = inContext.Stream = outContext.Stream = new StreamContext();
        var written = new List<string>();
        try
        {
            // Runs one more time than there are documents. The loop expects that extra import run,
            // with the files used up, to set StatusStop; otherwise Documents[n - 1] would index
            // past the array.
            for (int n = 1; n <= Documents.Length + 1; n++)
            {
                // Cleared before each import run, so the image the output sees can only be the one
                // this run put on the stream.
                stream.Global.Image = null;
                input.Run(inContext);
                if (stream.Status == StreamContext.StatusStop) break;
                var document = new Folder { IndexingType = new IndexingType(Documents[n - 1].Type), Fields = new FieldCollection { new Field(new FieldDescriptor("Number"), Documents[n - 1].Number) } };
                stream.Global.Document = document;
                // The counter is the loop index, 1 then 2, and the naming expression turns it into
                // the last part of the name.
                stream.Global.Variables["Document.Counter"] = n;
                // The document and the counter are set on the stream first because the naming
                // expression is evaluated over the stream's variables.
                document.Name = (string)naming.Evaluate(stream.GetVariables(), false);
                stream.NewDocument = stream.LastImage = true;   // each file is a document of one page
                // Page index and total image count are both n, so each run adds one one-page
                // document to the stream.
                stream.Global.PageIndex = stream.Global.ImageTotalCount = n;
                writer.Run(outContext);
                // OutputPath stays null for a document the condition drops, which is why the
                // second test collects only the receipt.
                if (document.OutputPath != null) written.Add((string)document.OutputPath);
            }
        }
        finally
        {
            input.End(inContext); input.Free(inContext);
            writer.End(outContext); writer.Free(outContext);
        }
        return written;
    }

    /// <summary>
    /// The using closes the TIFF after its width is read, so Dispose can delete the folder.
    /// </summary>
    static int Width(string tiff) { using (var image = System.Drawing.Image.FromFile(tiff)) return image.Width; }

    [Fact]
    public void ImportedFilesAreWrittenAsDocumentsNamedByTheNamingExpression()
    {
        var written = Run(null);

        Assert.Equal(new[] { Path.Combine(_out, "Invoice_A-17_1.tif"), Path.Combine(_out, "Receipt_R-5_2.tif") }, written);
        Assert.Equal(new[] { 100, 60 }, written.Select(Width));   // each document holds the image read from its imported file
    }

    [Fact]
    public void TheOutputConditionKeepsOnlyTheDocumentsOfOneType()
    {
        // Only the second document matches. It keeps counter 2 in its name even though it is the
        // only file written.
        var written = Run(new BooleanExpression("Document.Type == \"Receipt\" && !IsNullOrEmpty(Document.Number)"));

        Assert.Equal(new[] { Path.Combine(_out, "Receipt_R-5_2.tif") }, written);
        Assert.Equal(new[] { "Receipt_R-5_2.tif" }, Directory.GetFiles(_out).Select(Path.GetFileName));
    }

    [Fact]
    public void AConditionWithASyntaxErrorIsReportedAndNothingIsWritten()
    {
        // The closing quote is missing, so parsing fails before Run. The test checks that Run
        // turns this into a UserException and writes nothing.
        var condition = new BooleanExpression("Document.Type == \"Invoice");
        Assert.False(condition.Parse());
        Assert.True(condition.HasError);

        var ex = Assert.Throws<UserException>(() => Run(condition));
        Assert.Equal("Invalid condition: Missing '\"' at position 26 of 'Document.Type == \"Invoice'", ex.Message);
        Assert.Empty(Directory.GetFiles(_out));
    }

    [Fact]
    public void AnExportOfADocumentRefusedForOneOfTwoDestinationsAsksTheApplicationWhetherTheOthersGoOn()
    {
        // Here only the connector runs, with a different target, no config file and a stream built
        // by hand.
        var settings = (ConnectorDrareNoSettings)PluginManager.GetFactory("ConnectorDrareNo").CreateSettings();
        settings.Target = "DrareNo.FTP.dll";
        settings.BaseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        Plugin plugin = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null);
        IPluginContext context = plugin.Begin(settings);
        context.Stream = new StreamContext();
        var batchNode = new Node("Batch 1") { Type = ItemType.Batch };                     // the stream names only the document: its batch is the node's ancestor
        batchNode.Item = new Folder { Name = "Batch 1", Node = batchNode };
        context.Stream.Global.Document = new Folder { Name = "Invoice 1", Node = new Node("Invoice 1") { Type = ItemType.Document, Parent = batchNode } };
        context.Stream.Global.Variables["OutImagePath"] = Path.Combine(_out, "page.tif");   // the stream's variables are copied for the file name
        // With two destinations the connector asks whether the others go on, and afterwards the
        // count drops to 1.
        context.Stream.Global.Summary.DestinationsCount = 2;
        var asked = new List<AppEvent>();
        Plugin.Application = new PluginApplication();
        Plugin.Application.Event += e => { asked.Add(e); e.Result = true; };   // the user cancels the other destinations

        // The refused export ends in an IgnoreException after exactly one showCancel event, which
        // carries the error "Not registered".
        Assert.Throws<IgnoreException>(() => plugin.Run(context));
        Assert.Equal("showCancel", (string)asked.Single().Name);
        Assert.Equal("Not registered", ((Exception)asked.Single().Exception).Message);
        Assert.Equal(1, context.Stream.Global.Summary.DestinationsCount);
        plugin.Free(context);
    }
}
