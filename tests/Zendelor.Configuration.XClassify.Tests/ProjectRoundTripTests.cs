/*
 * Round-trips XClassify configuration through its storage in a temporary folder made for each test
 * instance. Projects are created with CController, injected, saved and reopened. GetProjectInfo is
 * read on a fresh project. Typed items are written through a raw XFS manager and read back. A
 * universe is trained, saved and reloaded so it can classify. One test stores a recognition config
 * under its computed id, and another checks that the COM utilities see an inject flag set through
 * the static helpers.
 */
using System;
using System.IO;
using Zendelor.Configuration.Framework;
using Zendelor.Configuration.XClassify;
using Zendelor.XClassify.CLIX;
using Xunit;

public class ProjectRoundTripTests : IDisposable
{
    /// <summary>
    /// A GUID in "N" format gives each test instance its own root folder, which Dispose removes
    /// with everything under it.
    /// </summary>
    readonly string _root = Path.Combine(Path.GetTempPath(), "xcfg_" + Guid.NewGuid().ToString("N"));

    public ProjectRoundTripTests() { Directory.CreateDirectory(_root); }

    public void Dispose()
    {
        if (Directory.Exists(_root)) Directory.Delete(_root, true);
    }

    [Fact]
    public void CreatedInjectedSavedProjectReopensInjected()
    {
        using (CController ctl = new CController())
        {
            // The project is created as a "Sample" folder directly under the root.
            ctl.CreateProject("Sample", _root, ProjectType.Server, "none");
            string path = Path.Combine(_root, "Sample");
            Guid guid;
            // The project is cast to IDisposable so that each using block closes it before the
            // next open.
            using (IDisposable p = (IDisposable)ctl.OpenProject(path))
            {
                IProject project = (IProject)p;
                Assert.False(project.IsInjected);
                project.Inject();
                // The guid is taken after Inject, so the reopened project can be checked for the
                // same one.
                guid = ((DDRoot)project.GetDD()).Guid;
                ctl.SaveProject(project, false);
            }
            // Saving an injected project leaves root.xcc under its Classification folder.
            Assert.True(File.Exists(Path.Combine(path, "Classification", "root.xcc")));
            using (IDisposable p = (IDisposable)ctl.OpenProject(path))
            {
                IProject project = (IProject)p;
                Assert.True(project.IsInjected);
                DDRoot dd = (DDRoot)project.GetDD();
                Assert.Equal("Sample", dd.Name);
                Assert.Equal(guid, dd.Guid);
            }
        }
    }

    [Fact] // the version comes from the project file's name alone, also below a folder whose name holds '.' and '_'
    public void ProjectInfoReadsTheVersionOfANewProject()
    {
        string root = Path.Combine(_root, "v1.2_data");
        Directory.CreateDirectory(root);
        using (CController ctl = new CController())
        {
            ctl.CreateProject("Sample", root, ProjectType.Server, "none");
            IVersion v = ctl.GetProjectInfo(Path.Combine(root, "Sample")).Version;
            // The three numbers are collected into one array so that a single assertion compares
            // them all: a new project is at 0.0.1.
            Assert.Equal(new[] { 0, 0, 1 }, new[] { v.Major, v.Minor, v.Revision });
        }
    }

    [Fact] // not injected yet, so without a Classification folder: the size is still that of the project file
    public void ProjectInfoCountsTheProjectFileOfANewProject()
    {
        using (CController ctl = new CController())
        {
            ctl.CreateProject("Sample", _root, ProjectType.Server, "none");
            Assert.True(ctl.GetProjectInfo(Path.Combine(_root, "Sample")).ApproximateSize > 0);
        }
    }

    [Fact]
    public void ObjectItemWrittenThroughXfsIsReadBack()
    {
        // The concrete CManager is kept so it can be disposed at the end, while the calls go
        // through its IStorageManager view.
        CManager mgr = new CManager();
        IStorageManager sm = mgr;
        sm.OpenStorage("XFS");
        sm.SetRepositoryRoot(_root);
        // CreateProject returns an id object that every later call on this project takes. The
        // header is written before any item.
        object id = sm.CreateProject(Path.Combine(_root, "obj"));
        sm.WriteHeader(id, new ObjectHeader());
        sm.WriteItem(id, "a::b", (object)"hello");
        // The project is closed and opened again by its path, so the read goes through a freshly
        // opened project.
        sm.CloseProject(id);
        id = sm.OpenProject(Path.Combine(_root, "obj"));
        Assert.Equal("hello", sm.GetItemDataAsObject(id, "a::b"));
        sm.CloseProject(id);
        ((IDisposable)mgr).Dispose();
    }

    [Fact]
    public void StoredItemTypesReadBackAndAnotherTypeIsRefused()
    {
        IStorageManager sm = new CManager();
        sm.OpenStorage("XFS");
        sm.SetRepositoryRoot(_root);
        object id = sm.CreateProject(Path.Combine(_root, "obj"));
        sm.WriteHeader(id, new ObjectHeader());
        Guid guid = Guid.NewGuid();
        // Items of two different Version types, a Guid and a string list are written under
        // "::"-separated keys.
        sm.WriteItem(id, "root::version", (object)new Zendelor.Configuration.XClassify.Version { Major = 2, Description = "d" });
        sm.WriteItem(id, "root::old", (object)new Zendelor.Configuration.TestImpl.Version { Minor = 3 });
        sm.WriteItem(id, "root::guid", (object)guid);
        sm.WriteItem(id, "data::slist", (object)new System.Collections.Generic.List<string> { "a.tif", "b.tif" });
        // The Hashtable is written without error. The refusal comes only when it is read back.
        sm.WriteItem(id, "other", (object)new System.Collections.Hashtable { { "k", "v" } });
        sm.CloseProject(id);
        id = sm.OpenProject(Path.Combine(_root, "obj"));
        Assert.Equal("d", ((Zendelor.Configuration.XClassify.Version)sm.GetItemDataAsObject(id, "root::version")).Description);
        Assert.Equal(3, ((Zendelor.Configuration.TestImpl.Version)sm.GetItemDataAsObject(id, "root::old")).Minor);
        Assert.Equal(guid, sm.GetItemDataAsObject(id, "root::guid"));
        Assert.Equal(new[] { "a.tif", "b.tif" }, (System.Collections.Generic.List<string>)sm.GetItemDataAsObject(id, "data::slist"));
        // Reading the Hashtable item throws SerializationException, while the other types come
        // back intact.
        Assert.Throws<System.Runtime.Serialization.SerializationException>(() => sm.GetItemDataAsObject(id, "other"));
        sm.CloseProject(id);
    }

    [Fact]
    public void TrainedUniverseSurvivesSaveAndLoad()
    {
        // Each subfolder of "train" is one class: here a single "Invoice" class with one text
        // document.
        string data = Path.Combine(_root, "train", "Invoice");
        Directory.CreateDirectory(data);
        File.WriteAllText(Path.Combine(data, "1.txt"), "invoice total amount due");
        string uni = Path.Combine(_root, "uni");
        IStorageManager sm = new CManager();
        sm.OpenStorage("XFS");
        sm.SetRepositoryRoot(uni);
        using (DDRoot dd = new DDRoot("U", uni, sm))
        {
            // InsertTree is given the parent folder, and the test expects its subfolder name back
            // as the class name.
            dd.CLIX.TrainSet.InsertTree(Path.Combine(_root, "train"));
            dd.Save();
        }
        // The constructor without a name opens the universe already saved in the folder.
        using (DDRoot dd = new DDRoot(uni, sm))
        {
            Assert.True(dd.CLIX.ReadyToMatch);
            // "amount due" is part of the training text, so the match is expected to pick the
            // Invoice class.
            var r = dd.CLIX.MatchByDocFreetext(System.Text.Encoding.UTF8.GetBytes("amount due"), null, true);
            Assert.Equal("Invoice", dd.CLIX.GetClassName(r.ResultClassId));
        }
    }

    [Fact]
    public void CreatingOverAnExistingUniverseFails()
    {
        string uni = Path.Combine(_root, "uni");
        IStorageManager sm = new CManager();
        sm.OpenStorage("XFS");
        sm.SetRepositoryRoot(uni);
        using (DDRoot dd = new DDRoot("U", uni, sm)) dd.Save();
        // A second named constructor over an already saved universe throws IOException.
        Assert.Throws<IOException>(() => new DDRoot("U", uni, sm));
    }

    [Fact]
    public void RecoConfigIsStoredUnderItsId()
    {
        using (CController ctl = new CController())
        {
            ctl.CreateProject("Reco", _root, ProjectType.Server, "none");
            using (IDisposable p = (IDisposable)ctl.OpenProject(Path.Combine(_root, "Reco")))
            {
                IProject project = (IProject)p;
                project.Inject();
                // A DGraph with an /ENGINE node set to "FR8" is saved as XML bytes to serve as the
                // recognition config.
                Zendelor.LibDGraph2.Interop.DGraphClass g = new Zendelor.LibDGraph2.Interop.DGraphClass();
                g.CreateDescendant("/ENGINE").SetValueString("FR8");
                byte[] cfg = g.SaveToBuffer(Zendelor.LibDGraph2.Interop.EPersistFormat.pfXML);
                string id = project.SetRecoConfig(cfg);
                // The returned id equals the one RecoEngine computes from the same bytes.
                Assert.Equal(RecoEngine.CalculateRecoConfigId(cfg), id);
                Assert.Contains(id, project.GetRecoConfigList(true));
            }
        }
    }

    [Fact]
    public void UtilitiesComSeesTheInjectFlag()
    {
        Zendelor.DCID.Interop.CIDClass cid = new Zendelor.DCID.Interop.CIDClass();
        UtilitiesCOM u = new UtilitiesCOM();
        // A new CID starts without the inject flag; after Utilities.SetInjectFlag the COM wrapper
        // reports it.
        Assert.False(u.IsProjectInjected(cid));
        Utilities.SetInjectFlag(cid, true);
        Assert.True(u.IsProjectInjected(cid));
    }
}
