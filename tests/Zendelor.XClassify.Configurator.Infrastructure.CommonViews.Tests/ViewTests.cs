/*
 * Tests for the configurator's shared views, each run inside a Shell. The shell supplies a
 * WorkItem, a root service collection, a test TIFF, a universe and a scratch folder. Each test
 * builds a view through ViewerFactory or SmartParts.AddNew, shows it, calls Shell.Pump, and then
 * checks the child controls it finds with Program.Find. Page changes are observed in two ways:
 * through the event broker with PageListener, and through the thumbnail strip's selection. The
 * match-result tests check which bars the chart holds, and one test calls MatchResultMapper
 * directly without any UI.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ConfiguratorShell;
using Microsoft.Practices.CompositeUI.EventBroker;
using Microsoft.Practices.CompositeUI.Utility;
using Microsoft.Reporting.WinForms;
using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Xunit;
using MR = Zendelor.XClassify.CLIX.Config.MatchResult;

/// <summary>Receives the page-selection topic like a module's presenter does.</summary>
public class PageListener
{
    /// <summary>
    /// Records each page index published on the topic, in arrival order, so a test can compare the
    /// whole sequence.
    /// </summary>
    public readonly List<int> Pages = new List<int>();
    /// <summary>
    /// The broker matches subscriptions by this topic string, so it must equal the topic the view
    /// publishes. The subscription is wired when the object is created through a WorkItem's
    /// Items.AddNew.
    /// </summary>
    [EventSubscription("event://CommonViews/PageSelected")]
    public void OnPageSelected(object sender, DataEventArgs<int> e) => Pages.Add(e.Data);
}

public class ViewTests
{
    // The factory's view shows a document's pages with its free text, and page changes reach subscribers
    [Fact]
    public void DocumentImageViewShowsPagesAndPublishesThePageSelected()
    {
        using (var s = new Shell())
        {
            // The listener is added before the document is shown, so it also catches the page
            // published when the document first opens.
            var listener = s.WorkItem.Items.AddNew<PageListener>();
            var view = s.Show(ViewerFactory.CreateDocumentImageView(s.WorkItem, "main"));
            view.ShowDocument(new ViewableDocument(s.Tif), 0);
            Shell.Pump();
            var dtx = Program.Find<DTXViewer>((Control)view);
            // The test TIFF is expected to have two pages; later tests use page indexes 0 and 1 on
            // the same file.
            Assert.Equal(2, dtx.PageCount);
            // the word under a point of page 1 comes from the free text
            Assert.Equal("INVOICE", view.GetSelectedDocumentRegions(new System.Drawing.Point(100, 110)).Single().Text);
            view.NavigatePages(true);
            // Page 0 is published when the document is shown at page 0. NavigatePages(true) then
            // publishes page 1, so true moves forward.
            Assert.Equal(new[] { 0, 1 }, listener.Pages);
        }
    }

    // A manual rotation right after loading, before a page is shown, does nothing
    [Fact]
    public void DocumentViewerRotatesNothingBeforeAPageIsShown()
    {
        using (var s = new Shell())
        using (var viewer = new DTXViewer())
        {
            Assert.True(viewer.LoadDocument(s.Tif));
            // There is no assertion; the test passes as long as rotating before any page has been
            // displayed does not throw.
            viewer.RotateImageManually();
        }
    }

    // The context menu's copy-word action copies the word of the current context to the clipboard
    [Fact]
    public void ContextMenuCopiesTheWordToTheClipboard()
    {
        using (var s = new Shell(advanced: true))
        {
            var view = s.Show(ViewerFactory.CreateDocumentImageView(s.WorkItem, "main"));
            view.ShowDocument(new ViewableDocument(s.Tif), 0);
            // Registering this context gives the catalog exactly one entry, which the Single()
            // call below relies on.
            view.RegisterVisualizationContext("Document", null);
            var catalog = s.Root.Services.Get<IDocVizContextCatalog>();
            // The item is looked up by its exact caption, so changing the menu text breaks this
            // lookup.
            var copyWord = view.ImageContextMenu.Items.Cast<ToolStripItem>().Single(i => i.Text == "Copy word to the clipboard");
            var region = view.GetSelectedDocumentRegions(new System.Drawing.Point(100, 110)).Single();
            // The word data comes from the region under the same point used in the first test, so
            // the clipboard should receive that region's text.
            catalog.SetContextData(catalog.DocVizContextList.Single(), new DocVizContextActionData { WordAvailable = true, WordText = region.Text, WordBoundingBox = region.BoundingBox });
            copyWord.PerformClick();
            Assert.Equal("INVOICE", Clipboard.GetText());
        }
    }

    // The thumbnail strip shows a collection's pages and follows the page selected in the image view
    [Fact]
    public void ThumbnailsFollowThePageSelected()
    {
        using (var s = new Shell())
        {
            // The strip is shown before the image view exists. It only needs to follow page events
            // published afterwards.
            var thumbs = s.Show(s.WorkItem.SmartParts.AddNew<MultiPageView>());
            var images = s.Root.Services.Get<IImageInfoService>();
            var coll = new ThumbnailCollection("doc", Path.Combine(s.Folder, "thumbs"), images);
            // Two entries from the same file, pages 0 and 1, which pair with the two pages the
            // image view navigates.
            coll.AddThumbnail(s.Tif, 0); coll.AddThumbnail(s.Tif, 1);
            Assert.True(((IMultiPageView)thumbs).ShowThumbnailCollection(coll));
            Shell.Pump();
            var browser = Program.Find<Leadtools.WinForms.RasterThumbnailBrowser>(thumbs);
            Assert.Equal(2, browser.Items.Count);
            var view = s.Show(ViewerFactory.CreateDocumentImageView(s.WorkItem, "main"));
            view.ShowDocument(new ViewableDocument(s.Tif), 0);
            view.NavigateToPage(1);
            Shell.Pump();
            // After NavigateToPage(1), only the second browser item is selected and the first is
            // cleared.
            Assert.Equal(new[] { false, true }, browser.Items.Select(i => i.Selected));
            // The selection is also reflected in the collection's own entry, not just in the
            // browser control.
            Assert.True(coll[1].Selected);
        }
    }

    // Two fingerprint pages side by side
    [Fact]
    public void DualPageViewShowsTwoPages()
    {
        using (var s = new Shell())
        {
            var dual = s.Show(s.WorkItem.SmartParts.AddNew<DualPageView>());
            ((IDualPageView)dual).SetFingerprintPages(s.Tif, 0, s.Tif, 1);
            Shell.Pump();
            var viewers = new List<DTXViewer>();
            // Walks the whole control tree recursively, since the viewers can sit inside nested
            // containers.
            void Collect(Control c) { if (c is DTXViewer d) viewers.Add(d); foreach (Control k in c.Controls) Collect(k); }
            Collect(dual);
            // Sorted before comparing, so the order of the controls in the tree does not matter;
            // only the set of pages does.
            Assert.Equal(new[] { 0, 1 }, viewers.Select(v => v.PageIndex).OrderBy(i => i));
            Assert.All(viewers, v => Assert.True(v.Visible));
        }
    }

    // The match-result view charts the stored result of the document
    [Fact]
    public void MatchResultViewChartsTheDocumentsResult()
    {
        using (var s = new Shell())
        {
            // Stores a match result for the TIFF in the universe before the view asks for it.
            Program.MakeMatchResult(s.Universe, s.Tif);
            var view = s.Show(s.WorkItem.SmartParts.AddNew<MatchResultView>());
            ((IMatchResultView)view).SetDocument(s.Universe, s.Tif);
            Shell.Pump();
            var bars = Program.Find<ReportViewer>(view).Bars;
            // The bar order is compared exactly, so changing how rows are ordered breaks this
            // test.
            Assert.Equal(new[] { "Invoice/Text", "Invoice/Fingerprint", "Letter/Fingerprint", "Letter/Text" }, bars.Select(b => b.Item1 + "/" + b.Item2));
        }
    }

    // A view that showed a result is emptied when the next document has none
    [Fact]
    public void MatchResultViewEmptiesTheChartForADocumentWithoutResult()
    {
        using (var s = new Shell())
        {
            Program.MakeMatchResult(s.Universe, s.Tif);
            var view = s.Show(s.WorkItem.SmartParts.AddNew<MatchResultView>());
            ((IMatchResultView)view).SetDocument(s.Universe, s.Tif);
            ((IMatchResultView)view).SetDocument(s.Universe, "");
            Shell.Pump();
            Assert.Empty(Program.Find<ReportViewer>(view).Bars);
        }
    }

    // Each classifier brings at most two new classes; a class's rows share the summed confidence
    [Fact]
    public void MatchResultItemsTakeTwoNewClassesPerClassifierAndSumTheirConfidence()
    {
        // The universe is needed so the mapper can turn class and classifier ids into the names
        // compared below.
        var u = Program.MakeUniverse(Path.GetTempPath());
        var mr = ConfigFactory.CreateMatchResult();
        var c1 = new MR.Classifier { Id = 1 };
        // Classifier 1 lists three classes, so the limit of two new classes per classifier applies
        // to it.
        foreach (var (cls, conf) in new[] { (3, 0.5), (2, 0.4), (1, 0.3) }) c1.MatchItemCollection.Add(new MR.MatchItem { ClassId = cls, Conf = conf });
        var c2 = new MR.Classifier { Id = 2 };
        foreach (var (cls, conf) in new[] { (1, 0.9), (2, 0.35) }) c2.MatchItemCollection.Add(new MR.MatchItem { ClassId = cls, Conf = conf });
        mr.ClassifierCollection.Add(c1); mr.ClassifierCollection.Add(c2);
        var items = Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Mappers.MatchResultMapper.GetMatchResultItems(u, mr);
        Assert.Equal(new[] { "Invoice/Fingerprint", "Letter/Text", "Letter/Fingerprint", "Order/Text" }, items.Select(i => i.ClassName + "/" + i.ClassifierName));
        // 0.75 is 0.4 + 0.35, the two confidences given to class 2 by the two classifiers. The
        // second row therefore carries that class's summed confidence.
        Assert.Equal(0.75, items[1].Order, 6);
    }

    // A document without a stored result leaves the chart empty
    [Fact]
    public void MatchResultViewIsEmptyWithoutAStoredResult()
    {
        using (var s = new Shell())
        {
            var view = s.Show(s.WorkItem.SmartParts.AddNew<MatchResultView>());
            ((IMatchResultView)view).SetDocument(s.Universe, s.Tif);
            Shell.Pump();
            Assert.Empty(Program.Find<ReportViewer>(view).Bars);
        }
    }
}
