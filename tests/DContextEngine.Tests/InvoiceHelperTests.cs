/*
 * Tests the invoice helpers on single pages built by Host.FreeText: IBAN validation and search,
 * VAT ID check digits by country, and VAT ID search across the pages of a document. One test
 * writes a .dft file with the free-text library, reads it with the recognition-result component,
 * adds words there and writes it back. It then checks that the IBAN search still finds the number
 * that is now spread over more words.
 */
using System.Linq;
using Xunit;
using DContextEngine.SolutionSupport.Invoices;
using CatFreeText = BRAROZO.X4D.CAT.FreeText.FreeText;

public class InvoiceHelperTests
{
    /// <summary>
    /// Each string becomes one line, starting 100 px from the top.
    /// </summary>
    static CatFreeText Text(params string[] lines)
    {
        var ft = new CatFreeText();
        ft.ReadFromBuffer(Host.FreeText(100, lines));
        return ft;
    }

    [Fact]
    public void IBANFinderValidatesTheCheckDigits()
    {
        var f = new IBANFinder();
        string iban;
        // Spaces, hyphens and dots are removed, and the bare IBAN comes back through the out
        // parameter.
        Assert.True(f.ValidateIBAN("DE89 3704-0044.0532 0130 00", out iban));
        Assert.Equal("DE89370400440532013000", iban);
        Assert.False(f.ValidateIBAN("DE88 3704 0044 0532 0130 00", out iban));   // check digits off by one
        Assert.False(f.ValidateIBAN("DE89 3704 0044 0532 0130", out iban));      // too short for a German IBAN
    }

    [Fact]
    public void IBANFinderFindsTheIBANInAPage()
    {
        // Only the first IBAN passes its check digits; the one with DE88 is left out, and the BIC
        // is not returned.
        var found = new IBANFinder().DoSearch(Text("Bankverbindung Sparkasse", "IBAN DE89 3704 0044 0532 0130 00 BIC COBADEFFXXX", "IBAN DE88 3704 0044 0532 0130 00"));
        Assert.Equal(new[] { "DE89370400440532013000" }, found.Select(i => i.Value).ToArray());
    }

    [Fact]
    public void IBANFinderReadsTheLetterOAsZero()
    {
        var found = new IBANFinder().DoSearch(Text("IBAN DE89 37O4 0044 0532 0130 00"));   // replacement class "D0O"
        Assert.Equal(new[] { "DE89370400440532013000" }, found.Select(i => i.Value).ToArray());
    }

    [Fact]
    public void FreeTextFilesAreOneFormatForTheCatLibraryAndTheRecognitionResults()
    {
        // A unique name in the temp folder, deleted once it has been read back.
        string dft = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid().ToString("N") + ".dft");
        Text("Bankverbindung Sparkasse", "IBAN DE89 3704").WriteToFile(dft);                  // the CAT library writes a .dft
        var pages = new Zendelor.DRecoResult.Interop.PagesClass();
        pages.ReadBinaryFile(dft);                                                             // the viewers read it
        // Word numbers run on across lines, so the second line's words are 2 to 4.
        Assert.Equal(new[] { "Bankverbindung", "Sparkasse", "IBAN", "DE89", "3704" }, Enumerable.Range(0, 5).Select(w => pages.GetWordText(0, 0, w, 0)).ToArray());
        Assert.Equal(new object[] { 2, 3, 4 }, pages.GetLine(0, 0, 1));
        pages.AddWord(0, 0, "0044", 1, 300, 140, 380, 170);
        // A single word may contain spaces; the search still reads the full IBAN from it.
        pages.AddWord(0, 0, "0532 0130 00", 1, 400, 140, 600, 170);
        System.IO.File.WriteAllBytes(dft, pages.WriteBinaryBuffer());                           // the shell writes a .dft
        var ft = new CatFreeText();
        ft.ReadFromFile(dft);                                                                   // the CAT library reads it
        System.IO.File.Delete(dft);
        // The IBAN is found only when the words added by the second component are joined with the
        // original ones.
        Assert.Equal(new[] { "DE89370400440532013000" }, new IBANFinder().DoSearch(ft).Select(i => i.Value).ToArray());
    }

    [Fact]
    public void VATIdFinderChecksCountryFormatAndCheckDigit()
    {
        var f = new VATIdFinder();
        string vat = "DE136695976";
        // The string is passed by ref, so Check can write its normalised form back.
        Assert.True(f.Check(ref vat));
        vat = "DE136695977";
        Assert.False(f.Check(ref vat));      // wrong check digit
        vat = "ATU13585627";
        Assert.True(f.Check(ref vat));
        vat = "XX123456789";
        Assert.False(f.Check(ref vat));      // no such country
    }

    [Fact]
    public void VATIdFinderChecksTheBulgarianSwissAndFinnishCheckDigits()
    {
        var f = new VATIdFinder();
        string vat = "BG123456786";      // nine digits
        Assert.True(f.Check(ref vat));
        vat = "CHE123456788";
        Assert.True(f.Check(ref vat));
        vat = "CHE123456785";            // wrong check digit
        Assert.False(f.Check(ref vat));
        vat = "FI10000020";              // weighted sum divisible by 11, check digit 0
        Assert.True(f.Check(ref vat));
        vat = "FI10000021";
        Assert.False(f.Check(ref vat));
    }

    [Fact]
    public void VATIdFinderFindsTheIdsOfADocument()
    {
        using (var h = new Host())
        {
            h.StartSearchFields();
            Assert.Throws<System.ApplicationException>(() => new DContextEngine.Context().Connect(h.Controller));   // the runtime connects the engine; no licence
            // The first page writes the ID with spaces. The second page holds a valid Austrian ID
            // and a German one with a wrong check digit.
            var doc = Host.Document(Host.FreeText(100, "Muster GmbH", "USt-IdNr. DE 136 695 976"), Host.FreeText(100, "Kunde", "UID ATU13585627", "Fehler DE136695977"));
            var finder = new VATIdFinder();
            // Page numbers start at 0; spaces are removed before comparing because a found value
            // may keep them.
            Assert.Equal(new[] { "DE136695976@0", "ATU13585627@1" }, finder.DoSearch(doc).Select(i => i.Value.Replace(" ", "") + "@" + i.Page).ToArray());
            // VATCountries is a per-country switch, read on each DoSearch.
            finder.VATCountries["AT"] = false;   // a country switched off is not searched
            Assert.Equal(new[] { "DE136695976@0" }, finder.DoSearch(doc).Select(i => i.Value.Replace(" ", "") + "@" + i.Page).ToArray());
        }
    }

    [Fact]
    public void IBANFinderFindsAPolishIBAN()
    {
        // A Polish IBAN is 28 characters, longer than the German 22.
        var found = new IBANFinder().DoSearch(Text("Konto PL61 1090 1014 0000 0712 1981 2874"));
        Assert.Equal(new[] { "PL61109010140000071219812874" }, found.Select(i => i.Value).ToArray());
    }

    [Fact]
    public void IBANFinderFindsAKuwaitiIBAN()
    {
        // A Kuwaiti IBAN has letters in its bank part and is 30 characters long.
        var found = new IBANFinder().DoSearch(Text("Account KW81 CBKU 0000 0000 0000 1234 5601 01"));
        Assert.Equal(new[] { "KW81CBKU0000000000001234560101" }, found.Select(i => i.Value).ToArray());
    }
}
