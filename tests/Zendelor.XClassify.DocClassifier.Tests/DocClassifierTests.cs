/*
 * Tests for DocClassifier, run against small universes that Universe.Create trains in a per-test
 * temp folder. The tests classify raw free text, page text files and SuperDoc trees. They check
 * the class list and how loading fails for missing, untrained or incomplete universes. They also
 * check the licence refusal and the free-text dump. xUnit creates a fresh instance for each test,
 * so every test gets its own GUID-named root, which Dispose deletes recursively.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Zendelor.DCore.Interop;
using Zendelor.XClassify.CLIX.XTokenConfig;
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
            // The Ex variant returns an object array of match items; the first item is expected to
            // carry the best class.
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
            // The class list is expected in this exact order, matching the two training folders
            // Universe.Create writes.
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
    public void FailedReloadLeavesNoUniverseLoaded()
    {
        string untrained = Path.Combine(_root, "Untrained");
        var sm = new Zendelor.Configuration.XClassify.CManager();
        ((Zendelor.Configuration.Framework.IStorageManager)sm).OpenStorage("XFS");
        ((Zendelor.Configuration.Framework.IStorageManager)sm).SetRepositoryRoot(untrained);
        // This universe root is saved without inserting any training set, unlike Universe.Create,
        // so it exists but is untrained.
        using (var dd = new Zendelor.Configuration.XClassify.DDRoot("U", untrained, sm)) dd.Save();
        using (DocClassifier dc = new DocClassifier())
        {
            // A good universe is loaded first. This shows that the failed reload below discards it
            // rather than keeping the previous one.
            dc.LoadClassifier(Universe.Create(_root));
            Assert.Contains("not trained", Assert.ThrowsAny<COMException>(() => dc.LoadClassifier(untrained)).Message);
            SuperDoc doc = new SuperDocClass { Level = 1 };
            Page(doc, "invoice total amount due");
            // A failed reload leaves nothing loaded, so classifying a valid document is refused
            // afterwards.
            Assert.Contains("not loaded", Assert.ThrowsAny<COMException>(() => dc.ClassifySuperDocByFreetext(doc)).Message);
        }
    }

    [Fact]
    public void ControllerWithoutLicenceIsRefused()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            // The controller's Config.xml lists only cfConfigurationAccess, and the refusal
            // message is expected to name XClassifyEngine.
            COMException x = Assert.ThrowsAny<COMException>(() => dc.Initialize(Universe.Connect(_root)));
            Assert.Contains("XClassifyEngine", x.Message);
        }
    }

    /// <summary>
    /// Appends one child page to the document, with the given kind and state and its text stored as
    /// UTF-8 bytes under FFreeText. By default it is a regular scanned page.
    /// </summary>
    static void Page(SuperDoc doc, string text, EDocKind kind = EDocKind.crKindRegular, EDocState state = EDocState.crStateScanned)
    {
        SuperDoc p = doc.CreateChild();
        p.Kind = kind;
        p.State = state;
        p.UserProperty["FFreeText"] = Encoding.UTF8.GetBytes(text);
    }

    [Fact]
    public void SuperDocIsClassifiedByItsLivePages()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            dc.LoadClassifier(Universe.Create(_root));
            SuperDoc doc = new SuperDocClass { Level = 1 };
            // The letter text is repeated five times, so the deleted page and the attachment would
            // outweigh the single invoice page if they were counted.
            string letter = string.Join(" ", new string[5].Select(_ => "dear sir kind regards yours sincerely"));
            Page(doc, "invoice total amount due");
            Page(doc, letter, state: EDocState.crStateDeleted);
            Page(doc, letter, kind: EDocKind.crKindAttachment);
            Assert.Equal("Invoice", dc.ClassifySuperDocByFreetext(doc));
        }
    }

    [Fact]
    public void SuperDocWithoutLivePagesIsRefused()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            dc.LoadClassifier(Universe.Create(_root));
            SuperDoc doc = new SuperDocClass { Level = 1 };
            // The only page is deleted, so no live page is left to classify.
            Page(doc, "invoice", state: EDocState.crStateDeleted);
            Assert.Contains("deleted pages", Assert.ThrowsAny<COMException>(() => dc.ClassifySuperDocByFreetext(doc)).Message);
        }
    }

    [Fact]
    public void DumpKeepsDeletedPagesButNoAttachments()
    {
        using (DocClassifier dc = new DocClassifier())
        {
            SuperDoc doc = new SuperDocClass { Level = 1 };
            Page(doc, "one");
            Page(doc, "two", state: EDocState.crStateDeleted);
            Page(doc, "attached", kind: EDocKind.crKindAttachment);
            string dft = Path.Combine(_root, "doc.dft");
            Directory.CreateDirectory(_root);
            // A stale file is written first to show that the dump overwrites it rather than
            // appending.
            File.WriteAllText(dft, "old");
            dc.DumpDocumentFreeText(doc, dft);
            // Pages are joined with a form feed. The deleted page is kept and the attachment is
            // left out.
            Assert.Equal("one\ftwo", File.ReadAllText(dft));
        }
    }

    [Fact]
    public void DatabaseXTokenNeedsTheMasterDataFolder()
    {
        // Adds an XToken with id 5 to the universe before it is saved.
        string uni = Universe.Create(_root, dd => dd.CLIX.XTokenServer.CreateXToken(5,
            XTokenConfigFactory.XTokenConfigurationToXmlString(5, false, XTokenConfigFactory.CreateXTokenConfiguration(5, false))));
        using (DocClassifier dc = new DocClassifier())
        {
            // Loading fails with a message naming CATDB2 until an x4d_db folder exists under the
            // root, next to the Classification universe folder.
            Assert.Contains("CATDB2", Assert.ThrowsAny<COMException>(() => dc.LoadClassifier(uni)).Message);
            Directory.CreateDirectory(Path.Combine(_root, "x4d_db"));
            dc.LoadClassifier(uni);
            Assert.Equal("Invoice", dc.ClassifyDocumentByDocFreetext(Encoding.UTF8.GetBytes("amount due")));
        }
    }
}
