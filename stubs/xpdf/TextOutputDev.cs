// Stand-in for the xpdf core's OutputDev, TextOutputDev and its text model (TextPage, TextFlow, TextBlock, TextLine,
// TextWord, TextFontInfo), and for PSOutputDev; words, blocks and lines come from PdfPig's layout analysis.
using System;
using System.Collections.Generic;
using System.Linq;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.DocumentLayoutAnalysis.PageSegmenter;
using UglyToad.PdfPig.DocumentLayoutAnalysis.ReadingOrderDetector;

namespace BRAROZO.X4D.PdfLib
{
    internal abstract class OutputDev
    {
        internal abstract void drawPage(Page page, int pageNo, double hDPI, double vDPI, int rotate, bool useMediaBox);
    }

    internal enum PSOutMode { psModePS, psModeEPS, psModeForm }

    // No PostScript back end is at hand, so this device reports that it cannot write its file.
    internal class PSOutputDev : OutputDev
    {
        internal PSOutputDev(string fileName, PDFDoc doc, int firstPage, int lastPage, PSOutMode mode) { }
        internal bool isOk() { return false; }
        internal override void drawPage(Page page, int pageNo, double hDPI, double vDPI, int rotate, bool useMediaBox) { }
        internal void Close() { }
    }

    internal class TextFontInfo
    {
        internal bool IsSymbolFont;
    }

    internal class TextWord
    {
        internal TextWord Next;
        internal TextFontInfo FontInfo = new TextFontInfo();
        internal string FontName;
        internal double FontSize;
        internal bool isUnderlined;
        internal int Rotation;
        private readonly string[] chars;
        private readonly double[][] charBoxes;
        private double xMin, yMin, xMax, yMax, r, g, b;

        internal TextWord(Word word, Func<double, double, double[]> toDevice, IList<double[]> underlines)
        {
            var first = word.Letters[0];
            FontName = first.FontName;
            FontSize = first.PointSize;
            // Symbol fonts are guessed here from the font name alone. xpdf differs: its
            // TextFontInfo takes this from the symbolic flag of the font itself.
            FontInfo.IsSymbolFont = FontName != null && (FontName.IndexOf("Symbol", StringComparison.OrdinalIgnoreCase) >= 0
                || FontName.IndexOf("Dingbats", StringComparison.OrdinalIgnoreCase) >= 0 || FontName.IndexOf("Wingdings", StringComparison.OrdinalIgnoreCase) >= 0);
            switch (word.TextOrientation)
            {
                case TextOrientation.Rotate270: Rotation = 1; break;
                case TextOrientation.Rotate180: Rotation = 2; break;
                case TextOrientation.Rotate90: Rotation = 3; break;
                default: Rotation = 0; break;
            }
            if (first.Color != null)
            {
                var rgb = first.Color.ToRGBValues();
                r = rgb.r; g = rgb.g; b = rgb.b;
            }
            Box(word.BoundingBox, toDevice, out xMin, out yMin, out xMax, out yMax);
            chars = word.Letters.Select(l => l.Value).ToArray();
            charBoxes = word.Letters.Select(l => { double a, c, d, e; Box(l.GlyphRectangle, toDevice, out a, out c, out d, out e); return new[] { a, c, d, e }; }).ToArray();
            // A thin rule just below the word that spans most of it counts as an underline.
            double width = xMax - xMin;
            isUnderlined = underlines.Any(u => u[1] >= yMax - 0.1 * FontSize && u[1] <= yMax + 0.3 * FontSize
                && Math.Min(u[2], xMax) - Math.Max(u[0], xMin) >= 0.8 * width);
        }

        private static void Box(UglyToad.PdfPig.Core.PdfRectangle box, Func<double, double, double[]> toDevice, out double x0, out double y0, out double x1, out double y1)
        {
            var p = toDevice(box.Left, box.Top);
            var q = toDevice(box.Right, box.Bottom);
            x0 = Math.Min(p[0], q[0]); x1 = Math.Max(p[0], q[0]);
            y0 = Math.Min(p[1], q[1]); y1 = Math.Max(p[1], q[1]);
        }

        internal int Length { get { return chars.Length; } }
        internal string getText() { return string.Concat(chars); }
        internal void getBBox(out double xMinA, out double yMinA, out double xMaxA, out double yMaxA) { xMinA = xMin; yMinA = yMin; xMaxA = xMax; yMaxA = yMax; }
        internal void getColor(out double rA, out double gA, out double bA) { rA = r; gA = g; bA = b; }
        // Each index holds one whole character, so i is not moved on.
        internal string getCharBytes(ref int i) { return chars[i]; }
        internal void getCharBBox(int i, out double xMinA, out double yMinA, out double xMaxA, out double yMaxA)
        {
            xMinA = charBoxes[i][0]; yMinA = charBoxes[i][1]; xMaxA = charBoxes[i][2]; yMaxA = charBoxes[i][3];
        }
    }

    internal class TextLine
    {
        internal TextWord words;
        internal TextLine next;
        internal TextWord getWords() { return words; }
        internal TextLine getNext() { return next; }
    }

    internal class TextBlock
    {
        internal TextLine lines;
        internal TextBlock next;
        internal TextLine getLines() { return lines; }
        internal TextBlock getNext() { return next; }
    }

    internal class TextFlow
    {
        internal TextBlock blocks;
        internal TextFlow next;
        internal TextBlock getBlocks() { return blocks; }
        internal TextFlow getNext() { return next; }
    }

    internal class TextPage
    {
        internal TextFlow flows;
        internal TextFlow getFlows() { return flows; }
    }

    internal class TextOutputDev : OutputDev
    {
        private TextPage text = new TextPage();

        /// <summary>
        /// Every argument is ignored and no file is written. xpdf's TextOutputDev differs: it
        /// writes each page's text to fileName when one is given, laid out as physLayout and
        /// rawOrder ask.
        /// </summary>
        internal TextOutputDev(string fileName, bool physLayout, double fixedPitch, bool rawOrder, bool append, XRef xref) { }

        /// <summary>
        /// Always true in this stub, whereas xpdf reports false when its output file could not be
        /// opened.
        /// </summary>
        internal bool isOk() { return true; }

        // Builds one flow per page; its blocks are in reading order, and coordinates are device space at the given
        // resolution with the origin at the top left of the crop box (or media box).
        internal override void drawPage(Page page, int pageNo, double hDPI, double vDPI, int rotate, bool useMediaBox)
        {
            var box = useMediaBox ? page.content.MediaBox.Bounds : page.content.CropBox.Bounds;
            double sx = hDPI / 72.0, sy = vDPI / 72.0;
            Func<double, double, double[]> toDevice = (x, y) => new[] { (x - box.Left) * sx, (box.Top - y) * sy };
            var underlines = new List<double[]>();
            foreach (var path in page.content.Paths)
            {
                var bb = path.GetBoundingRectangle();
                if (bb.HasValue && bb.Value.Height <= 3 && bb.Value.Width > 0)
                {
                    var p = toDevice(bb.Value.Left, bb.Value.Bottom);
                    var q = toDevice(bb.Value.Right, bb.Value.Bottom);
                    underlines.Add(new[] { p[0], p[1], q[0] });
                }
            }
            var words = page.content.GetWords().Where(w => w.Letters.Count > 0).ToList();
            var blocks = UnsupervisedReadingOrderDetector.Instance.Get(DocstrumBoundingBoxes.Instance.GetBlocks(words));
            var flow = new TextFlow();
            TextBlock lastBlock = null;
            foreach (var block in blocks)
            {
                var tb = new TextBlock();
                TextLine lastLine = null;
                foreach (var line in block.TextLines)
                {
                    var tl = new TextLine();
                    TextWord lastWord = null;
                    foreach (var word in line.Words)
                    {
                        var tw = new TextWord(word, toDevice, underlines);
                        if (lastWord == null) tl.words = tw; else lastWord.Next = tw;
                        lastWord = tw;
                    }
                    if (lastLine == null) tb.lines = tl; else lastLine.next = tl;
                    lastLine = tl;
                }
                if (lastBlock == null) flow.blocks = tb; else lastBlock.next = tb;
                lastBlock = tb;
            }
            text = new TextPage { flows = flow };
        }

        // Hands over the text of the last page drawn and starts an empty one.
        internal TextPage takeText()
        {
            var t = text;
            text = new TextPage();
            return t;
        }
    }
}
