using System;
using System.IO;
using System.Security;
using System.Text;
using System.Xml;
using BRAROZO.X4D.WebVerify.Core;
using Xunit;

/// <summary>A Verify profile of its own in Mono's file registry, set before anything reads the registry.</summary>
public class CoreFixture : IDisposable
{
    public readonly string Registry = Path.Combine(Path.GetTempPath(), "wvcore_" + Guid.NewGuid().ToString("N"));
    public const string Profile = @"Verify\Verify_Core";

    public CoreFixture()
    {
        string key = Path.Combine(Registry, "LocalMachine", "software", "zendelor", "jalnevo", "dcore", "profiles", "verify", "verify_core");
        Values(key, "Connector", "ConnectorFS.Connector", "DocLevelCount", "4"); // batch, folder, document, page
        Values(Path.Combine(key, "connectorprofile"), "Root", Path.Combine(Registry, "root"), "Queue", "QVerify");
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Registry);

        // What the profile's administrator sets up: an (empty) component configuration and the help folder.
        Directory.CreateDirectory(Path.Combine(Help, "css"));
        File.WriteAllText(Path.Combine(Help, "css", "help.css"), "body{}");
        File.WriteAllText(Path.Combine(Registry, "secret.css"), "no");
        var c = new Zendelor.DCore.Interop.ControllerClass();
        c.Attach(Profile);
        c.Connect();
        c.Config.SetGlobalParameter(".OnlineHelp-Path", Help);
        var cfg = new Zendelor.LibDGraph2.Interop.DGraphClass();
        cfg.Root.CreateDescendant("Keys");
        c.Config.SetLocalConfigData(cfg.SaveToBinaryBuffer());

        // The project: document class Invoice, whose one verify group shows the field Vendor.
        // The field rules: Vendor must be given and start with a capital letter.
        var cid = new Zendelor.DCID.Interop.CIDClass();
        var vendor = cid.RegionTemplates.Create("Vendor", Zendelor.DCID.Interop.ERegionType.ciWord).ValidationScheme;
        vendor.AllowEmpty = false;
        vendor.Format = "[A-Z][A-Za-z ]*";
        var groups = cid.Documents.Create("Invoice", "").VerifyParameter.Groups;
        var group = groups[groups.Create("Main", -1)];
        group.FormatString = "Vendor";
        group.Fields.Create("Vendor", "Vendor");
        // A second document class, Receipt, whose one region is Total.
        cid.RegionTemplates.Create("Total", Zendelor.DCID.Interop.ERegionType.ciWord);
        var receipt = cid.Documents.Create("Receipt", "");
        receipt.Regions.Create("Total", "Total");
        groups = receipt.VerifyParameter.Groups;
        group = groups[groups.Create("Main", -1)];
        group.FormatString = "Total";
        group.Fields.Create("Total", "Total");
        c.Config.CID = cid;
        c.Disconnect();

        // Master data: the table Vendors compiled from a CSV file into the profile's database.
        string src = Path.Combine(Registry, "masterdata");
        Directory.CreateDirectory(src);
        File.WriteAllText(Path.Combine(src, "Vendors.csv"), "Name;City\nAcme Ltd;Berlin\nZeta AG;Rome\n");
        var cat = new Zendelor.DCat.Interop.InterpClass();
        foreach (string cmd in new[] { "cat_package dbm", "dbm_set_sourcepath {" + src + "}", "dbm_set_destpath {" + Path.Combine(Registry, "root", "Db") + "}",
            "dbm_set_tmppath {" + Path.Combine(Registry, "tmp") + "}", "dbm_create_src_db", "dbm_check_src {{Vendors Name City}}", "dbm_run_update db 1" })
            Assert.Equal(0, cat.Eval(cmd));
    }

    public string Help { get { return Path.Combine(Registry, "help"); } }

    static void Values(string dir, params string[] nv)
    {
        Directory.CreateDirectory(dir);
        string xml = "<values>";
        for (int i = 0; i < nv.Length; i += 2) xml += "<value name=\"" + nv[i] + "\" type=\"string\">" + SecurityElement.Escape(nv[i + 1]) + "</value>";
        File.WriteAllText(Path.Combine(dir, "values.xml"), xml + "</values>");
    }

    public void Dispose() { try { Directory.Delete(Registry, true); } catch (Exception) { } }
}

// The worker's command interpreter (007 Program.InvokeMethod), in process.
public class CoreTests : IClassFixture<CoreFixture>
{
    readonly CoreFixture fx;
    public CoreTests(CoreFixture fx) { this.fx = fx; }

    static XmlDocument Xml(Response r) { var d = new XmlDocument(); d.LoadXml(Encoding.UTF8.GetString(r.GetBlob())); return d; }
    static string Attr(XmlDocument d, string xpath, string name) { return ((XmlElement)d.SelectSingleNode(xpath)).GetAttribute(name); }

    [Fact] // the whole request URI, as 028 hands it on, keeps its first parameter; an item without '=' is empty
    public void QueryParamsKeepFirstParameter()
    {
        var q = new Program.QueryParams("Connect?Profile=P%201&Lang=de-DE&Flag");
        Assert.Equal("P 1", q["Profile"]);
        Assert.Equal("de-DE", q["Lang"]);
        Assert.Equal("", q["Flag"]);
    }

    [Fact] // UI strings from Strings.resx, English for a language without its own texts
    public void UiStrings()
    {
        var d = Xml(new Program().InvokeMethod("GetUiStrings?Lang=de-DE"));
        Assert.Equal("Cancel&Unlock", Attr(d, "/Root/I18N/Strings/String[@Key='MenuFileCanceljob']", "Value"));
        Assert.Equal("de-DE", Attr(d, "/Root/I18N/Language", "LangName"));
    }

    [Fact] // a connection's two-letter language gets its own LCID, also where the country code differs from it
    public void LanguageToLcid()
    {
        Assert.Equal(1031, BRAROZO.X4D.WebVerify.Core.Controller.ConfigurationController.LanguageToMicrosoftLanguageId("de"));
        Assert.Equal(1041, BRAROZO.X4D.WebVerify.Core.Controller.ConfigurationController.LanguageToMicrosoftLanguageId("ja"));
    }

    [Fact] // a word list saved by the verifier loads back with its page and list indexes
    public void TextItemsRoundTrip()
    {
        var items = new BRAROZO.X4D.WebVerify.Core.InterfaceImpl.TextItemsImpl();
        items.AddWord("Acme", 1, 2, 3, 4, 2);
        var word = (BRAROZO.X4D.WebVerify.Core.InterfaceImpl.WordImpl)((object[])items.Words)[0];
        word.ListIndex = 5;
        word.OriginalListIndex = 7;
        byte[] buffer = items.SaveToBuffer();
        var back = new BRAROZO.X4D.WebVerify.Core.InterfaceImpl.TextItemsImpl();
        back.LoadFromBuffer(ref buffer);
        word = (BRAROZO.X4D.WebVerify.Core.InterfaceImpl.WordImpl)((object[])back.Words)[0];
        Assert.Equal(new[] { 2, 5, 7 }, new[] { word.PageIndex, word.ListIndex, word.OriginalListIndex });
    }

    [Fact] // the client event channel: an event fired on the server, fetched by its id; no id, no events
    public void ClientEvents()
    {
        var p = new Program();
        p.InvokeMethod("PushNoOp");
        Assert.Equal("NoOp", Attr(Xml(p.InvokeMethod("GetEvents?EventId=1")), "/Root/Event", "EventName"));
        Assert.Throws<Exception>(() => p.InvokeMethod("GetEvents"));
    }

    Program Connect()
    {
        var p = new Program();
        var conn = Xml(p.InvokeMethod("Connect?Profile=" + Uri.EscapeDataString(CoreFixture.Profile) + "&Lang=en-US"));
        Assert.Equal("$$$", Attr(conn, "/Root/Connection", "ExternalHandle"));
        return p;
    }

    [Fact] // after connecting, the configuration carries the default menus and shortcuts
    public void MenusAfterConnect()
    {
        var p = Connect();
        p.InvokeMethod("AfterConnect");
        var cfg = Xml(p.InvokeMethod("GetConfiguration"));
        Assert.Equal("Finish &Deliver", Attr(cfg, "//Menu[@Command='SAVE_JOB']", "DisplayName"));
        p.InvokeMethod("Disconnect");
        Assert.True(p.IsDisconnected);
    }

    [Fact] // help files come from the folder the global parameter .OnlineHelp-Path names, never from outside it
    public void HelpFiles()
    {
        var p = Connect();
        var r = p.InvokeMethod("GetHelpFile?Path=" + Uri.EscapeDataString("/css/help.css"));
        Assert.Equal("text/css", r.ContentType);
        Assert.Equal("body{}", Encoding.UTF8.GetString(r.GetBlob()));
        Assert.Empty(p.InvokeMethod("GetHelpFile?Path=" + Uri.EscapeDataString("/../secret.css")).GetBlob());
        p.InvokeMethod("Disconnect");
    }

    [Fact] // a request that comes after the disconnect is still answered, not left waiting on the platform thread
    public void RequestAfterDisconnectIsAnswered()
    {
        var p = Connect();
        p.InvokeMethod("Disconnect");
        var request = System.Threading.Tasks.Task.Run(() => p.InvokeMethod("GetDocumentList"));
        Assert.True(request.ContinueWith(t => { }).Wait(10000));
    }

    [Fact] // after the disconnect the connection's watcher stops: no ConnectionClosed event follows it
    public void NoConnectionClosedAfterDisconnect()
    {
        var p = Connect();
        p.InvokeMethod("Disconnect");
        var vc = (BRAROZO.X4D.WebVerify.Core.Controller.VerifyController)typeof(Program)
            .GetField("VerifyController", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(p);
        int id = vc.EventController.FireAndForgetClientEvent("NoOp", null);
        System.Threading.Thread.Sleep(6500);   // past the watcher's 5 s poll
        Assert.Null(vc.EventController.PopEvent(id + 1));
    }

    [Fact] // a disconnect from another thread (the watcher's) ends the platform thread, and a later request is still answered
    public void DisconnectFromAnotherThreadEndsThePlatformThread()
    {
        var p = Connect();
        var vc = (BRAROZO.X4D.WebVerify.Core.Controller.VerifyController)typeof(Program)
            .GetField("VerifyController", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(p);
        var thread = (System.Threading.Thread)vc.Platform.GetType()
            .GetField("mythread", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(vc.Platform);
        vc.Platform.Disconnect();
        Assert.True(thread.Join(5000));
        var request = System.Threading.Tasks.Task.Run(() => p.InvokeMethod("GetDocumentList"));
        Assert.True(request.ContinueWith(t => { }).Wait(10000));
    }

    [Fact] // the document classes of the profile's project a document can be given
    public void DocumentClasses()
    {
        var p = Connect();
        Assert.NotNull(Xml(p.InvokeMethod("GetDocumentList")).SelectSingleNode("/Root/Documents"));
        p.InvokeMethod("Disconnect");
    }

    [Fact] // without a licence GetJob is refused and gives the job back, so the next GetJob is refused the same way
    public void GetJobWithoutLicenceIsRefusedEachTime()
    {
        var c = new Zendelor.DCore.Interop.ControllerClass();
        c.Attach(CoreFixture.Profile);
        c.Connect();
        var batch = c.CreateSuperDoc();
        batch.CreateChild().CreateChild().CreateChild();
        c.SendJob("QVerify", batch, 0);
        c.Disconnect();

        var p = Connect();
        for (int i = 0; i < 2; i++)
            Assert.EndsWith("You need a license with enabled WebVerify feature!", Assert.Throws<Exception>(() => p.InvokeMethod("GetJob?JobId=-1")).Message);
        p.InvokeMethod("Disconnect");
    }

    /// <summary>
    /// A connected worker with a job of one document and one page loaded, as GetJob leaves it once its licence check
    /// has passed: the stand-in grants no licence, so the test does GetJob's steps before and after the check itself.
    /// </summary>
    Program BehindLicenceCheck(out Zendelor.DCore.Interop.SuperDoc doc, out Zendelor.DCore.Interop.SuperDoc page, bool recognised = false, Action<Zendelor.DCore.Interop.SuperDoc> more = null)
    {
        var c = new Zendelor.DCore.Interop.ControllerClass();
        c.Attach(CoreFixture.Profile);
        c.Connect();
        var batch = c.CreateSuperDoc();
        doc = batch.CreateChild().CreateChild();
        page = doc.CreateChild();
        var bmp = new System.Drawing.Bitmap(40, 20);
        var png = new MemoryStream();
        bmp.Save(png, System.Drawing.Imaging.ImageFormat.Png);
        ((Zendelor.DCore.Interop.Sheet)page.ClassData).FrontPage.set_Image(Zendelor.DCore.Interop.EImageTag.vScanImage, png.ToArray());
        if (recognised)
        {
            // What recognition leaves: an Invoice result with the field Vendor, and the page's free text (one word).
            var rid = new Zendelor.DRID.Interop.RIDClass { Name = "Invoice" };
            ((Zendelor.DRID.Interop.IField)rid.Regions.Create("Vendor", Zendelor.DRID.Interop.ERegionType.riField)).Value.Text = "Acm";
            doc.ClassData.Result = rid;
            var text = new Zendelor.DRecoResult.Interop.PagesClass();
            text.AddWord(0, text.AddReco(text.AddPage(40, 20, 300, 300), "FreeText"), "Acme", 0, 2, 2, 18, 10);
            page.set_UserProperty("FFreeText", text.WriteBinaryBuffer());
        }
        if (more != null) more(doc.Parent);
        c.SendJob("QVerify", batch, 0);
        c.Disconnect();

        var p = Connect();
        var vc = (BRAROZO.X4D.WebVerify.Core.Controller.VerifyController)typeof(Program)
            .GetField("VerifyController", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(p);
        var batchId = new System.Collections.Hashtable { { "Id", batch.Id } };
        vc.Platform.Invoke(() => Assert.True(vc.Platform.DCoreController.GetJobByFilter(batchId)));
        vc.JobController.HasNoJob = false;
        return p;
    }

    [Fact] // behind the licence check: hide a document with a comment, then restore it
    public void UnitModeHideAndRestoreDocument()
    {
        Zendelor.DCore.Interop.SuperDoc doc, page;
        var p = BehindLicenceCheck(out doc, out page);
        var tree = Xml(p.InvokeMethod("DeleteDocument?DocId=" + doc.Id + "&Comment=blurred"));
        var node = (XmlElement)tree.SelectSingleNode("//SuperDoc[@Id='" + doc.Id + "']");
        Assert.Equal(((int)Zendelor.DCore.Interop.EDocState.edsIgnore).ToString(), node.GetAttribute("State"));
        Assert.Equal("blurred", node.GetAttribute("VerifyComment"));
        tree = Xml(p.InvokeMethod("RestoreDocument?DocId=" + doc.Id));
        Assert.Equal(((int)Zendelor.DCore.Interop.EDocState.edsNeutral).ToString(), Attr(tree, "//SuperDoc[@Id='" + doc.Id + "']", "State"));
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: the comment a supervisor job keeps on its batch comes with the job's tree
    public void BatchCommentIsInTheDocumentTree()
    {
        Zendelor.DCore.Interop.SuperDoc doc, page;
        var p = BehindLicenceCheck(out doc, out page, false, folder => folder.Parent.set_UserProperty("VerifyComment", "see me"));
        var tree = Xml(p.InvokeMethod("RestoreDocument?DocId=" + doc.Id));
        Assert.Equal("see me", Attr(tree, "//SuperDoc[@Id='" + doc.Parent.Parent.Id + "']", "VerifyComment"));
        p.InvokeMethod("Disconnect");
    }

    /// <summary>A recognised document of the job opened in the verifier, its first page current.</summary>
    Program OpenRecognisedDocument(out BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc)
    {
        Zendelor.DCore.Interop.SuperDoc doc, page;
        var p = BehindLicenceCheck(out doc, out page, true);
        Assert.Equal("OK", Attr(Xml(p.InvokeMethod("SetCurrentDocument?DocId=" + doc.Id)), "/Root/Status", "value"));
        vc = (BRAROZO.X4D.WebVerify.Core.Controller.VerifyController)typeof(Program)
            .GetField("VerifyController", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(p);
        return p;
    }

    [Fact] // behind the licence check: the fields of the document, and a typed value going into its result
    public void VerifyFields()
    {
        BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc;
        var p = OpenRecognisedDocument(out vc);
        var r = Xml(p.InvokeMethod("GetFieldContent?FieldName=Vendor&FieldText=Acme%20Ltd&RequestId=7"));
        Assert.Equal("Acme Ltd", Attr(r, "/Root/Fields/Field[@name='Vendor']", "text"));
        Assert.Equal("Acme Ltd", ((Zendelor.DRID.Interop.IField)vc.CurrentDocument.Result.Regions["Vendor"]).Value.Text);
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: a click on a word of the page puts it, with its box, into the current field
    public void PickTextFromImage()
    {
        BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc;
        var p = OpenRecognisedDocument(out vc);
        Assert.Equal("Acme", Attr(Xml(p.InvokeMethod("PeekField?x=10&y=6")), "/Root/Fields/Field[@name='Vendor']", "text"));
        var box = ((Zendelor.DRID.Interop.IField)vc.CurrentDocument.Result.Regions["Vendor"]).BoundingBox;
        Assert.Equal(new[] { 2, 2, 18, 10 }, new[] { box.Left, box.Top, box.Right, box.Bottom });
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: the exit script of an incomplete document lets the user leave it
    public void ExitScriptLetsUserLeaveIncompleteDocument()
    {
        BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc;
        var p = OpenRecognisedDocument(out vc);
        vc.Platform.DCoreController.ScriptManager.SetCompEventHandler("OnLeaveIncompleteDoc", a => Zendelor.Verify.Interop.EReturnValue.evrvLeaveDocument);
        Assert.Equal("Silent", Attr(Xml(p.InvokeMethod("PrepareExitDocument")), "/Root/Action", "ExitMode"));
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: a rectangle dragged with Shift over a word puts it into the current field, with no script hook
    public void PickTextFromImageByRectangle()
    {
        BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc;
        var p = OpenRecognisedDocument(out vc);
        Assert.Equal("Acme", Attr(Xml(p.InvokeMethod("PeekRect?x1=0&y1=0&x2=30&y2=15&shiftKey=1")), "/Root/Fields/Field[@name='Vendor']", "text"));
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: the project script's search dialog, rows found in the master data, a row picked
    public void DatabaseLookup()
    {
        BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc;
        var p = OpenRecognisedDocument(out vc);
        var scripts = vc.Platform.DCoreController.ScriptManager;
        scripts.SetCompEventHandler("OnPrepareDBSearch", a => new object[] { "Vendors", new[] { "Name", "City" }, new[] { "", "" }, new[] { "0", "0" },
            new[] { "False", "False" }, new[] { "False", "False" }, new[] { "False", "False" }, new[] { "Vendor", "City" }, false, 0, new[] { "100", "80" }, 10, new[] { "True", "True" } });
        scripts.SetCompEventHandler("OnSelectRow", a => ((Zendelor.DRID.Interop.IField)a[0]).Value.Text =
            vc.Platform.DCoreController.Utilities.CATDatabase.Select("Vendors", "Name", int.Parse((string)a[1])));

        Assert.Equal("Vendor", Attr(Xml(p.InvokeMethod("PrepareDbSearch")), "/Root/DBDialogCfg/Columns/Column[@name='Name']", "displayname"));
        var rows = Xml(p.InvokeMethod("GetDBData?FI_City=rom")).SelectNodes("/Root/DBDialogRows/Rows/row");
        Assert.Equal(1, rows.Count);
        Assert.Equal("Zeta AG", ((XmlElement)rows[0].SelectSingleNode("Column[@Name='Name']")).GetAttribute("Value"));
        var picked = Xml(p.InvokeMethod("SelectDBRow?RowId=" + ((XmlElement)rows[0]).GetAttribute("id")));
        Assert.Equal("Zeta AG", Attr(picked, "/Root/Fields/Field[@name='Vendor']", "text"));
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: a Fuzzy column with the asterisk option finds the names that begin with the input, and all with none
    public void DatabaseLookupWithAsterisk()
    {
        BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc;
        var p = OpenRecognisedDocument(out vc);
        vc.Platform.DCoreController.ScriptManager.SetCompEventHandler("OnPrepareDBSearch", a => new object[] { "Vendors", new[] { "Name" }, new[] { "" }, new[] { "0" },
            new[] { "False" }, new[] { "True" }, new[] { "False" }, new[] { "Vendor" }, false, 0, new[] { "100" }, 10, new[] { "True" } });
        p.InvokeMethod("PrepareDbSearch");
        Func<string, int> Rows = q => Xml(p.InvokeMethod("GetDBData" + q)).SelectNodes("/Root/DBDialogRows/Rows/row").Count;
        Assert.Equal(1, Rows("?FI_Name=acm"));
        Assert.Equal(2, Rows(""));
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: merge the following documents into the first, up to a page that splits its document
    public void UnitModeMergeDocumentsUntilPage()
    {
        Zendelor.DCore.Interop.SuperDoc doc, page, second = null, third = null;
        var p = BehindLicenceCheck(out doc, out page, false, folder =>
        {
            second = folder.CreateChild(); second.CreateChild(); second.CreateChild();
            third = folder.CreateChild(); third.CreateChild();
        });
        var tree = Xml(p.InvokeMethod("MergeDocumentsUntilPage?BeginDocId=" + doc.Id + "&EndPageId=" + second.Children[0].Id));
        Assert.Equal(2, tree.SelectNodes("//SuperDoc[@Id='" + doc.Id + "']/SuperDoc").Count);
        Assert.Null(tree.SelectSingleNode("//SuperDoc[@Id='" + second.Id + "']"));
        Assert.Equal(1, tree.SelectNodes("//SuperDoc[@Id='" + third.Id + "']/SuperDoc").Count);
        Assert.Equal(4, tree.SelectNodes("//SuperDoc[@Id='" + doc.Parent.Id + "']/SuperDoc/SuperDoc").Count);
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: a document given another class gets that class's fields
    public void ReclassifyDocument()
    {
        BRAROZO.X4D.WebVerify.Core.Controller.VerifyController vc;
        var p = OpenRecognisedDocument(out vc);
        string id = vc.CurrentDocument.SuperDoc.Id;
        var r = Xml(p.InvokeMethod("SetDocumentClass?Name=Receipt&DocId=" + id));
        Assert.NotNull(r.SelectSingleNode("//Field[@name='Total']"));
        Assert.Equal("Receipt", vc.CurrentDocument.Result.Name);
        Assert.NotNull(vc.CurrentDocument.Result.Regions["Total"]);
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: the next field that breaks its rule, past the fields that keep theirs
    public void NextErroneousField()
    {
        Zendelor.DCore.Interop.SuperDoc doc, page, empty = null;
        Zendelor.DRID.Interop.IField wrongFormat = null, valid = null;
        var c = new Zendelor.DCore.Interop.ControllerClass();
        c.Attach(CoreFixture.Profile);
        Func<Zendelor.DCore.Interop.SuperDoc, string, Zendelor.DRID.Interop.IField> invoice = (folder, vendor) =>
        {
            // a recognised and validated Invoice document of one page
            var d = folder.CreateChild(); d.CreateChild();
            var rid = new Zendelor.DRID.Interop.RIDClass { Name = "Invoice" };
            var f = (Zendelor.DRID.Interop.IField)rid.Regions.Create("Vendor", Zendelor.DRID.Interop.ERegionType.riField);
            f.Value.Text = vendor;
            d.ClassData.Result = rid;
            c.Validator.SetResult(rid);
            c.Validator.EvaluateResult(true);
            if (vendor == "") empty = d;
            return f;
        };
        var p = BehindLicenceCheck(out doc, out page, true, folder => { valid = invoice(folder, "Zeta AG"); invoice(folder, ""); wrongFormat = invoice(folder, "acme"); });
        Assert.Equal(Zendelor.DRID.Interop.EError.riNoError, (Zendelor.DRID.Interop.EError)valid.ErrorState);
        Assert.Equal(Zendelor.DRID.Interop.EError.riFormatFailed, (Zendelor.DRID.Interop.EError)wrongFormat.ErrorState);
        Assert.Equal("OK", Attr(Xml(p.InvokeMethod("SetCurrentDocument?DocId=" + doc.Id)), "/Root/Status", "value"));
        var next = Xml(p.InvokeMethod("GetNextErroneousField"));
        Assert.Equal(empty.Id, Attr(next, "/Root/Field", "DocId"));
        Assert.Equal("Vendor", Attr(next, "/Root/Field", "FieldName"));
        p.InvokeMethod("Disconnect");
    }

    [Fact] // behind the licence check: the page image as PNG, and a tile of it scaled to the asked size
    public void PageImageAndTile()
    {
        Zendelor.DCore.Interop.SuperDoc doc, page;
        var p = BehindLicenceCheck(out doc, out page);
        var r = p.InvokeMethod("GetImage?DocId=" + page.Id + "&ImageSource=ScanImage");
        Assert.Equal("image/png", r.ContentType);
        using (var img = System.Drawing.Image.FromStream(new MemoryStream(r.GetBlob())))
            Assert.Equal(new System.Drawing.Size(40, 20), img.Size);
        r = p.InvokeMethod("GetImageTile?PageId=" + page.Id + "&ImageSource=ScanImage&SourceX1=0&SourceY1=0&SourceX2=40&SourceY2=20&TargetWidth=20&TargetHeight=10");
        using (var img = System.Drawing.Image.FromStream(new MemoryStream(r.GetBlob())))
            Assert.Equal(new System.Drawing.Size(20, 10), img.Size);
        p.InvokeMethod("Disconnect");
    }

    [Fact] // a page image kept as TIFF turns by a quarter (width and height swap)
    public void RotateStoredImage()
    {
        byte[] tiff;
        using (var bmp = new System.Drawing.Bitmap(40, 20))
            tiff = BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.Instance.ImageToTiff(bmp);
        byte[] turned = BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.Instance.RotateTiffImage(tiff, BRAROZO.X4D.WebVerify.Core.Common.ImageProcessing.RotationAngle.RightViaCW);
        using (var img = System.Drawing.Image.FromStream(new MemoryStream(turned)))
            Assert.Equal(new System.Drawing.Size(20, 40), img.Size);
    }

    [Fact]
    public void UnknownCommandIsRefused()
    {
        Assert.Throws<InvalidDataException>(() => new Program().InvokeMethod("NoSuchCommand?x=1"));
    }

    [Fact] // a worker that never connected disconnects without an error
    public void DisconnectWithoutConnection()
    {
        var p = new Program();
        p.Disconnect();
        Assert.True(p.InvokeMethod("Disconnect").IsTerminationFlagged);
    }
}
