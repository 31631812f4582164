using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Net.Mime;

using System.Windows.Documents;
using System.Windows.Xps.Packaging;
using System.Windows.Xps.Serialization;
using System.IO.Packaging;
using System.Globalization;
using System.Windows.Media;
using System.Windows;
using System.Runtime.InteropServices;

using System.Drawing;
using System.Drawing.Imaging;

namespace XExportExtension {

[ComVisible(false)]
internal class XpsPage : IDisposable {
    private double m_Width = 0;
    private double m_Height = 0;

    /// <summary>
    /// JPEG quality in the range 0 to 100, default 75; encparmJPEGQual is rebuilt from it whenever
    /// JPEGQuality is set.
    /// </summary>
    private long m_jpegqual = 75;

    private IXpsFixedDocumentWriter Owner = null;

    private bool disposed = false;

    private IXpsFixedPageWriter m_xpagewriter;
    private System.IO.Packaging.Package m_package;
    private System.Xml.XmlWriter m_xmlWriter;
    /// <summary>
    /// Owned by the caller and shared by every page of the document; DrawString adds an entry the
    /// first time a font name is used.
    /// </summary>
    private Dictionary<string, XpsDoc.FontInfo> m_fontresources = null;
    
    /// <summary>
    /// GDI+ encoders looked up by MIME type; either stays null if no installed encoder matches.
    /// </summary>
    private ImageCodecInfo encinfo;
    private ImageCodecInfo encinfojpg;

    private System.Drawing.Imaging.Encoder saveenc = System.Drawing.Imaging.Encoder.SaveFlag;
    private System.Drawing.Imaging.Encoder compenc = System.Drawing.Imaging.Encoder.Compression;
    private System.Drawing.Imaging.Encoder qualenc = System.Drawing.Imaging.Encoder.Quality;
    /// <summary>
    /// encParms carries CCITT4 compression for TIFF output and encParamsJPG carries the quality for
    /// JPEG output, each as its single parameter.
    /// </summary>
    private EncoderParameters encParms = new EncoderParameters(1);
    private EncoderParameters encParamsJPG = new EncoderParameters(1);
    private EncoderParameter encparmComp = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.CompressionCCITT4);
    private EncoderParameter encparmJPEGQual = null;
    
    /// <summary>
    /// Calling AddFixedPage here means that constructing an XpsPage already adds a page to the
    /// document, before anything is drawn.
    /// </summary>
    internal XpsPage(IXpsFixedDocumentWriter doc, System.IO.Packaging.Package package, Dictionary<string, XpsDoc.FontInfo> fontresources) {
        encinfo = GetEncoderClsid("image/tiff");
        encinfojpg = GetEncoderClsid("image/jpeg");
        encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
        encParms.Param[0] = encparmComp;
        encParamsJPG.Param[0] = encparmJPEGQual;
        this.Owner = doc;
        this.m_xpagewriter = Owner.AddFixedPage();
        this.m_xmlWriter = this.m_xpagewriter.XmlWriter;
        this.m_fontresources = fontresources;
        m_package = package;
    }

    public double Width {
        get { return m_Width; }
        set {
            // The writer leaves Start only when OpenFixedPage writes the root with its Width and
            // Height attributes, so a later change could no longer reach the XML and is refused.
            if ((this.m_xmlWriter.WriteState) != System.Xml.WriteState.Start) {
                throw new ApplicationException("Cannot change Pagedimension beetween Modifications!");
            }
            m_Width = value;
        }
    }

    public double Height {
        get { return m_Height; }
        set {
            if ((this.m_xmlWriter.WriteState) != System.Xml.WriteState.Start) {
                throw new ApplicationException("Cannot change Pagedimension beetween Modifications!");
            }
            m_Height = value;
        }
    }

    public int JPEGQuality {
        get {
            try {
                return (int)m_jpegqual;
             } catch {
                throw;
            }
        }
        set {
            try {
                // The range is checked before the old parameter is disposed, so a rejected value
                // leaves the current quality and encoder parameter in place.
                if (value >= 0 && value <= 100) {
                    m_jpegqual = value;
                } else {
                    throw new ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality");
                }
                encparmJPEGQual.Dispose();
                // The replacement is also put into encParamsJPG, so the next JPEG save uses the
                // new quality.
                encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
                encParamsJPG.Param[0] = encparmJPEGQual;
            } catch {
                throw;
            }
        }
    }
    
    /// <summary>
    /// Opens the FixedPage root with the page's size, unless it is already open.
    /// </summary>
    private void OpenFixedPage() {
        if ((this.m_xmlWriter.WriteState) == System.Xml.WriteState.Start) {
            m_xmlWriter.WriteStartElement("FixedPage");
            // Invariant culture keeps '.' as the decimal separator; "####0.00" gives two decimals
            // with at least one integer digit, e.g. 816 becomes "816.00" and 0.5 becomes "0.50".
            m_xmlWriter.WriteAttributeString("Width", m_Width.ToString("####0.00", NumberFormatInfo.InvariantInfo));
            m_xmlWriter.WriteAttributeString("Height", m_Height.ToString("####0.00", NumberFormatInfo.InvariantInfo));
            m_xmlWriter.WriteAttributeString("xmlns", "http://schemas.microsoft.com/xps/2005/06");
            m_xmlWriter.WriteAttributeString("xml:lang", "en-US");
        }
    }
    
    /// <summary>
    /// Text is placed with rect.X and rect.Y as the Glyphs origin, which XPS treats as the start of
    /// the baseline; rect's width and height are not read.
    /// </summary>
    public void DrawString(string fvalue, System.Drawing.Font font, System.Drawing.Color b, RectangleF rect) {
        FontImage fontimage = null;

        OpenFixedPage();

        Uri fonturi = null;
        // The lookup uses font.Name alone, so sizes of the same font share one embedded resource
        // and the size goes only into FontRenderingEmSize.
        if (m_fontresources.ContainsKey(font.Name)) {
            fonturi = m_fontresources[font.Name].FontUri;
            fontimage = m_fontresources[font.Name].Image;
            

            // Make sure the page references the already stored font
            System.IO.Packaging.PackagePart pp = this.m_package.GetPart(this.m_xpagewriter.Uri);
            // A font first embedded on an earlier page is a part of that page, so this page needs
            // its own required-resource relationship to it; existing relationships are matched by
            // URI suffix so the link is created at most once per page.
            System.IO.Packaging.PackageRelationshipCollection relcoll = pp.GetRelationships();
            bool found = false;
            foreach (System.IO.Packaging.PackageRelationship rel in relcoll) {
                if (rel.TargetUri.ToString().EndsWith(fonturi.ToString())) {
                    found = true;
                    break;
                }
            }
            if (!found) {
                pp.CreateRelationship(fonturi, System.IO.Packaging.TargetMode.Internal, "http://schemas.microsoft.com/xps/2005/06/required-resource");
            }
        }
        else {
            // First use of this font name: the font data is built, embedded in this page and
            // recorded so later pages only link to it.
            fontimage = new FontImage(font);
            fonturi = AddFontResourceToFixedPage(this.m_xpagewriter, fontimage.Bytes);
            XpsDoc.FontInfo fi = new XpsDoc.FontInfo(fonturi, fontimage);
            this.m_fontresources.Add(font.Name, fi);
        }
        
        StringBuilder stb = new StringBuilder();
        // Characters below 32 (tab, newline and other control codes) become spaces, so
        // UnicodeString and Indices are built from the same string and keep one glyph per
        // character.
        foreach (char c in fvalue) {
            if (c < 32) {
                stb.Append(" ");
            }
            else {
                stb.Append(c);
            }
        }
        fvalue = stb.ToString();

        m_xmlWriter.WriteStartElement("Glyphs");
        // Fill is written as #AARRGGBB in lowercase hex, e.g. opaque red gives "#ffff0000".
        m_xmlWriter.WriteAttributeString("Fill", String.Format(NumberFormatInfo.InvariantInfo, "#{0:x2}{1:x2}{2:x2}{3:x2}", b.A, b.R, b.G, b.B));
        m_xmlWriter.WriteAttributeString("FontUri", fonturi.ToString());
        m_xmlWriter.WriteAttributeString("FontRenderingEmSize", font.Size.ToString(NumberFormatInfo.InvariantInfo));
        m_xmlWriter.WriteAttributeString("StyleSimulations", "None");
        m_xmlWriter.WriteAttributeString("OriginX", rect.X.ToString("F2", System.Globalization.CultureInfo.InvariantCulture));
        m_xmlWriter.WriteAttributeString("OriginY", rect.Y.ToString("F2", System.Globalization.CultureInfo.InvariantCulture));
        m_xmlWriter.WriteAttributeString("Indices", ComputeGlyphIndices(fvalue, fontimage));
        m_xmlWriter.WriteAttributeString("UnicodeString", fvalue);
        m_xmlWriter.WriteEndElement();
    }

    /// <summary>
    /// Builds the semicolon-separated glyph list, e.g. "AB" could become "36;37". Each entry is
    /// prefixed with ';' and the first one is stripped; an empty string gives an empty list.
    /// </summary>
    private string ComputeGlyphIndices(string fvalue, FontImage fi) {
        StringBuilder stb = new StringBuilder();
        foreach (char c in fvalue.ToCharArray()) {
            int i = CharCodeToGlyphIndex(c, fi);
            stb.Append(";" + i.ToString());
        }
        if (stb.Length > 0) {
            stb.Remove(0, 1);
        }
        return stb.ToString();
    }

    /// <summary>
    /// The bitmap is cloned so that SetResolution and the re-encoding do not change the caller's
    /// image, and the source RawFormat picks the output. Anything other than JPEG or TIFF throws
    /// ArgumentException after the clone is disposed.
    /// </summary>
    public void DrawImage(System.Drawing.Bitmap image, double x, double y) {
        OpenFixedPage();

        string data = "";

        XpsImage ximage = null;
        MemoryStream ms = new MemoryStream();

        Bitmap ncimg = (Bitmap)image.Clone();
        
        if (image.RawFormat.Guid == System.Drawing.Imaging.ImageFormat.Jpeg.Guid) {
            ms = new MemoryStream();
            // 96 dpi is the size of one XPS unit (1/96 inch).
            ncimg.SetResolution(96, 96);
            ncimg.Save(ms, encinfojpg, encParamsJPG);
            byte[] imagebytes = ms.ToArray();
            ximage = m_xpagewriter.AddImage(XpsImageType.JpegImageType);
            WriteToStream(ximage.GetStream(), imagebytes);
        }
        else if (image.RawFormat.Guid ==  System.Drawing.Imaging.ImageFormat.Tiff.Guid) {
            ms = new MemoryStream();
            ncimg.SetResolution(96, 96);
            // TIFF input is re-encoded with CCITT Group 4 compression through encParms.
            ncimg.Save(ms, encinfo, encParms);
            byte[] imagebytes = ms.ToArray();
            ximage = m_xpagewriter.AddImage(XpsImageType.TiffImageType);
            WriteToStream(ximage.GetStream(), imagebytes);
        }
        else {
            ncimg.Dispose();
            throw new ArgumentException("Illegal Image Format");
        }

        m_xmlWriter.WriteStartElement("Path");
        // The path outlines the whole page, e.g. Width 816 and Height 1056 give "M 0,0 L 816.00,0
        // 816.00,1056.00 0,1056.00 z".
        data = String.Format(NumberFormatInfo.InvariantInfo, "M {0:#0},{1:#0} L {2:F2},{3:#0} {4:F2},{5:F2} {6:#0},{7:F2} z", 0f, 0f, m_Width, 0f, m_Width, m_Height, 0f, m_Height);
        m_xmlWriter.WriteAttributeString("Data", data);
        m_xmlWriter.WriteStartElement("Path.Fill");
        m_xmlWriter.WriteStartElement("ImageBrush");
        m_xmlWriter.WriteAttributeString("ImageSource", ximage.Uri.ToString());
        // Viewbox spans the bitmap in pixels and Viewport spans the page in XPS units, so the
        // brush stretches the image over the full page, e.g. 2550×3300 pixels onto 816×1056 units.
        m_xmlWriter.WriteAttributeString("Viewbox", String.Format(NumberFormatInfo.InvariantInfo, "{0:d},{1:d},{2:d},{3:d}", 0, 0, ncimg.Width, ncimg.Height));
        m_xmlWriter.WriteAttributeString("TileMode", "None");
        m_xmlWriter.WriteAttributeString("ViewboxUnits", "Absolute");
        m_xmlWriter.WriteAttributeString("ViewportUnits", "Absolute");
        m_xmlWriter.WriteAttributeString("Viewport", String.Format(NumberFormatInfo.InvariantInfo, "{0:d},{1:d},{2:F2},{3:F2}",0,0,m_Width, m_Height));
        m_xmlWriter.WriteEndElement();
        m_xmlWriter.WriteEndElement();
        m_xmlWriter.WriteEndElement();  
        // The clone is released only here, because the Viewbox above still reads its width and
        // height.
        ncimg.Dispose();
    }

    /// <summary>
    /// Closes FixedPage and commits the page; a closed writer makes repeat calls do nothing.
    /// Nothing drawn means the writer is still at Start, so an empty FixedPage is opened first.
    /// </summary>
    internal void save() {
        if (((this.m_xmlWriter.WriteState) != System.Xml.WriteState.Closed)) {
            OpenFixedPage();
            m_xmlWriter.WriteEndElement();
            m_xpagewriter.Commit();
            m_xmlWriter.Close();
        }
    }

    // ------------------ obfuscate font part -------------------

    static Uri AddFontResourceToFixedPage(IXpsFixedPageWriter pageWriter, byte[] fontbytes) {
        XpsFont font = pageWriter.AddFont();
        WriteObfuscatedStream(font.Uri.ToString(), font.GetStream(), fontbytes);
        font.Commit();
        return font.Uri;
    }

    static void WriteObfuscatedStream(String resourceName, Stream stream, byte[] resource) {
        const int bufferSize = 65536;
        const int keyLength = 16;
        const int obfuscationLength = 32;

        int startIndex = resourceName.LastIndexOf('/') + 1;
        int length = resourceName.LastIndexOf('.') - startIndex;
        resourceName = resourceName.Substring(startIndex, length);
        Guid fontGuid = new Guid(resourceName);
        string guidStr = fontGuid.ToString("N");

        byte[] keyArray = new byte[keyLength];
        for (int i = 0; i < keyArray.Length; ++i) {
            keyArray[i] = Convert.ToByte(guidStr.Substring(i * 2, 2), 16);
        }

        using (MemoryStream memoryStream = new MemoryStream(resource)) {
            byte[] buffer = new byte[obfuscationLength];
            memoryStream.Read(buffer, 0, obfuscationLength);
            for (int i = 0; i < obfuscationLength; i++) {
                int keyIndex = keyArray.Length - (i % keyArray.Length) - 1;
                buffer[i] ^= keyArray[keyIndex];
            }
            stream.Write(buffer, 0, obfuscationLength);

            buffer = new byte[bufferSize];
            int readCount = 0;
            while ((readCount = memoryStream.Read(buffer, 0, bufferSize)) > 0) {
                stream.Write(buffer, 0, readCount);
            }
        }
    }

    void WriteToStream(System.IO.Stream stream, byte[] resource) {
        stream.Write(resource, 0, resource.Length);
    }

    /// <summary>
    /// Scans the installed GDI+ encoders in order and returns the first whose MIME type matches
    /// exactly, or null if none does.
    /// </summary>
    private ImageCodecInfo GetEncoderClsid(string format) {
        try {
            ImageCodecInfo[] encoders = ImageCodecInfo.GetImageEncoders();
            int j = -1;
            while (++j < encoders.Length) {
                if (encoders[j].MimeType == format) {
                    return encoders[j];
                }
            }
            return null;
        }
        catch {
            throw;
        }
    }

    /// <summary>
    /// Maps a character to a glyph through the font's cmap format 4 table. Segments are sorted by
    /// end code, so the first segment whose endCount is at least the character is the only one that
    /// can contain it. Format 4 tables end with a segment that reaches 0xFFFF, so for such fonts
    /// the search stops inside the table. A character below that segment's start has no glyph and
    /// maps to 0.
    /// </summary>
    private int CharCodeToGlyphIndex(char value, FontImage fi) {
        try {
            CMap4 cm = fi.cmap.cmap4;
            int segxcount = cm.segCountX2 / 2;
            int i;
            for (i = 0; i < segxcount; i++) {
                if (value <= cm.endCount[i]) {
                    break;
                }
            }
            if (value < cm.startCount[i]) {
                // encoding doesnt exists in font
                return 0;
            }
            if (cm.idRangeOffs[i] == 0) {
                // Direct mapping: the glyph is (char + idDelta) modulo 65536, e.g. 'A' (65) with
                // idDelta -29 gives 36.
                return ((value + cm.idDelta[i]) & 0xFFFF);
            }
            // idRangeOffset counts bytes from its own entry, and glyphIdArray starts right after
            // the segCount idRangeOffset entries. Halving the offset and subtracting (segCount -
            // i) turns it into an index into glyphIdArray.
            int index = cm.idRangeOffs[i] / 2 + (value - cm.startCount[i]) - (segxcount - i);
            if (cm.glyphIdArray[index] == 0) {
                return 0;
            }
            return ((cm.glyphIdArray[index] + cm.idDelta[i]) & 0xFFFF);
        } catch {
            throw;
        }
    }

    #region IDisposable implementation

    [ComVisible(false)]
    public void Dispose() {
        try {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        catch {
            throw;
        }
    }

    /// <summary>
    /// An unsaved page is committed first, so disposing a page still writes it to the package; the
    /// GDI+ encoder parameters are then released and nulled. The disposed flag makes a second call
    /// do nothing.
    /// </summary>
    private void Dispose(bool disposing) {
        if (!this.disposed) {
            if (disposing) {
                if ((this.m_xmlWriter.WriteState) != System.Xml.WriteState.Closed) {
                    save();
                }
                if (encparmComp != null) {
                    encparmComp.Dispose();
                    encparmComp = null;
                };
                if (encparmJPEGQual != null) {
                    encparmJPEGQual.Dispose();
                    encparmJPEGQual = null;
                };
                if (encParms != null) {
                    encParms.Dispose();
                    encParms = null;
                };
                if (encParamsJPG != null) {
                    encParamsJPG.Dispose();
                    encParamsJPG = null;
                };
            }
        }
        disposed = true;
    }

    #endregion
}

}
