using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Zendelor.XClassify.DocClassifier;
using Zendelor.XClassify.Interface;
using Xunit;

public class DocClassifierTests : IDisposable
{
    readonly string _root = Path.Combine(Path.GetTempPath(), "xcls_" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        if (Directory.Exists(_root)) Directory.Delete(_root, true);
    }

    [Fact]
    public void LoadedUniverseClassifiesDocFreetext()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            dc.LoadClassifier(Universe.Create(_root));
            Assert.Equal("Letter", dc.ClassifyDocumentByDocFreetext(Encoding.UTF8.GetBytes("Dear Sir, kind regards")));
            object[] items = (object[])dc.ClassifyDocumentByDocFreetextEx(Encoding.UTF8.GetBytes("total amount due"));
            Assert.Equal("Invoice", ((Zendelor.XClassify.DocClassifier.IMatchItem)items[0]).ClassName);
        }
    }

    [Fact]
    public void ClassifiesPageFreetextFiles()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            dc.LoadClassifier(Universe.Create(_root));
            string page = Path.Combine(_root, "p1.txt");
            File.WriteAllText(page, "invoice number 42");
            Assert.Equal("Invoice", dc.ClassifyDocumentByPageFreetext(new string[] { page }));
        }
    }

    [Fact]
    public void ClassListComesFromTheUniverse()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            IClassifier c = dc;
            c.LoadClassifier(Universe.Create(_root));
            Assert.Equal(new[] { "Invoice", "Letter" }, c.GetClassList());
        }
    }

    [Fact]
    public void MissingUniverseIsReported()
    {
        using (DocClassifier dc = new DocClassifier())
            Assert.ThrowsAny<COMException>(() => dc.LoadClassifier(Path.Combine(_root, "none")));
    }

    [Fact]
    public void ControllerWithoutLicenceIsRefused()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            COMException x = Assert.ThrowsAny<COMException>(() => dc.Initialize(Universe.Connect(_root)));
            Assert.Contains("XClassifyEngine", x.Message);
        }
    }
}
