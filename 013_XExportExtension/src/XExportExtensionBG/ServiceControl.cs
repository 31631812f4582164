/*
 * Runs as a background server object, reached over .NET remoting, that builds PDF, multipage TIFF
 * or XPS output files from page images. The images come either through ICallbackInterface or as
 * raw buffers and files. The public Add methods check the superdoc, take the front or rear image
 * from a blob or a file path, and may rotate it. They then call ManagePDFDocument,
 * ManageIMGDocument or ManageXPSDocument to open or switch the output named by Fullpath, and
 * DoAdd, DoIAdd or DoXAdd resample the image and write one page. The PDF and XPS paths share
 * m_odocument and m_documentname, the TIFF path uses the otc writer, and each output is finished
 * by Close, IClose, XClose or Dispose. A watchdog timer signals Mainservice.Processend once the
 * client process given to SetServerPID is gone.
 */
namespace XExportExtensionBG {
    /// <summary>
    /// Xoutex Extension Background application.  
    /// </summary>
    public class ServiceControl : System.MarshalByRefObject, XExportExtension.IXExportInterface, System.IDisposable {

        #region Private Member variables
        /// <summary>
        /// Set by Dispose(bool) so that a second Dispose call does nothing; AddXPage also checks it
        /// and throws ObjectDisposedException once it is set.
        /// </summary>
        private bool                        disposed;
        /// <summary>
        /// Process id of the client the watchdog watches. It is static, so every instance shares
        /// it. -1 means no id has been set: Connected then reports false, and the next watchdog
        /// tick signals shutdown.
        /// </summary>
        private static int                  m_pid = -1;
        /// <summary>
        /// Watchdog timer started in the constructor. It first fires after 10 s and then every 10
        /// s; WDTimerCallBack pauses it on each tick and re-arms it only while the client process
        /// still exists.
        /// </summary>
        private System.Threading.Timer      WDTimer;

        /// <summary>
        /// Helper used for encoder lookup, image decoding through ImageCheck, temp-file cleanup and
        /// the debug mask; the constructor creates it before anything else needs it.
        /// </summary>
        private XExportExtension.XExportExtensionCommon         XCommon;
        /// <summary>
        /// GDI+ TIFF codec; DoXAdd uses it to re-encode 1bpp pages with CCITT group 4. encinfojpg
        /// is the JPEG codec DoXAdd uses for every other pixel format.
        /// </summary>
        private System.Drawing.Imaging.ImageCodecInfo           encinfo;
        private System.Drawing.Imaging.ImageCodecInfo           encinfojpg;
        private System.Drawing.Imaging.Encoder                  saveenc;
        private System.Drawing.Imaging.Encoder                  compenc;
        private System.Drawing.Imaging.Encoder                  qualenc;
        /// <summary>
        /// Parameter set with one entry, encparmComp (CCITT group 4 compression), passed with
        /// encinfo whenever DoXAdd saves a binary page as TIFF.
        /// </summary>
        private System.Drawing.Imaging.EncoderParameters        encParms;
        /// <summary>
        /// Parameter set with one entry, the current JPEG quality. The JPEGQuality setter replaces
        /// that entry in place, so later JPEG saves in DoXAdd pick up the new value.
        /// </summary>
        private System.Drawing.Imaging.EncoderParameters        encParamsJPG;
        private System.Drawing.Imaging.EncoderParameter         encParmMulti;
        private System.Drawing.Imaging.EncoderParameter         encParmPage;
        private System.Drawing.Imaging.EncoderParameter         encParmFlash;
        private System.Drawing.Imaging.EncoderParameter         encparmComp;
        private System.Drawing.Imaging.EncoderParameter         encparmCompLZW;
        private System.Drawing.Imaging.EncoderParameter         encparmJPEGQual;

        /// <summary>
        /// Read only when a new PDF is created in normal mode. PDF/A creation turns JPEG 2000 and
        /// JBIG2 off regardless of these two flags.
        /// </summary>
        private bool                m_usejpeg2000;
        private bool                m_usejbig2;
        /// <summary>
        /// Which stored image property the page methods read first. Front and rear types are told
        /// apart only by comparing with EImageToUse.RScanImage: values below it are front, values
        /// at or above it are rear.
        /// </summary>
        private EImageToUse         m_imagetype;
        /// <summary>
        /// PDF/A mode flag. It is read when a PDF document is created, and on every page for font
        /// embedding and paragraph tagging. The PDFA setter refuses to change it while a document
        /// is open.
        /// </summary>
        private bool                m_PDFA;
        /// <summary>
        /// Lock that keeps a second watchdog callback from running while another is still checking
        /// the client process.
        /// </summary>
        private object              WDTimerLock = new object();
        private bool                m_exportdeleted;
        private bool                m_exportattachments;
        private bool                m_IncludeRearPages;
        private bool                m_linearize;
        /// <summary>
        /// JPEG quality in the range 0 to 100. The default of 75 is also the value the constructor
        /// places in encparmJPEGQual.
        /// </summary>
        private int                 m_jpegqual = 75;
        /// <summary>
        /// Holds the last value given to Compression, even a value that matches no case in the
        /// setter.
        /// </summary>
        private ECompressionType    m_Compression;
        private bool                m_Searchable = true;
        /// <summary>
        /// JPEG 2000 quality, passed to new normal-mode PDFs when UseJPEG2000 is on. The setter
        /// only accepts values above zero.
        /// </summary>
        private int                 m_jpeg2000quality = 128;
        private bool                m_DoRotation = true;
        #endregion Private Member variables

        #region Additional PDF/A member variables
        /// <summary>
        /// Target output resolution. Any value other than -1 makes DoAdd, DoIAdd and DoXAdd
        /// resample pages whose horizontal resolution differs from it. The setter allows -1 or 51
        /// to 400.
        /// </summary>
        private int                 m_resultDPI = -1; // -1 for don't change res
        /// <summary>
        /// PDF/A conformance letter, "A" or "B". "A" also turns on tagged output and wraps each
        /// page's content in a paragraph.
        /// </summary>
        private string              m_PDFALevel = "A";
        /// <summary>
        /// When true, each page or document superdoc is released through DisposeSuperDoc once it
        /// has been handled or skipped, including on most early-return and error paths.
        /// </summary>
        private bool                m_disposesheets = true;
        #endregion

        #region Additional XPS member variables
        /// <summary>
        /// TIFF writer, held as object and cast to PdfSharp.TiffClass wherever it is used. It is
        /// created once in the constructor and reused across every TIFF output file.
        /// </summary>
        private object              otc;
        /// <summary>
        /// The open output document, either a PdfSharp PdfDocument or an XpsDoc; null means neither
        /// is open. The PDF and XPS paths each cast it to their own type, so only one kind of
        /// document may be open at a time.
        /// </summary>
        private object              m_odocument;
        #endregion

        #region Additional Debugging variables
        /// <summary>
        /// Debug mask, copied to XCommon by the DebugMask setter. The value -1 makes DoAdd and
        /// DoXAdd draw a visible test string instead of recognition text.
        /// </summary>
        private int                 gdebug;
        /// <summary>
        /// Path of the output file being written. The PDF, TIFF and XPS paths all share it. An
        /// empty string means none is open, and passing a different name to a Manage method
        /// switches files.
        /// </summary>
        private string              m_documentname = "";
        #endregion

        #region Metadata support
        /// <summary>
        /// Classifier prefix passed to GetRecoResult when the searchable text layer is built in
        /// DoAdd and DoXAdd.
        /// </summary>
        private string              mClassifierPrefix = "ContextEngine_";
        /// <summary>
        /// XMP packet template for PDF/A output. ManagePDFDocument replaces its tokens DateDate,
        /// versionversion, uidd:uidd and __AB__ with real values and wraps the result in xpacket
        /// processing instructions.
        /// </summary>
        private string              m_metadata = "" 
        + "<x:xmpmeta xmlns:x=\"adobe:ns:meta/\" x:xmptk=\"Adobe XMP Core 4.0-c316 44.253921, Sun Oct 01 2006 17:14:39\">\r\n"
        + "<rdf:RDF xmlns:rdf=\"http://www.w3.org/1999/02/22-rdf-syntax-ns#\">\r\n"
        + "<rdf:Description rdf:about=\"\"\r\n"
        + "xmlns:xap=\"http://ns.adobe.com/xap/1.0/\">\r\n"
        + "<xap:ModifyDate>DateDate</xap:ModifyDate>\r\n"
        + "<xap:CreateDate>DateDate</xap:CreateDate>\r\n"
        + "<xap:MetadataDate>DateDate</xap:MetadataDate>\r\n"
        + "<xap:CreatorTool>EvvaTro</xap:CreatorTool>\r\n"
        + "</rdf:Description>\r\n"
        + "<rdf:Description rdf:about=\"\"\r\n"
        + "xmlns:dc=\"http://purl.org/dc/elements/1.1/\">\r\n"
        + "<dc:format>application/pdf</dc:format>\r\n"
        + "</rdf:Description>\r\n"
        + "<rdf:Description rdf:about=\"\"\r\n"
        + "xmlns:xapMM=\"http://ns.adobe.com/xap/1.0/mm/\">\r\n"
        + "<xapMM:DocumentID>uidd:uidd</xapMM:DocumentID>\r\n"
        + "<xapMM:History>\r\n"
        + "<rdf:Seq>\r\n"
        + "<rdf:li>\r\n"
        + "<rdf:Description rdf:about=\"\" xmlns:stEvt=\"http://ns.adobe.com/xap/1.0/sType/ResourceEvent#\">\r\n"
        + "<stEvt:action>created</stEvt:action>\r\n"
        + "<stEvt:softwareAgent>EvvaTro</stEvt:softwareAgent>\r\n"
        + "<stEvt:parameters>XMP by EvvaTro XExportextension</stEvt:parameters>\r\n"
        + "<stEvt:when>DateDate</stEvt:when>\r\n"
        + "</rdf:Description>\r\n"
        + "</rdf:li>\r\n"
        + "</rdf:Seq>\r\n"
        + "</xapMM:History>\r\n"
        + "</rdf:Description>\r\n"
        + "<rdf:Description rdf:about=\"\"\r\n"
        + "xmlns:pdfaid=\"http://www.aiim.org/pdfa/ns/id/\">\r\n"
        + "<pdfaid:part>1</pdfaid:part>\r\n"
        + "<pdfaid:conformance>__AB__</pdfaid:conformance>\r\n"
        + "</rdf:Description>\r\n"
        + "<rdf:Description xmlns:pdf=\"http://ns.adobe.com/pdf/1.3/\" rdf:about=\"\">\r\n"
        + "<pdf:Producer>EvvaTro versionversion</pdf:Producer>\r\n"
        + "</rdf:Description>\r\n"
        + "</rdf:RDF>\r\n"
        + "</x:xmpmeta>\r\n";
        #endregion Metadata

        /// <summary>
        /// Initialization routines for the extension
        /// </summary>
        public ServiceControl() {
            // Must come first, because the encoder lookups below call into XCommon.
            XCommon = new XExportExtension.XExportExtensionCommon();
            // The first watchdog tick comes 10 s after construction. If no client PID has been set
            // by then, m_pid is still -1 and that tick signals shutdown.
            WDTimer = new System.Threading.Timer(new System.Threading.TimerCallback(WDTimerCallBack), null, 10000, 10000);

            // Encoder parameters for the Tiff writer
            encinfo = XCommon.GetEncoderClsid("image/tiff");
            encinfojpg = XCommon.GetEncoderClsid("image/jpeg");
            saveenc = System.Drawing.Imaging.Encoder.SaveFlag;
            compenc = System.Drawing.Imaging.Encoder.Compression;
            qualenc = System.Drawing.Imaging.Encoder.Quality;

            // Each parameter set holds exactly one parameter, filled in slot 0 further down.
            encParms = new System.Drawing.Imaging.EncoderParameters(1);
            encParamsJPG = new System.Drawing.Imaging.EncoderParameters(1);
            encParmMulti = new System.Drawing.Imaging.EncoderParameter(saveenc, (long)System.Drawing.Imaging.EncoderValue.MultiFrame);
            encParmPage = new System.Drawing.Imaging.EncoderParameter(saveenc, (long)System.Drawing.Imaging.EncoderValue.FrameDimensionPage);
            encParmFlash = new System.Drawing.Imaging.EncoderParameter(saveenc, (long)System.Drawing.Imaging.EncoderValue.Flush);
            encparmComp = new System.Drawing.Imaging.EncoderParameter(compenc, (long)System.Drawing.Imaging.EncoderValue.CompressionCCITT4);
            encparmCompLZW = new System.Drawing.Imaging.EncoderParameter(compenc, (long)System.Drawing.Imaging.EncoderValue.CompressionLZW);
            // Uses the field default of 75, because field initialisers run before the constructor
            // body.
            encparmJPEGQual = new System.Drawing.Imaging.EncoderParameter(qualenc, m_jpegqual);

            encParms.Param[0] = encparmComp;
            encParamsJPG.Param[0] = encparmJPEGQual;

            // The TIFF writer must exist before the JPEGQuality and Compression setters or any Add
            // method run, since they all cast otc directly.
            NewTiffClass();
        }

        /// <summary>
        /// Create the Tiff writer used for the image output
        /// </summary>
        private void NewTiffClass() {
            otc = new PdfSharp.TiffClass();
        }

        /// <summary>
        /// True once a client PID has been set through SetServerPID. It is static, so it reflects
        /// the last PID set by any instance.
        /// </summary>
        internal static bool Connected { get { return (m_pid != -1) ? true : false; } }

        /// <summary>
        /// The LinkDemand for Infrastructure permission limits direct callers of this override to
        /// code granted that permission. Returning null gives the remoted object an unlimited
        /// lease, so the remoting runtime never disconnects it while idle.
        /// </summary>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.Infrastructure)]
        public override object InitializeLifetimeService() {
            // http://msdn.microsoft.com/en-us/library/ms973857.aspx

            //Let the lease for this lease instance live forever
            //i.e., Return null from this method
            return null;
        }

        /// <summary>
        /// Watchdog tick. It stops the timer, checks whether the process in m_pid still exists, and
        /// then either signals Mainservice.Processend (leaving the timer stopped) or re-arms it for
        /// another 10 s.
        /// </summary>
        private void WDTimerCallBack(object stateinfo) {
            //Stop timer until we are ready
            WDTimer.Change(-1, -1);
            //If already running, do not try to launch a new one
            if (System.Threading.Monitor.TryEnter(WDTimerLock)) {
                // If another tick already holds the lock, this one returns at once with the timer
                // still stopped; the tick that holds the lock re-arms it.
                try {
                    System.Diagnostics.Process clientproc = null;
                    //Try to get the process we are supposed to watch
                    if (m_pid != -1) {
                        // GetProcessById throws when no running process has that id. The catch
                        // turns that into null, so an exited client is treated the same as one
                        // never set.
                        try { clientproc = System.Diagnostics.Process.GetProcessById(m_pid); } catch { clientproc = null; }
                    }
                    //if process is gone we are on our own
                    if (clientproc == null) {
                        // Reached when no PID was ever set or the watched process has exited. The
                        // timer is not re-armed, so this signal is sent once.
                        Mainservice.Processend.Set();
                    } else {
                        //Process still there, re-enable timer
                        WDTimer.Change(10000, 10000);
                    }
                } finally {
                    System.Threading.Monitor.Exit(WDTimerLock);
                }

            }
        }


        /// <summary>
        /// Stores the client process id for the watchdog. Because m_pid is static, the value also
        /// applies to every other instance.
        /// </summary>
        public void SetServerPID(int pid) {
            m_pid = pid;
        }

        /// <summary>
        /// Signals the same Mainservice.Processend event the watchdog uses, so an explicit exit and
        /// a lost client end the service the same way.
        /// </summary>
        public void ExitApplication() {
            Mainservice.Processend.Set();
        }


        #region Properties
        /// <summary>
        /// Get or set the dethreshold for the generated JPEG
        /// </summary>
        public int JPEGQuality {
            get { return m_jpegqual; }
            set {
                try {
                    // Accepts 0 through 100 inclusive. A value such as 101 or -1 throws before any
                    // encoder state is touched.
                    if (value >= 0 && value <= 100) {
                        m_jpegqual = value;
                    } else {
                        throw new System.ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality");
                    }
                    // The old quality parameter is disposed and a new one goes into slot 0 of
                    // encParamsJPG, so DoXAdd's next JPEG save uses the new value. PDF and XPS
                    // documents read m_jpegqual only when they are created, so a document already
                    // open keeps its old quality.
                    encparmJPEGQual.Dispose();
                    encparmJPEGQual = new System.Drawing.Imaging.EncoderParameter(qualenc, m_jpegqual);
                    encParamsJPG.Param[0] = encparmJPEGQual;
                    ((PdfSharp.TiffClass)otc).JPEGQuality = m_jpegqual;
                }
                catch {
                    throw;
                }
            }
        }

        /// <summary>
        /// Get or set ClassifierPrefix that is used to identify Commit Ocr Results
        /// </summary>
        public string ClassifierPrefix {
            get { return mClassifierPrefix; }
            set { 
                mClassifierPrefix = value; 
            }
        }

        /// <summary>
        /// Get or Set the ImageToUse property.
        /// </summary>
        public int ImageToUse {
            get { return (int)m_imagetype; }
            // The int is cast to EImageToUse without a range check. A value matching no case in
            // the page methods leaves them with no blob and an empty path, so no image is found.
            set { m_imagetype = (EImageToUse)value; }
        }
        /// <summary>
        /// Get or Set the ResultDPI property.
        /// </summary>
        public int ResultDPI {
            get { return m_resultDPI; }
            set {
                // Valid values are -1 (keep the source resolution) and 51 through 400. For
                // example, 50 and 401 throw, while 51 and 400 are stored.
                if (value > 400 || (value <= 50 && value != -1)) throw new System.ApplicationException("Illegal value " + value.ToString() + " for ResultDPI");
                m_resultDPI = value; 
            }
        }
        /// <summary>
        /// Get or Set the UseJPEG2000.
        /// </summary>
        public bool UseJPEG2000 {
            get { return m_usejpeg2000; }
            set { m_usejpeg2000 = value; }
        }
        /// <summary>
        /// Get or Set the UseJBIG2.
        /// </summary>
        public bool UseJBIG2 {
            get { return m_usejbig2; }
            set { m_usejbig2 = value; }
        }
        /// <summary>
        /// Get or Set the MakeSearchable.
        /// </summary>
        public bool MakeSearchable {
            get { return m_Searchable; }
            set { m_Searchable = value; }
        }
        /// <summary>
        /// Get or Set the DoRotation property.
        /// </summary>
        public bool DoRotation {
            get { return m_DoRotation; }
            set { m_DoRotation = value; }
        }
        /// <summary>
        /// Get or Set the DebugMask property.
        /// </summary>
        public int DebugMask {
            get { return gdebug; }
            set {
                gdebug = value;
                // Forwarded so that XCommon's own debug output follows the same mask.
                XCommon.DebugMask = value;
            }
        }
        /// <summary>
        /// Get or Set the PDFA.
        /// </summary>
        public bool PDFA {
            get { return m_PDFA; }
            set {
                // Changing the mode is refused while any PDF or XPS document is open, because the
                // mode shapes a document only when it is created. Setting the value it already has
                // is always allowed.
                if (m_PDFA != value && m_odocument != null) throw new System.ApplicationException("Unable to change PDF type on an open Document");
                m_PDFA = value;
            }
        }

        /// <summary>
        /// Get or Set the PDFALevel.
        /// </summary>
        public string PDFALevel {
            get { return m_PDFALevel; }
            set {
                // The open-document check comes before the letter check. A bad letter always
                // differs from the current "A" or "B", so while a document is open it is reported
                // as the open-document error.
                if (m_PDFALevel != value && m_odocument != null) throw new System.ApplicationException("Unable to change PDF Conformance on an open Document");
                if (value != "A" && value != "B") throw new System.ApplicationException("Conformance Level must be A or B");
                m_PDFALevel = value;
            }
        }
        /// <summary>
        /// Get or Set the ExportDeleted property.
        /// </summary>
        public bool ExportDeleted {
            get { return m_exportdeleted; }
            set { m_exportdeleted = value; }
        }
        /// <summary>
        /// Get or Set the ExportAttachments property.
        /// </summary>
        public bool ExportAttachments {
            get { return m_exportattachments; }
            set { m_exportattachments = value; }
        }
        /// <summary>
        /// Get or Set the IncludeRearPages.
        /// </summary>
        public bool IncludeRearPages {
            get { return m_IncludeRearPages; }
            set { m_IncludeRearPages = value; }
        }
        /// <summary>
        /// Get or Set the Linearize.
        /// </summary>
        public bool Linearize {
            get { return m_linearize; }
            set { m_linearize = value; }
        }

        /// <summary>
        /// Get or Set the DisposeSheets for thin clients.
        /// </summary>
        public bool DisposeSheets {
            get { return m_disposesheets; }
            set { m_disposesheets = value; }
        }

		
        /// <summary>
        /// Get or Set the JPEG2000Quality.
        /// </summary>
        public int JPEG2000Quality {
            get { return m_jpeg2000quality; }
            set {
                // Zero and negative values throw; the setter sets no upper bound.
                if (value > 0) {
                    m_jpeg2000quality = value;
                } else {
                    throw new System.ApplicationException("Illegal value for JPEG2000Quality");
                }
            }
        }
        /// <summary>
        /// Get or Set the Compression
        /// </summary>
        public int Compression {
            get { return (int)m_Compression; }
            set {

                // The TIFF writer is updated at once, so the new compression applies to the next
                // page DoIAdd writes.
                PdfSharp.TiffClass ltc;
                ltc = ((PdfSharp.TiffClass)otc);

                m_Compression = (ECompressionType)value;
                switch (m_Compression) {
                    case ECompressionType.DEFAULT:
                    ltc.Compression = PdfSharp.TiffClass.CompressionType.Default;
                    break;
                    case ECompressionType.G3:
                        ltc.Compression = PdfSharp.TiffClass.CompressionType.G3;
                        break;
                    case ECompressionType.G4:
                        ltc.Compression = PdfSharp.TiffClass.CompressionType.G4;
                        break;
                    case ECompressionType.JPEG:
                        ltc.Compression = PdfSharp.TiffClass.CompressionType.Jpeg;
                        break;
                    case ECompressionType.LZW:
                        ltc.Compression = PdfSharp.TiffClass.CompressionType.LZW;
                        break;
                    case ECompressionType.NONE:
                        ltc.Compression = PdfSharp.TiffClass.CompressionType.None;
                        break;
                    case ECompressionType.ZIP:
                        ltc.Compression = PdfSharp.TiffClass.CompressionType.Zip;
                        break;
                    // A value outside the listed cases is still stored, so the getter returns it,
                    // but the TIFF writer keeps its previous compression.
                    default:
                        //* Do nothing, leave image as it is
                        break;
                }
                
            }

        }
        #endregion
        #region Public Methods
        /// <summary>
        /// Main method to add Document pages as stack of image sheets to the result file
        /// </summary>
        /// <param name="Fullpath">The absolute name for the output file</param>
        /// <param name="callback">The Jalnevo Interface for the Document.</param>
        public void AddPages(string Fullpath, XExportExtension.ICallbackInterface callback) {
            try {
                // Only a document-level superdoc (level 1) is accepted here; single pages go
                // through AddPage directly.
                if (callback.SuperDocLevel() != 1) {
                    throw new System.ArgumentException("Not a Document superdoc");
                }
                // A deleted document is skipped silently unless ExportDeleted is on. Nothing is
                // opened, and the superdoc is not disposed on this path.
                if (callback.SuperDocIsDeleted() && !m_exportdeleted) {
                    return;
                }
                // NextChildSuperDoc moves the callback to each child in turn. AddPage receives the
                // same callback and must then see a level 0 page, or it throws.
                while (callback.NextChildSuperDoc()) {
                    AddPage(Fullpath, callback);
                }
                // Releases the document superdoc after all its pages. If a page throws, this line
                // is skipped and the exception propagates to the caller.
                if (m_disposesheets) callback.DisposeSuperDoc();
            } catch  {
                throw;
            }
        }

        /// <summary>
        /// Main method to add Document pages as stack of image sheets to a in-memory TIFF result file
        /// </summary>
        /// <param name="Fullpath">The absolute name for the output file</param>
        /// <param name="callback">The Jalnevo Interface for the Document.</param>
        public void AddIPages(string Fullpath, XExportExtension.ICallbackInterface callback) {
            // Same document walk as AddPages, with each page routed to AddIPage for TIFF output.
            try {
                if (callback.SuperDocLevel() != 1) {
                    throw new System.ArgumentException("Not a Document superdoc");
                }
                if (callback.SuperDocIsDeleted() && !m_exportdeleted) {
                    return;
                }
                while (callback.NextChildSuperDoc()) {
                    AddIPage(Fullpath, callback);
                }
                if (m_disposesheets) callback.DisposeSuperDoc();
            } catch {
                throw;
            }
        }
        /// <summary>
        /// Main function to add Document pages as in-memory XPS stack of image sheets to the result file
        /// </summary>
        /// <param name="Fullpath">The absolute name for the output file</param>
        /// <param name="callback">The Jalnevo Interface for the Document.</param>
        public void AddXPages(string Fullpath, XExportExtension.ICallbackInterface callback) {
            // Same document walk as AddPages, with each page routed to AddXPage for XPS output.
            try {
                if (callback.SuperDocLevel() != 1) {
                    throw new System.ArgumentException("Not a Document superdoc");
                }
                if (callback.SuperDocIsDeleted() && !m_exportdeleted) {
                    return;
                }
                while (callback.NextChildSuperDoc()) {
                    AddXPage(Fullpath, callback);
                }
                if (m_disposesheets) callback.DisposeSuperDoc();
            } catch {
                throw;
            }
        }



        /// <summary>
        /// Main method to add a Page superdoc image to the resulting PDF file.
        /// </summary>
        /// <param name="Fullpath">The absolute name of the PDF output file</param>
        /// <param name="callback">Jalnevo Interface for the PAGE</param>
        public void AddPage(string Fullpath, XExportExtension.ICallbackInterface callback) {

            // Set during rotation from IsGrayscale, and later used to choose the conversion
            // applied to the rotated bitmap.
            bool destroyimg = false;
            System.Drawing.Bitmap imgsrc = null;
            // Works on a local copy, so switching to the rear image type for the second pass does
            // not change m_imagetype for later pages.
            EImageToUse SetImagetype = m_imagetype;
            try {
                // Each rejection or skip below first disposes the superdoc when DisposeSheets is
                // on, so the sheet is released however the method leaves early.
                if (callback.SuperDocLevel() != 0) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    throw new System.ArgumentException("Not a Page superdoc");
                }
                if (callback.SuperDocIsDeleted() && !m_exportdeleted) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    return;
                }
                // Attachment pages are skipped unless ExportAttachments is on.
                if (callback.SuperDocIsAttachment() && !m_exportattachments) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    return;
                }

                // Logs the starting image type through the callback's debug channel before the
                // output file is touched.
                callback.log_debug2("AddPage", "starting. ImageType = " + SetImagetype.ToString());
                //Start or Switch pdf output file
                ManagePDFDocument(Fullpath);

                while (true) {  // May be executed twice if the document should have the back page also
                    //Define a 'cache' named image from preprocessed image
                    //or from user defined named image either from a blob (SQL) 
                    //or from a (absolute) filename (file based database)
                    byte[] OriImage = null;
                    // progid is the file-path fallback. The processed image types have no path, so
                    // for them only the blob can supply an image.
                    string progid = "";
                    // Maps the image type to a pair of superdoc properties: a blob holding the
                    // image bytes and a path to the image file. DEFAULT reads the same properties
                    // as FScanImage.
                    switch (SetImagetype) {
                        case EImageToUse.FScanImage:
                        case EImageToUse.DEFAULT:
                            OriImage = callback.SuperDocGetBlobProperty("FScanImage");
                            progid = callback.SuperDocGetStringProperty("FScanPath");
                            break;
                        case EImageToUse.FJpegImage:
                            OriImage = callback.SuperDocGetBlobProperty("FJpegImage");
                            progid = callback.SuperDocGetStringProperty("FJpegPath");
                            break;
                        case EImageToUse.FExtImage:
                            OriImage = callback.SuperDocGetBlobProperty("FExtImage");
                            progid = callback.SuperDocGetStringProperty("FExtPath");
                            break;
                        case EImageToUse.FProcImage:
                            OriImage = callback.SuperDocGetBlobProperty("FProcImage");
                            progid = "";
                            break;

                        case EImageToUse.RScanImage:
                            OriImage = callback.SuperDocGetBlobProperty("RScanImage");
                            progid = callback.SuperDocGetStringProperty("RScanPath");
                            break;
                        case EImageToUse.RJpegImage:
                            OriImage = callback.SuperDocGetBlobProperty("RJpegImage");
                            progid = callback.SuperDocGetStringProperty("RJpegPath");
                            break;
                        case EImageToUse.RExtImage:
                            OriImage = callback.SuperDocGetBlobProperty("RExtImage");
                            progid = callback.SuperDocGetStringProperty("RExtPath");
                            break;
                        case EImageToUse.RProcImage:
                            OriImage = callback.SuperDocGetBlobProperty("RProcImage");
                            progid = "";
                            break;
                    }

                    // A stored blob takes priority over the file path. ImageCheck decodes the
                    // bytes into imgsrc and returns false for a format it does not recognise.
                    if (OriImage != null) {
                        if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                            throw new System.ApplicationException("Unknown ImageFormat");
                        }
                    } else {
                        //Image cache is NULL we retrieve the original from its filepath */
                        if (System.IO.File.Exists(progid)) {
                            // The whole file is read into memory, so ImageCheck works on bytes
                            // from either source.
                            System.IO.BinaryReader br = new System.IO.BinaryReader(new System.IO.FileStream(progid, System.IO.FileMode.Open, System.IO.FileAccess.Read));
                            OriImage = new byte[br.BaseStream.Length];
                            br.Read(OriImage, 0, (int)br.BaseStream.Length);
                            br.Close();
                            if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                                throw new System.ApplicationException("Unknown ImageFormat");
                            }
                        } else {
                            //If we got nothing and it is a backpage it is no problem */
                            if (SetImagetype >= EImageToUse.RScanImage) {
                                if (m_disposesheets) callback.DisposeSuperDoc();
                                return;
                            }
                            if (m_disposesheets) callback.DisposeSuperDoc();
                            throw new System.ApplicationException("Unable to read Image from file '" + progid + "'");
                        }
                    }

                    double rotation;

                    // Any exception while fetching the rotation or while rotating is caught just
                    // below, and the page is still added.
                    try {
                        // The rotation is requested for the side being processed: "F" for front
                        // types and "R" for rear ones.
                        rotation = callback.SuperDocSheetRotation((SetImagetype < EImageToUse.RScanImage ? "F" : "R"));
                        // Rotation runs only when DoRotation is on and the angle is non-zero. The
                        // filter is given 360 minus the angle, so 90 becomes 270.
                        if (DoRotation && rotation != 0) {
                            System.Drawing.Imaging.PixelFormat Prevpixformat = imgsrc.PixelFormat;
                            destroyimg = !XExportExtension.Image.IsGrayscale(imgsrc);

                            // A 1bpp bitmap is widened to gray first, and anything that is then
                            // neither 24bpp RGB nor 8bpp indexed becomes 24bpp RGB, so Rotate
                            // receives only those two formats. Each copy takes over the old
                            // resolution, because page size is later derived from pixels divided
                            // by DPI.
                            if (imgsrc.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                System.Drawing.Bitmap img1 = XExportExtension.Image.BinaryToGray(imgsrc);
                                img1.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                                imgsrc.Dispose();
                                imgsrc = img1;
                            }
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb &&
                                imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                System.Drawing.Bitmap img1 = XExportExtension.Image.Clone(imgsrc, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                                img1.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                                imgsrc.Dispose();
                                imgsrc = img1;
                            }
                            XExportExtension.IFilter filter = new XExportExtension.Rotate((float)(360 - rotation), XExportExtension.InterpolationMethod.Bilinear);
                            // The filter output is cloned, and the clone is stamped with the
                            // source resolution.
                            System.Drawing.Bitmap img2 = (System.Drawing.Bitmap)filter.Apply(imgsrc).Clone();
                            img2.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                            imgsrc.Dispose();
                            // Prevpixformat holds the format from before widening, so a binary
                            // source is thresholded back to 1bpp with SISThresholdB. Other sources
                            // go through GrayscaleRMY when destroyimg is set, or are cloned as
                            // they are.
                            if (Prevpixformat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                imgsrc = bin.Apply(img2);
                                imgsrc.SetResolution(img2.HorizontalResolution, img2.VerticalResolution);
                            } else if (destroyimg) {
                                XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                imgsrc = filter1.Apply(img2);
                            } else {
                                imgsrc = XExportExtension.Image.Clone(img2);
                            }
                            img2.Dispose();
                        }
                    } catch {
                        //No problem if there is no rotation to process */
                    }
                    // The prefix passed to DoAdd selects which side's recognition results form the
                    // text layer.
                    if(SetImagetype < EImageToUse.RScanImage) {
                        DoAdd(imgsrc, callback, "F");
                    } else {
                        DoAdd(imgsrc, callback, "R");
                    }
                    // The loop ends after a rear pass, or after the front pass when
                    // IncludeRearPages is off. Otherwise the type switches to its rear counterpart
                    // and the loop runs once more.
                    if (SetImagetype >= EImageToUse.RScanImage || !m_IncludeRearPages) {
                        if (m_disposesheets) callback.DisposeSuperDoc();
                        break;
                    }

                    // Each front type maps to the matching rear type. Rear types never reach this
                    // switch, because rear passes break out above.
                    switch (SetImagetype) {
                        case EImageToUse.DEFAULT:
                        case EImageToUse.FScanImage:
                            SetImagetype = EImageToUse.RScanImage;
                            break;
                        case EImageToUse.FJpegImage:
                            SetImagetype = EImageToUse.RJpegImage;
                            break;
                        case EImageToUse.FExtImage:
                            SetImagetype = EImageToUse.RExtImage;
                            break;
                        case EImageToUse.FProcImage:
                            SetImagetype = EImageToUse.RProcImage;
                            break;
                    }
                }

            } catch {
                throw ;
            }
        }

        /// <summary>
        /// Main function to add a Page superdoc image to the resulting non-PDF tiff file.
        /// </summary>
        /// <param name="Fullpath">The absolute name of the output image file</param>
        /// <param name="callback">Jalnevo Interface for the PAGE</param>
        public void AddIPage(string Fullpath, XExportExtension.ICallbackInterface callback) {
            // Same page flow as AddPage, but output goes to the TIFF writer through
            // ManageIMGDocument and DoIAdd. imgsrc is disposed after each side, and XCommon's temp
            // files are always deleted on the way out.
            bool destroyimg = false;
            System.Drawing.Bitmap imgsrc = null;
            EImageToUse SetImagetype = m_imagetype;
            try {
                if (callback.SuperDocLevel() != 0) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    throw new System.ArgumentException("Not a Page superdoc");
                }
                if (callback.SuperDocIsDeleted() && !m_exportdeleted) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    return;
                }
                if (callback.SuperDocIsAttachment() && !m_exportattachments) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    return;
                }

                //Start or Switch output file
                ManageIMGDocument(Fullpath);

                while (true) {  // May be executed twice if the document should have the back page also
                    //Define a 'cache' named image from preprocessed image
                    //or from user defined named image either from a blob (SQL) 
                    //or from a (absolute) filename (file based database)
                    byte[] OriImage = null;
                    string progid = "";
                    switch (SetImagetype) {
                        case EImageToUse.FScanImage:
                        case EImageToUse.DEFAULT:
                            OriImage = callback.SuperDocGetBlobProperty("FScanImage");
                            progid = callback.SuperDocGetStringProperty("FScanPath");
                            break;
                        case EImageToUse.FJpegImage:
                            OriImage = callback.SuperDocGetBlobProperty("FJpegImage");
                            progid = callback.SuperDocGetStringProperty("FJpegPath");
                            break;
                        case EImageToUse.FExtImage:
                            OriImage = callback.SuperDocGetBlobProperty("FExtImage");
                            progid = callback.SuperDocGetStringProperty("FExtPath");
                            break;
                        case EImageToUse.FProcImage:
                            OriImage = callback.SuperDocGetBlobProperty("FProcImage");
                            progid = "";
                            break;

                        case EImageToUse.RScanImage:
                            OriImage = callback.SuperDocGetBlobProperty("RScanImage");
                            progid = callback.SuperDocGetStringProperty("RScanPath");
                            break;
                        case EImageToUse.RJpegImage:
                            OriImage = callback.SuperDocGetBlobProperty("RJpegImage");
                            progid = callback.SuperDocGetStringProperty("RJpegPath");
                            break;
                        case EImageToUse.RExtImage:
                            OriImage = callback.SuperDocGetBlobProperty("RExtImage");
                            progid = callback.SuperDocGetStringProperty("RExtPath");
                            break;
                        case EImageToUse.RProcImage:
                            OriImage = callback.SuperDocGetBlobProperty("RProcImage");
                            progid = "";
                            break;
                    }

                    if (OriImage != null) {
                        if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                            // Unlike AddPage, an unrecognised image here also releases the
                            // superdoc before throwing.
                            if (m_disposesheets) callback.DisposeSuperDoc();
                            throw new System.ApplicationException("Unknown ImageFormat");
                        }
                    } else {
                        //Image cache is NULL we retrieve the original from its filepath */
                        if (System.IO.File.Exists(progid)) {
                            System.IO.BinaryReader br = new System.IO.BinaryReader(new System.IO.FileStream(progid, System.IO.FileMode.Open, System.IO.FileAccess.Read));
                            OriImage = new byte[br.BaseStream.Length];
                            br.Read(OriImage, 0, (int)br.BaseStream.Length);
                            br.Close();
                            if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                                if (m_disposesheets) callback.DisposeSuperDoc();
                                throw new System.ApplicationException("Unknown ImageFormat");
                            }
                        } else {
                            //If we got nothing and it is a backpage it is no problem */
                            if (SetImagetype >= EImageToUse.RScanImage) {
                                if (m_disposesheets) callback.DisposeSuperDoc();
                                return;
                            }
                            if (m_disposesheets) callback.DisposeSuperDoc();
                            throw new System.ApplicationException("Unable to read Image from file '" + progid + "'");
                        }
                    }

                    double rotation;
                    try {
                        rotation = callback.SuperDocSheetRotation((SetImagetype < EImageToUse.RScanImage ? "F" : "R"));
                        if (DoRotation && rotation != 0) {
                            System.Drawing.Imaging.PixelFormat Prevpixformat = imgsrc.PixelFormat;
                            destroyimg = !XExportExtension.Image.IsGrayscale(imgsrc);

                            if (imgsrc.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                System.Drawing.Bitmap img1 = XExportExtension.Image.BinaryToGray(imgsrc);
                                img1.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                                imgsrc.Dispose();
                                imgsrc = img1;
                            }
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb &&
                                imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                System.Drawing.Bitmap img1 = XExportExtension.Image.Clone(imgsrc, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                                img1.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                                imgsrc.Dispose();
                                imgsrc = img1;
                            }
                            XExportExtension.IFilter filter = new XExportExtension.Rotate((float)(360 - rotation), XExportExtension.InterpolationMethod.Bilinear);
                            System.Drawing.Bitmap img2 = (System.Drawing.Bitmap)filter.Apply(imgsrc).Clone();
                            img2.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                            imgsrc.Dispose();
                            if (Prevpixformat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                imgsrc = bin.Apply(img2);
                                imgsrc.SetResolution(img2.HorizontalResolution, img2.VerticalResolution);
                            } else if (destroyimg) {
                                XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                imgsrc = filter1.Apply(img2);
                            } else {
                                imgsrc = XExportExtension.Image.Clone(img2);
                            }
                            img2.Dispose();
                        }
                    } catch {
                        //No problem if there is no rotation to process */
                    }
                    // DoIAdd writes the page. imgsrc is disposed straight after, before a possible
                    // rear pass loads a new bitmap into the same variable.
                    DoIAdd(imgsrc);
                    imgsrc.Dispose();
                    if (SetImagetype >= EImageToUse.RScanImage || !m_IncludeRearPages) {
                        if (m_disposesheets) callback.DisposeSuperDoc();
                        break;
                    }

                    switch (SetImagetype) {
                        case EImageToUse.DEFAULT:
                        case EImageToUse.FScanImage:
                            SetImagetype = EImageToUse.RScanImage;
                            break;
                        case EImageToUse.FJpegImage:
                            SetImagetype = EImageToUse.RJpegImage;
                            break;
                        case EImageToUse.FExtImage:
                            SetImagetype = EImageToUse.RExtImage;
                            break;
                        case EImageToUse.FProcImage:
                            SetImagetype = EImageToUse.RProcImage;
                            break;
                    }
                }

            } catch {
                throw;
            } finally {
                // Runs on success and on failure, so temporary files created while decoding are
                // always removed.
                XCommon.DeleteTempFiles();
            }

        }


        /// <summary>
        /// Main function to add a Page superdoc image to the resulting XPS in memory file.
        /// </summary>
        /// <param name="Fullpath">The absolute name of the output file</param>
        /// <param name="callback">Jalnevo Interface for the PAGE</param>
        public void AddXPage(string Fullpath, XExportExtension.ICallbackInterface callback) {
            bool destroyimg = false;
            System.Drawing.Bitmap imgsrc = null;
            EImageToUse SetImagetype = m_imagetype;

            // Throws before the callback is touched when the instance has been disposed.
            if (disposed) throw new System.ObjectDisposedException("XXpsWriter");

            try {
                if (callback.SuperDocLevel() != 0) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    throw new System.ArgumentException("Not a Page superdoc");
                }
                if (callback.SuperDocIsDeleted() && !m_exportdeleted) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    return;
                }
                if (callback.SuperDocIsAttachment() && !m_exportattachments) {
                    if (m_disposesheets) callback.DisposeSuperDoc();
                    return;
                }

                //Start or Switch xps output file
                ManageXPSDocument(Fullpath);

                while (true) {  // May be executed twice if the document should have the back page also
                    //Define a 'cache' named image from preprocessed image
                    //or from user defined named image either from a blob (SQL) 
                    //or from a (absolute) filename (file based database)
                    byte[] OriImage = null;
                    string progid = "";
                    switch (SetImagetype) {
                        case EImageToUse.FScanImage:
                        case EImageToUse.DEFAULT:
                            OriImage = callback.SuperDocGetBlobProperty("FScanImage");
                            progid = callback.SuperDocGetStringProperty("FScanPath");
                            break;
                        case EImageToUse.FJpegImage:
                            OriImage = callback.SuperDocGetBlobProperty("FJpegImage");
                            progid = callback.SuperDocGetStringProperty("FJpegPath");
                            break;
                        case EImageToUse.FExtImage:
                            OriImage = callback.SuperDocGetBlobProperty("FExtImage");
                            progid = callback.SuperDocGetStringProperty("FExtPath");
                            break;
                        case EImageToUse.FProcImage:
                            OriImage = callback.SuperDocGetBlobProperty("FProcImage");
                            progid = "";
                            break;

                        case EImageToUse.RScanImage:
                            OriImage = callback.SuperDocGetBlobProperty("RScanImage");
                            progid = callback.SuperDocGetStringProperty("RScanPath");
                            break;
                        case EImageToUse.RJpegImage:
                            OriImage = callback.SuperDocGetBlobProperty("RJpegImage");
                            progid = callback.SuperDocGetStringProperty("RJpegPath");
                            break;
                        case EImageToUse.RExtImage:
                            OriImage = callback.SuperDocGetBlobProperty("RExtImage");
                            progid = callback.SuperDocGetStringProperty("RExtPath");
                            break;
                        case EImageToUse.RProcImage:
                            OriImage = callback.SuperDocGetBlobProperty("RProcImage");
                            progid = "";
                            break;
                    }

                    if (OriImage != null) {
                        if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                            throw new System.ApplicationException("Unknown ImageFormat");
                        }
                    } else {
                        //Image cache is NULL we retrieve the original from its filepath */
                        if (System.IO.File.Exists(progid)) {
                            System.IO.BinaryReader br = new System.IO.BinaryReader(new System.IO.FileStream(progid, System.IO.FileMode.Open, System.IO.FileAccess.Read));
                            OriImage = new byte[br.BaseStream.Length];
                            br.Read(OriImage, 0, (int)br.BaseStream.Length);
                            br.Close();
                            if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                                throw new System.ApplicationException("Unknown ImageFormat");
                            }
                        } else {
                            //If we got nothing and it is a backpage it is no problem */
                            if (SetImagetype >= EImageToUse.RScanImage) {
                                if (m_disposesheets) callback.DisposeSuperDoc();
                                return;
                            }
                            if (m_disposesheets) callback.DisposeSuperDoc();
                            throw new System.ApplicationException("Unable to read Image from file '" + progid + "'");
                        }
                    }

                    double rotation;
                    try {
                        rotation = callback.SuperDocSheetRotation((SetImagetype < EImageToUse.RScanImage ? "F" : "R"));
                        if (DoRotation && rotation != 0) {
                            System.Drawing.Imaging.PixelFormat Prevpixformat = imgsrc.PixelFormat;
                            destroyimg = !XExportExtension.Image.IsGrayscale(imgsrc);

                            if (imgsrc.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                System.Drawing.Bitmap img1 = XExportExtension.Image.BinaryToGray(imgsrc);
                                img1.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                                imgsrc.Dispose();
                                imgsrc = img1;
                            }
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb &&
                                imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                System.Drawing.Bitmap img1 = XExportExtension.Image.Clone(imgsrc, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                                img1.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                                imgsrc.Dispose();
                                imgsrc = img1;
                            }
                            XExportExtension.IFilter filter = new XExportExtension.Rotate((float)(360 - rotation), XExportExtension.InterpolationMethod.Bilinear);
                            System.Drawing.Bitmap img2 = (System.Drawing.Bitmap)filter.Apply(imgsrc).Clone();
                            img2.SetResolution(imgsrc.HorizontalResolution, imgsrc.VerticalResolution);
                            imgsrc.Dispose();
                            if (Prevpixformat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                imgsrc = bin.Apply(img2);
                                imgsrc.SetResolution(img2.HorizontalResolution, img2.VerticalResolution);
                            } else if (destroyimg) {
                                XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                imgsrc = filter1.Apply(img2);
                            } else {
                                imgsrc = XExportExtension.Image.Clone(img2);
                            }
                            img2.Dispose();
                        }
                    } catch {
                        //No problem if there is no rotation to process */
                    }

                    // Each side goes to DoXAdd with its own prefix, so each side gets its own
                    // recognition text.
                    if(SetImagetype < EImageToUse.RScanImage) {
                        //Add First page image to the xps output
                        DoXAdd(imgsrc, callback, "F");
                    } else {
                        //Add Back page to the xps output
                        DoXAdd(imgsrc, callback, "R");
                    }
                    if (SetImagetype >= EImageToUse.RScanImage || !m_IncludeRearPages) {
                        if (m_disposesheets) callback.DisposeSuperDoc();
                        break;
                    }

                    switch (SetImagetype) {
                        case EImageToUse.DEFAULT:
                        case EImageToUse.FScanImage:
                            SetImagetype = EImageToUse.RScanImage;
                            break;
                        case EImageToUse.FJpegImage:
                            SetImagetype = EImageToUse.RJpegImage;
                            break;
                        case EImageToUse.FExtImage:
                            SetImagetype = EImageToUse.RExtImage;
                            break;
                        case EImageToUse.FProcImage:
                            SetImagetype = EImageToUse.RProcImage;
                            break;
                    }
                }

            } catch {
                throw;
            }
        }

        /// <summary>
        /// Main function to add a pdf page buffer to the result as a full page
        /// </summary>
        /// Fullpath is the full name of the resulting pdf file
        /// PdfBuffer is the pdf buffer it self.
        /// The pdf buffer must conform to the pdfformat as used by EvvaTro files.
        ///
        public void AddPdfPage(string Fullpath, byte[] PdfBuffer) {
            try {
                // Refused in PDF/A mode before any output file is opened or switched.
                if (m_PDFA) throw new System.ApplicationException("Not possible in PDF/A Mode");
                ManagePDFDocument(Fullpath);
                System.IO.MemoryStream tmpimage = new System.IO.MemoryStream(PdfBuffer);
                // TestPdfFile returns 0 for a buffer that is not a PDF, and otherwise the buffer's
                // PDF version.
                int p = PdfSharp.Pdf.IO.PdfReader.TestPdfFile(tmpimage);
                if (p == 0) {
                    throw new System.ApplicationException("Not a Pdf Buffer");
                } else {
                    // The output version is only ever raised. After several imports it equals the
                    // highest version seen, or the document's own version if that is higher.
                    if (((PdfSharp.Pdf.PdfDocument)m_odocument).Version < p) ((PdfSharp.Pdf.PdfDocument)m_odocument).Version = p;
                }
                // Opened in Import mode so that its pages can be added to another document.
                PdfSharp.Pdf.PdfDocument tmpdoc = PdfSharp.Pdf.IO.PdfReader.Open(tmpimage, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import);
                int p3 = tmpdoc.PageCount;
                // Every page of the buffer is appended in its original order.
                for (int i = 0; i < p3; i++) {
                    PdfSharp.Pdf.PdfPage tmpp = tmpdoc.Pages[i];
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).AddPage(tmpp);
                }
                tmpdoc.Close();
            }
            catch {
                throw;
            }
        }


        /// <summary>
        /// Main function to add a tiff page buffer to the result as a full page
        /// </summary>
        /// Fullpath is the full name of the resulting pdf file
        /// TiffBuffer is the tiff buffer itself.
        public void AddTiffPage(string Fullpath, byte[] TiffBuffer) {
            System.Drawing.Bitmap imgsrc = null;

            try {
                // The buffer is decoded and added as a plain PDF page with no callback, so no
                // recognition text is drawn; DoAdd disposes the bitmap.
                ManagePDFDocument(Fullpath);
                if (!XCommon.ImageCheck(TiffBuffer, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                    throw new System.ApplicationException("Unknown ImageFormat");
                }
                DoAdd(imgsrc);
            } catch {
                throw ;
            }
        }

        /// <summary>
        /// Main function to add a tiff page buffer to the result as a full page
        /// </summary>
        /// Fullpath is the full name of the resulting Image file
        /// TiffBuffer is the tiff buffer itself.
        public void AddITiffPage(string Fullpath, byte[] TiffBuffer) {
            System.Drawing.Bitmap imgsrc = null;

            try {
                ManageIMGDocument(Fullpath);
                if (!XCommon.ImageCheck(TiffBuffer, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                    throw new System.ApplicationException("Unknown ImageFormat");
                }
                // Appended to the TIFF writer through DoIAdd; temp files are deleted in the
                // finally block whether or not this succeeds.
                DoIAdd(imgsrc);
                imgsrc.Dispose();
            } catch {
                throw;
            } finally {
                XCommon.DeleteTempFiles();
            }
        }
        /// <summary>
        /// Main function to add a tiff page buffer to the result as a full page
        /// </summary>
        /// Fullpath is the full name of the resulting XPS file
        /// TiffBuffer is the tiff buffer itself.
        public void AddXTiffPage(string Fullpath, byte[] TiffBuffer) {
            System.Drawing.Bitmap imgsrc = null;

            try {
                ManageXPSDocument(Fullpath);
                if (!XCommon.ImageCheck(TiffBuffer, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                    throw new System.ApplicationException("Unknown ImageFormat");
                }
                // Added to the open XPS document with no callback, so no recognition text is
                // drawn.
                DoXAdd(imgsrc);
            }
            catch {
                throw ;
            }
        }

        /// <summary>
        /// Main function to add an image file to the result as a full page 
        /// specifying the image type of the result
        /// </summary>
        public void AddImageEx(string Fullpath, string Filename, int type) {
            System.Drawing.Bitmap imgsrc = null;
            byte[] OriImage = null;

            int frmcount = 0;

            // type is cast to EImageType without a check. A value matching no case leaves each
            // page in its decoded format.
            EImageType imgtype = (EImageType)type;

            try {
                ManagePDFDocument(Fullpath);
                // A missing source throws after ManagePDFDocument has already opened or switched
                // the output file.
                if (!System.IO.File.Exists(Filename)) {
                    //could not add because image file does not exist
                    throw new System.ApplicationException("File: " + Filename + " does not exists");
                }
                // FileShare.ReadWrite lets the file be read even while another process still has
                // it open for writing.
                using (System.IO.BinaryReader br = new System.IO.BinaryReader(System.IO.File.Open(Filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))) {
                    OriImage = new byte[br.BaseStream.Length];
                    br.Read(OriImage, 0, (int)br.BaseStream.Length);
                }
                if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                    throw new System.ApplicationException("Unknown ImageFormat");
                }

                // Each frame is taken as its own bitmap, which gives DoAdd a single-frame bitmap
                // detached from the multipage source.
                if ((frmcount = imgsrc.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)) > 1) {
                    //multipage detected do copy one page at a time for 
                    //further processing
                    System.Drawing.Bitmap tmpimg = null;
                    int i = -1;
                    while (++i < frmcount) {
                        imgsrc.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i);
                        // Bilevel is tried first with the raw bytes and the frame index. When it
                        // returns null, the selected frame is copied at its own pixel format.
                        tmpimg = XExportExtension.Image.Bilevel(OriImage, i, imgsrc) ?? imgsrc.Clone(new System.Drawing.Rectangle(0, 0, imgsrc.Width, imgsrc.Height), imgsrc.PixelFormat);
                        // Binary thresholds anything not already 1bpp, Gray runs GrayscaleRMY on
                        // anything not 8bpp indexed, and Color converts anything not 24bpp RGB. A
                        // frame already in the target format passes through unchanged.
                        switch (imgtype) {
                            case EImageType.Binary:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                    XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                    tmpimg = bin.Apply((System.Drawing.Bitmap)tmpimg.Clone());
                                }
                                break;
                            case EImageType.Gray:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                    XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                    tmpimg = filter1.Apply((System.Drawing.Bitmap)tmpimg.Clone());
                                }
                                break;
                            case EImageType.Color:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) {
                                    tmpimg = XExportExtension.Image.Clone(tmpimg, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                                }
                                break;
                        }
                        // The using block disposes each frame's bitmap once DoAdd has written it.
                        using (System.Drawing.Bitmap newimage = tmpimg) {
                            DoAdd(newimage);
                        }
                    }
                    tmpimg.Dispose();
                } else {
                    // A single-frame image gets the same conversion and is added directly as one
                    // page.
                    switch (imgtype) {
                        case EImageType.Binary:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                imgsrc = bin.Apply((System.Drawing.Bitmap)imgsrc.Clone());
                            }
                            break;
                        case EImageType.Gray:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                imgsrc = filter1.Apply((System.Drawing.Bitmap)imgsrc.Clone());
                            }
                            break;
                        case EImageType.Color:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) {
                                imgsrc = XExportExtension.Image.Clone(imgsrc, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                            }
                            break;
                    }
                    DoAdd(imgsrc);
                }
                imgsrc.Dispose();
            } catch  {
                throw;
            } finally {
                XCommon.DeleteTempFiles();
            }

        }
        /// <summary>
        /// Main fuction to add an image file to the Tiff result  as a full page 
        /// specifying the image type of the result
        /// </summary>
        /// <param name="Fullpath">Name of the output TIFF file name</param>
        /// <param name="Filename">Name of the source Image file name</param>
        /// <param name="type">Image type for the result.</param>
        public void AddIImageEx(string Fullpath, string Filename, int type) {
            // Same frame-by-frame conversion as AddImageEx, with each page appended to the TIFF
            // writer through DoIAdd.
            System.Drawing.Bitmap imgsrc = null;
            byte[] OriImage = null;
            int frmcount = 0;
            EImageType imgtype = (EImageType)type;

            try {
                // Unlike the PDF and XPS versions, ManageIMGDocument does not refuse an existing
                // target; it tries to append to it.
                ManageIMGDocument(Fullpath);
                if (!System.IO.File.Exists(Filename)) {
                    //could not add because image file does not exist
                    throw new System.ApplicationException("File: " + Filename + " does not exists");
                }
                using (System.IO.BinaryReader br = new System.IO.BinaryReader(System.IO.File.Open(Filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))) {
                    OriImage = new byte[br.BaseStream.Length];
                    br.Read(OriImage, 0, (int)br.BaseStream.Length);
                }
                if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                    throw new System.ApplicationException("Unknown ImageFormat");
                }

                if ((frmcount = imgsrc.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)) > 1) {
                    //multipage detected do copy one page at a time for 
                    //further processing
                    System.Drawing.Bitmap tmpimg = null;
                    int i = -1;
                    while (++i < frmcount) {
                        imgsrc.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i);
                        tmpimg = XExportExtension.Image.Bilevel(OriImage, i, imgsrc) ?? imgsrc.Clone(new System.Drawing.Rectangle(0, 0, imgsrc.Width, imgsrc.Height), imgsrc.PixelFormat);
                        switch (imgtype) {
                            case EImageType.Binary:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                    XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                    tmpimg = bin.Apply((System.Drawing.Bitmap)tmpimg.Clone());
                                }
                                break;
                            case EImageType.Gray:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                    XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                    tmpimg = filter1.Apply((System.Drawing.Bitmap)tmpimg.Clone());
                                }
                                break;
                            case EImageType.Color:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) {
                                    tmpimg = XExportExtension.Image.Clone(tmpimg, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                                }
                                break;
                        }
                        using (System.Drawing.Bitmap newimage = tmpimg) {
                            DoIAdd(newimage);
                        }
                    }
                    tmpimg.Dispose();
                } else {
                    switch (imgtype) {
                        case EImageType.Binary:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                imgsrc = bin.Apply((System.Drawing.Bitmap)imgsrc.Clone());
                            }
                            break;
                        case EImageType.Gray:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                imgsrc = filter1.Apply((System.Drawing.Bitmap)imgsrc.Clone());
                            }
                            break;
                        case EImageType.Color:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) {
                                imgsrc = XExportExtension.Image.Clone(imgsrc, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                            }
                            break;
                    }
                    DoIAdd(imgsrc);
                }
                imgsrc.Dispose();
            } catch  {
                throw;
            } finally {
                XCommon.DeleteTempFiles();
            }

        }

        /// <summary>
        /// Main fuction to add an image file to the XPS as a full page 
        /// specifying the image type of the result
        /// </summary>
        /// <param name="Fullpath">Name of the output XPS file name</param>
        /// <param name="Filename">Name of the source Image file name</param>
        /// <param name="type">Image type for the result.</param>
        public void AddXImageEx(string Fullpath, string Filename, int type) {
            // Same frame-by-frame conversion as AddImageEx, with each page added to the XPS
            // document through DoXAdd.
            System.Drawing.Bitmap imgsrc = null;
            byte[] OriImage = null;
            int frmcount = 0;
            EImageType imgtype = (EImageType)type;

            try {
                ManageXPSDocument(Fullpath);
                if (!System.IO.File.Exists(Filename)) {
                    //could not add because image file does not exist
                    throw new System.ApplicationException("File: " + Filename + " does not exists");
                }
                using (System.IO.BinaryReader br = new System.IO.BinaryReader(System.IO.File.Open(Filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))) {
                    OriImage = new byte[br.BaseStream.Length];
                    br.Read(OriImage, 0, (int)br.BaseStream.Length);
                }
                if (!XCommon.ImageCheck(OriImage, ref imgsrc, ((PdfSharp.TiffClass)otc))) {
                    throw new System.ApplicationException("Unknown ImageFormat");
                }

                if ((frmcount = imgsrc.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)) > 1) {
                    //multipage detected do copy one page at a time for 
                    //further processing
                    System.Drawing.Bitmap tmpimg = null;
                    int i = -1;
                    while (++i < frmcount) {
                        imgsrc.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i);
                        tmpimg = XExportExtension.Image.Bilevel(OriImage, i, imgsrc) ?? imgsrc.Clone(new System.Drawing.Rectangle(0, 0, imgsrc.Width, imgsrc.Height), imgsrc.PixelFormat);
                        switch (imgtype) {
                            case EImageType.Binary:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                    XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                    tmpimg = bin.Apply((System.Drawing.Bitmap)tmpimg.Clone());
                                }
                                break;
                            case EImageType.Gray:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                    XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                    tmpimg = filter1.Apply((System.Drawing.Bitmap)tmpimg.Clone());
                                }
                                break;
                            case EImageType.Color:
                                if (tmpimg.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) {
                                    tmpimg = XExportExtension.Image.Clone(tmpimg, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                                }
                                break;
                        }
                        using (System.Drawing.Bitmap newimage = tmpimg) {
                            DoXAdd(newimage);
                        }
                    }
                    tmpimg.Dispose();
                } else {
                    switch (imgtype) {
                        case EImageType.Binary:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                                XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                                imgsrc = bin.Apply((System.Drawing.Bitmap)imgsrc.Clone());
                            }
                            break;
                        case EImageType.Gray:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                                XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                                imgsrc = filter1.Apply((System.Drawing.Bitmap)imgsrc.Clone());
                            }
                            break;
                        case EImageType.Color:
                            if (imgsrc.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb) {
                                imgsrc = XExportExtension.Image.Clone(imgsrc, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                            }
                            break;
                    }
                    DoXAdd(imgsrc);
                }
                imgsrc.Dispose();
            } catch  {
                throw ;
            } finally {
                XCommon.DeleteTempFiles();
            }

        }
        #endregion

        #region Internal functions
        /// <summary>
        /// Manage the output pdf file in case multiple output areas should be generated
        /// </summary>
        /// <param name="NewName">The name of the to be processed output file</param>
        internal void ManagePDFDocument(string NewName) {
            try {
                // Passing the name that is already open does nothing, so repeated calls for one
                // file keep appending pages to the same document.
                if (NewName != m_documentname) {
                    // The previous PDF is saved to its own name, closed and disposed before the
                    // new one is started.
                    if (m_odocument != null) {
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Save(m_documentname);
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Close();
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Dispose();
                        m_odocument = null;
                        // Linearisation writes the finished file into a new temp file, deletes the
                        // original and moves the temp file into its place.
                        if (m_linearize) {
                            PDFLinearize.PDFLinearize lz = new PDFLinearize.PDFLinearize();
                            string tmpfile1 = System.IO.Path.GetTempFileName();
                            lz.Linearize(m_documentname, tmpfile1);
                            System.IO.File.Delete(m_documentname);
                            System.IO.File.Move(tmpfile1, m_documentname);
                        }
                        // Cleared here; it is set to NewName only after the new document has been
                        // fully set up.
                        m_documentname = "";
                    }

                    // A new document is started only when the target is absent or is not a valid
                    // PDF (TestPdfFile returns 0). An existing non-PDF file is truncated to zero
                    // bytes by File.Create.
                    if (!System.IO.File.Exists(NewName) || (PdfSharp.Pdf.IO.PdfReader.TestPdfFile(NewName) == 0)) {
                        System.IO.FileStream fl1 = System.IO.File.Create(NewName);
                        fl1.Dispose();
                        // Content streams are compressed in both normal and PDF/A mode.
                        m_odocument = new PdfSharp.Pdf.PdfDocument();
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.CompressContentStreams = true;
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.NoCompression = false;
                        // Normal mode: producer and creator entries are set, and JPEG 2000 or
                        // JBIG2 image compression is enabled when requested.
                        if (m_PDFA == false) {
                            //http://www.adobe.com/support/techguides/acrobatsdk/imagingandcolor/jpeg2000/index.html
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Elements.SetString("/Producer", "XPdfWriter");
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Creator = "XPdfWriter";
                           ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Keywords = "";
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.JPEGQuality = m_jpegqual;
                            if (m_usejpeg2000) {
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJpeg2000 = true;
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.JPEG2000Quality = m_jpeg2000quality;
                            }

                            if (m_usejbig2) {
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJBIG2 = true;
                            }
                        } else {

                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Elements.SetString("/Producer", "EvvaTro " + string.Format("{0}", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()));
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Creator = "EvvaTro";
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.JPEGQuality = m_jpegqual;
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJBIG2 = false;
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJpeg2000 = false;
                            // In PDF/A mode the producer carries the executing assembly's version,
                            // JBIG2 and JPEG 2000 are forced off, and level A turns on tagged
                            // output.
                            if (m_PDFALevel == "A") {
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.TaggedDocument = true;
                            }
                            //PDFA-1 metadata, ISO 19005-1:2005, 6.6.2
                            PdfSharp.Pdf.PdfDictionary metaData = new PdfSharp.Pdf.PdfDictionary(((PdfSharp.Pdf.PdfDocument)m_odocument));
                            // The XMP stream is a dictionary of type /Metadata and subtype /XML.
                            // It is added as an indirect object and linked from the catalog's
                            // /Metadata entry.
                            metaData.Elements.SetName("/Type", "/Metadata");
                            metaData.Elements.SetName("/Subtype", "/XML");

                            //http://partners.adobe.com/public/developer/xmp/sdk/XMPspecification.pdf#page=17
                            string xmpCreateDate;
                            // The date is the sortable "s" pattern (yyyy-MM-ddTHH:mm:ss) followed
                            // by the "zzz" offset (+hh:mm), the form used for XMP dates.
                            xmpCreateDate = ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.CreationDate.ToString("s") + ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.CreationDate.ToString("zzz");
                            // The XmlDocument is used only to render the xpacket processing
                            // instructions as text. The opening one carries a byte-order mark in
                            // its begin attribute.
                            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                            //http://www.adobe.com/products/xmp/pdfs/xmpspecification.pdf
                            System.Xml.XmlProcessingInstruction intr = doc.CreateProcessingInstruction("xpacket", "begin=\"\ufeff\" id=\"W5M0MpCehiHzreSzNTczkc9d\"");
                            // Every DateDate token (modify, create, metadata and history dates)
                            // receives the same creation date.
                            string xmpdata = intr.OuterXml + "\r\n" + m_metadata.Replace("DateDate", xmpCreateDate);
                            xmpdata = xmpdata.Replace("versionversion", string.Format("{0}", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()));
                            // The document id becomes "uidd:" followed by the document GUID with
                            // its four dashes removed, which leaves 32 hex digits.
                            xmpdata = xmpdata.Replace("uidd:uidd", "uidd:" + ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.FirstDocumentGuid.ToString().Replace("-", ""));
                            // The conformance element receives the current level, "A" or "B".
                            xmpdata = xmpdata.Replace("__AB__", m_PDFALevel);
                            // The closing xpacket with end="w" marks the packet as writable.
                            intr = doc.CreateProcessingInstruction("xpacket", "end=\"w\"");
                            xmpdata = xmpdata + intr.OuterXml + "\r\n";
                            byte[] metadata = System.Text.Encoding.UTF8.GetBytes(xmpdata);
                            metaData.CreateStream(metadata);
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.AddObject(metaData);

                            PdfSharp.Pdf.Advanced.PdfCatalog catalog = ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.Catalog;
                            catalog.Elements.Add("/Metadata", metaData);

                            //PDFAs must contain ColorProfile, ISO 19005, 6.2.3, sRGB
                            PdfSharp.Pdf.PdfDictionary colProf = new PdfSharp.Pdf.PdfDictionary(((PdfSharp.Pdf.PdfDocument)m_odocument));
                            // The sRGB ICC profile from the resources is stored as a
                            // Flate-compressed stream with three colour components (/N 3).
                            colProf.Elements.SetInteger("/N", 3);
                            colProf.Elements.SetName("/Filter", "/FlateDecode");
                            byte[] icc = XExportExtensionBG.Properties.Resources.sRGB_IEC61966_2_1;
                            PdfSharp.Pdf.Filters.FlateDecode filter = new PdfSharp.Pdf.Filters.FlateDecode();
                            colProf.CreateStream(filter.Encode(icc));
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.AddObject(colProf);

                            // An output intent of subtype /GTS_PDFA1 points at that profile. An
                            // array holding it becomes the catalog's /OutputIntents entry.
                            PdfSharp.Pdf.PdfDictionary outpIntents = new PdfSharp.Pdf.PdfDictionary(((PdfSharp.Pdf.PdfDocument)m_odocument));
                            outpIntents.Elements.SetString("/Info", "sRGB IEC61966_2.1");
                            outpIntents.Elements.SetName("/S", "/GTS_PDFA1");
                            outpIntents.Elements.SetString("/OutputConditionIdentifier", "Custom");
                            outpIntents.Elements.SetString("/OutputCondition", "sRGB IEC61966-2.1");
                            outpIntents.Elements.SetName("/Type", "/OutputIntent");
                            outpIntents.Elements.Add("/DestOutputProfile", colProf);
                            PdfSharp.Pdf.PdfArray intents = new PdfSharp.Pdf.PdfArray(((PdfSharp.Pdf.PdfDocument)m_odocument));
                            intents.Elements.Add(outpIntents);
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.AddObject(intents);
                            catalog.Elements.Add("/OutputIntents", intents);

                        }
                        // Set only after all setup has succeeded; later calls with the same name
                        // then skip this whole block.
                        m_documentname = NewName;
                    } else {
                        // An existing valid PDF is never appended to or overwritten.
                        throw new System.ApplicationException("File: " + NewName + " already exists");
                    }
                }
                
            } catch {
                throw;
            }
        }

        /// <summary>
        /// Manage the output image file in case multiple output areas should be generated
        /// </summary>
        /// <param name="NewName">The name of the to be processed output file</param>
        private void ManageIMGDocument(string NewName) {
            try {
                // On a name change the writer is flushed first, so pages of the previous file are
                // completed before switching.
                if (NewName != m_documentname) {
                    ((PdfSharp.TiffClass)otc).flush();
                    m_documentname = "";
                    if (System.IO.File.Exists(NewName)) {
                        // An existing file is opened for appending. If the writer cannot open it,
                        // the file is deleted so that the first DoIAdd creates it fresh.
                        try {
                            ((PdfSharp.TiffClass)otc).Open(NewName, true);
                        } catch {
                            System.IO.File.Delete(NewName);
                        }
                    }
                    m_documentname = NewName;
                }
            } catch {
                throw ;
            }
        }
        /// <summary>
        /// Manage the output XPS file in case multiple output areas should be generated
        /// </summary>
        /// <param name="NewName">The name of the to be processed output file</param>
        private void ManageXPSDocument(string NewName) {
            try {
                if (NewName != m_documentname) {
                    // The previous XPS document is saved, closed and disposed before switching.
                    if (m_odocument != null) {
                        ((XExportExtension.XpsDoc)m_odocument).Save();
                        ((XExportExtension.XpsDoc)m_odocument).Close();
                        ((XExportExtension.XpsDoc)m_odocument).Dispose();
                        m_odocument = null;
                        m_documentname = "";
                    }

                    // As in the PDF path, an existing target file is refused. The new XpsDoc takes
                    // its JPEG quality from m_jpegqual at creation.
                    if (!System.IO.File.Exists(NewName)) {
                        m_odocument = new XExportExtension.XpsDoc(NewName);
                        ((XExportExtension.XpsDoc)m_odocument).JPEGQuality = m_jpegqual;
                        m_documentname = NewName;
                    } else {
                        throw new System.ApplicationException("File: " + NewName + " already exists");
                    }
                }
            }
            catch {
                throw ;
            }
        }

        /// <summary>
        /// Main PDF Output function, writes single page to the output PDF file.
        /// </summary>
        /// <param name="srcImg">Bitmap image object for the to be added input</param>
        private void DoAdd(System.Drawing.Bitmap srcImg) {
            try {
                // Adds a page with no callback and an empty prefix, so no recognition text is
                // drawn; only a debug mask of -1 draws the test string.
                DoAdd(srcImg, null, "");
            } catch {
                throw;
            }
        }


        /// <summary>
        /// Main PDF Output function, writes single page to the output PDF file.
        /// </summary>
        /// <param name="srcImg">Bitmap image object for the to be added input</param>
        /// <param name="callback">Interface pointer to callback the superdoc to get the recoresults.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "PdfSharp.Drawing.XGraphics.MeasureString(System.String,PdfSharp.Drawing.XFont)")]
        private void DoAdd(System.Drawing.Bitmap srcImg, XExportExtension.ICallbackInterface callback, string prefix) {
            try {
                int left;
                int right;
                int top;
                string value;
                // Scale factors from source pixels to output pixels. They stay 1 when no
                // resampling happens, and are reused later to map recognition box coordinates.
                double lResDPIScale = 1;
                double sResDPIScale = 1;

                System.Drawing.Imaging.PixelFormat pixformat = srcImg.PixelFormat;
                // The format and gray status of the incoming bitmap are captured before any
                // conversion, so a comparable format can be restored after resampling.
                bool imggray = XExportExtension.Image.IsGrayscale(srcImg);
                System.IO.MemoryStream tempmem = null;

                // Forces a full collection and a finalizer run before each page, so bitmaps left
                // over from earlier pages release their memory first.
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();

                System.Drawing.Bitmap img1 = srcImg;
                bool dosearch = false;
                // Resampling happens only when ResultDPI is set and the horizontal resolution
                // differs. The vertical resolution is not compared, but it is scaled on its own
                // below.
                if (img1.HorizontalResolution != m_resultDPI && m_resultDPI != -1) {
                    // As in the rotation step, 1bpp is widened to gray and other formats become
                    // 24bpp RGB before the Resize filter runs, and each copy keeps the old
                    // resolution.
                    if (img1.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                        System.Drawing.Bitmap img2 = XExportExtension.Image.BinaryToGray(img1);
                        img2.SetResolution(img1.HorizontalResolution, img1.VerticalResolution);
                        img1.Dispose();
                        if (tempmem != null) { tempmem.Dispose(); tempmem = null; }
                        img1 = img2;
                    }
                    if (img1.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb &&
                        img1.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                        System.Drawing.Bitmap img2 = XExportExtension.Image.Clone(img1, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                        img2.SetResolution(img1.HorizontalResolution, img1.VerticalResolution);
                        img1.Dispose();
                        if (tempmem != null) { tempmem.Dispose(); tempmem = null; }
                        img1 = img2;
                    }
                    // The scales are target/source. For example, 300 DPI to 200 DPI gives 0.667,
                    // so a 2550×3300 image becomes 1700×2200.
                    lResDPIScale = 1f / (img1.HorizontalResolution / m_resultDPI);
                    sResDPIScale = 1f / (img1.VerticalResolution / m_resultDPI);
                    XExportExtension.Resize resizefilter = new XExportExtension.Resize((int)((img1.Width) * lResDPIScale), (int)((img1.Height) * sResDPIScale));
                    System.Drawing.Bitmap img3 = resizefilter.Apply(img1);
                    // The resized bitmap is stamped with the target DPI, so the page size computed
                    // below stays the same in inches.
                    img3.SetResolution(m_resultDPI, m_resultDPI);
                    img1.Dispose();
                    if (tempmem != null) { tempmem.Dispose(); tempmem = null; }

                    // A binary source is thresholded back to 1bpp. A source IsGrayscale reported
                    // as gray goes through GrayscaleRMY, and anything else is cloned.
                    if (pixformat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                        XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                        img1 = bin.Apply(img3);
                        img1.SetResolution(img3.HorizontalResolution, img3.VerticalResolution);
                    } else if (imggray) {
                        XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                        img1 = filter1.Apply(img3);
                    } else {
                        img1 = XExportExtension.Image.Clone(img3);
                    }
                    img3.Dispose();
                }

                PdfSharp.Drawing.XImage ximg = null;
                // The page is appended to the open PDF. ManagePDFDocument must have run first, or
                // m_odocument is null.
                PdfSharp.Pdf.PdfPage page1 = ((PdfSharp.Pdf.PdfDocument)m_odocument).AddPage();
                // Page size in points is pixels / DPI × 72. For example, 2480 px at 300 DPI gives
                // ceil(595.2) = 596 pt.
                page1.Width = (PdfSharp.Drawing.XUnit)(double)System.Math.Ceiling((double)((img1.Width / img1.HorizontalResolution) * 72f));
                page1.Height = (PdfSharp.Drawing.XUnit)(double)System.Math.Ceiling((double)((img1.Height / img1.VerticalResolution) * 72f));
                PdfSharp.Drawing.XGraphics xgfx = PdfSharp.Drawing.XGraphics.FromPdfPage(page1);
                //* PDFA tag the new page */
                if (m_PDFA && m_PDFALevel == "A") {
                    xgfx.StartNewParagraph();
                }
                // Recognition text is drawn in white and before the image, so the image painted at
                // 0,0 covers it. The text stays searchable and selectable without being seen.
                PdfSharp.Drawing.XBrush textbrush = PdfSharp.Drawing.XBrushes.White;
                PdfSharp.Drawing.XSize tstrsz = new PdfSharp.Drawing.XSize();
                PdfSharp.Drawing.XFont fnt = null;
                bool isout = false;
                // The text layer is drawn only when MakeSearchable is on, a callback is present,
                // the superdoc is regular and it has results for this side's prefix.
                if (m_Searchable && callback != null && callback.SuperDocIsRegular()) {
                    isout = callback.SuperDocHasResult(prefix);
                    dosearch = isout ? m_Searchable : false;
                }
                // A debug mask of -1 enters this branch even without results, but then draws only
                // the fixed test string.
                if (dosearch || gdebug == -1) {
                    ximg = PdfSharp.Drawing.XImage.FromGdiPlusImage((System.Drawing.Bitmap)img1.Clone());
                    if (gdebug != -1) {
                        // Points per pixel is 72 divided by the image DPI. For example, 0.24 at
                        // 300 DPI, so a box 300 px from the left edge starts at 72 pt.
                        double xd = 72 / ximg.HorizontalResolution;
                        double yd = 72 / ximg.VerticalResolution;
                        RecoResultClone recret = callback.GetRecoResult(prefix, mClassifierPrefix);
                        foreach (RecoResultClone.Box b in recret.GetContent()) {
                            // Box coordinates are in source pixels, so they are first scaled by
                            // the resample factors. Going from 300 to 200 DPI, a left edge at 600
                            // becomes 400.
                            left = (int)(b.Left * lResDPIScale);
                            right = (int)(b.Right * lResDPIScale);
                            top = (int)(b.Top * sResDPIScale);
                            value = b.value;

                            // The text rectangle starts 5 pt below the box top, has zero height,
                            // and is as wide as the box in points.
                            PdfSharp.Drawing.XRect rct1 = new PdfSharp.Drawing.XRect(left * xd, top * yd + 5, (right - left) * xd, 0);
                            PdfSharp.Drawing.XPdfFontOptions opt;
                            // In PDF/A mode the font is always embedded; normal mode uses the
                            // library's default embedding.
                            if (m_PDFA) {
                                opt = new PdfSharp.Drawing.XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode, PdfSharp.Pdf.PdfFontEmbedding.Always);
                            } else {
                                opt = new PdfSharp.Drawing.XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode, PdfSharp.Pdf.PdfFontEmbedding.Default);
                            }
                            // Font size search: sizes 4, 6, ... 72 are tried until the text is at
                            // least as wide as the box, and then one point smaller is used. If 12
                            // is the first size to reach the width, 11 is drawn. If no size
                            // reaches it, 72 is kept; a zero-width box gives 3.
                            for (int fsize = 4; fsize <= 72; fsize += 2) {
                                fnt = new PdfSharp.Drawing.XFont("Arial Unicode MS", fsize, PdfSharp.Drawing.XFontStyleEx.Regular, opt);
                                tstrsz = xgfx.MeasureString(value, fnt);
                                if (tstrsz.Width >= ((right - left) * xd)) {
                                    fnt = new PdfSharp.Drawing.XFont("Arial Unicode MS", fsize - 1, PdfSharp.Drawing.XFontStyleEx.Regular, opt);
                                    break;
                                }
                            }
                            xgfx.DrawString(value, fnt, textbrush, rct1);
                        }
                        // The recognition results are cleared once all boxes have been drawn.
                        recret.Clear();
                    } else {
                        // Debug path: a black "Test String", fitted by the same size search to a
                        // 100 pt box at 10,10 pt, drawn before the image just like the text layer.
                        textbrush = PdfSharp.Drawing.XBrushes.Black;
                        value = "Test String";
                        PdfSharp.Drawing.XRect rct1 = new PdfSharp.Drawing.XRect(10, 10, 100, 0);
                        PdfSharp.Drawing.XPdfFontOptions opt;
                        if (m_PDFA) {
                            opt = new PdfSharp.Drawing.XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode, PdfSharp.Pdf.PdfFontEmbedding.Always);
                        } else {
                            opt = new PdfSharp.Drawing.XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode, PdfSharp.Pdf.PdfFontEmbedding.Default);
                        }
                        for (int fsize = 4; fsize <= 72; fsize += 2) {
                            fnt = new PdfSharp.Drawing.XFont("Arial Unicode MS", fsize, PdfSharp.Drawing.XFontStyleEx.Regular, opt);
                            tstrsz = xgfx.MeasureString(value, fnt);
                            if (tstrsz.Width >= 100) {
                                fnt = new PdfSharp.Drawing.XFont("Arial Unicode MS", fsize - 1, PdfSharp.Drawing.XFontStyleEx.Regular, opt);
                                break;
                            }
                        }
                        xgfx.DrawString(value, fnt, textbrush, rct1);

                    }
                } else {
                    ximg = PdfSharp.Drawing.XImage.FromGdiPlusImage((System.Drawing.Bitmap)img1.Clone());
                }
                // The image fills the page from the top-left corner, because the page size was
                // derived from the same pixels and DPI.
                xgfx.DrawImage(ximg, 0, 0);
                //* close end tag */
                if (m_PDFA && m_PDFALevel == "A") {
                    xgfx.CloseParagraph();
                }

                // The graphics and the working bitmap are disposed here. img1 starts as srcImg, so
                // the caller's bitmap has been disposed by the time DoAdd returns normally.
                xgfx.Dispose();
                img1.Dispose();
                if (tempmem != null) { tempmem.Dispose(); tempmem = null; }
            } catch  {
                throw;
            }
        }

        /// <summary>
        /// Main Function to Save a single TIFF page to the output file.
        /// </summary>
        /// <param name="srcImg">The Bitmap containing the processed extracted image</param>
        private void DoIAdd(System.Drawing.Bitmap srcImg) {

            double lResDPIScale = 1;
            double sResDPIScale = 1;

            System.IO.MemoryStream tempmem = null;

            // Captured before conversion. After resampling, a 1bpp source is thresholded back and
            // an 8bpp indexed source goes through GrayscaleRMY, while anything else is cloned.
            System.Drawing.Imaging.PixelFormat pixformat = srcImg.PixelFormat;
            bool imggray = XExportExtension.Image.IsGrayscale(srcImg);
            
            try {
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();

                System.Drawing.Bitmap img1 = srcImg;
                // Same resampling rule as DoAdd: only when ResultDPI is set and differs from the
                // horizontal resolution.
                if (img1.HorizontalResolution != m_resultDPI && m_resultDPI != -1) {
                    if (img1.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                        System.Drawing.Bitmap img2 = XExportExtension.Image.BinaryToGray(img1);
                        img2.SetResolution(img1.HorizontalResolution, img1.VerticalResolution);
                        img1.Dispose();
                        if (tempmem != null) { tempmem.Dispose(); tempmem = null; }
                        img1 = img2;
                    }
                    if (img1.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb &&
                        img1.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                        System.Drawing.Bitmap img2 = XExportExtension.Image.Clone(img1, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                        img2.SetResolution(img1.HorizontalResolution, img1.VerticalResolution);
                        img1.Dispose();
                        img1 = img2;
                    }
                    lResDPIScale = 1f / (img1.HorizontalResolution / m_resultDPI);
                    sResDPIScale = 1f / (img1.VerticalResolution / m_resultDPI);
                    XExportExtension.Resize resizefilter = new XExportExtension.Resize((int)((img1.Width) * lResDPIScale), (int)((img1.Height) * sResDPIScale));
                    // The filter results are cloned here before being stamped with the target DPI.
                    System.Drawing.Bitmap img3 = (System.Drawing.Bitmap)resizefilter.Apply(img1).Clone();
                    img3.SetResolution(m_resultDPI, m_resultDPI);
                    img1.Dispose();

                    if (pixformat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                        XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                        img1 = (System.Drawing.Bitmap)bin.Apply(img3).Clone();
                        img1.SetResolution(img3.HorizontalResolution, img3.VerticalResolution);
                    } else if (pixformat == System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                        XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                        img1 = (System.Drawing.Bitmap)filter1.Apply(img3).Clone();
                        img1.SetResolution(img3.HorizontalResolution, img3.VerticalResolution);
                    } else {
                        img1 = XExportExtension.Image.Clone(img3);
                    }
                    img3.Dispose();
                }

                // When the writer is not open, the page is written with Save to m_documentname;
                // otherwise it is appended with SaveAdd. In both cases the bitmap is then
                // disposed, and that is the caller's bitmap when no resampling took place.
                if (!((PdfSharp.TiffClass)otc).isOpen()) {
                    try {
                        ((PdfSharp.TiffClass)otc).Save(m_documentname, false, img1);
                    } catch {
                        throw;
                    }
                    img1.Dispose();
                } else {
                    try {
                        ((PdfSharp.TiffClass)otc).SaveAdd(img1);
                    } catch {
                        throw;
                    }
                    img1.Dispose();
                }
            }
            catch {
                throw ;
            }
        }

        /// <summary>
        /// Main XPS Output function, writes single page to the output xps file.
        /// </summary>
        /// <param name="srcImg">Bitmap image object for the to be added input</param>
        private void DoXAdd(System.Drawing.Bitmap srcImg) {
            try {
                // Adds an XPS page with no callback and an empty prefix, so only the debug mask
                // can add text.
                DoXAdd(srcImg, null, "");
            }
            catch {
                throw ;
            }
        }
        /// <summary>
        /// Main XPS Output function, writes single page to the output XPS file.
        /// </summary>
        /// <param name="srcImg">Bitmap image object for the to be added input</param>
        /// <param name="callback">Interface pointer to callback the superdoc to get the recoresults.</param>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "System.Drawing.Graphics.MeasureString(System.String,System.Drawing.Font)")]
        private void DoXAdd(System.Drawing.Bitmap srcImg, XExportExtension.ICallbackInterface callback, string prefix) {
            try {
                int left;
                int right;
                int top;
                string value;

                double lResDPIScale = 1;
                double sResDPIScale = 1;

                System.Drawing.Imaging.PixelFormat pixformat = srcImg.PixelFormat;
                bool imggray = XExportExtension.Image.IsGrayscale(srcImg);

                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();

                System.Drawing.Bitmap img1 = srcImg;
                bool dosearch = false;
                // Resampling follows the DoAdd rules exactly, including how binary and gray output
                // is restored.
                if (img1.HorizontalResolution != m_resultDPI && m_resultDPI != -1) {
                    if (img1.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                        System.Drawing.Bitmap img2 = XExportExtension.Image.BinaryToGray(img1);
                        img2.SetResolution(img1.HorizontalResolution, img1.VerticalResolution);
                        img1.Dispose();
                        img1 = img2;
                    }
                    if (img1.PixelFormat != System.Drawing.Imaging.PixelFormat.Format24bppRgb &&
                        img1.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed) {
                        System.Drawing.Bitmap img2 = XExportExtension.Image.Clone(img1, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                        img2.SetResolution(img1.HorizontalResolution, img1.VerticalResolution);
                        img1.Dispose();
                        img1 = img2;
                    }
                    lResDPIScale = 1f / (img1.HorizontalResolution / m_resultDPI);
                    sResDPIScale = 1f / (img1.VerticalResolution / m_resultDPI);
                    XExportExtension.Resize resizefilter = new XExportExtension.Resize((int)((img1.Width) * lResDPIScale), (int)((img1.Height) * sResDPIScale));
                    System.Drawing.Bitmap img3 = resizefilter.Apply(img1);
                    img3.SetResolution(m_resultDPI, m_resultDPI);
                    img1.Dispose();

                    if (pixformat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                        XExportExtension.IFilter bin = new XExportExtension.SISThresholdB();
                        img1 = bin.Apply(img3);
                        img1.SetResolution(img3.HorizontalResolution, img3.VerticalResolution);
                    } else if (imggray) {
                        XExportExtension.IFilter filter1 = new XExportExtension.GrayscaleRMY();
                        img1 = filter1.Apply(img3);
                    } else {
                        img1 = XExportExtension.Image.Clone(img3);
                    }
                    img3.Dispose();
                }
                
                // The page image is re-encoded in memory. Non-binary pages not already JPEG become
                // JPEG at the current JPEGQuality, and binary pages not already TIFF become CCITT
                // group 4 TIFF. The reloaded bitmap is read from resmem, which is left open.
                System.IO.MemoryStream resmem = new System.IO.MemoryStream();
                if (img1.RawFormat.Guid != System.Drawing.Imaging.ImageFormat.Jpeg.Guid && img1.PixelFormat != System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                    img1.Save(resmem, encinfojpg, encParamsJPG);
                    img1.Dispose();
                    img1 = new System.Drawing.Bitmap(resmem);
                } else if (img1.RawFormat.Guid != System.Drawing.Imaging.ImageFormat.Tiff.Guid && img1.PixelFormat == System.Drawing.Imaging.PixelFormat.Format1bppIndexed) {
                    img1.Save(resmem, encinfo, encParms);
                    img1.Dispose();
                    img1 = new System.Drawing.Bitmap(resmem);
                }

                // Page size is in 1/96 inch units: 2480 px at 300 DPI gives ceil(793.6) = 794.
                XExportExtension.XpsPage page1 = ((XExportExtension.XpsDoc)m_odocument).AddPage();
                page1.Width = System.Math.Ceiling((double)((img1.Width / img1.HorizontalResolution) * 96f));
                page1.Height = System.Math.Ceiling((double)((img1.Height / img1.VerticalResolution) * 96f));
                // Alpha 0 makes the recognition text fully transparent, so it is drawn on top of
                // the image yet stays invisible.
                System.Drawing.Color textbrush = System.Drawing.Color.FromArgb(0, System.Drawing.Color.White);
                System.Drawing.Bitmap xbmp = (System.Drawing.Bitmap)img1.Clone();
                // Unlike the PDF path, the image is drawn first and the text afterwards.
                page1.DrawImage(xbmp, 0, 0);
                System.Drawing.SizeF tstrsz = new System.Drawing.SizeF();
                System.Drawing.Font fnt = null;
                bool isout = false;
                // Same conditions as in DoAdd for drawing a text layer.
                if (m_Searchable && callback != null && callback.SuperDocIsRegular()) {
                    isout = callback.SuperDocHasResult(prefix);
                    dosearch = isout ? m_Searchable : false;
                }
                if (dosearch || gdebug == -1) {
                    // objImg and its Graphics exist only to measure strings in pixel units for the
                    // font size search.
                    System.Drawing.Bitmap objImg = new System.Drawing.Bitmap(xbmp.Width, xbmp.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
                    System.Drawing.Graphics xgfx = System.Drawing.Graphics.FromImage(objImg);
                    xgfx.PageUnit = System.Drawing.GraphicsUnit.Pixel;
                    if (gdebug != -1) {
                        // xd and yd convert pixels to 1/96 inch; for example, 0.32 at 300 DPI.
                        double xd = 96 / xbmp.HorizontalResolution;
                        double yd = 96 / xbmp.VerticalResolution;
                        RecoResultClone recret = callback.GetRecoResult(prefix, mClassifierPrefix);
                        foreach (RecoResultClone.Box b in recret.GetContent()) {
                            left = (int)(b.Left * lResDPIScale);
                            right = (int)(b.Right * lResDPIScale);
                            top = (int)(b.Top * sResDPIScale);
                            value = b.value;

                            // The rectangle starts 10 units below the box top and has zero height.
                            System.Drawing.RectangleF rct1 = new System.Drawing.RectangleF((float)(left * xd), (float)(top * yd + 10), (float)((right - left) * xd), 0);
                            for (int fsize = 4; fsize <= 72; fsize += 2) {
                                fnt = new System.Drawing.Font("Arial Unicode MS", fsize, System.Drawing.FontStyle.Regular);
                                tstrsz = xgfx.MeasureString(value, fnt);
                                // This stop rule compares against half the box width in
                                // source-scaled pixels, not the full width in page units. A 200 px
                                // box stops at the first size measuring 100 px or more.
                                if (tstrsz.Width >= (right - left) * 0.50) {
                                    fnt = new System.Drawing.Font("Arial Unicode MS", fsize - 1, System.Drawing.FontStyle.Regular);
                                    break;
                                }
                            }
                            page1.DrawString(value, fnt, textbrush, rct1);
                        }
                        recret.Clear();
                    } else {
                        // Debug mask -1: an opaque black bold test string is drawn at 10,50,
                        // fitted to 100 pixels.
                        textbrush = System.Drawing.Color.FromArgb(255, System.Drawing.Color.Black);
                        value = "Test String";
                        System.Drawing.RectangleF rct1 = new System.Drawing.RectangleF(10, 50, 100, 0);
                        for (int fsize = 4; fsize <= 72; fsize += 2) {
                            fnt = new System.Drawing.Font("Arial Unicode MS", fsize, System.Drawing.FontStyle.Bold);
                            tstrsz = xgfx.MeasureString(value, fnt);
                            if (tstrsz.Width >= 100) {
                                fnt = new System.Drawing.Font("Arial Unicode MS", fsize - 1, System.Drawing.FontStyle.Bold);
                                break;
                            }
                        }
                        page1.DrawString(value, fnt, textbrush, rct1);
                        page1.DrawString(value, fnt, textbrush, rct1);

                    }
                    xgfx.Dispose();
                    objImg.Dispose();
                }
                img1.Dispose();
            } catch  {
                throw ;
            }
        }
        #endregion

        #region Functions To Close Results

        /// <summary>
        /// Close the PDF output document
        /// </summary>
        public void Close() {
            // Saves the open PDF under m_documentname, closes and disposes it, and linearises it
            // when Linearize is on. Does nothing when no document is open.
            try {
                if (m_odocument != null) {
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).Save(m_documentname);
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).Close();
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).Dispose();
                    m_odocument = null;
                    if (m_linearize) {
                        PDFLinearize.PDFLinearize lz = new PDFLinearize.PDFLinearize();
                        string tmpfile1 = System.IO.Path.GetTempFileName();
                        lz.Linearize(m_documentname, tmpfile1);
                        System.IO.File.Delete(m_documentname);
                        System.IO.File.Move(tmpfile1, m_documentname);
                    }
                    m_documentname = "";
                }
            }
            catch {
                throw;
            }
        }

        /// <summary>
        /// Close the image output document
        /// </summary>
        public void IClose() {
            try {
                // Flushes only when the writer reports an open file. The writer object itself
                // stays in use for the next file.
                if (((PdfSharp.TiffClass)otc).isOpen()) {
                    ((PdfSharp.TiffClass)otc).flush();
                    m_documentname = "";
                }
            }
            catch {
                throw;
            }
        }

        /// <summary>
        /// Close the XPS output document
        /// </summary>
        public void XClose() {
            try {
                // Saves, closes and disposes the open XPS document, then clears the current name;
                // does nothing when none is open.
                if (m_odocument != null) {
                    ((XExportExtension.XpsDoc)m_odocument).Save();
                    ((XExportExtension.XpsDoc)m_odocument).Close();
                    ((XExportExtension.XpsDoc)m_odocument).Dispose();
                    m_odocument = null;
                    m_documentname = "";
                }
            }
            catch {
                throw;
            }
        }

        #endregion


        public int ObjectToInt(object po) {
            try {
                // Unboxing cast that succeeds only for a boxed int. A boxed long or any other type
                // throws InvalidCastException, and null throws NullReferenceException.
                return (int)po;
            } catch {
                throw;
            }
        }

        #region Dispose
        public void Dispose(){
            // Dispose(true) closes any open PDF or XPS document and releases the encoder
            // parameters and the watchdog timer.
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing) {
            try {
                // The disposed flag makes any repeated Dispose call do nothing.
                if (!this.disposed) {
                    // If disposing equals true, dispose all managed 
                    // and unmanaged resources.
                    if (disposing) {
                        if (m_odocument != null) {
                            // The open document is closed with the matching method: XClose for an
                            // XpsDoc, and Close, which saves the PDF to its file, for anything
                            // else.
                            if (!(m_odocument is XExportExtension.XpsDoc)) Close(); else XClose();
                            m_odocument = null;
                        }
                        if (encParmFlash != null) {
                            encParmFlash.Dispose();
                            encParmFlash = null;
                        }
                        if (encParmPage != null) {
                            encParmPage.Dispose();
                            encParmPage = null;
                        }
                        if (encparmCompLZW != null) {
                            encparmCompLZW.Dispose();
                            encparmCompLZW = null;
                        }
                        if (encparmComp != null) {
                            encparmComp.Dispose();
                            encparmComp = null;
                        }
                        if (encparmJPEGQual != null) {
                            encparmJPEGQual.Dispose();
                            encparmJPEGQual = null;
                        }
                        if (encParms != null) {
                            encParms.Dispose();
                            encParms = null;
                        }
                        if (encParamsJPG != null) {
                            encParamsJPG.Dispose();
                            encParamsJPG = null;
                        }
                        if (encParmMulti != null) {
                            encParmMulti.Dispose();
                            encParmMulti = null;
                        }
                        // Disposing the timer stops any further watchdog ticks.
                        if (WDTimer != null) {
                            WDTimer.Dispose();
                            WDTimer = null;
                        }
                    }
                    // Indicate that the instance has been disposed.
                    disposed = true;
                }
            } catch  {
                throw;
            }
        }

        #endregion Dispose

    }
}
