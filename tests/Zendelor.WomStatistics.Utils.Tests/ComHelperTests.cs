/*
 * Tests the statistics COM helper against a WOM server whose files sit in a fresh temp folder. The
 * constructor points ZENDELOR_DCORE_ROOT at that folder and writes the Clients and
 * ClientParameters user tables there, and Dispose deletes the folder. Each test creates the helper
 * through COM, calls it, then loads the operation packs from WOM/Statistics back into DGraphs and
 * checks their fields by path. Because packs come back in file-number order, a test can check
 * which call produced which pack.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Microsoft.VisualBasic;
using Xunit;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.WomStatistics.Utils;
using Document = Zendelor.WOMC.Interop.Document;
using DocumentClass = Zendelor.WOMC.Interop.DocumentClass;

/// <summary>The statistics helper as a COM client creates it, against a WOM server kept below a folder of the test.</summary>
public class ComHelperTests : IDisposable
{
    /// <summary>
    /// xUnit builds a new instance for each test, so each test gets its own folder; the N format
    /// gives a name of hex digits only.
    /// </summary>
    readonly string root = Path.Combine(Path.GetTempPath(), "womstat-" + Guid.NewGuid().ToString("N"));

    public ComHelperTests()
    {
        // The variable is process-wide and is set before any test creates the helper, so the
        // helper looks below this test's root.
        Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", root);
        // One client with Id 1 named ClientA, matching the client id 1 and the name "ClientA" the
        // tests pass to the helper.
        Table("Clients", new XElement("Row", new XAttribute("Id", 1), Cell("Name", "string", "ClientA")));
        // Written empty on purpose: MissingClientParametersTableFails deletes this file, and the
        // licence test overwrites it with a row.
        Table("ClientParameters");
    }

    /// <summary>
    /// IOException is swallowed, so a file still held open by the COM server does not turn a passed
    /// test into a failure.
    /// </summary>
    public void Dispose() { try { Directory.Delete(root, true); } catch (IOException) { } }

    /// <summary>
    /// Cell("Name", "string", "ClientA") gives a Cell element with Name and Type attributes and
    /// "ClientA" as its text.
    /// </summary>
    static XElement Cell(string name, string type, object v) { return new XElement("Cell", new XAttribute("Name", name), new XAttribute("Type", type), v); }

    void Table(string name, params XElement[] rows)
    {
        // Calling Table again with the same name overwrites the earlier file, because Save
        // replaces an existing file.
        string dir = Path.Combine(root, "Config", "UserTables");
        Directory.CreateDirectory(dir);
        new XElement("Table", rows).Save(Path.Combine(dir, name + ".xml"));
    }

    /// <summary>
    /// Going through Interaction.CreateObject and the ProgID makes the test use the COM
    /// registration instead of constructing the class directly.
    /// </summary>
    static IComHelper Create() { return (IComHelper)Interaction.CreateObject("Zendelor.WomStatistics.ComHelper"); }

    /// <summary>The operation packs the statistics engine received, in order.</summary>
    List<DGraph> Packs()
    {
        string dir = Path.Combine(root, "WOM", "Statistics");
        // No folder means nothing was sent at all, and DisabledEngineReceivesNothing relies on the
        // empty list.
        if (!Directory.Exists(dir)) return new List<DGraph>();
        // Every file name must parse as an int, or int.Parse throws. Sorting numerically puts
        // 10.xml after 9.xml, where a string sort would put it first.
        return Directory.GetFiles(dir, "*.xml", SearchOption.AllDirectories).OrderBy(f => int.Parse(Path.GetFileNameWithoutExtension(f))).Select(f =>
        {
            DGraph g = new DGraphClass();
            g.LoadFromXMLBuffer(File.ReadAllBytes(f));
            return g;
        }).ToList();
    }

    static int Int(DGraph g, string path) { return g.GetDescendant(path).GetValueInt(); }

    [Fact]
    public void RecordsBatchContextAndStateChange()
    {
        IComHelper h = Create();
        Assert.True(h.StatisticsEnabled(1));
        h.RegisterBatchContext2(1, 7, "ClientA", "#1.0.0", "B7");
        // The page is given in the WOM state EDOCSTATE_VERIFIED, and the second pack must carry
        // EStatisticsDocState.Verified, so the state reaches the pack mapped.
        Document page = new DocumentClass { DocId = 9, LevelId = 1, DocState = (int)EDocState.EDOCSTATE_VERIFIED };
        h.RegisterSuperDocStateChange(1, page, 7);

        var packs = Packs();
        // Each of the two register calls writes a pack of its own.
        Assert.Equal(2, packs.Count);
        Assert.Equal(7, Int(packs[0], "StatOps/StatOp/OpUpdateBatch[@v=\"1\"]/Id"));
        Assert.Equal("B7", packs[0].GetDescendant("StatOps/StatOp/OpUpdateBatch[@v=\"1\"]/Name").GetValueString());
        Assert.Equal(9, Int(packs[1], "StatOps/StatOp/OpRegDSC[@v=\"1\"]/DocId"));
        Assert.Equal((int)EStatisticsDocState.Verified, Int(packs[1], "StatOps/StatOp/OpRegDSC[@v=\"1\"]/DocStateId"));
    }

    [Fact]
    public void TrashedBatchMarksItsUnitsAndDocuments()
    {
        // Builds the tree batch 7, unit 8, document 9 through ParentId, and commits it so the
        // helper can walk it from the batch id.
        new DocumentClass { DocId = 8, LevelId = 2, ParentId = 7 }.Commit();
        new DocumentClass { DocId = 9, LevelId = 1, ParentId = 8 }.Commit();
        Create().RegisterDocTreeAsTrashed(1, 7, "ClientA", null, true);

        // Single asserts that the whole trashed tree (document, unit and batch) lands in one pack.
        DGraph pack = Packs().Single();
        Assert.Equal(9, Int(pack, "StatOps/StatOp/OpUpdateDoc[@v=\"1\"]/Id"));
        Assert.Equal(8, Int(pack, "StatOps/StatOp/OpUpdateUnit[@v=\"1\"]/Id"));
        Assert.True(pack.GetDescendant("StatOps/StatOp/OpUpdateBatch[@v=\"1\"]/Trashed").GetValueBool());
    }

    [Fact]
    public void DisabledEngineReceivesNothing()
    {
        // A Server.xml with StatisticsEnabled set to false switches the engine off for every
        // client.
        Directory.CreateDirectory(Path.Combine(root, "WOM"));
        new XElement("Server", new XElement("Param", new XAttribute("Name", "StatisticsEnabled"), new XAttribute("Type", "bool"), "false"))
            .Save(Path.Combine(root, "WOM", "Server.xml"));
        IComHelper h = Create();
        Assert.False(h.StatisticsEnabled(1));
        // The register call is still made, to show that a disabled engine gets no pack rather than
        // only reporting false.
        h.RegisterUnitContext2(1, 8, DateTime.Now.ToOADate(), 7);
        Assert.Empty(Packs());
    }

    [Fact]
    public void WorkflowActionOtherThanTimeoutIsRefusedByName()
    {
        Document batch = new DocumentClass { DocId = 7, LevelId = 3 };
        // "QVerify" is not the timeout action, so the call fails with a COMException whose message
        // starts with the method name, and no pack is written.
        var ex = Assert.Throws<COMException>(() => Create().RegisterWorkflowAction(1, "QVerify", batch, 1, JobType.JobStart, 0, 0, 0, null));
        Assert.StartsWith("RegisterWorkflowAction: ", ex.Message);
        Assert.Empty(Packs());
    }

    [Fact]
    public void MissingClientParametersTableFails()
    {
        // Deletes the table the constructor wrote, so that even StatisticsEnabled fails.
        File.Delete(Path.Combine(root, "Config", "UserTables", "ClientParameters.xml"));
        var ex = Assert.Throws<COMException>(() => Create().StatisticsEnabled(1));
        Assert.Contains("Missing WOM ClientParameters table", ex.Message);
    }

    [Fact]
    public void StatisticsSettingsInCid()
    {
        CID cid = new CIDClass();
        cid.Control.Client = "ClientA";
        // Version 2.1 appears in the pack as "#2.1.0".
        cid.Control.CurrentVersion.Major = 2;
        cid.Control.CurrentVersion.Minor = 1;
        IComHelper h = Create();
        Assert.False(h.IsStatisticsSuppressedByCID(cid));

        var helper = new Helper();
        // The field names are stored trimmed: " Iban " comes back as "Iban", and the pack lists
        // them comma-joined with no spaces.
        helper.SetStatisticsCfgInCID(cid, true, new List<string> { "Amount", " Iban " });
        Assert.True(h.IsStatisticsSuppressedByCID(cid));
        Assert.Equal(new[] { "Amount", "Iban" }, helper.GetSuppressedFieldsFromCid(cid));

        h.RegisterConfiguration(1, cid);
        DGraph pack = Packs().Single();
        Assert.Equal("#2.1.0", pack.GetDescendant("StatOps/StatOp/OpRegisterConfiguration[@v=\"1\"]/Cfg").GetValueString());
        Assert.Equal("Amount,Iban", pack.GetDescendant("StatOps/StatOp/OpRegisterConfiguration[@v=\"1\"]/SuppressedFields").GetValueString());

        // After the purge, the CID no longer counts as suppressed.
        helper.PurgeStatisticsNodeInCID(cid);
        Assert.False(h.IsStatisticsSuppressedByCID(cid));
    }

    [Fact]
    public void LoadsModuleAndCreatesInstance()
    {
        IComHelper h = Create();
        // The module is passed as the base64 text of the interop assembly's bytes, with flags 0
        // and no name.
        string bytes = Convert.ToBase64String(File.ReadAllBytes(typeof(DocumentClass).Assembly.Location));
        string fullName = h.RegisterModule(0, null, bytes);
        Assert.Equal(typeof(DocumentClass).Assembly.FullName, fullName);
        Assert.Equal("Zendelor.WOMC.Interop.DocumentClass", h.CreateInstance(0, fullName, "Zendelor.WOMC.Interop.DocumentClass").GetType().FullName);
        // An unknown module gives null rather than an exception.
        Assert.Null(h.CreateInstance(0, "No.Such.Module, Version=1.0.0.0", "X"));
    }

    [Fact]
    public void UnknownModuleFlagsAreRefused()
    {
        // Flags value 2 is refused, and the message names it.
        var ex = Assert.Throws<COMException>(() => Create().RegisterModule(2, "m", null));
        Assert.Contains("unknown flags=2", ex.Message);
    }

    [Fact]
    public void LicenceThatGrantsNothingDisablesStatistics()
    {
        // Gives client 1 a .LicenseMapping parameter with the value Lic1, so the licence check has
        // a licence to look up.
        Table("ClientParameters", new XElement("Row", new XAttribute("Id", 1), Cell("ClientId", "int", 1), Cell("Name", "string", ".LicenseMapping"), Cell("Value", "string", "Lic1")));
        // The stand-in's licence repository answers a licence without the key ProductionDB, so statistics stay off.
        Assert.False(new Helper().IsStatisticsEnabledByLicense(1, 1));
    }
}
