/*
 * Exercises the connector plug-in's import path, and its refusals, against a test repository
 * defined here that shows the folders and files below a root directory as connector nodes.
 * Settings writes a config file whose connection element carries the root or FTP parameters, and
 * Import drives one session: Begin, Run until the stream stops, End, Free, collecting each handed
 * file. The tests cover one file per run with a diff state file in service mode, whole listings
 * outside it, PDF and TIFF split into pages, and errors from an office file, an unreachable server
 * and an unregistered external export. All tests share one current project whose folder receives
 * the state file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using BitMiracle.LibTiff.Classic;
using DrareNo;
using DrareNo.Base;
using IPSxCore;
using IPSxPlugin;
using Xunit;
using DataNode = DrareNo.Base.DataContract.Node;
using ErrorCode = DrareNo.Base.ErrorCode;

/// <summary>The repository the import tests read: a connector (its configuration face) whose folders are folders below "root".</summary>
public class FolderRepositoryApi : ConfigBaseApi
{
    public FolderRepositoryApi() : base(new FolderWrapper()) { }

    class FolderConfig : ConfigBase
    {
        /// <summary>
        /// Declares a single connection parameter, "root", and an empty second list.
        /// </summary>
        public FolderConfig() : base("Folder", "Folder", new List<string> { "root" }, new List<string>()) { }
        /// <summary>
        /// Connecting goes through the wrapper's own Connect, so a connection from the config is
        /// never built.
        /// </summary>
        protected override ConnectionBase CreateConnection(ConfigBase config) { throw new NotSupportedException(); }
    }

    class FolderWrapper : Wrapper
    {
        string root;
        bool files;

        public FolderWrapper() : base(new FolderConfig()) { }

        /// <summary>
        /// Handles "root" and "showFiles" here; showFiles is on only for the exact text "true"; any
        /// other label goes to the base, whose answer is returned.
        /// </summary>
        public override bool SetParameter(string label, string value)
        {
            if (label == "root") root = value;
            else if (label == "showFiles") files = value == "true";
            else return base.SetParameter(label, value);
            return true;
        }

        public override bool Connect()
        {
            // A missing root fails the connection with the framework's ServerInvalid code.
            if (!Directory.Exists(root)) throw new ICException(ErrorCode.ServerInvalid, "Invalid connection", "No repository at " + root);
            // The assignment yields true, which is returned.
            return Connected = true;
        }

        protected override void Reset() { }

        public override List<DataNode> GetNodes(string id)
        {
            // Ids are "/"-separated paths below root: "/inbox" maps to root/inbox and its children
            // get ids such as "/inbox/a.jpg".
            string dir = Path.Combine(root, id.TrimStart('/'));
            var nodes = Directory.GetDirectories(dir).Select(d => new DataNode { Id = id + "/" + Path.GetFileName(d), Name = Path.GetFileName(d), Type = "Folder" });
            // Files appear only with showFiles set; otherwise only folders are listed.
            if (files) nodes = nodes.Concat(Directory.GetFiles(dir).Select(f => new DataNode { Id = id + "/" + Path.GetFileName(f), Name = Path.GetFileName(f), Type = "File" }));
            // Sorting by name gives a stable order, so files are handed out as a.jpg, b.png,
            // c.bmp.
            return nodes.OrderBy(n => n.Name).ToList();
        }

        public override List<DrareNo.Base.DataContract.ObjectType> GetObjectTypes(string id) { return new List<DrareNo.Base.DataContract.ObjectType>(); }

        public override bool AddObject<T>(T ruleSet, Evaluator evaluator, Dictionary<string, string> fields, IEnumerable<string> list) { throw new NotSupportedException(); }

        /// <summary>
        /// Copies the file the id names below root to the target path, overwriting it.
        /// </summary>
        public override void Download(string id, string path) { File.Copy(Path.Combine(root, id.TrimStart('/')), path, true); }
    }
}

public class ConnectorImportTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ipsx-import-tests-" + Guid.NewGuid().ToString("N"));
    readonly string _inbox, _project;

    public ConnectorImportTests()
    {
        // Touching the factory type loads its assembly, so PluginManager can find
        // "ConnectorDrareNo".
        typeof(ConnectorDrareNoFactory).ToString();
        _inbox = Directory.CreateDirectory(Path.Combine(_dir, "repository", "inbox")).FullName;
        _project = Directory.CreateDirectory(Path.Combine(_dir, "project")).FullName;
        // The current project's folder is where the import keeps its diff state, as the first test
        // reads it back from there.
        IPSxServiceApi.Project.Current = new IPSxServiceApi.Project { FilePath = Path.Combine(_project, "project.ipsx") };
    }

    public void Dispose()
    {
        // Undoes the service mode the first test switches on.
        SystemVariables.IsService = false;
        IPSxServiceApi.Project.Current = null;
        try { Directory.Delete(_dir, true); } catch (IOException) { }
    }

    /// <summary>
    /// Builds import settings whose config file names the target and carries the given connection
    /// attributes; the "/inbox" node is listed and the token "inbox" names the state file
    /// inbox.dif.
    /// </summary>
    ConnectorDrareNoSettings Settings(string target, string connection)
    {
        var s = (ConnectorDrareNoSettings)PluginManager.GetFactory("ConnectorDrareNo").CreateSettings();
        s.Input = true;
        s.Target = target;
        // Targets are looked up beside the test binaries, where this assembly and its
        // FolderRepositoryApi are.
        s.BaseDirectory = AppDomain.CurrentDomain.BaseDirectory;
        s.ConfigFile = Path.Combine(_dir, "import.config");
        File.WriteAllText(s.ConfigFile, "<config target=\"" + target + "\"><connection " + connection + "/></config>");
        s.Folder = "/inbox";
        s.Token = "inbox";
        return s;
    }

    /// <summary>
    /// Root is the parent of the inbox folder, so the node "/inbox" is that folder.
    /// </summary>
    ConnectorDrareNoSettings Repository() { return Settings("IPSxPlugin.Tests.dll", "root=\"" + Path.GetDirectoryName(_inbox) + "\""); }

    static List<string> Import(ConnectorDrareNoSettings settings) { return Import(settings, File.ReadAllText); }

    /// <summary>One import session: Begin, Run until the stream stops, End; the files (read by read) in the order the runs handed them to the stream.</summary>
    static List<T> Import<T>(ConnectorDrareNoSettings settings, Func<string, T> read)
    {
        Plugin plugin = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null);
        IPluginContext context = plugin.Begin(settings);
        context.Stream = new StreamContext();
        var taken = new List<T>();
        // At most ten runs guard against a plug-in that never stops; with three files the fourth
        // run stops.
        for (int run = 0; run < 10; run++)
        {
            // Cleared before each run, so the null asserted after the loop shows the stopping run
            // handed no image.
            context.Stream.Global.Image = null;
            plugin.Run(context);
            if (context.Stream.Status == StreamContext.StatusStop) break;
            taken.Add(read((string)context.Stream.Global.Image.PathOnDisk));
        }
        Assert.Equal(StreamContext.StatusStop, context.Stream.Status);
        Assert.Null(context.Stream.Global.Image);
        plugin.End(context);
        plugin.Free(context);
        return taken;
    }

    [Fact]
    public void ImportHandsOneFilePerRunAndTheDiffStateSkipsImportedFilesNextTime()
    {
        File.WriteAllText(Path.Combine(_inbox, "a.jpg"), "first");
        File.WriteAllText(Path.Combine(_inbox, "b.png"), "second");
        File.WriteAllText(Path.Combine(_inbox, "c.bmp"), "third");
        SystemVariables.IsService = true;                         // the service lists only what the state does not hold

        Assert.Equal(new[] { "first", "second", "third" }, Import(Repository()));
        string state = Path.Combine(_project, "inbox.dif");
        // The state holds the imported ids one per line, with no .tmp file left beside it.
        Assert.Equal(new[] { "/inbox/a.jpg", "/inbox/b.png", "/inbox/c.bmp" }, File.ReadAllLines(state));
        Assert.False(File.Exists(state + ".tmp"));

        File.WriteAllText(Path.Combine(_inbox, "d.jpg"), "fourth");
        // Only d.jpg is missing from the state, so only it is imported.
        Assert.Equal(new[] { "fourth" }, Import(Repository()));
        Assert.Empty(Import(Repository()));                       // nothing new: the first run stops the stream
    }

    [Fact]
    public void OutsideTheServiceTheFolderIsListedWholeWithoutSubFoldersAndOtherFiles()
    {
        // A folder named like an image and the .txt and .docx files are left out; only scan.jpg is
        // imported.
        Directory.CreateDirectory(Path.Combine(_inbox, "old.jpg"));
        File.WriteAllText(Path.Combine(_inbox, "notes.txt"), "notes");
        File.WriteAllText(Path.Combine(_inbox, "letter.docx"), "letter");   // office files only with SystemVariables.ImportOffice
        File.WriteAllText(Path.Combine(_inbox, "scan.jpg"), "scan");

        Assert.Equal(new[] { "scan" }, Import(Repository()));
        // No state is kept outside the service.
        Assert.Equal(new[] { "scan" }, Import(Repository()));     // no state: the next session takes it again
        Assert.False(File.Exists(Path.Combine(_project, "inbox.dif")));
    }

    [Fact]
    public void PdfAndMultiPageTiffFilesAreSplitIntoOnePagePerRun()
    {
        var pdf = new PdfSharp.Pdf.PdfDocument();
        pdf.AddPage().Width = PdfSharp.Drawing.XUnit.FromPoint(72);   // one inch: 300 pixels
        pdf.AddPage().Width = PdfSharp.Drawing.XUnit.FromPoint(144);
        pdf.Save(Path.Combine(_inbox, "a.pdf"));
        using (Tiff tif = Tiff.Open(Path.Combine(_inbox, "b.tif"), "w"))
            for (int page = 1; page <= 3; page++)
            {
                // Page p is 10·p pixels wide and 4 rows high, 8-bit grayscale.
                tif.SetField(TiffTag.IMAGEWIDTH, 10 * page); tif.SetField(TiffTag.IMAGELENGTH, 4);
                tif.SetField(TiffTag.BITSPERSAMPLE, 8); tif.SetField(TiffTag.SAMPLESPERPIXEL, 1);
                tif.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK); tif.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
                for (int row = 0; row < 4; row++) tif.WriteScanline(new byte[10 * page], row);
                // Each WriteDirectory closes one page, giving three pages.
                tif.WriteDirectory();
            }

        var widths = Import(Repository(), file => { using (var image = System.Drawing.Image.FromFile(file)) return image.Width; });
        // a.pdf sorts before b.tif, so the two PDF pages (300 and 600) come before the TIFF pages
        // of 10, 20 and 30.
        Assert.Equal(new[] { 300, 600, 10, 20, 30 }, widths);
    }

    [Fact]
    public void AnOfficeFileIsRefusedWhereNoOfficeConverterIsInstalled()
    {
        File.WriteAllText(Path.Combine(_inbox, "letter.docx"), "letter");
        // ImportOffice is static, so its value is saved and put back in finally.
        bool office = SystemVariables.ImportOffice;
        SystemVariables.ImportOffice = true;
        try
        {
            Plugin plugin = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null);
            IPluginContext context = plugin.Begin(Repository());
            context.Stream = new StreamContext();
            // Run refuses the .docx before any image is handed to the stream.
            Assert.Contains("can't be converted", Assert.Throws<UserException>(() => plugin.Run(context)).Message);
            plugin.End(context);
            plugin.Free(context);
        }
        finally { SystemVariables.ImportOffice = office; }
    }

    [Fact]
    public void AConnectorThatCannotConnectEndsTheImportWithItsError()
    {
        // Port 0 lets the system pick a free port; stopping the listener right away leaves nothing
        // listening on it.
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();                                           // nobody answers there
        // The password is put into the config encrypted with the framework's Crypto.Encrypt.
        var settings = Settings("DrareNo.FTP.dll", "protocol=\"0\" server=\"127.0.0.1\" port=\"" + port + "\" username=\"ftpuser\" password=\"" + DrareNo.Crypto.Encrypt("secret") + "\"");
        Plugin plugin = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null);
        IPluginContext context = plugin.Begin(settings);
        context.Stream = new StreamContext();
        context.Stream.Global.Summary.DestinationsCount = 1;

        var ex = Assert.Throws<UserException>(() => plugin.Run(context));
        // The message is the connector's text followed by its error code in parentheses.
        Assert.Equal("FTP connection faild to 127.0.0.1:" + port + "// (" + (int)ErrorCode.ServerInvalid + ")", ex.Message);   // the connector's message and code
        Assert.False(settings.Connected);
        plugin.End(context);
        plugin.Free(context);
    }

    [Fact]
    public void AnExternalOAuthExportIsRefusedByTheRegistrationBeforeItsTokenIsPlaced()
    {
        string repository = SystemVariables.DefaultRepositoryPath;
        SystemVariables.DefaultRepositoryPath = Path.Combine(_dir, "Repository");   // data folder: <dir>/Data
        // A token file placed in the data folder's temp folder.
        string token = Path.Combine(Directory.CreateDirectory(Path.Combine(_dir, "Data", "temp")).FullName, "box.token");
        File.WriteAllText(token, "token");
        try
        {
            var settings = Settings("DrareNo.FTP.dll", "");        // a connector that loads (the FTP connector beside the tests)
            settings.Input = false;
            settings.External = true;                              // would send through DrareNo.exe
            settings.OAuthBased = true;
            settings.Token = "box.token";                          // would move into the project's folder
            Plugin plugin = PluginManager.GetFactory("ConnectorDrareNo").CreateInstance(null);
            IPluginContext context = plugin.Begin(settings);
            context.Stream = new StreamContext();
            context.Stream.Global.Batch = new Folder { Name = "Batch 1" };
            context.Stream.Global.Summary.DestinationsCount = 1;

            Assert.Equal("Not registered", Assert.Throws<UserException>(() => plugin.Run(context)).Message);
            // The registration check fails first, so the token stays where it was and none reaches
            // the project folder.
            Assert.True(File.Exists(token));
            Assert.False(File.Exists(Path.Combine(_project, settings.Token)));
        }
        finally { SystemVariables.DefaultRepositoryPath = repository; }
    }
}
