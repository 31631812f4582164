/*
 * Builds a throwaway remote help folder and checks what HelpManager makes of it. The folder holds
 * four help descriptions, their PDFs and a config.xml that groups topics per component. Each test
 * only constructs HelpManager with a component name, the remote folder and a cache folder;
 * construction copies the remote files into the cache and loads the items. The remote folder and
 * the cache share one GUID-named root, so each test instance starts empty and Dispose removes
 * both.
 */
using System;
using System.IO;
using System.Linq;
using BRAROZO.X4D.OnlineHelp;
using Xunit;

public class HelpManagerTests : IDisposable
{
    readonly string remote, local;

    public HelpManagerTests()
    {
        string root = Path.Combine(Path.GetTempPath(), "helptest_" + Guid.NewGuid().ToString("N"));
        remote = Path.Combine(root, "remote");
        local = Path.Combine(root, "cache");
        // The German and English descriptions share the name Setup, so they form one item with two
        // documents; Intro only excludes fr-FR, and Other has no language element at all.
        Help("de/setup.x4dhlp.xml", "Setup", "setup_de.pdf", 5, "<onlinehelp:IncludeLanguage Code=\"de-DE\"/>");
        Help("en/setup.x4dhlp.xml", "Setup", "setup_en.pdf", 5, "<onlinehelp:IncludeLanguage Code=\"en-US\"/>");
        Help("intro.x4dhlp.xml", "Intro", "intro.pdf", 1, "<onlinehelp:ExcludeLanguage Code=\"fr-FR\"/>");
        Help("other.x4dhlp.xml", "Other", "other.pdf", 0, "");
        // Setup and Intro are listed for webverify in that order and Other for Designer; the
        // ordering tests rest on these lists.
        Write("config.xml", "<c:HelpFiles xmlns:c=\"urn:irisxtract:onlinehelpconfig\">"
            + "<c:Component Name=\"Designer\"><c:HelpDocument Name=\"Other\"/></c:Component>"
            + "<c:Component Name=\"webverify\"><c:HelpDocument Name=\"Setup\"/><c:HelpDocument Name=\"Intro\"/></c:Component>"
            + "</c:HelpFiles>");
    }

    public void Dispose()
    {
        // The parent of remote is the GUID root, which also holds the cache, so one recursive
        // delete clears both.
        Directory.Delete(Path.GetDirectoryName(remote), true);
    }

    void Write(string rel, string text)
    {
        string path = Path.Combine(remote, rel);
        Directory.CreateDirectory(Path.GetDirectoryName(path));
        File.WriteAllText(path, text);
    }

    /// <summary>
    /// Writes the description at rel and the PDF it names into the same folder. The PDF text "%PDF
    /// name" lets tests tell which copy reached the cache, and every description is made available
    /// in WebVerify only.
    /// </summary>
    void Help(string rel, string name, string file, int sortIndex, string languages, string showAll = "0")
    {
        Write(rel, "<onlinehelp:HelpFile xmlns:onlinehelp=\"urn:irisxtract:onlinehelp\" ShowAllLanguages=\"" + showAll + "\">"
            + "<onlinehelp:Name>" + name + "</onlinehelp:Name><onlinehelp:MenuText>" + name + " help</onlinehelp:MenuText>"
            + languages + "<onlinehelp:File>" + file + "</onlinehelp:File><onlinehelp:SortIndex>" + sortIndex + "</onlinehelp:SortIndex>"
            + "<onlinehelp:AvailableInComponent Name=\"WebVerify\"/></onlinehelp:HelpFile>");
        // For a description at the root, GetDirectoryName yields an empty string, so the PDF lands
        // directly in remote.
        Write(Path.Combine(Path.GetDirectoryName(rel), file), "%PDF " + name);
    }

    HelpItem Item(HelpManager m, string name)
    {
        // Single throws unless exactly one item has this name, which also proves that descriptions
        // with the same name were merged.
        return m.HelpItems.Single(i => i.Name == name);
    }

    [Fact]
    public void RemoteFolderIsSyncedIntoTheCache()
    {
        // The instance is discarded, because the sync done by the constructor is what is checked.
        new HelpManager("WebVerify", remote, local);

        Assert.Equal("%PDF Setup", File.ReadAllText(Path.Combine(local, "de", "setup_de.pdf")));
        Assert.True(File.Exists(Path.Combine(local, "config.xml")));
    }

    [Fact]
    public void OnlyNewerRemoteFilesReplaceCachedOnes()
    {
        new HelpManager("WebVerify", remote, local);
        string cachedIntro = Path.Combine(local, "intro.pdf"), cachedOther = Path.Combine(local, "other.pdf");
        File.WriteAllText(cachedIntro, "edited");
        // This makes the cached file an hour newer than the remote copy written during setup, so
        // the next sync must keep the edit.
        File.SetLastWriteTime(cachedIntro, DateTime.Now.AddHours(1));
        File.WriteAllText(cachedOther, "stale");
        // This file is an hour older than the remote copy, so that copy must replace it.
        File.SetLastWriteTime(cachedOther, DateTime.Now.AddHours(-1));

        new HelpManager("WebVerify", remote, local);

        Assert.Equal("edited", File.ReadAllText(cachedIntro));
        Assert.Equal("%PDF Other", File.ReadAllText(cachedOther));
    }

    [Fact]
    public void ConfigOrdersTheTopicsOfThisComponent()
    {
        var m = new HelpManager("WebVerify", remote, local);

        Assert.Equal(new[] { "Setup", "Intro", "Other" }, m.HelpItems.Select(i => i.Name));
    }

    [Fact]
    public void DocumentIsChosenByLanguage()
    {
        var m = new HelpManager("WebVerify", remote, local);

        // The test expects "de_de" to pick the de-DE document despite the underscore and the lower
        // case.
        HelpDocument doc = Assert.Single(Item(m, "Setup").GetVisibleHelpDocuments("de_de"));
        Assert.Equal(Path.Combine(local, "de", "setup_de.pdf"), doc.AbsoluteFilePath);
        // FilePath is relative to the cache and begins with a separator, while AbsoluteFilePath
        // lies under local.
        Assert.Equal(Path.DirectorySeparatorChar + Path.Combine("de", "setup_de.pdf"), doc.FilePath);
        Assert.Empty(Item(m, "Intro").GetVisibleHelpDocuments("fr-FR"));
        // The exclusion hides the document only for the language it lists.
        Assert.Single(Item(m, "Intro").GetVisibleHelpDocuments("it-IT"));
    }

    [Fact]
    public void ShowAllListsEveryLanguageWithTheOwnFirst()
    {
        // Only the German description is rewritten with ShowAllLanguages=1, and this happens
        // before the manager reads the folder.
        Help("de/setup.x4dhlp.xml", "Setup", "setup_de.pdf", 5, "<onlinehelp:IncludeLanguage Code=\"de-DE\"/>", showAll: "1");
        var m = new HelpManager("WebVerify", remote, local);

        var docs = Item(m, "Setup").GetVisibleHelpDocuments("en-US");
        Assert.Equal(2, docs.Count);
        Assert.Equal("en-US", docs[0].IncludedLanguages.Single());
    }

    [Fact]
    public void OtherComponentSeesNoDocumentsMadeForWebVerify()
    {
        var m = new HelpManager("Designer", remote, local);

        Assert.Equal("Other", m.HelpItems.First().Name);
        // The Designer item exists, but its only document is made available in WebVerify alone, so
        // nothing is visible.
        Assert.Empty(Item(m, "Other").GetVisibleHelpDocuments("en-US"));
    }

    [Fact]
    public void BrokenHelpFileIsSkipped()
    {
        // This description has a SortIndex that is not a number and no File element; a count of
        // three shows it is left out without failing the load.
        Write("broken.x4dhlp.xml", "<onlinehelp:HelpFile xmlns:onlinehelp=\"urn:irisxtract:onlinehelp\"><onlinehelp:Name>Broken</onlinehelp:Name><onlinehelp:SortIndex>x</onlinehelp:SortIndex></onlinehelp:HelpFile>");

        var m = new HelpManager("WebVerify", remote, local);

        Assert.Equal(3, m.HelpItems.Count);
    }
}
