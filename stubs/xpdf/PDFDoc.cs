// Stand-in for the xpdf core's PDFDoc, XRef, Catalog, Page and PDFRectangle; it opens the file with PdfPig.
using System;
using UglyToad.PdfPig;
using UglyToad.PdfPig.Tokens;

namespace BRAROZO.X4D.PdfLib
{
    /// <summary>
    /// The crop and printing arguments are ignored in this stub. xpdf's displayPage differs: it
    /// uses crop to clip the output to the page's crop box.
    /// </summary>
    internal class PDFRectangle
    {
        internal double x1, y1, x2, y2;
        internal PDFRectangle(double x1, double y1, double x2, double y2) { this.x1 = x1; this.y1 = y1; this.x2 = x2; this.y2 = y2; }
    }

    internal class XRef
    {
        internal readonly PdfDocument document;
        internal XRef(PdfDocument document) { this.document = document; }
    }

    internal class Page
    {
        internal readonly UglyToad.PdfPig.Content.Page content;
        internal Page(UglyToad.PdfPig.Content.Page content) { this.content = content; }

        internal PDFRectangle getCropBox()
        {
            var b = content.CropBox.Bounds;
            return new PDFRectangle(b.Left, b.Bottom, b.Right, b.Top);
        }
        internal PDFRectangle getMediaBox()
        {
            var b = content.MediaBox.Bounds;
            return new PDFRectangle(b.Left, b.Bottom, b.Right, b.Top);
        }
        internal int getRotate() { return content.Rotation.Value; }
    }

    internal class Catalog
    {
        private readonly PdfDocument document;
        internal Catalog(PdfDocument document) { this.document = document; }
        internal int getNumPages() { return document.NumberOfPages; }
        internal Page getPage(int i) { return new Page(document.GetPage(i)); }
        internal void doneWithPage(int i) { }
    }

    internal class PDFDoc : IDisposable
    {
        private PdfDocument document;
        private bool ok;
        internal bool reconstructed;

        internal PDFDoc(string fileName, string ownerPassword, string userPassword)
        {
            var options = new ParsingOptions { UseLenientParsing = false };
            if (ownerPassword != null) options.Passwords.Add(ownerPassword);
            if (userPassword != null) options.Passwords.Add(userPassword);
            try
            {
                document = PdfDocument.Open(fileName, options);
                ok = document.NumberOfPages >= 0;
            }
            catch (Exception)
            {
                // A damaged file is read again with its cross-reference table rebuilt.
                try
                {
                    options.UseLenientParsing = true;
                    document = PdfDocument.Open(fileName, options);
                    ok = document.NumberOfPages >= 0;
                    reconstructed = true;
                }
                catch (Exception e)
                {
                    Error.error(Error.ErrorCategory.errSyntaxError, -1, e.Message);
                    ok = false;
                }
            }
        }

        internal bool isOk() { return ok; }
        internal int getNumPages() { return document.NumberOfPages; }
        internal Catalog getCatalog() { return new Catalog(document); }
        internal XRef getXRef() { return new XRef(document); }

        // Bit 3 of the encryption dictionary's /P entry allows printing; an unencrypted file may always be printed.
        internal bool okToPrint()
        {
            if (!document.IsEncrypted) return true;
            var token = document.Structure.Trailer.EncryptionToken;
            var dict = token as DictionaryToken;
            if (dict == null && token is IndirectReferenceToken)
                dict = document.Structure.GetObject(((IndirectReferenceToken)token).Data).Data as DictionaryToken;
            IToken p;
            if (dict == null || !dict.TryGet(NameToken.P, out p) || !(p is NumericToken)) return false;
            return (((NumericToken)p).Long & 4) != 0;
        }

        internal void displayPage(OutputDev output, int page, double hDPI, double vDPI, int rotate, bool useMediaBox, bool crop, bool printing)
        {
            output.drawPage(new Page(document.GetPage(page)), page, hDPI, vDPI, rotate, useMediaBox);
        }

        internal void displayPages(OutputDev output, int firstPage, int lastPage, double hDPI, double vDPI, int rotate, bool useMediaBox, bool crop, bool printing)
        {
            for (int i = firstPage; i <= lastPage; i++)
                displayPage(output, i, hDPI, vDPI, rotate, useMediaBox, crop, printing);
        }

        internal void Close() { Dispose(); }

        public void Dispose()
        {
            if (document != null) document.Dispose();
            document = null;
        }
    }
}
