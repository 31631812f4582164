/*
 * Exercises the byte-buffer form of the DOCText text layer: a one-page document from OnePage is
 * written with ToByteBuffer and read back with LoadFromBuffer, and one test decompresses the
 * buffer by hand to check its layout. The tests cover round-tripping page, word and character
 * values, carrying ZUGFeRD XML bytes along, the gzip and UTF-16 layout with the version line
 * first, and refusal of a buffer whose XML carries a DTD.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;
using BRAROZO.X4D.DOCTEXT;
using Xunit;

public class DOCTextTests
{
    /// <summary>
    /// Builds the smallest nesting the round trip needs: one page, one line and one word with a
    /// single character, with a fractional font size to check that doubles survive.
    /// </summary>
    static DOCText OnePage()
    {
        var doc = new DOCText();
        var page = new TextPage { Pageno = 1, Right = 2480, Bottom = 3508, XResolution = 300, YResolution = 300 };
        var line = new TextLine();
        var word = new TextWord { Value = "Rechnung", FontName = "Arial", FontSize = 11.5, Left = 10, Top = 20, Right = 110, Bottom = 40 };
        word.TextChars.Add(new TextChar { Value = "R", Left = 10, Top = 20, Right = 22, Bottom = 40 });
        line.Words.Add(word);
        page.Lines.Add(line);
        doc.Pages.Add(page);
        return doc;
    }

    [Fact]
    public void TextLayerRoundTripsThroughByteBuffer()
    {
        byte[] buffer = OnePage().ToByteBuffer();

        var loaded = new DOCText();
        // The buffer goes in as object here and as byte[] in the next test, so both call forms are
        // exercised.
        loaded.LoadFromBuffer((object)buffer);

        // OnePage never sets Version, so "2.0" has to come from the buffer itself.
        Assert.Equal("2.0", loaded.Version);
        TextPage page = Assert.Single(loaded.DOCTextPages);
        Assert.Equal(1, page.Pageno);
        Assert.Equal(300, page.XResolution);
        TextWord word = Assert.Single(Assert.Single(page.Lines).Words);
        Assert.Equal("Rechnung", word.Value);
        Assert.Equal(11.5, word.FontSize);
        Assert.Equal(110, word.Right);
        Assert.Equal("R", Assert.Single(word.TextChars).Value);
    }

    [Fact]
    public void ZugferdXmlBytesTravelWithTheTextLayer()
    {
        byte[] xml = Encoding.UTF8.GetBytes("<rsm:CrossIndustryInvoice xmlns:rsm=\"urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100\"/>");
        var doc = OnePage();
        doc.ZUGFERDXML = xml;

        var loaded = new DOCText();
        loaded.LoadFromBuffer(doc.ToByteBuffer());

        Assert.Equal(xml, ((IZUGFERDXML)loaded).ZUGFERDXML);
    }

    [Fact]
    public void BufferIsGzippedUnicodeWithVersionLineFirst()
    {
        byte[] buffer = new DOCText().ToByteBuffer();

        // Encoding.Unicode is UTF-16 little-endian; the first line must be the version and the
        // rest must contain the DOCText element.
        using (var r = new StreamReader(new GZipStream(new MemoryStream(buffer), CompressionMode.Decompress), Encoding.Unicode))
        {
            Assert.Equal("2.0", r.ReadLine());
            Assert.Contains("<DOCText", r.ReadToEnd());
        }
    }

    [Fact]
    public void BufferWithDtdIsRejectedAndPagesStay()
    {
        // The buffer is written by hand in the same layout as ToByteBuffer, but with a DOCTYPE
        // that declares an internal entity.
        var mem = new MemoryStream();
        // Disposing the writer closes the GZipStream, which writes the gzip trailer into mem
        // before ToArray reads it.
        using (var w = new StreamWriter(new GZipStream(mem, CompressionMode.Compress), Encoding.Unicode))
        {
            w.WriteLine("2.0");
            w.Write("<!DOCTYPE DOCText [<!ENTITY x \"y\">]><DOCText><Pages /></DOCText>");
        }
        var doc = OnePage();

        // Loading must throw and the document must still hold its one page, so a refused buffer
        // leaves the earlier content in place.
        Assert.ThrowsAny<Exception>(() => doc.LoadFromBuffer(mem.ToArray()));
        Assert.Single(doc.Pages);
    }
}
