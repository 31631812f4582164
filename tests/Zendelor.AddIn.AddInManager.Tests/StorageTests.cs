/*
 * Checks how the add-in storage manager reads and writes its repository, kept as an "AddIns" child
 * of the "VSTA" custom node in a CID's base configuration. It also checks how the manager builds
 * deploy information and paths from that repository. Each test builds the node graph by hand and
 * attaches it to a CID before calling SetCID, because the manager reads the repository from the
 * CID it is given. The archive tests unpack real zip files into temp folders.
 */
using System;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;
using Zendelor.AddIn;
using Zendelor.AddIn.AddInManager;
using Zendelor.DCID.Interop;

public class StorageTests
{
    /// <summary>
    /// Returns a manager bound to an empty CID. The CID is passed out so the test can fill its
    /// configuration afterwards.
    /// </summary>
    static StorageManagerSimple WithRepository(out CID cid)
    {
        cid = new CIDClass();
        var sm = new StorageManagerSimple();
        sm.SetCID(cid);
        return sm;
    }

    [Fact]
    public void RepositoryRoundTripsThroughCid()
    {
        var sm = WithRepository(out CID cid);
        // A fresh CID has no VSTA node yet, so no repository is found.
        Assert.False(sm.ExistsRepositoryInCID());
        var e = new AddInEntry(EAddInType.Export, "Out");
        e.AddRole("Exporter"); e.AddExtraFile("lib.dll");
        var dg = new Zendelor.LibDGraph2.Interop.DGraph();
        e.SaveToCustomNode(dg.CreateChild("AddIns"));
        cid.BaseConfiguration.set_CustomNode("VSTA", dg);

        // A second manager bound to the same CID must see the entry written through the node
        // graph, along with its role and extra file.
        var again = new StorageManagerSimple();
        again.SetCID(cid);
        Assert.True(again.ExistsRepositoryInCID());
        var got = again.GetAddIn(EAddInType.Export, "Out");
        Assert.True(got.ContainsRole("Exporter"));
        Assert.True(got.ContainsExtraFile("lib.dll"));
        // Storing back what was just read must leave exactly one add-in, not add a copy.
        again.Store();
        Assert.Single(again.AddIns);
    }

    [Fact]
    public void DeployInfoByRoleKeepsDataScriptsAndPathRules()
    {
        var dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        var cid = (CID)new CIDClass();
        var dg = new Zendelor.LibDGraph2.Interop.DGraph();
        var repo = dg.CreateChild("AddIns");
        new AddInEntry(EAddInType.DataScript, "Inv").SaveToCustomNode(repo);
        var exp = new AddInEntry(EAddInType.Export, "Out"); exp.AddRole("Exporter");
        exp.SaveToCustomNode(repo);
        cid.BaseConfiguration.set_CustomNode("VSTA", dg);
        var sm = new StorageManagerSimple { AddInDirectory = dir };
        sm.SetCID(cid);

        // The data script has no role of its own, yet it is returned for "Importer"; the export
        // add-in registered as "Exporter" is not.
        var infos = sm.GetDeployInfoByRole("Importer");
        Assert.Single(infos);
        Assert.Equal("Inv", infos[0].AddInName);
        // No built assembly exists under the add-in folder, so its size is reported as -1.
        Assert.Equal(-1, infos[0].AssemblySize);
        Assert.Equal(2, sm.GetDeployInfo().Length);
        Assert.True(sm.IsSameDeployInfoForRole("Importer", sm.GetDeployInfoByRole("Importer")));
        // The single importer entry does not match the full deploy set of two entries.
        Assert.False(sm.IsSameDeployInfo(infos));
        // Deploy assemblies live at <dir>/<type>/<name>/X4D<name>AddIn.dll.
        Assert.Equal(Path.Combine(Path.Combine(Path.Combine(dir, "Export"), "Out"), "X4DOutAddIn.dll"),
            Utils.GetDeployAssemblyPath(dir, EAddInType.Export, "Out"));
        Assert.Equal(Path.Combine(Path.Combine("T", "VB"), "Import.zip"),
            Utils.GetAddInTemplatePath("T", EAddInLanguage.VB, EAddInType.Import));
    }

    [Fact] // a built add-in in <dir>/<type>/<name>/<name>/bin counts with its size
    public void DeployInfoMeasuresTheBuiltAddIn()
    {
        var dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        var cid = (CID)new CIDClass();
        var dg = new Zendelor.LibDGraph2.Interop.DGraph();
        new AddInEntry(EAddInType.DataScript, "Inv").SaveToCustomNode(dg.CreateChild("AddIns"));
        cid.BaseConfiguration.set_CustomNode("VSTA", dg);
        var sm = new StorageManagerSimple { AddInDirectory = dir };
        sm.SetCID(cid);
        // The built DLL is placed one level below the deploy folder, in <name>/bin, where
        // GetDeployInfo is expected to find and measure it.
        string dll = Path.Combine(Path.GetDirectoryName(Utils.GetDeployAssemblyPath(dir, EAddInType.DataScript, "Inv")), "Inv", "bin", "X4DInvAddIn.dll");
        Directory.CreateDirectory(Path.GetDirectoryName(dll));
        File.WriteAllBytes(dll, new byte[123]);
        try
        {
            var info = sm.GetDeployInfo()[0];
            Assert.Equal(dll, info.AssemblySourcePath);
            Assert.Equal(123, info.AssemblySize);
        }
        finally { Directory.Delete(dir, true); }
    }

    [Fact]
    public void CustomNodeWithoutAddInsGivesAnEmptyRepository()
    {
        var cid = (CID)new CIDClass();
        cid.BaseConfiguration.set_CustomNode("VSTA", new Zendelor.LibDGraph2.Interop.DGraph());
        var sm = new StorageManagerSimple();
        sm.SetCID(cid);
        Assert.Empty(sm.AddIns);
    }

    [Fact]
    public void StoreWithoutCidThrows()
    {
        // Without SetCID there is no CID to store into, so Store throws exactly the base Exception
        // type.
        Assert.Throws<Exception>(() => new StorageManagerSimple().Store());
    }

    [Fact]
    public void UnZipRefusesEntriesOutsideTarget()
    {
        var dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string zip = Path.Combine(dir, "t.zip");
        using (var zs = new ZipOutputStream(File.Create(zip)))
        {
            zs.PutNextEntry(new ZipEntry("a.txt"));
            zs.Write(new byte[] { 65, 66 }, 0, 2);
        }
        var outDir = Path.Combine(dir, "out");
        Directory.CreateDirectory(outDir);
        // The plain entry is written inside the target folder with its content intact.
        Utils.UnZipArchive(zip, outDir, 16);
        Assert.Equal("AB", File.ReadAllText(Path.Combine(outDir, "a.txt")));

        string bad = Path.Combine(dir, "b.zip");
        using (var zs = new ZipOutputStream(File.Create(bad)))
        {
            // An entry name that climbs out with ".." must be refused with an IOException instead
            // of being written beside the target.
            zs.PutNextEntry(new ZipEntry("../x.txt"));
            zs.Write(new byte[] { 1 }, 0, 1);
        }
        Assert.Throws<IOException>(() => Utils.UnZipArchive(bad, outDir, 16));
    }

    [Fact]
    public void UnZipMakesTheFolderOfANestedEntry()
    {
        var dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string zip = Path.Combine(dir, "n.zip");
        using (var zs = new ZipOutputStream(File.Create(zip)))
        {
            zs.PutNextEntry(new ZipEntry("sub/a.txt"));
            zs.Write(new byte[] { 65, 66 }, 0, 2);
        }
        var outDir = Path.Combine(dir, "out");
        Directory.CreateDirectory(outDir);
        // The "sub" folder does not exist beforehand, so unpacking must create it.
        Utils.UnZipArchive(zip, outDir, 16);
        Assert.Equal("AB", File.ReadAllText(Path.Combine(outDir, "sub", "a.txt")));
    }
}
