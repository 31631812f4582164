/*
 * Tests for the VSTA Classifier wrapper. Initialize with an unlicensed controller is expected to
 * pass on the licence error naming XClassifyEngine, and loading before Initialize throws
 * InvalidOperationException. Each instance uses its own temp folder, which Dispose deletes.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using Zendelor.XClassify.VSTA;
using Xunit;

public class ClassifierTests : IDisposable
{
    readonly string _root = Path.Combine(Path.GetTempPath(), "xvsta_" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        if (Directory.Exists(_root)) Directory.Delete(_root, true);
    }

    [Fact]
    public void InitializeCreatesTheDocClassifierWhichChecksTheLicence()
    {
        using (Classifier c = new Classifier())
        {
            COMException x = Assert.ThrowsAny<COMException>(() => c.Initialize(Universe.Connect(_root)));
            Assert.Contains("XClassifyEngine", x.Message);
        }
    }

    [Fact]
    public void ClassifyBeforeInitializeIsRefused()
    {
        using (Classifier c = new Classifier())
            Assert.Throws<InvalidOperationException>(() => c.TestLoadClassifier(_root));
    }
}
