/*
 * Imports scanned or converted image pages from a byte buffer, a stream or a file path into a
 * DCore SuperDoc, storing each frame as one or more encoded renditions in user properties. The
 * public ImportPages overloads check their input and pass it to internalImportPages. That method
 * decodes the FileType flags, rejects conflicting combinations, uses XImportConverter to count and
 * extract frames, and calls InternalImportPage once per frame. InternalImportPage binarizes to
 * CCITT4 TIFF, encodes JPEG or extended TIFF/JPEG, and can carry embedded DocText. Initialize must
 * run first: it stores the controller used for property-size lookups and prepares an
 * instance-specific work directory.
 */
using System;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

using DCInterop = Zendelor.DCore.Interop;
using BRAROZO.X4D.DOCTEXT;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// Encoder settings and filters are built once and reused for every page. encParms and
    /// m_OrgPath change while an import runs, so an instance handles one import at a time.
    /// </summary>
    public class XFileImporter : IDisposable
    {
        /// <summary>
        /// TIFF encoder found by MIME type; it is null if the system has no matching encoder.
        /// </summary>
        private ImageCodecInfo encinfo;

        /// <summary>
        /// JPEG encoder, used for every JPEG and extended-JPEG rendition.
        /// </summary>
        private ImageCodecInfo encinfojpg;
        /// <summary>
        /// Encoder category GUIDs used to build the parameters below.
        /// </summary>
        private System.Drawing.Imaging.Encoder saveenc;
        private System.Drawing.Imaging.Encoder compenc;
        private System.Drawing.Imaging.Encoder qualenc;

        /// <summary>
        /// Single-slot parameter set shared by all TIFF saves. Slot 0 normally holds CCITT4
        /// compression and is switched to LZW only while an extended TIFF of a non-1bpp image is
        /// written.
        /// </summary>
        private EncoderParameters encParms;
        /// <summary>
        /// Single-slot parameter set for JPEG saves; slot 0 is replaced whenever JPEGQuality is
        /// set.
        /// </summary>
        private EncoderParameters encParamsJPG;
        private EncoderParameter encParmMulti;
        private EncoderParameter encParmPage;
        private EncoderParameter encParmFlash;
        /// <summary>
        /// CCITT4 compression, the default content of encParms and the value it is restored to
        /// after an LZW save.
        /// </summary>
        private EncoderParameter encparmComp;
        /// <summary>
        /// LZW compression, swapped into encParms for extended TIFFs that are not 1bpp.
        /// </summary>
        private EncoderParameter encparmCompLZW;
        /// <summary>
        /// Quality parameter built from m_jpegqual; an EncoderParameter keeps the value given at
        /// construction, so a quality change needs a new instance.
        /// </summary>
        private EncoderParameter encparmJPEGQual;

        /// <summary>
        /// Static lock shared by all instances, so directory-removal passes in DeleteDirectory
        /// never run at the same time.
        /// </summary>
        static private object m_delobj = new object();

        /// <summary>
        /// Passed to XImportConverter when frames are decoded. Unlike the other properties, it does
        /// not check whether the object is disposed.
        /// </summary>
        public bool VariablePDFFormat
        {
            get
            {
                return this._VariablePDFFormat;
            }

            set
            {
                this._VariablePDFFormat = value;
            }
        }

        /// <summary>
        ///  The workspace path
        /// </summary>
        private String WorkPath = null;

        /// <summary>
        ///  indicates whether the object has been disposed or not
        /// </summary>
        private bool disposed = false;

        /// <summary>
        ///  indicates the debug level
        /// </summary>
        private int gdebug = 0;

        /// <summary>
        /// reference to DCore Controller object
        /// </summary>
        private DCInterop.Controller gCtr = null;

        /// <summary>
        /// Held as long because the EncoderParameter constructor used for quality takes a long; the
        /// JPEGQuality setter keeps it within 0 to 100.
        /// </summary>
        private long m_jpegqual = 75;

        /// <summary>
        ///  indicates whether the object has been initialized or not
        /// </summary>
        private bool initialized = false;

        /// <summary>
        /// Binarization filters for the scan-image renditions: Sauvola is used when BinMode is
        /// Extended, SISThreshold otherwise.
        /// </summary>
        private SISThreshold sisThresholdfilter = new SISThreshold();
        private Sauvola sauvolafilter = new Sauvola();

        /// <summary>
        ///  initializes the object
        /// </summary>
        public XFileImporter() : base()
        {
            // Looks up both encoders once; every later save reuses these references.
            encinfo = GetEncoderClsid("image/tiff");
            encinfojpg = GetEncoderClsid("image/jpeg");
            saveenc = System.Drawing.Imaging.Encoder.SaveFlag;
            compenc = System.Drawing.Imaging.Encoder.Compression;
            qualenc = System.Drawing.Imaging.Encoder.Quality;

            encParms = new EncoderParameters(1);
            encParamsJPG = new EncoderParameters(1);
            encParmMulti = new EncoderParameter(saveenc, (long)EncoderValue.MultiFrame);
            encParmPage = new EncoderParameter(saveenc, (long)EncoderValue.FrameDimensionPage);
            encParmFlash = new EncoderParameter(saveenc, (long)EncoderValue.Flush);
            encparmComp = new EncoderParameter(compenc, (long)EncoderValue.CompressionCCITT4);
            encparmCompLZW = new EncoderParameter(compenc, (long)EncoderValue.CompressionLZW);
            encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);

            // Default slot contents: CCITT4 for TIFF and the initial quality of 75 for JPEG.
            encParms.Param[0] = encparmComp;
            encParamsJPG.Param[0] = encparmJPEGQual;

            // Set once here; every later Apply call on this filter uses this w.
            sauvolafilter.w = 20;
        }

        /// <summary>
        /// Returns the image codec with the given mime type
        /// </summary>
        private ImageCodecInfo GetEncoderClsid(string format)
        {
            // Scans the installed encoders from index 0 and returns the first whose MimeType
            // equals format exactly, or null when none matches. The catch rethrows the original
            // exception unchanged.
            try
            {
                ImageCodecInfo[] codecs;
                int j;

                // Get the encoders from the system.
                codecs = ImageCodecInfo.GetImageEncoders();

                // Loop through all the encoders

                j = -1;
                // Pre-increment from -1 visits each index from 0 to Length - 1.
                while (++j < codecs.Length)
                {
                    if (codecs[j].MimeType == format)
                    {
                        // This is the one we want.
                        return codecs[j];
                    }
                }

                return null;
            }
            catch (System.Exception ex)
            {
                String s = ex.Message;
                throw;
            };
        }

        /// <summary>
        /// Initializes the object
        /// </summary>
        /// <param name="Application">DCore Controller object</param>
        public void Initialize(DCInterop.Controller Application)
        {
            // Throws if disposed. Otherwise it stores the controller and rebuilds the work
            // directory; internalImportPages refuses to run until this has been called.
            if (disposed) throw new ObjectDisposedException("XFileImporter");
            String s;
            try
            {
                // Kept for Config lookups such as DocPropertyMaxSize and DocPropertyExists during
                // import.
                gCtr = Application;

                // The flag is set before the directory work, so the object counts as initialized
                // even if creating the directory throws.
                initialized = true;
                // The instance id, padded to five digits, is appended directly to "Work" with no
                // separator, and a trailing separator follows. Instance 7 gives
                // …\XImportExtension\Work00007\.
                this.WorkPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Zendelor", "XImportExtension", "Work")
                + Application.Config.InstanceId.ToString("00000")
                + System.IO.Path.DirectorySeparatorChar;
                // An existing work directory is removed completely first, so each Initialize
                // starts with an empty one.
                if (System.IO.Directory.Exists(WorkPath)) DeleteDirectory(WorkPath);
                System.IO.Directory.CreateDirectory(WorkPath);
            }
            catch (System.Exception ex)
            {
                s = ex.Message;
                throw;
            };
        }

        /// <summary>
        /// Passed to XImportConverter as its text-extraction flag on each import.
        /// </summary>
        public Boolean ExtractText
        {
            get
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");
                return m_extracttext;
            }
            set
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");
                m_extracttext = value;
            }
        }

        /// <summary>
        /// Selects the binarization filter for the FScanImage and RScanImage renditions.
        /// </summary>
        public eXBinMode BinMode
        {
            get
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");
                return m_BinMode;
            }
            set
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");

                m_BinMode = value;
            }
        }

        /// <summary>
        /// DebugMask, Will be used to control where messages are logged
        /// </summary>
        public int DebugMask
        {
            get
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");
                return gdebug;
            }
            set
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");
                gdebug = value;
            }
        }

        /// <summary>
        /// JPEGQuality, Interpolation quality for JPEG compression, reasonable values are between 50 and 100
        /// </summary>
        public int JPEGQuality
        {
            // Returns the stored quality; the cast cannot lose data because the setter only
            // accepts 0 to 100.
            get
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");
                try
                {
                    return (int)m_jpegqual;
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                };
            }
            set
            {
                if (disposed) throw new ObjectDisposedException("XFileImporter");
                try
                {
                    // Both bounds are inclusive. Out-of-range values throw before anything
                    // changes, so the previous quality and parameter stay in use.
                    if ((value >= 0) & (value <= 100))
                    {
                        m_jpegqual = value;
                    }
                    else
                    {
                        throw new ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality");
                    }
                    // recreate the paramter
                    encparmJPEGQual.Dispose();
                    // Replaces the disposed parameter, and the next line puts the new one into
                    // encParamsJPG so later JPEG saves use it. Setting 90 stores 90 and rebuilds
                    // the parameter with 90.
                    encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
                    encParamsJPG.Param[0] = encparmJPEGQual;
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }
        }

        /// <summary>
        /// PageNo -1 means all frames.
        /// </summary>
        [ComVisible(false)]
        public void ImportPages(byte[] buffer, XFileTypes FileType,
                                DCInterop.SuperDoc superdoc, bool Append)
        {
            ImportPages(buffer, -1, FileType, superdoc, Append);
        }

        [ComVisible(false)]
        public void ImportPages(byte[] buffer, int PageNo, XFileTypes FileType,
                                DCInterop.SuperDoc superdoc, bool Append)
        {
            if (disposed) throw new ObjectDisposedException("XFileImporter");
            try
            {
                // A null buffer throws ArgumentException before any decoding.
                if (buffer == null) throw new ArgumentException("Buffer is not initialized");

                // A buffer import never sets m_OrgPath, so no path properties and no raw (EXTRAW)
                // rendition are written.
                MemoryStream stream = new MemoryStream(buffer);
                internalImportPages(stream, PageNo, FileType, superdoc, Append);
            }
            catch (System.Exception ex)
            {
                String s = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Imports all frames of an image stream into the Controller
        ///  along with the FrontTIFF images (only if xImageMulti=True)
        /// </summary>
        /// <param name="image">Stream with the image data</param>
        /// <param name="FileType">Type of XImage you want to import</param>
        /// <param name="superdoc">Parent Document or page superdoc</param>
        /// <param name="Append">Add only the images at the end 	-or-  overlay the images</param>
        [ComVisible(false)]
        public void ImportPages(Stream stream, XFileTypes FileType, DCInterop.SuperDoc superdoc, bool Append)
        {
            // PageNo -1 means all frames; the caller keeps ownership of the stream.
            ImportPages(stream, -1, FileType, superdoc, Append);
        }

        /// <summary>
        /// Imports one frame of an image stream into the Controller
        ///  along with the FrontTIFF images (only if xImageMulti=True)
        /// </summary>
        /// <param name="image">Stream with the image data</param>
        /// <param name="PageNo">index to the image to import</param>
        /// <param name="FileType">Type of XImage you want to import</param>
        /// <param name="superdoc">Parent Document or page superdoc</param>
        /// <param name="Append">Add only the images at the end 	-or-  overlay the images</param>
        [ComVisible(false)]
        public void ImportPages(Stream stream, int PageNo, XFileTypes FileType, DCInterop.SuperDoc superdoc, bool Append)
        {
            if (disposed) throw new ObjectDisposedException("XFileImporter");
            try
            {
                // A null stream throws ArgumentException. As with buffers, no path is known, so
                // path properties and raw import are skipped.
                if (stream == null) throw new ArgumentException("Stream is not initialized");
                internalImportPages(stream, PageNo, FileType, superdoc, Append);
            }
            catch (System.Exception ex)
            {
                String s = ex.Message;
                throw;
            };
        }

        [ComVisible(false)]
        public void ImportPages(string Fullpath, XFileTypes FileType,
                                DCInterop.SuperDoc superdoc, bool Append)
        {
            // PageNo -1 means all frames.
            ImportPages(Fullpath, -1, FileType, superdoc, Append);
        }

        [ComVisible(false)]
        public void ImportPages(string Fullpath, int PageNo, XFileTypes FileType,
                                DCInterop.SuperDoc superdoc, bool Append)
        {
            // A missing or hidden file throws ArgumentException. A read-only file has that
            // attribute cleared on disk, or the import throws if the attribute cannot be changed.
            if (disposed) throw new ObjectDisposedException("XFileImporter");
            try
            {
                try
                {
                    if (Fullpath != null)
                    {
                        if (!System.IO.File.Exists(Fullpath))
                            throw new ArgumentException("File '" + Fullpath + "' does not exist");

                        FileInfo fi = new FileInfo(Fullpath);

                        if ((fi.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
                            throw new ArgumentException("File '" + Fullpath + "' is hidden");

                        if (fi.IsReadOnly)
                        {
                            try
                            {
                                fi.IsReadOnly = false;
                            }
                            catch
                            {
                                throw new ArgumentException("File '" + Fullpath + "' is readonly. Unable to change");
                            }
                        }

                        // m_OrgPath is only non-empty during a file-path import; it drives the
                        // path properties and the raw-file branch in internalImportPages.
                        m_OrgPath = Fullpath;

                        // The stream is opened read-only and shares read access, so the raw branch
                        // can open the same file a second time while this stream is still open.
                        using (System.IO.FileStream stream = new FileStream(Fullpath,
                                                                            FileMode.Open,
                                                                            FileAccess.Read,
                                                                            FileShare.Read))
                        {
                            internalImportPages(stream, PageNo, FileType, superdoc, Append);   
                        }
                    }
                    else
                    // unable to handle this situation, raise an exception
                    {
                        // A null path is reported as NullReferenceException rather than
                        // ArgumentException.
                        throw new NullReferenceException("Variable Fullpath may not be null");
                    }
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }
            finally
            {
                // Cleared even on failure, so a later buffer or stream import cannot reuse this
                // path.
                m_OrgPath = null;
            }
        }

        /// <summary>
        /// Works in two phases: first it deletes every file in the tree, then it removes empty
        /// directories from the leaves upward until the root is gone.
        /// </summary>
        internal static void DeleteDirectory(string target_dir)
        {
            DeleteDirectoryFiles(target_dir);
            // Each pass of DeleteDirectoryDirs removes only the current leaf directories, so a
            // tree of depth d needs d+1 passes. For Work\a\b, pass 1 removes b, pass 2 removes a
            // and pass 3 removes Work. Each pass holds the static lock.
            while (Directory.Exists(target_dir) )
                lock (m_delobj)
                {
                    DeleteDirectoryDirs(target_dir);
                }
        }

        /// <summary>
        /// Waits 100 ms on every call, including each recursive call. A directory is deleted
        /// non-recursively only once it has no subdirectories, so a file created there after the
        /// file phase makes Directory.Delete throw.
        /// </summary>
        private static void  DeleteDirectoryDirs(string target_dir)
        {
            System.Threading.Thread.Sleep(100);
            if (Directory.Exists(target_dir))
            {
                string[] dirs = Directory.GetDirectories(target_dir);
                if (dirs.Length == 0) Directory.Delete(target_dir, false);
                else foreach (string dir in dirs) DeleteDirectoryDirs(dir);
            }
        }

        /// <summary>
        /// Depth-first. Attributes are reset to Normal before each delete so read-only or hidden
        /// files can be removed.
        /// </summary>
        private static void DeleteDirectoryFiles(string target_dir)
        {
            string[] files = Directory.GetFiles(target_dir);
            string[] dirs = Directory.GetDirectories(target_dir);

            foreach (string file in files)
            {
                File.SetAttributes(file, FileAttributes.Normal);
                File.Delete(file);
            }

            foreach (string dir in dirs)
            {
                DeleteDirectoryFiles(dir);
            }
        }

        /// <summary>
        /// Imports all frames of an image stream into the Controller
        ///  along with the FrontTIFF images (only if xImageMulti=True)
        /// </summary>
        /// <param name="image">Stream with the image data</param>
        /// <param name="FileType">Type of XImage you want to import</param>
        /// <param name="superdoc">Parent Document or page superdoc</param>
        /// <param name="Append">Add only the images at the end 	-or-  overlay the images</param>
        private void internalImportPages(Stream image, XFileTypes FileType,
                                                DCInterop.SuperDoc superdoc, bool Append)
        {
            // PageNum -1 means all frames.
            internalImportPages(image, -1, FileType, superdoc, Append);
        }

        /// <summary>
        /// Imports one frame of an image stream into the Controller
        ///  along with the FrontTIFF images (only if xImageMulti=True)
        /// </summary>
        /// <param name="image">Stream with the image data</param>
        /// <param name="PageNum">index to the image to import</param>
        /// <param name="FileType">Type of XImage you want to import</param>
        /// <param name="superdoc">Parent Document or page superdoc</param>
        /// <param name="Append">Add only the images at the end 	-or-  overlay the images</param>
        private void internalImportPages(Stream image, int PageNum, XFileTypes FileType,
                                                DCInterop.SuperDoc superdoc, bool Append)
        {
            // One flag per requested rendition. RAW flags are kept apart from lFront and lRear
            // because raw import copies the file and needs no decoding.
            bool lFrontTIFF = false;
            bool lFrontEXTJPEG = false;
            bool lFrontEXTTIFF = false;
            bool lFrontJPEG = false;
            bool lRearTIFF = false;
            bool lRearEXTJPEG = false;
            bool lRearEXTTIFF = false;
            bool lRearJPEG = false;
            bool lFront = false;
            bool lRear = false;

            bool lFrontRAW = false;
            bool lRearRAW = false;

            int I = -1;
            XImportConverter xic = null;
            DCInterop.SuperDoc childsd = null;

            MemoryStream ms = null;
            byte[] Pdftext = null;
            PropertyItem pdftextitem = null;

            // Requires a prior Initialize, which supplies gCtr and WorkPath.
            if (!initialized) throw new ApplicationException("Not initialized. Unable to work");

            // Only levels whose numeric value is at most crDocument pass. Later code treats
            // crDocument as a parent whose children receive the pages, and crSheet as the single
            // target page.
            if (superdoc.Level > (int)DCInterop.EDocLevel.crDocument)
                throw new ArgumentException("Neither a Document nor a Page superdoc");

            // Each flag counts only when all of its bits are present in FileType.
            if ((FileType & XFileTypes.FrontTIFF) == XFileTypes.FrontTIFF) lFrontTIFF = true;
            if ((FileType & XFileTypes.FrontEXTJPEG) == XFileTypes.FrontEXTJPEG) lFrontEXTJPEG = true;
            if ((FileType & XFileTypes.FrontEXTTIFF) == XFileTypes.FrontEXTTIFF) lFrontEXTTIFF = true;
            if ((FileType & XFileTypes.FrontEXTRAW) == XFileTypes.FrontEXTRAW) lFrontRAW = true;
            if ((FileType & XFileTypes.FrontJPEG) == XFileTypes.FrontJPEG) lFrontJPEG = true;
            if ((FileType & XFileTypes.RearTIFF) == XFileTypes.RearTIFF) lRearTIFF = true;
            if ((FileType & XFileTypes.RearEXTJPEG) == XFileTypes.RearEXTJPEG) lRearEXTJPEG = true;
            if ((FileType & XFileTypes.RearEXTTIFF) == XFileTypes.RearEXTTIFF) lRearEXTTIFF = true;
            if ((FileType & XFileTypes.RearEXTRAW) == XFileTypes.RearEXTRAW) lRearRAW = true;
            if ((FileType & XFileTypes.RearJPEG) == XFileTypes.RearJPEG) lRearJPEG = true;

            // A call may produce front or rear renditions, not both, and RAW on either side also
            // conflicts with the other side. Within one side, at most one of EXTTIFF, EXTJPEG and
            // EXTRAW is allowed, because all three write the same ExtImage property.
            if (lFrontTIFF || lFrontJPEG || lFrontEXTTIFF || lFrontEXTJPEG) lFront = true;
            if (lRearTIFF || lRearJPEG || lRearEXTTIFF || lRearEXTJPEG) lRear = true;

            // different front and rear
            if (lFront && lRear || lFront && lRearRAW || lRear && lFrontRAW || lFrontRAW && lRearRAW)
                throw new ApplicationException("Illegal value for parameter FileType. Rear and FrontImages not possible in the same call");

            // illegal combination of front images
            if (lFrontEXTTIFF && lFrontEXTJPEG ||
                lFrontEXTTIFF && lFrontRAW ||
                lFrontEXTJPEG && lFrontRAW ||
                lRearEXTTIFF && lRearEXTJPEG ||
                lRearEXTTIFF && lRearRAW ||
                lRearEXTJPEG && lRearRAW)
                throw new ApplicationException("Illegal value for parameter FileType. Not possible to generate different FileTypes for the ExtImage");

            if (lFront || lRear)
            {
                xic = new XImportConverter(image, m_extracttext, _VariablePDFFormat, WorkPath);

                // Frame count of the source. At sheet level a multi-frame source is accepted only
                // when a specific PageNum is given.
                I = xic.GetImageCount();

                // import into a sheet - just take the first.
                if (superdoc.Level == (int)DCInterop.EDocLevel.crSheet && (I > 1))
                    if (PageNum < 0) throw new ArgumentException("Tried to insert multi Frame image into sheet superdoc not allowed");

                // At document level, Append imports every frame as a new child. Overlay is capped
                // at the existing children: 5 frames onto 3 children imports 3. At sheet level
                // exactly one frame is imported.
                if (superdoc.Level == (int)DCInterop.EDocLevel.crDocument)
                {
                    I = (Append) ? I : Math.Min(superdoc.Children.Count, I);
                }
                else
                {
                    // import into a document
                    I = 1;
                }
            }

            // import only one page

            if (PageNum >= 0 && xic != null)
            {
                // PageNum is passed straight through as both the frame index and, when overlaying
                // at document level, the child index.
                InternalImportPage(superdoc, Append, lFrontTIFF, lFrontEXTJPEG, lFrontEXTTIFF, lFrontJPEG, lRearTIFF, lRearEXTJPEG, lRearEXTTIFF, lRearJPEG, xic, ref childsd, ref ms, ref Pdftext, ref pdftextitem, PageNum);
            }
            // import all pages

            else
            {
                // Frame icnt goes to child icnt when overlaying, or to a new child when appending.
                for (int icnt = 0; icnt < I; icnt++)
                {
                    InternalImportPage(superdoc, Append, lFrontTIFF, lFrontEXTJPEG, lFrontEXTTIFF, lFrontJPEG, lRearTIFF, lRearEXTJPEG, lRearEXTTIFF, lRearJPEG, xic, ref childsd, ref ms, ref Pdftext, ref pdftextitem, icnt);
                    // Pumps pending window messages between pages, so other UI code can run during
                    // a multi-page import.
                    System.Windows.Forms.Application.DoEvents();
                }
            }
            if (lFrontRAW || lRearRAW)
            {
                // Raw import needs a file path, so RAW requests through buffer or stream overloads
                // write nothing.
                if (!String.IsNullOrEmpty(m_OrgPath))
                {
                    if (superdoc.Level == (int)DCInterop.EDocLevel.crSheet)
                    {
                        childsd = superdoc;
                    }
                    else
                    {
                        // At document level the raw file goes to the first child, which is created
                        // if the document has no children.
                        childsd = superdoc.Children.Count == 0 ? superdoc.CreateChild() : superdoc.Children[0];
                    }

                    //
                    // the extended and scan file will be copied to the file.
                    //

                    byte[] buf = null;

                    // stores the image in a byte array
                    using (System.IO.BinaryReader b = new System.IO.BinaryReader(new System.IO.FileStream(m_OrgPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)))
                    {
                        // The whole file is read in a single Read call, sized to the stream
                        // length.
                        buf = new byte[b.BaseStream.Length];
                        b.Read(buf, 0, (int)b.BaseStream.Length);
                    }

                    // The original file bytes are stored unconverted as FExtImage or RExtImage,
                    // depending on the side.
                    childsd.set_UserProperty(lFrontRAW ? "FExtImage" : "RExtImage", buf);

                    // The path is stored only if it fits the model's maximum size; otherwise only
                    // a debug message is written. Since a stored path always fits, the Substring
                    // keeps it whole.
                    int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, lFrontRAW ? "FExtPath" : "RExtPath");
                    if (maxsize < m_OrgPath.Length)
                    {
                        System.Diagnostics.Debug.WriteLine("The path \"" + m_OrgPath + "\" exceeds the size " + maxsize + ". Please increase the size of FExtPath in the document model!");
                    }
                    else
                        childsd.set_UserProperty(lFrontRAW ? "FExtPath" : "RExtPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));

                    // At sheet level childsd is the caller's superdoc object itself, so that
                    // object is disposed here.
                    childsd.Dispose();
                }
            }
        }

        private long UsedMemory = System.Int64.MaxValue;

        private System.Diagnostics.Process CurrentProcess = System.Diagnostics.Process.GetCurrentProcess();

        private void Wait4Memory(int Steps, int MSecondsPerStep)
        {
            for (int I = 0; I < Steps; I++)
            {

                long nowMem = CurrentProcess.WorkingSet64;

                if (nowMem * 2 < UsedMemory / 3) return;

                System.Threading.Thread.Sleep(MSecondsPerStep);
            }
        }

        private void InternalImportPage(DCInterop.SuperDoc superdoc, bool Append,
                                            bool lFrontTIFF, bool lFrontEXTJPEG, bool lFrontEXTTIFF, bool lFrontJPEG, bool lRearTIFF, bool lRearEXTJPEG, bool lRearEXTTIFF, bool lRearJPEG, XImportConverter xic,
                                            ref DCInterop.SuperDoc childsd, ref MemoryStream ms, ref byte[] Pdftext, ref PropertyItem pdftextitem,
                                            int i)
        {
            // Decodes frame i; the bitmap is disposed at the end of this method.
            Bitmap b = xic.Image(i);

            // Runs only when both resolutions are at most 1 dpi. The dpi is estimated from the
            // pixel size, based on the aspect ratio times 100 truncated to an integer; unmatched
            // ratios keep 300, and a zero side leaves the ratio at 141.
            if (b.HorizontalResolution <= 1 && b.VerticalResolution <= 1)
            {
                int max = Math.Max(b.Width, b.Height);
                int min = Math.Min(b.Width, b.Height);

                int ratio = 141;
                if (min > 0) ratio = (max * 100) / min;

                int resol = 300;

                switch (ratio)
                {
                    // .. A4
                    case 141:
                        // For 2480×3508: ratio = 350800/2480 = 141, so resol = 3508*300/3508 =
                        // 300. For 1240×1754: ratio 141, so resol = 150.
                        resol = (max * 300) / 3508;
                        break;
                    case 129:
                        resol = (max * 300) / 3300;
                        break;
                    case 164:
                        resol = (max * 300) / 4200;
                        break;
                    case 154:
                        resol = (max * 300) / 2550;
                        break;
                }

                // Very small images can compute 0, which falls back to 300. The doubling loop then
                // lifts any value below 150: 620×877 gives 53, then 106, then 212.
                if (resol == 0) resol = 300;

                while (resol < 150) resol *= 2;

                b.SetResolution(resol, resol);
            }

            // import into a sheet - just take the first.
            if ((superdoc.Level == (int)DCInterop.EDocLevel.crDocument))
            {
                // At document level, Append creates a new child; otherwise the existing child i is
                // overwritten. At sheet level the sheet itself is the target.
                childsd = (Append) ? superdoc.CreateChild() : superdoc.Children[i];
            }
            else
            // import into a document
            {
                childsd = superdoc;
            }

            if (lFrontTIFF)
            {
                try
                {
                    // The property item with id 0x927C is kept as DocText only if DOCText can load
                    // it. A load failure writes a warning and drops the text instead of failing
                    // the import.
                    pdftextitem = GetPropertyItem(b, 0x927C);
                    if (pdftextitem != null)
                    {
                        DOCText doctext = new DOCText();
                        try
                        {
                            doctext.LoadFromBuffer((byte[])pdftextitem.Value);
                            Pdftext = (byte[])pdftextitem.Value;
                        }
                        catch (Exception exx)
                        {
                            String s = exx.Message;
                            System.Diagnostics.Debug.WriteLine("Warning: Skipping the import of existing DocText. " + s);
                            Pdftext = null;
                        }
                        finally
                        {
                            if (doctext != null) doctext.Dispose();
                        }
                    }
                    else
                        Pdftext = null;

                    Bitmap m = null;

                    // Binarizes the frame with Sauvola in Extended mode, otherwise with
                    // SISThreshold.
                    if (m_BinMode == eXBinMode.Extended)
                    {
                        m = sauvolafilter.Apply(b);
                    }
                    else
                    {
                        m = sisThresholdfilter.Apply(b);
                    }


                    // Written with encParms, whose slot holds CCITT4 here, and stored as
                    // FScanImage.
                    ms = new MemoryStream();
                    // save the image as Tiff
                    Ccitt4Tiff.Save(m, ms, this.encinfo, this.encParms);
                    // attach to the superdoc
                    childsd.set_UserProperty("FScanImage", ms.ToArray());

                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        // The size limit is read for the sheet level, whatever childsd.Level is. A
                        // path that is too long is left out, with a debug message.
                        int maxsize = gCtr.Config.DocPropertyMaxSize((int)DCInterop.EDocLevel.crSheet, "FScanPath");
                        if (maxsize < m_OrgPath.Length)
                        {
                            System.Diagnostics.Debug.WriteLine("The path \"" + m_OrgPath + "\" exceeds the size " + maxsize + ". Please increase the size of FScanPath in the document model!");
                        }
                        else
                            childsd.set_UserProperty("FScanPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }

                    m.Dispose();
                    ms.Dispose();

                    // FDocText is written only if the document model defines it for this level and
                    // the embedded text loaded.
                    if (gCtr.Config.DocPropertyExists(childsd.Level, "FDocText")
                        && Pdftext != null)
                    {
                        childsd.set_UserProperty("FDocText", Pdftext);
                    }
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }

            if (lFrontJPEG)
            {
                try
                {
                    Bitmap m = null;

                    // Frames that are not 24bpp RGB are converted to it before JPEG encoding;
                    // others are cloned unchanged.
                    if (b.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    {
                        // Records the process working set just before the clone.
                        UsedMemory = CurrentProcess.WorkingSet64;
                        m = Image.Clone(b, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    }
                    else
                    {
                        UsedMemory = CurrentProcess.WorkingSet64;
                        m = Image.Clone(b);
                    }

                    // Encoded with the current JPEGQuality setting and stored as FJpegImage.
                    ms = new MemoryStream();
                    // save the image as jpeg
                    m.Save(ms, this.encinfojpg, this.encParamsJPG);
                    // attach to the superdoc
                    childsd.set_UserProperty("FJpegImage", ms.ToArray());

                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        // Unlike the other path properties, a path that is too long is truncated,
                        // not skipped: with maxsize 100, a 130-character path stores its first 100
                        // characters.
                        int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, "FJpegPath");
                        childsd.set_UserProperty("FJpegPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }

                    m.Dispose();
                    ms.Dispose();
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }

            // When EXTTIFF is set, EXTJPEG is not used; the validation above already rejects
            // setting both.
            if (lFrontEXTTIFF)
            {

                try
                {
                    Bitmap n = null;
                    n = Image.Clone(b);

                    ms = new MemoryStream();

                    // 1bpp images keep CCITT4; any other pixel format is saved with LZW.
                    if (n.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed)
                    {
                        encParms.Param[0] = encparmCompLZW;
                    }
                    // save the image as Tiff
                    Ccitt4Tiff.Save(n, ms, encinfo, encParms);

                    // Restores CCITT4 so the next scan-image save in this object uses it again.
                    encParms.Param[0] = encparmComp;
                    // attach to the superdoc
                    childsd.set_UserProperty("FExtImage", ms.ToArray());

                    // The path is stored only if it fits FExtPath's maximum size at this level.
                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, "FExtPath");
                        if (maxsize < m_OrgPath.Length)
                        {
                            System.Diagnostics.Debug.WriteLine("The path \"" + m_OrgPath + "\" exceeds the size " + maxsize + ". Please increase the size of FExtPath in the document model!");
                        }
                        else
                            childsd.set_UserProperty("FExtPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }

                    n.Dispose();
                    ms.Dispose();
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }
            else if (lFrontEXTJPEG)
            {
                try
                {
                    Bitmap n = null;

                    // 24bpp RGB and 8bpp indexed frames are encoded as they are; every other
                    // format is converted to 24bpp RGB first. In both cases the work is done on a
                    // clone of the frame.
                    if ((b.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) && (b.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed))
                    {
                        Bitmap o = (Bitmap)b.Clone();
                        n = Image.Clone(o, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                        o.Dispose();
                    }
                    else
                    {
                        Bitmap o = (Bitmap)b.Clone();
                        n = Image.Clone(o);
                        o.Dispose();
                    }


                    ms = new MemoryStream();
                    // save the image as jpeg
                    n.Save(ms, this.encinfojpg, this.encParamsJPG);
                    // attach to the superdoc
                    childsd.set_UserProperty("FExtImage", ms.ToArray());

                    n.Dispose();
                    ms.Dispose();

                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, "FExtPath");
                        if (maxsize < m_OrgPath.Length)
                        {
                            System.Diagnostics.Debug.WriteLine("The path \"" + m_OrgPath + "\" exceeds the size " + maxsize + ". Please increase the size of FExtPath in the document model!");
                        }
                        else
                            childsd.set_UserProperty("FExtPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }
            // Same steps as the front TIFF, except that a DOCText load failure drops the text
            // without a debug message, and the size limit is read for childsd.Level.
            if (lRearTIFF)
            {
                try
                {
                    pdftextitem = GetPropertyItem(b, 0x927C);
                    if (pdftextitem != null)
                    {
                        DOCText doctext = new DOCText();
                        try
                        {
                            doctext.LoadFromBuffer((byte[])pdftextitem.Value);
                            Pdftext = (byte[])pdftextitem.Value;
                        }
                        catch
                        {
                            Pdftext = null;
                        }
                        finally
                        {
                            if (doctext != null) doctext.Dispose();
                        }
                    }
                    else
                        Pdftext = null;

                    Bitmap m = null;

                    // Same filter choice as the front scan image, based on m_BinMode.
                    if (this.m_BinMode == eXBinMode.Extended)
                    {
                        m = sauvolafilter.Apply(b);
                    }
                    else
                    {
                        m = sisThresholdfilter.Apply(b);
                    }

                    ms = new MemoryStream();
                    // save the image as Tiff
                    Ccitt4Tiff.Save(m, ms, this.encinfo, this.encParms);
                    // attach to the superdoc

                    childsd.set_UserProperty("RScanImage", ms.ToArray());

                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, "RScanPath");
                        if (maxsize < m_OrgPath.Length)
                        {
                            System.Diagnostics.Debug.WriteLine("The path \"" + m_OrgPath + "\" exceeds the size " + maxsize + ". Please increase the size of RScanPath in the document model!");
                        }
                        else
                            childsd.set_UserProperty("RScanPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }

                    m.Dispose();
                    ms.Dispose();

                    // RDocText is written only if the model defines it and the embedded text
                    // loaded.
                    if (gCtr.Config.DocPropertyExists(childsd.Level, "RDocText")
                        && Pdftext != null)
                    {
                        childsd.set_UserProperty("RDocText", Pdftext);
                    }
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                };
            }

            // Mirrors the front JPEG branch but clones through a temporary copy and does not
            // record UsedMemory.
            if (lRearJPEG)
            {
                try
                {
                    Bitmap n = null;

                    if (b.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    {
                        Bitmap o = (Bitmap)b.Clone();
                        n = Image.Clone(o, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                        o.Dispose();
                    }
                    else
                    {
                        Bitmap o = (Bitmap)b.Clone();
                        n = Image.Clone(o);
                        o.Dispose();
                    }

                    ms = new MemoryStream();
                    // save the image as jpeg
                    n.Save(ms, this.encinfojpg, this.encParamsJPG);
                    // attach to the superdoc
                    childsd.set_UserProperty("RJpegImage", ms.ToArray());

                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        // A path that is too long is truncated to maxsize, as in the front JPEG
                        // branch.
                        int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, "RJpegPath");
                        childsd.set_UserProperty("RJpegPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }

                    n.Dispose();
                    ms.Dispose();
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }

            // Mirrors the front extended TIFF: LZW for non-1bpp images, then CCITT4 is put back
            // into encParms.
            if (lRearEXTTIFF)
            {
                try
                {
                    Bitmap n = null;
                    n = Image.Clone(b);

                    ms = new MemoryStream();
                    if (n.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed)
                    {
                        encParms.Param[0] = encparmCompLZW;
                    }
                    // save the image as Tiff
                    Ccitt4Tiff.Save(n, ms, encinfo, encParms);

                    encParms.Param[0] = encparmComp;

                    // attach to the superdoc
                    childsd.set_UserProperty("RExtImage", ms.ToArray());

                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, "RExtPath");
                        if (maxsize < m_OrgPath.Length)
                        {
                            System.Diagnostics.Debug.WriteLine("The path \"" + m_OrgPath + "\" exceeds the size " + maxsize + ". Please increase the size of RExtPath in the document model!");
                        }
                        else
                            childsd.set_UserProperty("RExtPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }

                    n.Dispose();
                    ms.Dispose();
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                };
            }
            else if (lRearEXTJPEG)
            {
                try
                {
                    Bitmap n = null;

                    if ((b.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) && (b.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed))
                    {
                        Bitmap o = (Bitmap)b.Clone();
                        n = Image.Clone(o, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                        o.Dispose();
                    }
                    else
                    {
                        Bitmap o = (Bitmap)b.Clone();
                        n = Image.Clone(o);
                        o.Dispose();
                    }

                    ms = new MemoryStream();
                    // save the image as jpeg
                    n.Save(ms, this.encinfojpg, this.encParamsJPG);
                    // attach to the superdoc
                    childsd.set_UserProperty("RExtImage", ms.ToArray());

                    n.Dispose();
                    ms.Dispose();

                    if (!String.IsNullOrEmpty(m_OrgPath))
                    {
                        int maxsize = gCtr.Config.DocPropertyMaxSize(childsd.Level, "RExtPath");
                        if (maxsize < m_OrgPath.Length)
                        {
                            System.Diagnostics.Debug.WriteLine("The path \"" + m_OrgPath + "\" exceeds the size " + maxsize + ". Please increase the size of RExtPath in the document model!");
                        }
                        else
                            childsd.set_UserProperty("RExtPath", m_OrgPath.Substring(0, Math.Min(m_OrgPath.Length, maxsize)));
                    }
                }
                catch (System.Exception ex)
                {
                    String s = ex.Message;
                    throw;
                }
            }

            // Releases the target reference (the caller's superdoc at sheet level) and the frame
            // bitmap, then forces a full garbage collection after each page.
            childsd.Dispose();
            b.Dispose();
            System.GC.Collect();
        }


        /// <summary>
        /// Linear search over the bitmap's property items; returns the first item with the given
        /// id, or null.
        /// </summary>
        private PropertyItem GetPropertyItem(Bitmap bm, Int32 pid)
        {
            foreach (PropertyItem pi in bm.PropertyItems)
            {
                if (pi.Id == pid)
                {
                    return pi;
                }
            }
            return null;
        }

        /// <summary>
        /// Disposes the object
        /// </summary>
        [ComVisible(false)]
        public void Dispose()
        {
            // After this call, every property with a disposed check and every ImportPages overload
            // throws ObjectDisposedException.
            try
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }
            catch (System.Exception ex)
            {
                String s = ex.Message;
                throw;
            };
        }

        /// <summary>
        /// Disposes the object
        /// </summary>
        /// <param name="disposing">Indicates whether resources have to be deallocated explicitly or implicitly</param>
        private void Dispose(bool disposing)
        {
            try
            {
                // Safe to call more than once: only the first call changes state, and it only sets
                // the flag; no members are released here.
                if (!this.disposed)
                {
                    if (disposing)
                    {
                        // Dispose all resources held by our managed members
                    }
                    disposed = true;
                }
            }
            catch (System.Exception ex)
            {
                String s = ex.Message;
                throw;
            };
        }

        /// <summary>
        /// Off by default; passed to XImportConverter on each decode.
        /// </summary>
        private Boolean m_extracttext = false;

        /// <summary>
        /// Simple by default, which selects SISThreshold.
        /// </summary>
        private eXBinMode m_BinMode = eXBinMode.Simple;

        /// <summary>
        /// Starts as an empty string and is null after any file-path import; IsNullOrEmpty treats
        /// both as "no path".
        /// </summary>
        private String m_OrgPath = "";

        /// <summary>
        /// Off by default; passed to XImportConverter along with the work path.
        /// </summary>
        private bool _VariablePDFFormat = false;
    }
}
