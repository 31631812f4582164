/*
 * Writes one fixed page of an XPS document as XML through a page writer that the owning document
 * supplies. The first draw call, or save if nothing was drawn, opens the FixedPage element with
 * the current Width and Height. After that, text becomes Glyphs elements and images become Path
 * elements with an ImageBrush fill. Fonts are shared across pages through a dictionary owned by
 * the document: the first use embeds the font as a part with its leading bytes XORed with a key
 * taken from the part's GUID name, and later pages only add a relationship to that part. save
 * closes the element, commits the page and closes the writer, and Dispose calls it if that has not
 * happened yet.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.Windows.Xps;
using System.Windows.Xps.Packaging;
using System.IO.Packaging;
using System.IO;
using System.Xml;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using Glob = System.Globalization;
using Encoder = System.Drawing.Imaging.Encoder;
using System.Runtime.InteropServices;

namespace XExportExtension
{
    [ComVisible(false)]
    internal class XpsPage : IDisposable
   {
        /// <summary>
        /// Page size in page units, written into the FixedPage start tag with two decimals.
        /// </summary>
        private double m_Width;
        private double m_Height;
        public double Width
        {
            get { return m_Width; }
            set
            {
                // Start means nothing has been written yet. Once OpenFixedPage has written the
                // size into the start tag, it can no longer change, so Width and Height must be
                // set before the first draw call.
                if (m_xmlWriter.WriteState != WriteState.Start)
                {
                    throw new ApplicationException("Cannot change Pagedimension beetween Modifications!");
                }
                m_Width = value;
            }
        }
        public double Height
        {
            get { return m_Height; }
            set
            {
                if (m_xmlWriter.WriteState != WriteState.Start)
                {
                    throw new ApplicationException("Cannot change Pagedimension beetween Modifications!");
                }
                m_Height = value;
            }
        }
        private IXpsFixedDocumentWriter Owner;
        private bool disposed = false;
        private IXpsFixedPageWriter m_xpagewriter;
        private Package m_package;
        private XmlWriter m_xmlWriter;
        /// <summary>
        /// Owned by XpsDoc and passed to every page, keyed by font name, so each font is embedded
        /// only once per document.
        /// </summary>
        private Dictionary<string,XpsDoc.FontInfo> m_fontresources;
        /// <summary>
        /// Both encoders are looked up by MIME type and stay null if GDI+ offers no matching
        /// encoder.
        /// </summary>
        ImageCodecInfo encinfo = null;
        ImageCodecInfo encinfojpg = null;
        Encoder saveenc = Encoder.SaveFlag;
        Encoder compenc = Encoder.Compression;
        Encoder qualenc = Encoder.Quality;
        /// <summary>
        /// Single-slot parameter sets: TIFF images are saved with CCITT4 compression and JPEG
        /// images with the current quality.
        /// </summary>
        EncoderParameters encParms = new EncoderParameters(1);
        EncoderParameters encParamsJPG = new EncoderParameters(1);
        EncoderParameter encparmComp = null;
        EncoderParameter encparmJPEGQual = null;
        /// <summary>
        /// XpsDoc.AddPage overwrites this default through JPEGQuality right after construction.
        /// </summary>
        private Int64 m_jpegqual = 75;

        internal XpsPage(IXpsFixedDocumentWriter doc, Package package, Dictionary<string,XpsDoc.FontInfo> fontresources)
        {
            encinfo = GetEncoderClsid("image/tiff");
            encinfojpg = GetEncoderClsid("image/jpeg");
            encparmComp = new EncoderParameter(compenc, (long)EncoderValue.CompressionCCITT4);
            encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
            encParms.Param[0] = encparmComp;
            encParamsJPG.Param[0] = encparmJPEGQual;
            Owner = doc;
            // Adding the page creates its part right away; the XmlWriter then receives the page's
            // markup for the rest of the page's life.
            m_xpagewriter = Owner.AddFixedPage();
            m_xmlWriter = m_xpagewriter.XmlWriter;
            m_fontresources = fontresources;
            m_package = package;
        }

        public int JPEGQuality
        {
            get { try { return (int)m_jpegqual; } catch { throw; } }
            set
            {
                try
                {
                    if ((value < 0) || (value > 100))
                    {
                        throw new ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality");
                    }
                    m_jpegqual = value;
                    // The quality parameter is rebuilt and put back into slot 0, so the next JPEG
                    // save uses it; for example, setting 90 makes the next DrawImage of a JPEG
                    // save at 90. A value such as 101 throws before anything is replaced, so the
                    // old parameter stays.
                    encparmJPEGQual.Dispose();
                    encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
                    encParamsJPG.Param[0] = encparmJPEGQual;
                }
                catch { throw; }
            }
        }
        /// <summary>
        /// Opens the FixedPage element with the page's size, unless it is already open.
        /// </summary>
        private void OpenFixedPage()
        {
            if (m_xmlWriter.WriteState == WriteState.Start)
            {
                m_xmlWriter.WriteStartElement("FixedPage");
                // Invariant culture keeps '.' as the decimal separator in every locale; for
                // example, 793.7 becomes "793.70".
                m_xmlWriter.WriteAttributeString("Width",
                                                 m_Width.ToString("####0.00", Glob.NumberFormatInfo.InvariantInfo));
                m_xmlWriter.WriteAttributeString("Height",
                                                 m_Height.ToString("####0.00", Glob.NumberFormatInfo.InvariantInfo));
                m_xmlWriter.WriteAttributeString("xmlns",
                                                 "http://schemas.microsoft.com/xps/2005/06");
                // Must be named xml:lang as above, not just lang
                m_xmlWriter.WriteAttributeString("xml:lang",
                                                 "en-US");
            }
        }

        public void DrawString(string fvalue, System.Drawing.Font font,
                               Color b, System.Drawing.RectangleF rect)
        {
            FontImage fi = null;
            // Only the first draw call on a page opens the FixedPage element, so either call may
            // come first.
            OpenFixedPage();
            Uri fontUri = null;
            // Lookup uses font.Name alone, so a Font with the same name reuses the image and part
            // embedded first.
            if (m_fontresources.ContainsKey(font.Name))
            {
                fontUri = m_fontresources[font.Name].FontUri;
                fi = m_fontresources[font.Name].Image;
                // The font part may belong to an earlier page, so this page's part needs its own
                // relationship to it. Comparing the URI suffix keeps repeated draws on the same
                // page from adding a second relationship.
                PackagePart pagePart = m_package.GetPart(m_xpagewriter.Uri);
                bool rel_found=false;
                foreach (PackageRelationship rel in pagePart.GetRelationships())
                {
                    if (rel.TargetUri.ToString().EndsWith(fontUri.ToString()))
                    {
                        rel_found=true;
                        break;
                    }
                }
                if (!rel_found)
                {
                    pagePart.CreateRelationship(fontUri,
                                    TargetMode.Internal,
                                  "http://schemas.microsoft.com/xps/2005/06/required-resource");
                }
            }
            else
            {
                // The FontImage supplies both the bytes to embed and the cmap table used to
                // compute glyph indices.
                fi = new FontImage(font);
                    fontUri = AddFontResourceToFixedPage(
                                      // binary of font
                                      m_xpagewriter, fi.Bytes);
                XpsDoc.FontInfo fontInfo = new XpsDoc.FontInfo(fontUri, fi);
                m_fontresources.Add(font.Name, fontInfo);
            }
            StringBuilder tstr = new StringBuilder();
            // Indices and UnicodeString are both built from the cleaned string, so their character
            // counts match; for example, "a\tb" becomes "a b".
            foreach (char b1 in fvalue)
            {
                if (b1 < (char)32)
                    tstr.Append(" ");// in CharToGlyphIndex löst Control-Char Fehler aus! 
                else
                    tstr.Append(b1);
            }
            fvalue = tstr.ToString();
            m_xmlWriter.WriteStartElement("Glyphs");
            // Writes #AARRGGBB in lowercase hex; for example, opaque red (A=255, R=255, G=0, B=0)
            // gives "#ffff0000".
            m_xmlWriter.WriteAttributeString("Fill",
                                             string.Format(
                                                 Glob.NumberFormatInfo.InvariantInfo,
                                                 "#{0:x2}{1:x2}{2:x2}{3:x2}",
                                                 b.A,b.R, b.G, b.B)
                                             );
            m_xmlWriter.WriteAttributeString("FontUri",
                                             fontUri.ToString());
            m_xmlWriter.WriteAttributeString("FontRenderingEmSize",
                                             font.Size.ToString(Glob.NumberFormatInfo.InvariantInfo));
            m_xmlWriter.WriteAttributeString("StyleSimulations",
                                             "None");
            // Only the X and Y of rect are used for the origin.
            m_xmlWriter.WriteAttributeString("OriginX",
                                             rect.X.ToString("F2",Glob.NumberFormatInfo.InvariantInfo));
            m_xmlWriter.WriteAttributeString("OriginY",
                                             rect.Y.ToString("F2",Glob.NumberFormatInfo.InvariantInfo));
            m_xmlWriter.WriteAttributeString("Indices",
                                             ComputeGlyphIndices(fvalue,fi));
			m_xmlWriter.WriteAttributeString("UnicodeString",
												fvalue);
            m_xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Builds the Indices value, for example "43;72;72" for three characters. An empty string
        /// gives an empty value.
        /// </summary>
        private string ComputeGlyphIndices(string fvalue,FontImage fi)
        {
            StringBuilder sb = new StringBuilder();
            foreach(char c in fvalue.ToCharArray()) {
                int idx=CharCodeToGlyphIndex(c,fi);
                // Each index gets a leading ';', and the first one is removed after the loop.
                sb.Append(";"+idx.ToString());
            }
            if (sb.Length > 0)
                sb.Remove(0,1);
            return sb.ToString();
        }
        

        public void DrawImage(Bitmap image, double x, double y)
        {
            OpenFixedPage();
            string pathdata="";
            XpsImage imresc = null;
            MemoryStream ms = new MemoryStream();
            // A clone is used so that SetResolution does not change the caller's bitmap. The clone
            // is disposed on the error path and at the end.
            Bitmap bmp = (Bitmap)image.Clone();
            // The encoding is chosen from the source's RawFormat: JPEG is re-encoded with the
            // quality setting, TIFF with CCITT4 compression, and any other format throws.
            if (image.RawFormat.Guid == ImageFormat.Jpeg.Guid)
            {
                ms = new MemoryStream();
                // Setting 96 dpi on the clone fixes the resolution stored in the re-encoded image
                // data.
                bmp.SetResolution(96, 96);
                bmp.Save(ms, encinfojpg, encParamsJPG);
                byte[] imagearray = ms.ToArray();
                imresc = m_xpagewriter.AddImage(XpsImageType.JpegImageType);
                WriteToStream(imresc.GetStream(), imagearray);
            }
            else if (image.RawFormat.Guid == ImageFormat.Tiff.Guid)
            {
                ms = new MemoryStream();
                bmp.SetResolution(96, 96);
                bmp.Save(ms, encinfo, encParms);
                byte[] imagearray = ms.ToArray();
                imresc = m_xpagewriter.AddImage(XpsImageType.TiffImageType);
                WriteToStream(imresc.GetStream(), imagearray);
			}
             else
             {
                bmp.Dispose();
                throw new ArgumentException("Illegal Image Format");
			}
            m_xmlWriter.WriteStartElement("Path");
            // The path is the full page rectangle; for example, Width 816 and Height 1056 give "M
            // 0,0 L 816.00,0 816.00,1056.00 0,1056.00 z".
            pathdata = string.Format(
                    Glob.NumberFormatInfo.InvariantInfo,
                    "M {0:#0},{1:#0} L {2:F2},{3:#0} {4:F2},{5:F2} {6:#0},{7:F2} z",
                    0, 0, m_Width, 0, m_Width, m_Height, 0, m_Height);
            m_xmlWriter.WriteAttributeString("Data", pathdata);
            // Set source content.
            m_xmlWriter.WriteStartElement("Path.Fill");
            m_xmlWriter.WriteStartElement("ImageBrush");
            m_xmlWriter.WriteAttributeString("ImageSource", imresc.Uri.ToString());
            // The Viewbox covers the whole bitmap in pixels, for example "0,0,1700,2200", and the
            // Viewport is the page size, so the entire image is scaled onto the page rectangle.
            m_xmlWriter.WriteAttributeString("Viewbox",
                                             string.Format(
                                                 Glob.NumberFormatInfo.InvariantInfo,
                                                 "{0:d},{1:d},{2:d},{3:d}",
                                                 0, 0, bmp.Width, bmp.Height)
                                            );
            m_xmlWriter.WriteAttributeString("TileMode", "None");
            m_xmlWriter.WriteAttributeString("ViewboxUnits", "Absolute");
            m_xmlWriter.WriteAttributeString("ViewportUnits", "Absolute");
            m_xmlWriter.WriteAttributeString("Viewport",
                                             string.Format(
                                                 Glob.NumberFormatInfo.InvariantInfo,
                                                 "{0:d},{1:d},{2:F2},{3:F2}",
                                                 0, 0, m_Width, m_Height)
                                            );
            // These close ImageBrush, Path.Fill and Path, in that order.
            m_xmlWriter.WriteEndElement();
            m_xmlWriter.WriteEndElement();
            m_xmlWriter.WriteEndElement();
            bmp.Dispose();
        }

        /// <summary>
        /// The Closed check makes repeated calls do nothing, for example XpsDoc.Save followed by
        /// Dispose. OpenFixedPage gives an empty page a sized FixedPage element before it is
        /// closed, and Commit runs before the writer is closed.
        /// </summary>
        internal void save()
        {
            if (m_xmlWriter.WriteState != WriteState.Closed)
            {
                OpenFixedPage();
                // Add the end tag for the FixedPage
                m_xmlWriter.WriteEndElement();
                // Flush the page changes to the document
                m_xpagewriter.Commit();
                // End the page
                m_xmlWriter.Close();
            }
        }
        #region IDisposable Members

        /// <summary>
        /// Adds a font part through the page writer, writes the font bytes into it, commits it, and
        /// returns its URI. The caller stores that URI in the shared dictionary.
        /// </summary>
        private static Uri AddFontResourceToFixedPage(IXpsFixedPageWriter pageWriter, byte[] fontbytes)
        {
            // Add the font to the page.
            XpsFont xpsFont = pageWriter.AddFont();
            // write the font obfuscated
            WriteObfuscatedStream(xpsFont.Uri.ToString(), xpsFont.GetStream(),
                                        fontbytes);
            xpsFont.Commit();
            return xpsFont.Uri;
        }

        /// <summary>
        /// The part's file name must be a GUID: for "/a/b/{guid}.ext", the text between the last
        /// '/' and the last '.' is parsed as one. The first 32 bytes of the resource are XORed with
        /// that GUID's 16 bytes taken in reverse order, and the rest is copied unchanged in 64 KiB
        /// chunks.
        /// </summary>
        private static void WriteObfuscatedStream(
            string resourceName,
            Stream stream,     // Get stream from XpsFont or XpsImage object
            byte[] resource)
        {
            int chunkSize = 65536;
            int guidSize = 16;
            int obfuscatedSize = 32;

            // Determine the position of the start of the filename part of the URI. 
            // The filename is the GUID we need.
            int guidStart = resourceName.LastIndexOf('/') + 1;
            // Find the last period to locate the start of the file extension
            int guidEnd = resourceName.LastIndexOf('.') - guidStart;
            // Extract file name from URI
            resourceName = resourceName.Substring(guidStart, guidEnd);

            // Get the GUID and write them as bytes in the correct order
            Guid resourceID = new Guid(resourceName);
            // Format "N" gives 32 hex digits without hyphens, read as 16 byte pairs in textual
            // order.
            string guidString = resourceID.ToString("N");
            byte[] key = new byte[guidSize];
            for (int i = 0; i < key.Length; i++)
            {
                key[i] = Convert.ToByte(guidString.Substring(i * 2, 2), 16);
            }
            // Open the source stream
            using (MemoryStream source = new MemoryStream(resource))
            {
                // Xor to the destination stream
                byte[] resourceBytes = new byte[obfuscatedSize];
                source.Read(resourceBytes, 0, obfuscatedSize);
                int ci, iK;
                for (ci = 0; ci < obfuscatedSize; ++ci)
                {
                    // Xor then swap 
                    iK = key.Length - (ci % key.Length) - 1;
                    // Byte ci uses key[15 - ci % 16]; for example, ci 0 uses key[15], ci 15 uses
                    // key[0] and ci 17 uses key[14].
                    resourceBytes[ci] ^= key[iK];
                }

                stream.Write(resourceBytes, 0, obfuscatedSize);
                resourceBytes = new byte[chunkSize];
                int bytesRead;
                while ((bytesRead = source.Read(resourceBytes, 0, chunkSize)) > 0)
                {
                    stream.Write(resourceBytes, 0, bytesRead);
                }
            }
        }
        [ComVisible(false)]
        public void Dispose()
        {
            try
            {
                this.Dispose(true);
                GC.SuppressFinalize(this);
            }
            catch { throw; }
        }
        #endregion
        /// <summary>
        /// On the first call, the page is saved if its writer is still open and all encoder
        /// parameters are disposed. The disposed flag turns later calls into no-ops.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    if (m_xmlWriter.WriteState != WriteState.Closed)
                    {
                        save();
                    }
                    if (encparmComp != null)
                    {
                        encparmComp.Dispose();
                        encparmComp = null;
                    }
                    if (encparmJPEGQual != null)
                    {
                        encparmJPEGQual.Dispose();
                        encparmJPEGQual = null;
                    }
                    if (encParms != null)
                    {
                        encParms.Dispose();
                        encParms = null;
                    }
                    if (encParamsJPG != null){
                        encParamsJPG.Dispose();
                        encParamsJPG= null;
                    }
                }
                disposed = true;
            }
        }
        private void WriteToStream(Stream stream, byte[] resource)
        {
            stream.Write(resource, 0, resource.Length);
        }
        // Find an encoder by name (MimeType)
        private ImageCodecInfo GetEncoderClsid(string format)
        {
            // Linear search over the GDI+ encoders for an exact MIME type match; returns null if
            // none matches.
            try
            {
                ImageCodecInfo[] encoders;
                // Get the set of Image Encoders built into GDI+.
                encoders = ImageCodecInfo.GetImageEncoders();
                int i = -1;
                while (++i < encoders.Length)
                {
                    if (encoders[i].MimeType == format)
                    {
                        return encoders[i];
                    }
                }
                return null;
            }
            catch { throw; }
        }
        /// <summary>
        /// Calculate the GlyphIndex for a char
        /// </summary>
        /// <param name="value">char you want to calculate the GlyphIndex for</param>
        /// <param name="fi">FontImage object with font information</param>
        /// <returns></returns>
        private int CharCodeToGlyphIndex(char value, FontImage fi)
        {
            try
            {
                // Maps a character through the cmap format 4 tables: find the segment, then use
                // either idDelta alone or the glyph index array plus idDelta.
                CMap4 cmap4 = fi.cmap.cmap4;

                // find the segment index of the first unicode code point in each contiguous range of
                // code points that includes the character code we're converting
                int segIndex = cmap4.segCountX2 / 2;
                int ii = 0;
                // Stops at the first segment whose endCount is at or above the character.
                for (; ii < segIndex; ii++) if (value <= cmap4.endCount[ii]) break;

                // if the character is less than the beginning of the code point range, it doesn't exist in the font
                if (value < cmap4.startCount[ii]) return 0;

                // if the index offset for this character is 0, directly compute the glyph index as offset from character code value
                if (cmap4.idRangeOffs[ii] == 0) return (value + cmap4.idDelta[ii]) & 0xffff;

                // otherwise compute offset of this character into glyph index array; we're given an offset into the array,
                // but it's not the offset from the beginning of the array necessarily
                var cck = (cmap4.idRangeOffs[ii] / 2) + (value - cmap4.startCount[ii]) - (segIndex - ii);
                // An entry of 0 means the glyph is missing; otherwise idDelta is added modulo
                // 65536.
                if (cmap4.glyphIdArray[cck] == 0) return 0;
                return (cmap4.glyphIdArray[cck] + cmap4.idDelta[ii]) & 0xffff;
            }
            catch { throw; }
        }
    }
}
