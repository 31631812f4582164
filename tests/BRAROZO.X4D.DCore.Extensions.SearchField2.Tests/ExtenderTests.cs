/*
 * Drives the SearchField2 extender through the calls the capture engine makes. Most tests declare
 * fields, master data and settings on a Host, start the extender with h.Start and take a result
 * RID from h.Result. They then fire document, script or verifier events and read field text back
 * with Host.Text. Configured searches show up as event handlers on the extender and through the
 * ISF2Engine published as the controller's AE::SearchField2 extended property. The later tests
 * cover FieldSettings serialisation and the refusal to start master-data searches when CATDB2Mode
 * is false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using BRAROZO.X4D.SearchField2.Interface;
using TalneNo.X4D.SearchFieldConfig.Settings;
using Xunit;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;

/// <summary>The extender as the capture engine drives it (jobs 31-37 of the survey).</summary>
public class ExtenderTests
{
    /// <summary>
    /// Fires OnComplete as a document event with the document and the result RID as parameters. The
    /// returned bool says whether the extender handled it; the result object is ignored.
    /// </summary>
    static bool Complete(IExtender e, SuperDoc doc, RID rid)
    {
        object result = null, parameters = new object[] { doc, rid };
        return e.OnFireDataScript(0, "OnComplete", EDataEventType.EventTypeDocument, null, ref result, ref parameters);
    }

    // Lifecycle
    [Fact]
    public void LifecycleClaimsEventsOnlyWhenSearchesAreConfiguredAndEndsWithDisconnect()
    {
        using (var h = new Host())
        {
            h.Field("Comment");
            IExtender e = h.Start();
            Assert.True(e.SupportsFeature(ExtenderFeature.ExtenderFeature_ManualDecomposition));
            Assert.IsAssignableFrom<ISF2Engine>(h.Controller.get_ExtendedProperty("AE::SearchField2"));
            // Comment has no search, so the extender claims no OnComplete handler.
            Assert.False(e.DataEventHandlerExists("OnComplete", EDataEventType.EventTypeDocument, null));   // no search configured
            // After OnDisconnect, further calls such as InitializeNewCID fail with the
            // COMException checked below.
            e.OnDisconnect();
            var ex = Assert.Throws<COMException>(() => e.InitializeNewCID());
            Assert.Equal("Engine not initialized", ex.Message);
        }
    }

    // Searches when a document completes
    [Fact]
    public void OnCompleteWritesRegexMatchIntoTheResult()
    {
        using (var h = new Host())
        {
            h.Field("InvoiceNo", Host.Regex("[0-9][0-9][0-9][0-9]"));
            h.Field("Comment");
            IExtender e = h.Start();
            Assert.True(e.DataEventHandlerExists("OnComplete", EDataEventType.EventTypeDocument, null));
            RID rid = h.Result();
            // Only 4711 has four digits in a row, while Total EUR 99 has two. So InvoiceNo gets
            // 4711, and Comment, which has no search, stays empty.
            Assert.True(Complete(e, Host.Document("Invoice No 4711", "Total EUR 99"), rid));
            Assert.Equal("4711", Host.Text(rid, "InvoiceNo"));
            Assert.Equal("", Host.Text(rid, "Comment"));
        }
    }

    [Fact]
    public void OnCompleteOfAnUnknownDocumentDefinitionFindsNothing()
    {
        using (var h = new Host())
        {
            h.Field("InvoiceNo", Host.Regex("[0-9][0-9][0-9][0-9]"));
            IExtender e = h.Start();
            RID rid = h.Result();
            // Renamed to Order, the result matches no document definition of the project, so
            // OnComplete reports false and fills nothing.
            rid.Name = "Order";
            Assert.False(Complete(e, Host.Document("Invoice No 4711"), rid));
            Assert.Equal("", Host.Text(rid, "InvoiceNo"));
        }
    }

    // A script's generating constraint
    [Fact]
    public void ConstraintFillsTargetsFromTheMasterDataRowOfTheKey()
    {
        using (var h = new Host())
        {
            h.MasterData("CREDITOR", new[] { "ID", "NAME" }, new[] { "100", "ACME" }, new[] { "200", "Widget Ltd" });
            // Vendor searches the NAME column of CREDITOR and copies the ID column of the matching
            // row into VendorId.
            h.Field("Vendor", Host.Lookup(2, "CREDITOR", "NAME", null, "VendorId", "ID"));
            h.Field("VendorId");
            IExtender e = h.Start();
            RID rid = h.Result();
            ((IField)rid.Regions["Vendor"]).Value.Text = "Widget Ltd";
            var dict = new Zendelor.Scripting.Interop.DictionaryClass();
            // The script receives the RID and a dictionary from field name to region object, with
            // one entry each for Vendor and VendorId.
            foreach (string f in new[] { "Vendor", "VendorId" }) { object k = f, v = rid.Regions[f]; dict.Add(ref k, ref v); }
            object result = null, parameters = new object[] { rid, dict };
            // The script name is EXTDR:SF2: followed by the field name. Result true means the
            // constraint held, and Widget Ltd's row gives VendorId 200.
            Assert.True(e.OnFireDataScript(0, "EXTDR:SF2:Vendor", EDataEventType.EventTypeScript, null, ref result, ref parameters));
            Assert.Equal(true, result);
            Assert.Equal("200", Host.Text(rid, "VendorId"));

            ((IField)rid.Regions["Vendor"]).Value.Text = "Nobody";                                         // not in the master data
            // With a name absent from the master data the constraint fails: result is false,
            // VendorId is emptied and its ConstraintMessage explains why.
            Assert.True(e.OnFireDataScript(0, "EXTDR:SF2:Vendor", EDataEventType.EventTypeScript, null, ref result, ref parameters));
            Assert.Equal(false, result);
            Assert.Equal("", Host.Text(rid, "VendorId"));
            Assert.Contains("not found in the master data", ((IField)rid.Regions["VendorId"]).ConstraintMessage);
        }
    }

    [Fact]
    public void ConstraintLooksTheKeyUpWhenTheProjectHasNoRejectCharacter()
    {
        using (var h = new Host())
        {
            h.Cid.BaseConfiguration.GlobalParameter.RejectChar = "";
            h.MasterData("CREDITOR", new[] { "ID", "NAME" }, new[] { "200", "Widget Ltd" });
            h.Field("Vendor", Host.Lookup(2, "CREDITOR", "NAME", null, "VendorId", "ID"));
            h.Field("VendorId");
            IExtender e = h.Start();
            RID rid = h.Result();
            ((IField)rid.Regions["Vendor"]).Value.Text = "Widget Ltd";
            var dict = new Zendelor.Scripting.Interop.DictionaryClass();
            foreach (string f in new[] { "Vendor", "VendorId" }) { object k = f, v = rid.Regions[f]; dict.Add(ref k, ref v); }
            object result = null, parameters = new object[] { rid, dict };
            // This is the same lookup as the test above with only the reject character changed,
            // and Widget Ltd must still resolve to 200.
            Assert.True(e.OnFireDataScript(0, "EXTDR:SF2:Vendor", EDataEventType.EventTypeScript, null, ref result, ref parameters));
            Assert.Equal("200", Host.Text(rid, "VendorId"));
        }
    }

    // Verifier events
    [Fact]
    public void PrepareDbSearchHandsTheDialogTheTableAndInitialValues()
    {
        var verifier = new Host.Verifier();
        // The host is given the verifier's transparent proxy, and verifier.Result is set to the
        // RID before the event fires.
        using (var h = new Host(verifier.GetTransparentProxy()))
        {
            var settings = new FieldSettings();
            settings.VerifySettings.ShowDbDialog = true;
            settings.VerifySettings.DbDialogSettings.Columns.Add(new DbColumnConfig { Name = "ID", DisplayName = "Id", Visible = true, ColumnWidth = 40 });
            // ID is configured first, but only NAME has FillInitValue, so only NAME takes the
            // field's text as its initial value.
            settings.VerifySettings.DbDialogSettings.Columns.Add(new DbColumnConfig { Name = "NAME", DisplayName = "Name", FillInitValue = true, Visible = true, ColumnWidth = 100 });
            h.Field("Vendor", Host.Lookup(3, "CREDITOR", "NAME", settings));
            IExtender e = h.Start();
            Assert.True(e.CompEventHandlerExists("OnPrepareDBSearch"));
            RID rid = h.Result();
            verifier.Result = rid;
            ((IField)rid.Regions["Vendor"]).Value.Text = "Widg";
            object result = null, parameters = new object[] { rid.Regions["Vendor"] };
            // In the callback phase the result is an array of the table name, the column names
            // with the search column first, and one initial value per column. Here that is
            // CREDITOR, then NAME and ID, then Widg and an empty string.
            Assert.True(e.OnFireCompScript((int)EVerifyEventPhase.VERIFY_EVENT_PHASE_CALLBACK, "OnPrepareDBSearch", ref result, ref parameters));
            var p = (object[])result;
            Assert.Equal("CREDITOR", p[0]);
            Assert.Equal(new object[] { "NAME", "ID" }, (object[])p[1]);            // the result column first
            Assert.Equal(new object[] { "Widg", "" }, (object[])p[2]);
            Assert.False(e.OnFireCompScript(0, "OnPrepareDBSearch", ref result, ref parameters));   // not the callback phase
        }
    }

    // The ISF2Engine service for other components
    [Fact]
    public void EngineListsItsSearchesAndTheirConfiguration()
    {
        using (var h = new Host())
        {
            h.Field("InvoiceNo", Host.Regex("[0-9]+"));
            h.Field("Comment");
            h.Start();
            var engine = (ISF2Engine)h.Controller.get_ExtendedProperty("AE::SearchField2");
            // Comment has no search, so exactly one descriptor exists and Single does not throw.
            SearchDescriptor d = engine.GetDefinedSearches().Single();
            Assert.Equal("InvoiceNo", d.Name);
            Assert.Equal(SearchType.Regexp, d.Type);
            Assert.Equal(SearchScope.SearchInTableLookup, d.SearchScope);
            Assert.Contains("[0-9]+", (string)engine.GetSearchConfiguration("InvoiceNo"));
            // A name with no configured search, such as Total, raises ArgumentException.
            Assert.Throws<ArgumentException>(() => engine.GetSearchConfiguration("Total"));
            SuperDoc doc = Host.Document("Invoice No 4711");
            // ExecuteSearch and SearchResultToRID take the COM objects as IUnknown pointers
            // widened to long.
            SearchResult r = engine.ExecuteSearch(Marshal.GetIUnknownForObject(doc).ToInt64(), "InvoiceNo");
            Assert.Equal("4711", r.Value);
            RID rid = h.Result();
            Assert.True(engine.SearchResultToRID(r, Marshal.GetIUnknownForObject(rid).ToInt64()));
            Assert.Equal("4711", Host.Text(rid, "InvoiceNo"));
        }
    }

    // The search-field configuration model
    [Fact]
    public void FieldSettingsRoundTripThroughTheConfigurationNode()
    {
        var s = new FieldSettings();
        s.PostProcessingSettings.RemoveBlanks = true;
        s.PostProcessingSettings.OutputFields.Add(new OutputField { FieldName = "VendorId", ColumnName = "ID" });
        DGraph g = new DGraphClass();
        s.SaveToDNode(g.Root);
        FieldSettings back = FieldSettings.LoadFromDNode(g.Root);
        Assert.True(back.PostProcessingSettings.RemoveBlanks);
        Assert.Equal("ID", back.PostProcessingSettings.OutputFields.Single().ColumnName);
        // TableExtSettings was never set, yet it loads as a non-null object.
        Assert.NotNull(back.TableExtSettings);
        // The FIELDSETTINGS node carries the version read on load; setting it to 2 makes
        // LoadFromDNode throw, and Assert.Throws demands exactly Exception, not a subclass.
        g.Root.GetDescendant("FIELDSETTINGS").set_Attribute("FieldSettings_Version", "2");
        Assert.Throws<Exception>(() => FieldSettings.LoadFromDNode(g.Root));
    }

    [Fact]
    public void FieldSettingsWithoutVerifySectionLoad()
    {
        var x = System.Xml.Linq.XElement.Parse(new FieldSettings().SaveToString());
        // Drops the VerifySettings element from the saved XML; loading must still produce a
        // non-null DbDialogSettings.
        x.Elements().Single(el => el.Name.LocalName == "VerifySettings").Remove();
        FieldSettings back = FieldSettings.LoadFromString(x.ToString());
        Assert.NotNull(back.VerifySettings.DbDialogSettings);
    }

    // Master data attached for a column match
    [Fact]
    public void ColumnMatchOnCompleteFillsTheTargetFromTheMasterDataRow()
    {
        using (var h = new Host())
        {
            h.MasterData("CREDITOR", new[] { "ID", "NAME" }, new[] { "100", "ACME" }, new[] { "200", "Widget" });
            h.Field("Vendor", Host.Lookup(2, "CREDITOR", "NAME", null, "VendorId", "ID"));
            h.Field("VendorId");
            IExtender e = h.Start();
            RID rid = h.Result();
            // No field text is set: OnComplete finds Widget in the first line, so Vendor gets that
            // name and VendorId gets 200 from the same row, while ACME appears nowhere.
            Assert.True(Complete(e, Host.Document("Invoice from Widget", "No 4711"), rid));
            Assert.Equal("Widget", Host.Text(rid, "Vendor"));
            Assert.Equal("200", Host.Text(rid, "VendorId"));
        }
    }

    [Fact]
    public void ColumnMatchOnCompleteOfAHostWithFeatureX4dv5ReadsTheNewerDatabaseObject()
    {
        using (var h = new Host())
        {
            h.MasterData("CREDITOR", new[] { "ID", "NAME" }, new[] { "100", "ACME" }, new[] { "200", "Widget" });
            // Config.xml under the host's Config folder is loaded if present, or else started as a
            // new Config element. It is saved with the x4dv5 feature before the extender starts.
            string cfg = System.IO.Path.Combine(System.IO.Directory.CreateDirectory(System.IO.Path.Combine(h.Root, "Config")).FullName, "Config.xml");
            var x = System.IO.File.Exists(cfg) ? System.Xml.Linq.XElement.Load(cfg) : new System.Xml.Linq.XElement("Config");
            x.Add(System.Xml.Linq.XElement.Parse("<Features><Feature Name='x4dv5'/></Features>"));
            x.Save(cfg);
            h.Field("Vendor", Host.Lookup(2, "CREDITOR", "NAME", null, "VendorId", "ID"));
            h.Field("VendorId");
            IExtender e = h.Start();
            RID rid = h.Result();
            Assert.True(Complete(e, Host.Document("Invoice from Widget"), rid));
            // With the feature set, the same lookup must still give VendorId 200.
            Assert.Equal("200", Host.Text(rid, "VendorId"));
        }
    }

    [Fact]
    public void ClientWithMasterDataSearchesIsRefusedOutsideCatDb2Mode()
    {
        using (var h = new Host())
        {
            h.Field("Vendor", Host.Lookup(2, "CREDITOR", "NAME", null));
            // CATDB2Mode is turned off before Start, so the master-data search on Vendor makes
            // Start throw.
            h.Controller.set_ExtendedProperty("CATDB2Mode", false);
            var ex = Assert.Throws<COMException>(() => h.Start());
            Assert.Contains("not running in CATDB2 mode", ex.Message);
        }
    }
}
