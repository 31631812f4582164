/*
 * Tests the document-splitting decision page by page, and the fuzzy string compare under both
 * deviation limits. The split test configures a split limit of 50 and two regex fields, a
 * separator text and a first-page phrase, then feeds pages one at a time into a single result
 * dictionary. The fuzzy test sets the limits as static values that every later compare reads.
 */
using System.Collections.Generic;
using Xunit;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;
using IRecoItem = DContextEngine.Finders.IRecoItem;
using Splitting = BRAROZO.X4D.Context.DesignerSupport.DocSplitting;

public class DocSplittingTests
{
    /// <summary>
    /// A page on its own, with no parent document, carrying its free text as the splitter reads it.
    /// </summary>
    static SuperDoc Page(byte[] freeText)
    {
        SuperDoc page = new SuperDocClass { Id = System.Guid.NewGuid().ToString("N"), Level = 0 };
        page.set_UserProperty("FFreeText", freeText);
        return page;
    }

    [Fact]
    public void APageWithAnotherLayoutStartsANewDocument()
    {
        using (var h = new Host())
        {
            DGraph cfg = new DGraphClass();
            // The split limit of 50 is the threshold that the Fingerprint values below are
            // compared against.
            cfg.Root.CreateDescendant("Config/Separation/SplitLimit").SetValueString("50");
            h.Cid.BaseConfiguration.set_CustomNode("ConText", cfg);
            h.RegexField("CtxIntSeparatorBarCode", "TRENNBLATT");
            h.RegexField("CtxIntPage1Phrase", "Seite 1 von");
            h.StartSearchFields();
            Assert.Throws<System.ApplicationException>(() => new DContextEngine.Context().Connect(h.Controller));   // the runtime connects the engine; no licence

            var items = new Dictionary<string, IRecoItem>();
            string[] letter = { "Muster GmbH Hauptstrasse 1", "Rechnung 4711", "Pos Menge Preis Betrag", "1 Schrauben 2 10,00 20,00", "Seite {0} von 2" };
            // Only the last template line has a placeholder, so pages 1 and 2 differ only in
            // "Seite n von 2".
            System.Func<int, string[]> page = n => System.Array.ConvertAll(letter, l => string.Format(l, n));
            // The field configured as CtxIntPage1Phrase appears in the results under the key
            // Page1Phrase.
            Assert.True(Splitting.CombineSearchesToSplitDecision(h.Controller, Page(Host.FreeText(100, page(1))), items));    // a first-page phrase
            Assert.Equal("Seite 1 von", items["Page1Phrase"].Value);
            Assert.False(Splitting.CombineSearchesToSplitDecision(h.Controller, Page(Host.FreeText(100, page(2))), items));   // the same layout continues it
            Assert.True(double.Parse(items["Fingerprint"].Value, System.Globalization.CultureInfo.InvariantCulture) >= 50);
            // The page starts at y 2000 and shares no words with the letter, so its fingerprint
            // falls below the limit.
            Assert.True(Splitting.CombineSearchesToSplitDecision(h.Controller, Page(Host.FreeText(2000, "Lieferschein", "Nr 88 vom 1.2.2024 an Kunde Beispiel AG in Berlin Mitte")), items));
            Assert.True(double.Parse(items["Fingerprint"].Value, System.Globalization.CultureInfo.InvariantCulture) < 50);   // another layout
            // The results keep no key from an earlier page when the current page did not find it.
            Assert.False(items.ContainsKey("Page1Phrase"));
            Assert.True(Splitting.CombineSearchesToSplitDecision(h.Controller, Page(Host.FreeText(2000, "TRENNBLATT")), items));   // a separator sheet
            Assert.True(items.ContainsKey("SeparatorBarCode"));
            Assert.True(Splitting.CombineSearchesToSplitDecision(h.Controller, Page(Host.FreeText(2000, "TRENNBLATT")), items));   // and the page after it
        }
    }

    [Fact]
    public void FuzzyCompareKeepsBothLimits()
    {
        // These are static settings, so they stay in effect for every later compare in the same
        // process.
        BRAROZO.X4D.Context.DocSplitting.MaxDeviation = 1;
        BRAROZO.X4D.Context.DocSplitting.MaxRelDeviation = 0.2;
        Assert.True(BRAROZO.X4D.Context.Internal.DocSplitting.CompareFuzzy("AB123", "AB124"));      // 1 error in 5 = 0.2
        Assert.False(BRAROZO.X4D.Context.Internal.DocSplitting.CompareFuzzy("AB12", "AB13"));       // 1 error in 4 = 0.25
        // Two errors in 7 characters break both limits: 2 is over 1, and 0.29 is over 0.2.
        Assert.False(BRAROZO.X4D.Context.Internal.DocSplitting.CompareFuzzy("AB12345", "AB12399")); // 2 errors
    }
}
