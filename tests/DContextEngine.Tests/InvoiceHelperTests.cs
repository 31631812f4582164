using System.Linq;
using Xunit;
using DContextEngine.SolutionSupport.Invoices;
using CatFreeText = BRAROZO.X4D.CAT.FreeText.FreeText;

public class InvoiceHelperTests
{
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
        Assert.True(f.ValidateIBAN("DE89 3704-0044.0532 0130 00", out iban));
        Assert.Equal("DE89370400440532013000", iban);
        Assert.False(f.ValidateIBAN("DE88 3704 0044 0532 0130 00", out iban));   // check digits off by one
        Assert.False(f.ValidateIBAN("DE89 3704 0044 0532 0130", out iban));      // too short for a German IBAN
    }

    [Fact]
    public void IBANFinderFindsTheIBANInAPage()
    {
        var found = new IBANFinder().DoSearch(Text("Bankverbindung Sparkasse", "IBAN DE89 3704 0044 0532 0130 00 BIC COBADEFFXXX", "IBAN DE88 3704 0044 0532 0130 00"));
        Assert.Equal(new[] { "DE89370400440532013000" }, found.Select(i => i.Value).ToArray());
    }

    [Fact]
    public void VATIdFinderChecksCountryFormatAndCheckDigit()
    {
        var f = new VATIdFinder();
        string vat = "DE136695976";
        Assert.True(f.Check(ref vat));
        vat = "DE136695977";
        Assert.False(f.Check(ref vat));      // wrong check digit
        vat = "ATU13585627";
        Assert.True(f.Check(ref vat));
        vat = "XX123456789";
        Assert.False(f.Check(ref vat));      // no such country
    }

    [Fact]
    public void VATIdFinderFindsTheIdsOfADocument()
    {
        using (var h = new Host())
        {
            h.StartSearchFields();
            Assert.Throws<System.ApplicationException>(() => new DContextEngine.Context().Connect(h.Controller));   // the runtime connects the engine; no licence
            var doc = Host.Document(Host.FreeText(100, "Muster GmbH", "USt-IdNr. DE 136 695 976"), Host.FreeText(100, "Kunde", "UID ATU13585627", "Fehler DE136695977"));
            var finder = new VATIdFinder();
            Assert.Equal(new[] { "DE136695976@0", "ATU13585627@1" }, finder.DoSearch(doc).Select(i => i.Value.Replace(" ", "") + "@" + i.Page).ToArray());
            finder.VATCountries["AT"] = false;   // a country switched off is not searched
            Assert.Equal(new[] { "DE136695976@0" }, finder.DoSearch(doc).Select(i => i.Value.Replace(" ", "") + "@" + i.Page).ToArray());
        }
    }
}
