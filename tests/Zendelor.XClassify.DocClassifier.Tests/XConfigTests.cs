using System;
using System.IO;
using System.Reflection;
using System.Text;
using Zendelor.DCore.Interop;
using Zendelor.XClassify.DocClassifier;
using Xunit;

// Run alone: in parallel with the other classifier tests, the trace P/Invoke (OutputDebugString, mapped by dllmap) fails to resolve under Mono.
[CollectionDefinition("XConfig", DisableParallelization = true)]
public class XConfigCollection { }

// The classifier initialised with a controller loads the project's universe from the runtime (Config.GetXConfigObject("Classify")).
[Collection("XConfig")]
public class XConfigTests : IDisposable
{
    readonly string _root = Path.Combine(Path.GetTempPath(), "xcfgobj_" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        if (Directory.Exists(_root)) Directory.Delete(_root, true);
    }

    [Fact] // behind the licence check: Initialize's steps after the check, done by the test, since the runtime grants no licence
    public void UniverseOfTheInjectedProjectIsLoadedForClassifying()
    {
        string stored = Path.Combine(_root, "Config", "XConfig");
        Directory.Move(Universe.Create(stored), Path.Combine(stored, "Classify"));
        Controller c = Universe.Connect(_root);
        var cid = c.Config.CID;
        Zendelor.Configuration.XClassify.Utilities.SetInjectFlag(cid, true);
        c.Config.CID = cid;
        using (DocClassifier dc = new DocClassifier())
        {
            typeof(DocClassifier).GetField("_controller", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(dc, c);
            typeof(DocClassifier).GetField("_autoLoad", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(dc, true);
            SuperDoc doc = new SuperDocClass { Level = 1 };
            doc.CreateChild().UserProperty["FFreeText"] = Encoding.UTF8.GetBytes("invoice total amount due");
            Assert.Equal("Invoice", dc.ClassifySuperDocByFreetext(doc));
        }
    }
}
