/*
 * Writes page images, image files, image buffers and imported PDF pages into PDF files, as plain
 * PDF or as PDF/A with an optional hidden word layer taken from recognition results. The caller
 * initializes with a controller, sets options through the properties, then adds content, naming
 * the target path on every call. ManagePDFDocument keeps one PdfDocument open and saves it
 * whenever a new path arrives; Close or Dispose saves the last one. Every image path ends in
 * DoAdd, which builds the page. In out-of-process mode, properties and add calls are forwarded to
 * a remote control held by XCommon.
 */
using System;
using System.Collections.Generic;
using PdfSharp;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.IO;
using Zendelor.AddIn.DCore;
using Microsoft.Win32;
using System.Diagnostics;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using XExportExtension;
using System.Xml;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using System.Threading;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.Filters;
using Zendelor.DRecoResult.Interop;
using PDFLinearize;

namespace XExportExtension
{
    /// <summary>
    /// COM identity of the writer: the GUID and ProgId let COM clients create it.
    /// ClassInterfaceType.None means no class interface is generated, so clients reach members only
    /// through the implemented interfaces such as XPdfWriterInterface.
    /// </summary>
    [Guid("4F9E280B-1667-44d4-A66F-CD2F37D48DCC"), ProgId("Zendelor.XExportExtension.XPdfWriter")]
    [ClassInterface(ClassInterfaceType.None)]
    public class XPdfWriter : IDisposable, XPdfWriterInterface
    {
        /// <summary>
        /// JPEG quality for the TiffClass and for new PdfDocuments, held in 0 to 100 by the
        /// JPEGQuality setter. Initlocals uses the same value to seed encparmJPEGQual.
        /// </summary>
        private int m_jpegqual = 75;
        /// <summary>
        /// Codec and encoder objects built once in Initlocals: TIFF and JPEG codecs plus preset
        /// parameters for multi-frame saving, CCITT4 and LZW compression and JPEG quality. Dispose
        /// releases the parameter objects one by one.
        /// </summary>
        private ImageCodecInfo encinfo;
        private ImageCodecInfo encinfojpg;
        private Encoder saveenc;
        private Encoder compenc;
        private Encoder qualenc;
        private EncoderParameters encParms;
        private EncoderParameters encParamsJPG;
        private EncoderParameter encParmMulti;
        private EncoderParameter encParmPage;
        private EncoderParameter encParmFlash;
        private EncoderParameter encparmComp;
        private EncoderParameter encparmCompLZW;
        private EncoderParameter encparmJPEGQual;
        /// <summary>
        /// Option fields used by the in-process code. In out-of-process mode the property setters
        /// forward to the remote control and leave these fields at their previous values.
        /// </summary>
        private bool m_Searchable = true;
        private bool m_usejpeg2000 = false;
        private bool m_usejbig2 = false;
        /// <summary>
        /// JPEG2000 quality copied into the options of a non-PDF/A document when UseJPEG2000 is on.
        /// The setter accepts only values above zero.
        /// </summary>
        private int m_jpeg2000quality = 128;
        /// <summary>
        /// DEFAULT is handled like FScanImage in AddPage. Enum members ordered from RScanImage
        /// onward are treated as rear-side images, both for choosing the sheet side and for the
        /// missing-image rule.
        /// </summary>
        private EImageToUse m_imagetype = EImageToUse.DEFAULT;
        private bool m_DoRotation = true;
        /// <summary>
        /// Target resolution for DoAdd. The value -1 keeps each bitmap's own resolution; any other
        /// value must lie between 51 and 400.
        /// </summary>
        private int m_resultDPI = -1;
        /// <summary>
        /// PDF/A switch and conformance level, "A" or "B". ManagePDFDocument reads both only when
        /// it creates a document, which is why their setters refuse changes while a document is
        /// open.
        /// </summary>
        private bool m_PDFA = false;
        private string m_PDFALevel = "A";
        /// <summary>
        /// Filters for AddPage and AddPages. Deleted superdocs and attachments are skipped unless
        /// the matching flag is set. m_IncludeRearPages makes AddPage add the rear image after the
        /// front one.
        /// </summary>
        private bool m_exportdeleted =false;
        private bool m_exportattachments = false;
        private bool m_IncludeRearPages = false;
        /// <summary>
        /// When set, every saved file is linearized into a temporary file that then replaces it,
        /// both in ManagePDFDocument and in Close.
        /// </summary>
        private bool m_linearize = false;
        /// <summary>
        /// Prefix joined with csCtxOptimizedRecoName to name the optimized recognition result, and
        /// passed to the classifier lookups in DoAdd. With the defaults the name is
        /// "ContextEngine_CtxOptimizedReco".
        /// </summary>
        private string mClassifierPrefix = "ContextEngine_";

        /// <summary>
        /// csRecoOptimizeMode is fixed at 2, so DoAdd first looks for an existing optimized result
        /// under the prefixed name. In mode 1 DoAdd reads word text through ProcessWord instead of
        /// GetWordText.
        /// </summary>
        private string csCtxOptimizedRecoName = "CtxOptimizedReco";
        private int csRecoOptimizeMode = 2;

        /// <summary>
        /// XMP packet template for PDF/A files. ManagePDFDocument replaces the tokens DateDate,
        /// versionversion, uidd:uidd and __AB__ with the creation date, the assembly version, the
        /// document GUID and the conformance level before embedding it.
        /// </summary>
        private string m_metadata = "<x:xmpmeta xmlns:x=\"adobe:ns:meta/\" x:xmptk=\"Adobe XMP Core 4.0-c316 44.253921, Sun Oct 01 2006 17:14:39\">\r\n<rdf:RDF xmlns:rdf=\"http://www.w3.org/1999/02/22-rdf-syntax-ns#\">\r\n<rdf:Description rdf:about=\"\"\r\nxmlns:xap=\"http://ns.adobe.com/xap/1.0/\">\r\n<xap:ModifyDate>DateDate</xap:ModifyDate>\r\n<xap:CreateDate>DateDate</xap:CreateDate>\r\n<xap:MetadataDate>DateDate</xap:MetadataDate>\r\n<xap:CreatorTool>EvvaTro</xap:CreatorTool>\r\n</rdf:Description>\r\n<rdf:Description rdf:about=\"\"\r\nxmlns:dc=\"http://purl.org/dc/elements/1.1/\">\r\n<dc:format>application/pdf</dc:format>\r\n</rdf:Description>\r\n<rdf:Description rdf:about=\"\"\r\nxmlns:xapMM=\"http://ns.adobe.com/xap/1.0/mm/\">\r\n<xapMM:DocumentID>uidd:uidd</xapMM:DocumentID>\r\n<xapMM:History>\r\n<rdf:Seq>\r\n<rdf:li>\r\n<rdf:Description rdf:about=\"\" xmlns:stEvt=\"http://ns.adobe.com/xap/1.0/sType/ResourceEvent#\">\r\n<stEvt:action>created</stEvt:action>\r\n<stEvt:softwareAgent>EvvaTro</stEvt:softwareAgent>\r\n<stEvt:parameters>XMP by EvvaTro XExportextension</stEvt:parameters>\r\n<stEvt:when>DateDate</stEvt:when>\r\n</rdf:Description>\r\n</rdf:li>\r\n</rdf:Seq>\r\n</xapMM:History>\r\n</rdf:Description>\r\n<rdf:Description rdf:about=\"\"\r\nxmlns:pdfaid=\"http://www.aiim.org/pdfa/ns/id/\">\r\n<pdfaid:part>1</pdfaid:part>\r\n<pdfaid:conformance>__AB__</pdfaid:conformance>\r\n</rdf:Description>\r\n<rdf:Description xmlns:pdf=\"http://ns.adobe.com/pdf/1.3/\" rdf:about=\"\">\r\n<pdf:Producer>EvvaTro versionversion</pdf:Producer>\r\n</rdf:Description>\r\n</rdf:RDF>\r\n</x:xmpmeta>\r\n";

        /// <summary>
        /// When true, superdocs handed to AddPage and AddPages are disposed once they are written
        /// or skipped, and also before AddPage throws for a wrong level or a missing front image.
        /// </summary>
        private bool m_disposesheets = true;
        /// <summary>
        /// otc holds the TiffClass from NewTiffClass; it is passed to every ImageCheck call and
        /// receives JPEGQuality updates. m_odocument is the open PdfDocument and is null whenever
        /// no output file is open.
        /// </summary>
        private object otc;
        private object m_odocument;
        private bool disposed = false;
        /// <summary>
        /// Controller stored by Initialize. It is used for license checks, debug logging and
        /// starting the remote process.
        /// </summary>
        private Zendelor.AddIn.DCore.Controller gCtr;
        /// <summary>
        /// Debug mask, loaded from the registry in Initialize. The value -1 leaves PDF/A content
        /// streams uncompressed and makes DoAdd draw a visible test string in place of the word
        /// layer.
        /// </summary>
        private int gdebug = 0;
        /// <summary>
        /// Set by Initialize. Every property and every add method refuses to work until it is true.
        /// </summary>
        private bool initialized = false;
        private XExportExtensionCommon XCommon;
        /// <summary>
        /// Remote process, IPC channel and mode flag. XCommon.NewRemoteClass fills them in when
        /// Initialize is asked for out-of-process work.
        /// </summary>
        private IpcChannel m_ipcClientChannel;
        private Process remoteproces;
        private bool m_outofprocess = false;
        /// <summary>
        /// Written by AddPagesThread on the worker thread and read after DoCallbackCommand returns.
        /// Because it is a single field, only one remote page export can run at a time.
        /// </summary>
        private Exception threadexception;
        /// <summary>
        /// Batch id passed by reference to every CheckLicense call.
        /// </summary>
        private string m_batchid = "";

        /// <summary>
        /// Path of the open output file, empty when none is open. ManagePDFDocument compares each
        /// incoming path with it to decide whether to save the current file and start a new one.
        /// </summary>
        string m_documentname = "";

        /// <summary>
        /// Hooks assembly resolution and the domain-unload and process-exit events to XCommon
        /// handlers, then builds the encoder objects. A new writer still needs Initialize before
        /// any property or add call works.
        /// </summary>
        public XPdfWriter()
        {
            XCommon = new XExportExtensionCommon();
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(XCommon.AssResolveEventHandler);
            AppDomain.CurrentDomain.DomainUnload += new EventHandler(XCommon.DomainUnloadHandler); 
            AppDomain.CurrentDomain.ProcessExit += new EventHandler(XCommon.DomainUnloadHandler); 
            Initlocals();
        }

        /// <summary>
        /// Builds the codec and parameter objects once per instance. encParms carries CCITT4
        /// compression and encParamsJPG carries the current JPEG quality; the JPEGQuality setter
        /// later replaces the latter.
        /// </summary>
        void Initlocals()
        {
            encinfo = XCommon.GetEncoderClsid("image/tiff");
            encinfojpg = XCommon.GetEncoderClsid("image/jpeg");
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
            encParms.Param[0] = encparmComp;
            encParamsJPG.Param[0] = encparmJPEGQual;
            NewTiffClass();
        }

        /// <summary>
        /// Creates the TiffClass used for decoding. The field is typed object and is cast back to
        /// TiffClass at each use.
        /// </summary>
        void NewTiffClass()
        {
            otc = (object)new TiffClass();
        }

        /// <summary>
        /// inits this Extension
        /// </summary>
        /// <param name="Application">
        /// EvvaTro Controller instance
        /// </param>
        public void Initialize(object Application)
        {
            // COM entry point: wraps the interop controller in the managed Controller and runs the
            // in-process initialization. Exceptions are rethrown unchanged.
            try
            {
                Initialize(new Zendelor.AddIn.DCore.Controller((Zendelor.DCore.Interop.Controller)Application), false);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// inits this Extension to use an Out of process Extension
        /// </summary>
        /// <param name="Application">
        /// EvvaTro Controller instance
        /// </param>
        public void InitializeOutOfProcess(object Application)
        {
            // Same wrapping as Initialize(object) but requests a remote process. If that process
            // cannot be started, the shared initializer throws ApplicationException.
            try
            {
                Initialize(new Zendelor.AddIn.DCore.Controller((Zendelor.DCore.Interop.Controller)Application), true);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// inits this Extension
        /// </summary>
        /// <param name="Application">
        /// EvvaTro Controller instance
        /// </param>
        public void Initialize(Zendelor.AddIn.DCore.Controller Application)
        {
            try
            {
                Initialize(Application, false);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Shared initializer behind all overloads. It stores the controller, checks the license,
        /// loads the debug mask and, when asked, starts the remote control. A disposed writer
        /// refuses to initialize.
        /// </summary>
        public void Initialize(Zendelor.AddIn.DCore.Controller Application, bool outofprocess)
        {
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            try
            {
                gCtr = Application;
                // A failing license check is ignored here. AddPage and AddPages repeat the check
                // and let its exception propagate, so licensing is enforced at export time.
                try
                {
                    XCommon.CheckLicense(gCtr, "XExportPDF", ref m_batchid);
                }
                catch { }
                // initialized is set before the registry read and the remote start. If either of
                // those throws, the instance still counts as initialized, and m_outofprocess stays
                // false.
                initialized = true;
                // A missing value yields the default "0" and a missing key yields null; both
                // convert to 0. Text that is not a number makes Convert.ToInt32 throw.
                gdebug = Convert.ToInt32(Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\Jalnevo\XExportExtension", "DebugMask", "0"));

                if (outofprocess)
                {
                    if (!XCommon.NewRemoteClass(gCtr, ref remoteproces, ref m_ipcClientChannel, "XExport"))
                    {
                        throw new ApplicationException("Unable to initialize RemoteClass");
                    }
                    else
                    {
                        m_outofprocess = true;
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Each property below follows the same order: refuse after Dispose, refuse before
        /// Initialize, then forward to the remote control in out-of-process mode or use the local
        /// field. Here the getter throws NotSupportedException and the setter throws
        /// ApplicationException when the writer is not initialized.
        /// </summary>
        public string ClassifierPrefix
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).ClassifierPrefix;
                }
                else
                {
                    return mClassifierPrefix;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).ClassifierPrefix = value;
                }
                else
                {
                    mClassifierPrefix = value;
                }
            }
        }

        /// <summary>
        /// Chooses which superdoc image AddPage reads first. The enum crosses the remote boundary
        /// as an int in both directions.
        /// </summary>
        public EImageToUse ImageToUse
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return (EImageToUse)((IXExportInterface)XCommon.xexControl).ImageToUse;
                }else{
                    return m_imagetype;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).ImageToUse = (int)value;
                }
                else
                {
                    m_imagetype = value;
                }
            }
        }

        /// <summary>
        /// Resolution pages are resampled to in DoAdd. The setter validates the value before
        /// forwarding it, so the remote side also only receives accepted values.
        /// </summary>
        public int ResultDPI
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).ResultDPI;
                }
                else
                {
                    return m_resultDPI;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                // Accepted values are -1 or 51 through 400. For example, 50 fails the lower bound,
                // 401 fails the upper bound, and -1 fails the range but passes the inner exception
                // for it.
                if (value > 400 || value <= 50)
                {
                    if (value != -1)
                    {
                        throw new ApplicationException("Illegal value " + value.ToString() + " for ResultDPI");
                    }
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).ResultDPI = value;
                }
                else
                {
                    m_resultDPI = value;
                }
            }
        }


        /// <summary>
        /// Takes effect only for non-PDF/A documents, and only when ManagePDFDocument creates the
        /// next file; an open document keeps its options.
        /// </summary>
        public bool UseJPEG2000
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).UseJPEG2000;
                }
                else
                {
                    return m_usejpeg2000;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).UseJPEG2000 = value;
                }
                else
                {
                    m_usejpeg2000 = value;
                }
            }
        }

        /// <summary>
        /// Like UseJPEG2000, this is read only when a non-PDF/A document is created. PDF/A
        /// documents always have JBIG2 turned off.
        /// </summary>
        public bool UseJBIG2
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).UseJBIG2;
                }
                else
                {
                    return m_usejbig2;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).UseJBIG2 = value;
                }
                else
                {
                    m_usejbig2 = value;
                }
            }
        }

        /// <summary>
        /// Turns on the hidden word layer in DoAdd. It only has an effect for pages that arrive
        /// with a superdoc of kind edkDocument whose page result exists.
        /// </summary>
        public bool MakeSearchable
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).MakeSearchable;
                }
                else
                {
                    return m_Searchable;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).MakeSearchable = value;
                }
                else
                {
                    m_Searchable = value;
                }
            }
        }

        /// <summary>
        /// Lets AddPage turn each image by the rotation stored in the page's recognition result
        /// before it is added.
        /// </summary>
        public bool DoRotation
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).DoRotation;
                }
                else
                {
                    return m_DoRotation;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).DoRotation = value;
                }
                else
                {
                    m_DoRotation = value;
                }
            }
        }

        /// <summary>
        /// Debug mask; the value -1 switches both DoAdd and ManagePDFDocument into their debug
        /// behavior.
        /// </summary>
        public Int32 DebugMask
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).DebugMask;
                }
                else
                {
                    return gdebug;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).DebugMask = value;
                }
                else
                {
                    // In-process, the new mask goes to both this instance and XCommon, so logging
                    // follows the same value.
                    gdebug = value;
                    XCommon.DebugMask = value;
                }
            }
        }

        /// <summary>
        /// Switch between plain PDF and PDF/A output for the next document created.
        /// </summary>
        public bool PDFA
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).PDFA;
                }
                else
                {
                    return m_PDFA;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).PDFA = value;
                }
                else
                {
                    // Changing the mode is refused while a document is open, because its metadata,
                    // output intent and options were fixed at creation. Setting the current value
                    // again is always allowed.
                    if (m_PDFA != value)
                    {
                        if (m_odocument != null)
                        {
                            throw new ApplicationException("Unable to change PDF type on an open Document");
                        }
                    }
                    m_PDFA = value;
                }
            }
        }

        /// <summary>
        /// PDF/A conformance level written into the XMP packet and used to decide tagging and
        /// paragraph marks.
        /// </summary>
        public string PDFALevel
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).PDFALevel;
                }
                else
                {
                    return m_PDFALevel;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).PDFALevel = value;
                }
                else
                {
                    // The open-document check runs before the A/B check. An invalid level set
                    // while a document is open therefore reports the open-document error first.
                    if (m_PDFALevel != value)
                    {
                        if (m_odocument != null)
                        {
                            throw new ApplicationException("Unable to change PDF Conformance on an open Document");
                        }
                    }
                    if (value != "A" && value != "B")
                    {
                        throw new ApplicationException("Conformance Level must be A or B");
                    }
                    m_PDFALevel = value;
                }
            }
        }

        /// <summary>
        /// When false, AddPage and AddPages skip superdocs in the deleted state.
        /// </summary>
        public bool ExportDeleted
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).ExportDeleted;
                }
                else
                {
                    return m_exportdeleted;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).ExportDeleted = value;
                }
                else
                {
                    m_exportdeleted = value;
                }
            }
        }

        /// <summary>
        /// When false, AddPage skips superdocs of kind edkAttachment.
        /// </summary>
        public bool ExportAttachments
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).ExportAttachments;
                }
                else
                {
                    return m_exportattachments;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).ExportAttachments = value;
                }
                else
                {
                    m_exportattachments = value;
                }
            }
        }

        /// <summary>
        /// When true, AddPage follows each front image with the rear counterpart of the same image
        /// type.
        /// </summary>
        public bool IncludeRearPages
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).IncludeRearPages;
                }
                else
                {
                    return m_IncludeRearPages;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).IncludeRearPages = value;
                }
                else
                {
                    m_IncludeRearPages = value;
                }
            }
        }

        /// <summary>
        /// When true, each file is linearized after it is saved.
        /// </summary>
        public bool Linearize
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).Linearize;
                }
                else
                {
                    return m_linearize;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).Linearize = value;
                }
                else
                {
                    m_linearize = value;
                }
            }
        }

        /// <summary>
        /// Controls whether AddPage and AddPages dispose the superdocs passed to them.
        /// </summary>
        public bool DisposeSheets
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).DisposeSheets;
                }
                else
                {
                    return m_disposesheets;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).DisposeSheets = value;
                }
                else
                {
                    m_disposesheets = value;
                }
            }
        }

        /// <summary>
        /// Quality used for JPEG output in the TiffClass and in new PdfDocuments.
        /// </summary>
        public int JPEGQuality
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).JPEGQuality;
                }
                else
                {
                    return m_jpegqual;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                try
                {
                    if (m_outofprocess)
                    {
                        ((IXExportInterface)XCommon.xexControl).JPEGQuality = value;
                    }
                    else
                    {
                        // Values outside 0 to 100 are logged and rejected, and the previous
                        // quality stays in place.
                        if (value >= 0 && value <= 100)
                        {
                            m_jpegqual = value;
                        }
                        else
                        {
                            XCommon.log_debug2(gCtr, "JPEGQuality", "Illegal value " + value.ToString() + " for JPEGQuality");
                            throw new ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality");
                        }
                        // The old quality parameter is disposed and a new one is built with the
                        // accepted value, then placed in encParamsJPG. The TiffClass gets the same
                        // value. An already open PdfDocument keeps the quality it was created
                        // with.
                        encparmJPEGQual.Dispose();
                        encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
                        encParamsJPG.Param[0] = encparmJPEGQual;
                        ((TiffClass)otc).JPEGQuality = m_jpegqual;
                    }
                }
                catch
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Quality passed to JPEG2000 encoding in non-PDF/A documents.
        /// </summary>
        public int JPEG2000Quality
        {
            get
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    return ((IXExportInterface)XCommon.xexControl).JPEG2000Quality;
                }
                else
                {
                    return m_jpeg2000quality;
                }
            }
            set
            {
                if (disposed)
                {
                    throw new ObjectDisposedException("XPdfWriter");
                }
                if (!initialized)
                {
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                try
                {
                    // Out of process the value is forwarded without checks. In-process, zero and
                    // negative values are rejected.
                    if (m_outofprocess)
                    {
                        ((IXExportInterface)XCommon.xexControl).JPEG2000Quality = value;
                    }
                    else if (value > 0)
                    {
                        m_jpeg2000quality = value;
                    }
                    else
                    {
                        throw new ApplicationException("Illegal value for JPEG2000Quality");
                    }
                }
                catch
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Switches the output file. When the path differs from the open one, it saves, closes and
        /// optionally linearizes the current document, then creates a new PdfDocument for the new
        /// path. For PDF/A it also attaches the metadata stream and output intent.
        /// </summary>
        internal void ManagePDFDocument(string NewName)
        {
            try
            {
                // Repeated calls with the open path do nothing, so successive adds append to the
                // same document; only a different path triggers a save.
                if (NewName != m_documentname)
                {
                    if (m_odocument != null)
                    {
                        XCommon.log_debug2(gCtr, "ManagePDFDocument", "Saving to " + m_documentname);
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Save(m_documentname);
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Close();
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Dispose();
                        m_odocument = null;
                        // Linearization writes to a new temporary file; the saved original is
                        // deleted and the temporary file is moved into its place.
                        if (m_linearize)
                        {
                            PDFLinearize.PDFLinearize pl = new PDFLinearize.PDFLinearize();
                            string templinearizefile = Path.GetTempFileName();
                            pl.Linearize(m_documentname, templinearizefile);
                            File.Delete(m_documentname);
                            File.Move(templinearizefile, m_documentname);
                        }
                        m_documentname = "";
                        XCommon.log_debug2(gCtr, "ManagePDFDocument", "Saving to " + m_documentname + " done!");
                    }
                    // An existing file that PdfReader recognizes as PDF is never overwritten. This
                    // also applies to a file this writer saved earlier, so naming it again after a
                    // switch or Close throws.
                    if (File.Exists(NewName) && PdfReader.TestPdfFile(NewName) != 0)
                    {
                        throw new ApplicationException("File: " + NewName + " already exists");
                    }
                    else
                    {
                        // File.Create creates a missing file, or truncates an existing non-PDF
                        // file, to zero length. The empty file claims the path until the document
                        // is saved into it.
                        FileStream odiskfile = File.Create(NewName);
                        odiskfile.Dispose();
                        m_odocument = (object)new PdfSharp.Pdf.PdfDocument();
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.CompressContentStreams = true;
                        ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.NoCompression = false;
                        // Plain PDF documents get fixed producer and creator strings, the current
                        // JPEG quality, and JPEG2000 or JBIG2 only when those options are on.
                        if (!m_PDFA)
                        {
                            XCommon.log_debug2(gCtr, "ManagePDFDocument", "Generating non PDF/A document");
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Elements.SetString("/Producer", "XPdfWriter");
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Creator = "XPdfWriter";
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Keywords = "";
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.JPEGQuality = m_jpegqual;
                            if (m_usejpeg2000)
                            {
                                XCommon.log_debug2(gCtr, "ManagePDFDocument", "Using JPEG200");
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJpeg2000 = true;
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.JPEG2000Quality = m_jpeg2000quality;
                            }
                            if (m_usejbig2)
                            {
                                XCommon.log_debug2(gCtr, "ManagePDFDocument", "Using JBIG2");
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJBIG2 = true;
                            }
                        }
                        else
                        {
                            // PDF/A documents turn JBIG2 and JPEG2000 off, are tagged for level A,
                            // and get an XMP metadata stream and an sRGB output intent added to
                            // the catalog.
                            XCommon.log_debug2(gCtr, "ManagePDFDocument", "Generating PDF/A document");
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Elements.SetString("/Producer", "EvvaTro " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString());
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.Creator = "EvvaTro";
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.JPEGQuality = m_jpegqual;
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJBIG2 = false;
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.UseJpeg2000 = false;
                            if (this.PDFALevel == "A")
                            {
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.TaggedDocument = true;
                            }

                            // A debug mask of -1 leaves content streams uncompressed, overriding
                            // the earlier setting.
                            if (this.DebugMask == -1)
                            {
                                ((PdfSharp.Pdf.PdfDocument)m_odocument).Options.CompressContentStreams = false;
                            }

                            // Metadata dictionary with /Type /Metadata and /Subtype /XML. Its
                            // stream holds the filled-in XMP template.
                            PdfDictionary newitem = new PdfDictionary((PdfSharp.Pdf.PdfDocument)m_odocument);

                            newitem.Elements.SetName("/Type", "/Metadata");
                            newitem.Elements.SetName("/Subtype", "/XML");
                            String metadatestring;

                            // The date text is the sortable "s" form followed by the "zzz" offset,
                            // giving yyyy-MM-ddTHH:mm:ss+hh:mm. The same text replaces every
                            // DateDate token.
                            metadatestring = ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.CreationDate.ToString("s") + ((PdfSharp.Pdf.PdfDocument)m_odocument).Info.CreationDate.ToString("zzz");
                            XmlDocument xd = new XmlDocument();
                            XmlProcessingInstruction xdi;
                            // The packet is wrapped between xpacket begin and end processing
                            // instructions, each followed by CRLF. The begin attribute holds a
                            // byte order mark character.
                            xdi = xd.CreateProcessingInstruction("xpacket", "begin=\"\uFEFF\" id=\"W5M0MpCehiHzreSzNTczkc9d\"");
                            String m;
                            m = xdi.OuterXml + "\r\n" + m_metadata.Replace("DateDate", metadatestring);
                            m = m.Replace("versionversion", string.Format("{0}", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()));
                            // The document GUID loses its hyphens, so uidd:uidd becomes "uidd:"
                            // followed by 32 hex digits.
                            m = m.Replace("uidd:uidd", "uidd:" + ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.FirstDocumentGuid.ToString().Replace("-", ""));
                            m = m.Replace("__AB__", m_PDFALevel);
                            xdi = xd.CreateProcessingInstruction("xpacket", "end=\"w\"");
                            m = m + xdi.OuterXml + "\r\n";
                            // The packet is stored as UTF-8 without a filter. The dictionary is
                            // registered as an indirect object before the catalog's /Metadata
                            // entry refers to it.
                            Byte[] ab = System.Text.Encoding.UTF8.GetBytes(m);
                            newitem.CreateStream(ab);
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.AddObject(newitem);
                            PdfCatalog Catalog = ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.Catalog;
                            Catalog.Elements.Add("/Metadata", newitem);
                            // The ICC profile comes from the assembly resources and is
                            // Flate-encoded here, so the dictionary must declare /Filter
                            // /FlateDecode itself. /N 3 states three color components.
                            newitem = new PdfDictionary((PdfSharp.Pdf.PdfDocument)m_odocument);
                            newitem.Elements.SetInteger("/N", 3);
                            newitem.Elements.SetName("/Filter", "/FlateDecode");
                            ab = global::XExportExtensionCOM.Properties.Resources.sRGB_IEC61966_2_1;
                            FlateDecode f = new FlateDecode();
                            newitem.CreateStream(f.Encode(ab));
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.AddObject(newitem);
                            // OutputIntent of subtype GTS_PDFA1 pointing at the profile stream. It
                            // is placed in an array that becomes the catalog's /OutputIntents.
                            PdfDictionary pdfad = new PdfDictionary((PdfSharp.Pdf.PdfDocument)m_odocument);
                            pdfad.Elements.SetString("/Info", "sRGB IEC61966_2.1");
                            pdfad.Elements.SetName("/S", "/GTS_PDFA1");
                            pdfad.Elements.SetString("/OutputConditionIdentifier", "Custom");
                            pdfad.Elements.SetString("/OutputCondition", "sRGB IEC61966-2.1");
                            pdfad.Elements.SetName("/Type", "/OutputIntent");
                            pdfad.Elements.Add("/DestOutputProfile", newitem);
                            PdfArray pdfarray = new PdfArray((PdfSharp.Pdf.PdfDocument)m_odocument);
                            pdfarray.Elements.Add(pdfad);
                            ((PdfSharp.Pdf.PdfDocument)m_odocument).Internals.AddObject(pdfarray);
                            Catalog.Elements.Add("/OutputIntents", pdfarray);
                        }
                        XCommon.log_debug2(gCtr, "ManagePDFDocument", "Generating PDF-Document " + NewName + " finished");
                        // The new path is recorded only after the document is fully set up.
                        m_documentname = NewName;
                    }
                }
            }
            catch 
            {
                throw;
            }
        }

        

        

        /// <summary>
        /// Adds an Image to the current Document
        /// If Fullpath <> current open file it will be saved and a new file will be opened
        /// </summary>
        /// <param name="Fullpath">Path of the Output Document</param>
        /// <param name="Filename">Path for the Input Document</param>
        public void AddImageEx(string Fullpath, string Filename, EImageType imtype)
        {
            // Local path: opens or switches the output file, reads the whole input file, decodes
            // it with ImageCheck and adds each frame, converted to imtype, as its own page without
            // a word layer.
            Bitmap extbitmap = null;
            Byte[] extimage = null;
            int pagecnt = 0;
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            try
            {
                if (!initialized)
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                // Out of process the call is forwarded with imtype as int and nothing is done
                // locally.
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).AddImageEx(Fullpath, Filename, (int)imtype);
                    return;
                }
                else
                {
                    ManagePDFDocument(Fullpath);
                    if (File.Exists(Filename) == false)
                    {
                        throw new ApplicationException("File: " + Filename + " does not exists");
                    }
                    // FileShare.ReadWrite lets the read succeed while another process still has
                    // the file open for writing.
                    using (BinaryReader extbr = new BinaryReader(File.Open(Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                    {
                        extimage = new Byte[extbr.BaseStream.Length];
                        extbr.Read(extimage, 0, (Int32)extbr.BaseStream.Length);
                    }
                    if ((XCommon.ImageCheck(extimage, ref extbitmap, (TiffClass)otc)) == false)
                    {
                        throw new ApplicationException("Unknown ImageFormat");
                    }
                    // Multi-page input: each frame is taken as its own bitmap, converted to the
                    // requested type and handed to DoAdd.
                    if ((pagecnt = extbitmap.GetFrameCount(FrameDimension.Page)) > 1)
                    {
                        Bitmap mypage = null;
                        int cnt = -1;
                        while (++cnt < pagecnt)
                        {
                            extbitmap.SelectActiveFrame(FrameDimension.Page, cnt);
                            // Image.Bilevel gets the first try at the frame. When it returns null,
                            // the active frame is cloned at full size in its own pixel format.
                            mypage = Image.Bilevel(extimage, cnt, extbitmap) ?? extbitmap.Clone(new Rectangle(0, 0, extbitmap.Width, extbitmap.Height), extbitmap.PixelFormat);
                            // Binary forces 1bpp through SISThresholdB, Gray forces 8bpp through
                            // GrayscaleRMY, and Color forces 24bpp through Image.Clone. Default
                            // leaves the frame as decoded, and frames already in the target format
                            // are kept.
                            switch (imtype)
                            {
                                case EImageType.Binary:
                                    if (mypage.PixelFormat != PixelFormat.Format1bppIndexed)
                                    {
                                        SISThresholdB astrafilter = new SISThresholdB();
                                        mypage = astrafilter.Apply((Bitmap)mypage.Clone());
                                    }
                                    break;
                                case EImageType.Gray:
                                    if (mypage.PixelFormat != PixelFormat.Format8bppIndexed)
                                    {
                                        GrayscaleRMY grayfilter = new GrayscaleRMY();
                                        mypage = grayfilter.Apply((Bitmap)mypage.Clone());
                                    }
                                    break;
                                case EImageType.Color:
                                    if (mypage.PixelFormat != PixelFormat.Format24bppRgb)
                                    {
                                        mypage = Image.Clone(mypage, PixelFormat.Format24bppRgb);
                                    }
                                    break;
                                default:
                                    break;
                            }
                            // Each converted page is handed to DoAdd inside a using block, so it
                            // is released before the next frame is selected.
                            using (Bitmap f = mypage)
                            {
                                DoAdd(f);
                            }
                        }
                        mypage.Dispose();
                    } 
                    else
                    {
                        // Single-frame input gets the same conversions; the converted bitmap
                        // replaces extbitmap and is then added.
                        switch (imtype)
                        {
                            case EImageType.Binary:
                                if (extbitmap.PixelFormat != PixelFormat.Format1bppIndexed)
                                {
                                    SISThresholdB astrafilter = new SISThresholdB();
                                    extbitmap = astrafilter.Apply((Bitmap)extbitmap.Clone());
                                }
                                break;
                            case EImageType.Gray:
                                if (extbitmap.PixelFormat != PixelFormat.Format8bppIndexed)
                                {
                                    GrayscaleRMY grayfilter = new GrayscaleRMY();
                                    extbitmap = grayfilter.Apply((Bitmap)extbitmap.Clone());
                                }
                                break;
                            case EImageType.Color:
                                if (extbitmap.PixelFormat != PixelFormat.Format24bppRgb)
                                {
                                    extbitmap = Image.Clone(extbitmap, PixelFormat.Format24bppRgb);
                                }
                                break;
                            default:
                                break;
                        }
                        DoAdd(extbitmap);
                    }
                    extbitmap.Dispose();
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // Temporary files made by XCommon are removed whether the add succeeded or threw.
                XCommon.DeleteTempFiles();
            }
        }

        /// <summary>
        /// Adds an Image to the current Document
        /// If Fullpath <> current open file it will be saved and a new file will be opened
        /// </summary>
        /// <param name="Fullpath">Path of the Output Document</param>
        /// <param name="Filename">Path for the Input Document</param>
        public void AddImage(string Fullpath, string Filename)
        {
            // Same as AddImageEx with EImageType.Default, so each image is added without
            // conversion.
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            try
            {
                AddImageEx(Fullpath, Filename, EImageType.Default);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// COM overload: wraps the interop superdoc in the managed SuperDoc and adds it.
        /// </summary>
        public void AddPage(string Fullpath, object superdoc)
        {
            try
            {
                AddPage(Fullpath, new Zendelor.AddIn.DCore.SuperDoc((Zendelor.DCore.Interop.SuperDoc)superdoc));
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Adds an EvvaTro Page to the current Document
        /// If Fullpath <> current open file it will be saved and a new file will be opened
        /// </summary>
        /// <param name="Fullpath">Path of the Output Document</param>
        /// <param name="superdoc">EvvaTro Page to add</param>
        public void AddPage(string Fullpath, Zendelor.AddIn.DCore.SuperDoc superdoc)
        {
            // Adds one page superdoc, front image first and optionally its rear image, as pages
            // with an optional word layer. Out of process it runs the remote export on a worker
            // thread.
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            PixelFormat pixeltype;
            bool isgray = false;
            Bitmap extbitmap=null;
            // useimage starts from the configured image type and moves to its rear counterpart
            // when rear pages are included.
            EImageToUse useimage = m_imagetype;
            try
            {
                if (!initialized)
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                // Only level-0 superdocs are pages. Anything else is disposed when DisposeSheets
                // is on, and then rejected.
                if (superdoc.Level != 0)
                {
                    if (m_disposesheets)
                    {
                        superdoc.Dispose();
                    }
                    throw new ArgumentException("Not a Page superdoc");
                }
                // The license is checked for every page, and a failure propagates to the caller.
                try
                {
                    XCommon.CheckLicense(gCtr, "XExportPDF", ref m_batchid);
                }
                catch (Exception)
                {
                    throw;
                }
                // Out of process, the remote call runs on a worker thread. This thread waits until
                // the worker has started, then serves callbacks in DoCallbackCommand. Any exception
                // the worker stored is rethrown here.
                if (m_outofprocess)
                {
                    // Parameter layout for AddPagesThread: mode 1 selects the remote AddPage,
                    // followed by the path and the callback used to serve the remote side.
                    XExportCallback callback = new XExportCallback();
                    List<object> parameters = new List<object>();
                    parameters.Add(1);
                    parameters.Add(Fullpath);
                    parameters.Add(callback);
                    Thread t = new Thread(new ParameterizedThreadStart(AddPagesThread));
                    t.Start(parameters);
                    // Waits until the worker has left Unstarted, then DoCallbackCommand serves
                    // callbacks while it runs. An exception stored by the worker is rethrown on
                    // this thread.
                    while (t.ThreadState == System.Threading.ThreadState.Unstarted)
                    {
                        Thread.Sleep(10);
                    };
                    XCommon.DoCallbackCommand(t, callback, superdoc, gCtr);
                    if (threadexception != null)
                    {
                        throw threadexception;
                    }
                    return;
                }
                else
                {
                    // Deleted pages are skipped unless ExportDeleted is set, and are disposed when
                    // DisposeSheets is on.
                    if (superdoc.State == EDocState.edsDeleted)
                    {
                        if (!m_exportdeleted)
                        {
                            if (m_disposesheets)
                            {
                                superdoc.Dispose();
                            }
                            return;
                        }
                    }
                    // Attachment pages are skipped unless ExportAttachments is set.
                    if (superdoc.Kind == EDocKind.edkAttachment)
                    {
                        if (!m_exportattachments)
                        {
                            if (m_disposesheets)
                            {
                                superdoc.Dispose();
                            }
                            return;
                        }
                    }
                    XCommon.log_debug2(gCtr, "AddPage", "starting. ImageType = " + useimage.ToString());
                    // Opening or switching the output file happens only after the filters, so
                    // skipped pages never create or save a file.
                    ManagePDFDocument(Fullpath);

                    while (true)
                    {
                        Byte[] extimage = null;
                        string imagepath = "";

                        // Each image type reads a byte-array property and a path property from the
                        // superdoc. The Proc types have no path, so when their byte array is
                        // missing the file fallback finds nothing.
                        if (useimage == EImageToUse.FScanImage || useimage == EImageToUse.DEFAULT)
                        {
                            extimage = (Byte[])superdoc.UserProperty["FScanImage"];
                            imagepath = (string)superdoc.UserProperty["FScanPath"];
                        }
                        else if (useimage == EImageToUse.FJpegImage)
                        {
                            extimage = (Byte[])superdoc.UserProperty["FJpegImage"];
                            imagepath = (string)superdoc.UserProperty["FJpegPath"];
                        }
                        else if (useimage == EImageToUse.FExtImage)
                        {
                            extimage = (Byte[])superdoc.UserProperty["FExtImage"];
                            imagepath = (string)superdoc.UserProperty["FExtPath"];
                        }
                        else if (useimage == EImageToUse.FProcImage)
                        {
                            extimage = (Byte[])superdoc.UserProperty["FProcImage"];
                            imagepath = "";
                        }
                        else if (useimage == EImageToUse.RScanImage)
                        {
                            extimage = (Byte[])superdoc.UserProperty["RScanImage"];
                            imagepath = (string)superdoc.UserProperty["RScanPath"];
                        }
                        else if (useimage == EImageToUse.RJpegImage)
                        {
                            extimage = (Byte[])superdoc.UserProperty["RJpegImage"];
                            imagepath = (string)superdoc.UserProperty["RJpegPath"];
                        }
                        else if (useimage == EImageToUse.RExtImage)
                        {
                            extimage = (Byte[])superdoc.UserProperty["RExtImage"];
                            imagepath = (string)superdoc.UserProperty["RExtPath"];
                        }
                        else if (useimage == EImageToUse.RProcImage)
                        {
                            extimage = (Byte[])superdoc.UserProperty["RProcImage"];
                            imagepath = "";
                        }
                        // Without in-memory bytes the image is read from its file path instead.
                        if (extimage == null)
                        {
                            if (File.Exists(imagepath) == false)
                            {
                                // A missing rear image ends the page quietly, while a missing
                                // front image is an error. In both cases the superdoc is disposed
                                // first when DisposeSheets is on.
                                if ((int)useimage >= (int)EImageToUse.RScanImage)
                                {
                                    if (m_disposesheets)
                                    {
                                        superdoc.Dispose();
                                    }
                                    return;
                                }
                                else
                                {
                                    if (m_disposesheets)
                                    {
                                        superdoc.Dispose();
                                    }
                                    throw new ApplicationException("Unable to read Image from file '" + imagepath + "'");
                                }
                            }
                            else
                            {
                                // Reads the whole image file into memory so that ImageCheck can
                                // decode it like an in-memory image.
                                BinaryReader br = new BinaryReader(new FileStream(imagepath, FileMode.Open, FileAccess.Read));
                                extimage = new Byte[br.BaseStream.Length];
                                br.Read(extimage, 0, (Int32)br.BaseStream.Length);
                                br.Close();
                            }
                        }
                        // ImageCheck must produce extbitmap from the bytes; when it returns false
                        // the page is rejected.
                        if ((XCommon.ImageCheck(extimage, ref extbitmap, (TiffClass)otc)) == false)
                        {
                            throw new ApplicationException("Unknown ImageFormat");
                        }
                        {
                            Zendelor.AddIn.DRID.RID myrid = null;
                            Zendelor.AddIn.DRID.RID mypagerid = null;
                            try
                            {
                                try
                                {
                                    // The rotation comes from the document result's sheet at this
                                    // page's index, front or back according to the image side. Any
                                    // failure in that lookup means the image is not rotated.
                                    myrid = superdoc.Parent.ClassData.ToDocument().Result;
                                    if ((int)useimage < (int)EImageToUse.RScanImage)
                                    {
                                        mypagerid = myrid.Sheets[superdoc.Index].Front;
                                    }
                                    else
                                    {
                                        mypagerid = myrid.Sheets[superdoc.Index].Back;
                                    }
                                }
                                catch
                                {
                                    mypagerid = null;
                                }
                                // The original pixel format and grayness are saved so the rotated
                                // image can be brought back to them.
                                pixeltype = extbitmap.PixelFormat;
                                isgray = Image.IsGrayscale(extbitmap);
                                // Rotation runs only when enabled, a page result exists and its
                                // rotation is nonzero. The bitmap is first brought to 8bpp gray or
                                // 24bpp color.
                                if (m_DoRotation && mypagerid != null && mypagerid.Rotation != 0)
                                {
                                    if (extbitmap.PixelFormat == PixelFormat.Format1bppIndexed)
                                    {
                                        Bitmap helpimage = Image.BinaryToGray(extbitmap);
                                        helpimage.SetResolution(extbitmap.HorizontalResolution, extbitmap.VerticalResolution);
                                        extbitmap.Dispose();
                                        extbitmap = helpimage;
                                    }
                                    if (extbitmap.PixelFormat != PixelFormat.Format24bppRgb && extbitmap.PixelFormat != PixelFormat.Format8bppIndexed)
                                    {
                                        Bitmap helpimage = Image.Clone(extbitmap, PixelFormat.Format24bppRgb);
                                        helpimage.SetResolution(extbitmap.HorizontalResolution, extbitmap.VerticalResolution);
                                        extbitmap.Dispose();
                                        extbitmap = helpimage;
                                    }

                                    // The image is turned by 360 minus the recorded angle, so a
                                    // recorded 90 becomes a rotation of 270 with bilinear
                                    // interpolation.
                                    Rotate r = new Rotate((float)(360-mypagerid.Rotation), InterpolationMethod.Bilinear);
                                    Bitmap helpimage2 = (Bitmap)r.Apply(extbitmap).Clone();
                                    helpimage2.SetResolution(extbitmap.HorizontalResolution, extbitmap.VerticalResolution);
                                    extbitmap.Dispose();
                                    // The original format is restored: 1bpp through SISThresholdB,
                                    // gray through GrayscaleRMY, otherwise a plain clone. Each
                                    // intermediate bitmap is disposed once it is replaced.
                                    if (pixeltype == PixelFormat.Format1bppIndexed)
                                    {
                                        SISThresholdB astrafilter = new SISThresholdB();
                                        extbitmap = astrafilter.Apply(helpimage2);
                                        extbitmap.SetResolution(helpimage2.HorizontalResolution, helpimage2.VerticalResolution);
                                    }
                                    else if (isgray == true)
                                    {
                                        GrayscaleRMY grayfilter = new GrayscaleRMY();
                                        extbitmap = grayfilter.Apply(helpimage2);
                                    }
                                    else
                                    {
                                        extbitmap = Image.Clone(helpimage2);
                                    }
                                    helpimage2.Dispose();
                                }
                            }
                            catch
                            {
                                throw;
                            }
                            // The prefix "F" or "R" tells DoAdd which side's page result to use
                            // for the word layer.
                            if ((int)useimage < (int)EImageToUse.RScanImage)
                            {
                                DoAdd(extbitmap, superdoc, "F");
                            }
                            else
                            {
                                DoAdd(extbitmap, superdoc, "R");
                            }
                            // The loop stops after a rear image, or after the front image when
                            // rear pages are not wanted. Otherwise it runs once more with the rear
                            // counterpart. For example, DEFAULT becomes RScanImage on the second
                            // pass.
                            if ((int)useimage >= (int)EImageToUse.RScanImage || m_IncludeRearPages == false)
                            {
                                if (m_disposesheets)
                                {
                                    superdoc.Dispose();
                                }
                                break;
                            }
                            switch (useimage)
                            {
                                case EImageToUse.DEFAULT:
                                case EImageToUse.FScanImage:
                                    useimage = EImageToUse.RScanImage;
                                    break;
                                case EImageToUse.FJpegImage:
                                    useimage = EImageToUse.RJpegImage;
                                    break;
                                case EImageToUse.FExtImage:
                                    useimage = EImageToUse.RExtImage;
                                    break;
                                case EImageToUse.FProcImage:
                                    useimage = EImageToUse.RProcImage;
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Adds a bitmap without a superdoc, so DoAdd never builds a word layer for it.
        /// </summary>
        private void DoAdd(Bitmap srcImg)
        {
            try
            {
                DoAdd(srcImg, null, "");
            }
            catch
            {
                throw;
            }
        }


        /// <summary>
        /// Appends one page to the open document. It resamples to ResultDPI when needed, sizes the
        /// page in points from pixels and resolution, writes the recognized words in white when
        /// searchable, then draws the image on top. The text stays hidden under the image but is
        /// present in the page. The working bitmap is disposed at the end.
        /// </summary>
        private void DoAdd(Bitmap srcImg, Zendelor.AddIn.DCore.SuperDoc superdoc, string prefix)
        {
            try
            {
                Int32 oright, obottom, otop;
                String word;
                double resizeHdpi = 1;
                double resizeVdpi = 1;
                PixelFormat origpixelformat = srcImg.PixelFormat;
                bool isgray = Image.IsGrayscale(srcImg);
                MemoryStream mst = null;
                // A full garbage collection that waits for pending finalizers runs before each
                // page's bitmaps are allocated.
                GC.Collect();
                GC.WaitForPendingFinalizers();
                Bitmap myimage = srcImg;
                bool dogdiplus2000 = false;
                // Resampling happens only when ResultDPI is set and differs from the horizontal
                // resolution; the vertical resolution is not compared.
                if (myimage.HorizontalResolution != m_resultDPI && m_resultDPI != -1)
                {
                    // 1bpp images become gray and other formats, apart from 8bpp and 24bpp, become
                    // 24bpp before resizing. The original format is restored afterwards.
                    if (myimage.PixelFormat == PixelFormat.Format1bppIndexed)
                    {
                        Bitmap helpimage = Image.BinaryToGray(myimage);
                        helpimage.SetResolution(myimage.HorizontalResolution, myimage.VerticalResolution);
                        myimage.Dispose();
                        if (mst != null)
                        { 
                            mst.Dispose(); 
                            mst = null;
                        }
                        myimage = helpimage;
                    }
                    if (myimage.PixelFormat != PixelFormat.Format24bppRgb && myimage.PixelFormat != PixelFormat.Format8bppIndexed)
                    {
                        Bitmap helpimage = Image.Clone(myimage, PixelFormat.Format24bppRgb);
                        helpimage.SetResolution(myimage.HorizontalResolution, myimage.VerticalResolution);
                        myimage.Dispose();
                        if (mst != null)
                        {
                            mst.Dispose();
                            mst = null;
                        }
                        myimage = helpimage;
                    }
                    // For example, a 300 dpi image with ResultDPI 200 gives factors of 1/(300/200)
                    // = 0.667, so 2480 by 3508 pixels become 1653 by 2338. The same factors later
                    // scale the word boxes.
                    resizeHdpi = 1 / ((float)myimage.HorizontalResolution / m_resultDPI);
                    resizeVdpi = 1 / ((float)myimage.VerticalResolution / m_resultDPI);
                    Resize r = new Resize((int)(myimage.Width * resizeHdpi), (int)(myimage.Height * resizeVdpi));
                    // apply the filter getting a new image as output
                    Bitmap tmp = r.Apply(myimage);
                    // The resized bitmap is stamped with the target resolution, so page size and
                    // text scaling below use it.
                    tmp.SetResolution(m_resultDPI, m_resultDPI);
                    myimage.Dispose();
                    if (mst != null)
                    {
                        mst.Dispose();
                        mst = null;
                    }
                    // The original format is restored: 1bpp through SISThresholdB, gray through
                    // GrayscaleRMY, otherwise a clone.
                    if (origpixelformat == PixelFormat.Format1bppIndexed)
                    {
                        SISThresholdB astrafilter = new SISThresholdB();
                        myimage = astrafilter.Apply(tmp);
                        myimage.SetResolution(tmp.HorizontalResolution, tmp.VerticalResolution);
                    }
                    else if (isgray == true)
                    {
                        GrayscaleRMY grayfilter = new GrayscaleRMY();
                        myimage = grayfilter.Apply(tmp);
                    }
                    else
                    {
                        myimage = Image.Clone(tmp);
                    }
                    tmp.Dispose();
                }
                PdfSharp.Drawing.XImage img = null;
                PdfSharp.Pdf.PdfPage page = ((PdfSharp.Pdf.PdfDocument)m_odocument).AddPage();
                // Page size in points is pixels divided by dpi times 72, rounded up. For example,
                // 1653 pixels at 200 dpi give 595.08, so the page is 596 points wide.
                page.Width = (PdfSharp.Drawing.XUnit)Math.Ceiling(myimage.Width / myimage.HorizontalResolution * 72f);
                page.Height = (PdfSharp.Drawing.XUnit)Math.Ceiling(myimage.Height / myimage.VerticalResolution * 72f);
                PdfSharp.Drawing.XGraphics gfx = XGraphics.FromPdfPage(page);
                // For PDF/A level A, the page content is wrapped between StartNewParagraph and
                // CloseParagraph.
                if (m_PDFA && m_PDFALevel == "A")
                {
                    gfx.StartNewParagraph();
                }
                PdfSharp.Drawing.XBrush whitebrush = XBrushes.White;
                PdfSharp.Drawing.XSize txtsize = new XSize();
                XFont fnt = null;
                String currentclass = "";

                int i;
                // The word layer is built only when searchable output is on and the superdoc is a
                // document page whose result exists for the requested side.
                if (m_Searchable && superdoc != null)
                {
                    if (superdoc.Kind == EDocKind.edkDocument)
                    {
                        Zendelor.AddIn.DRID.RID pagerid;
                        if (prefix == "F")
                        {
                            pagerid = superdoc.ClassData.ToSheet().FrontPage.Result;
                        }
                        else
                        {
                            pagerid = superdoc.ClassData.ToSheet().RearPage.Result;
                        }
                        if (pagerid != null)
                        {
                            dogdiplus2000 = m_Searchable;
                        }
                    }
                }
                // Each branch adds the image from a clone of myimage, so myimage can be disposed
                // at the end without affecting the drawn image.
                if (dogdiplus2000 || gdebug == -1)
                {
                    img = XImage.FromGdiPlusImage((Bitmap)myimage.Clone());
                    if (gdebug != -1)
                    {

                        // Factors from image pixels to points. With a 200 dpi image each pixel is
                        // 0.36 points.
                        double scaleY = 72 / img.VerticalResolution;
                        double scaleX = 72 / img.HorizontalResolution;
                        // The page recognition result is loaded for the chosen side and classifier
                        // prefix. Index 0 below addresses its only page.
                        Pages oPages = XCommon.LoadPageRecoResult(gCtr, superdoc, prefix, mClassifierPrefix);
                        
                        // Mode 2 reuses an optimized result if one exists. Otherwise it builds one
                        // from the document's classifier result, or an empty one when there is no
                        // classifier or no result for it.
                        if (csRecoOptimizeMode == 2)
                        {
                            i = oPages.GetRecoIndex(0, mClassifierPrefix + csCtxOptimizedRecoName);
                            if (i < 0)
                            {
                                if (XCommon.ExistsClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix))
                                {
                                    currentclass = XCommon.GetClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix);
                                    i = oPages.GetRecoIndex(0, currentclass);
                                    XCommon.log_debug2(gCtr, "InitFreetextStructures", "Optimizing FreeText of page " + superdoc.Index + " (Classifier: " + currentclass + ")");
                                    // If the classifier has no result on this page, the results
                                    // are cleared and OptimizeReco is called with source -1. The
                                    // log calls this empty freetext.
                                    if (i < 0)
                                    {
                                        XCommon.log_debug2(gCtr, "LoadPageRecoResult", "No freetext for classifier " + currentclass + " available on SuperDoc " + superdoc.Id + "! Using empty freetext.");
                                        oPages.Clear();
                                        oPages.OptimizeReco(0, -1, mClassifierPrefix + csCtxOptimizedRecoName, EOptimizeMethod.ctOptimizeBest);
                                        i = oPages.GetRecoIndex(0, mClassifierPrefix + csCtxOptimizedRecoName);
                                    }
                                    else
                                    {
                                        // The classifier's result is optimized into a new result
                                        // under the prefixed optimized name, and that result's
                                        // index is used.
                                        oPages.OptimizeReco(0, i, mClassifierPrefix + csCtxOptimizedRecoName, EOptimizeMethod.ctOptimizeBest);
                                        i = oPages.GetRecoIndex(0, mClassifierPrefix + csCtxOptimizedRecoName);
                                    }
                                }
                                else
                                {
                                    XCommon.log_debug2(gCtr, "LoadPageRecoResult", "Warning: No freetext settings available for this page. Using empty freetext.");
                                    oPages.Clear();
                                    oPages.OptimizeReco(0, -1, mClassifierPrefix + csCtxOptimizedRecoName, EOptimizeMethod.ctOptimizeBest);
                                    i = oPages.GetRecoIndex(0, mClassifierPrefix + csCtxOptimizedRecoName);
                                }
                            }
                        }
                        else
                        {
                            // Outside mode 2 the classifier's result is read directly. Without a
                            // classifier, currentclass stays empty and its index is looked up
                            // after the clear.
                            if (XCommon.ExistsClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix))
                            {
                                currentclass = XCommon.GetClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix);
                            }
                            else
                            {
                                XCommon.log_debug2(gCtr, "LoadPageRecoResult", "Warning: No freetext settings available for this page. Using empty freetext.");
                                oPages.Clear();
                                oPages.OptimizeReco(0, -1, mClassifierPrefix + csCtxOptimizedRecoName, EOptimizeMethod.ctOptimizeBest);
                            }
                            i = oPages.GetRecoIndex(0, currentclass);
                        } 
                        // Lines are walked in order. Each line returns an array of word indices,
                        // converted to ints, that address word boxes and texts.
                        for (int l = 0; l <= oPages.GetLineCount(0, i) - 1; l++)
                        {
                            object[] lineidx = oPages.GetLine(0, i, l);
                            foreach (int p in Array.ConvertAll(lineidx, XCommon.ObjectToInt))
                            {
                                Box wordbox = oPages.GetWordBox(0, i, p);
                                // Box coordinates are in source pixels and are scaled by the
                                // resample factor. For example, a left edge at 600 px with factor
                                // 0.667 becomes 400, then 400 × 0.36 = 144 points.
                                obottom = wordbox.GetBottom();
                                oright = (int)((float)wordbox.GetRight() * resizeHdpi);
                                Int32 oleft = (int)((float)wordbox.GetLeft() * resizeHdpi);
                                otop = (int)((float)wordbox.GetTop() * resizeVdpi);
                                if (csRecoOptimizeMode == 1)
                                {
                                    word = oPages.ProcessWord(0, i, p, EWordProcessMethod.ctProcessDefault);
                                }
                                else
                                {
                                    word = oPages.GetWordText(0, i, p, 0);
                                }
                                // The text box starts at the word's left edge and 5 points below
                                // its top. Its width matches the word and its height is 0.
                                XRect r = new XRect(oleft * scaleX, otop * scaleY + 5, (oright - oleft) * scaleX, 0);
                                XPdfFontOptions lfo;
                                // PDF/A uses automatic font embedding, while plain PDF uses the
                                // default embedding; both use Unicode encoding.
                                if (m_PDFA)
                                {
                                    lfo = new XPdfFontOptions(PdfFontEncoding.Unicode, PdfFontEmbedding.Automatic);
                                }
                                else
                                {
                                    lfo = new XPdfFontOptions(PdfFontEncoding.Unicode, PdfFontEmbedding.Default);
                                }
                                // The font grows in steps of 2 from 4 to 72 points, stopping at
                                // the first size whose measured width reaches the box. The size
                                // just below it is used. For example, if 12 points measure 114
                                // against a 100-point box after 10 measured 95, size 11 is used.
                                // If no size reaches the box, 72 is kept.
                                for (int isize = 4; isize <= 72; isize += 2)
                                {
                                    fnt = new XFont("Arial Unicode MS", isize, XFontStyleEx.Regular, lfo);
                                    txtsize = gfx.MeasureString(word, fnt);
                                    if (txtsize.Width >= (oright - oleft) * scaleX)
                                    {
                                        fnt = new XFont("Arial Unicode MS", isize - 1, XFontStyleEx.Regular, lfo);
                                        break;
                                    }
                                }
                                // The word is drawn in white before the image, so the image drawn
                                // later covers it.
                                gfx.DrawString(word, fnt, whitebrush, r);
                            }
                        }
                        // The loaded results are cleared after the page's words are drawn.
                        oPages.Clear();
                    }
                    else
                    {
                        // Debug mode draws a black "Test String" at 10,10, fitted to 100 points
                        // with the same size search, in place of recognized words.
                        whitebrush = XBrushes.Black;
                        word = "Test String";
                        XRect r = new XRect(10, 10, 100, 0);
                        XPdfFontOptions lfo;
                        if (m_PDFA)
                        {
                            lfo = new XPdfFontOptions(PdfFontEncoding.Unicode, PdfFontEmbedding.Automatic);
                        }
                        else
                        {
                            lfo = new XPdfFontOptions(PdfFontEncoding.Unicode, PdfFontEmbedding.Default);
                        }
                        for (int isize = 4; isize <= 72; isize += 2)
                        {
                            fnt = new XFont("Arial Unicode MS", isize, XFontStyleEx.Regular, lfo);
                            txtsize = gfx.MeasureString(word, fnt);
                            if (txtsize.Width >= 100)
                            {
                                fnt = new XFont("Arial Unicode MS", isize - 1, XFontStyleEx.Regular, lfo);
                                break;
                            }
                        }
                        gfx.DrawString(word, fnt, whitebrush, r);

                    }
                }
                else
                {
                    img = XImage.FromGdiPlusImage((Bitmap)myimage.Clone());
                }
                // The image is drawn last at the page origin, filling the page because the page
                // was sized from the same pixels and resolution.
                gfx.DrawImage(img, 0, 0);
                if (m_PDFA && m_PDFALevel == "A")
                {
                    gfx.CloseParagraph();
                }
                // Graphics are released before the bitmap, so the page content is complete once
                // DoAdd returns.
                gfx.Dispose();
                myimage.Dispose();
                if (mst != null)
                {
                    mst.Dispose();
                    mst = null;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// COM overload: casts the variant to a byte array and adds it.
        /// </summary>
        public void AddTiffPage(string Fullpath, object TiffBuffer)
        {
            try
            {
                AddTiffPage(Fullpath, (Byte[])TiffBuffer);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Adds a page from an in-memory image buffer. There is no type conversion and no word
        /// layer.
        /// </summary>
        public void AddTiffPage(string Fullpath, Byte[] TiffBuffer)
        {
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            Bitmap extbitmap = null;
            try
            {
                if (!initialized)
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).AddTiffPage(Fullpath, TiffBuffer);
                    return;
                }
                // Opening or switching the output file happens before decoding, so an undecodable
                // buffer can still create the target file.
                ManagePDFDocument(Fullpath);
                if ((XCommon.ImageCheck(TiffBuffer, ref extbitmap, (TiffClass)otc)) == false)
                {
                    throw new ApplicationException("Unknown ImageFormat");
                }
                DoAdd(extbitmap);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// COM overload: casts the variant to a byte array and imports it.
        /// </summary>
        public void AddPdfPage(string Fullpath, object PdfBuffer)
        {
            try
            {
                AddPdfPage(Fullpath, (Byte[])PdfBuffer);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Appends every page of a PDF held in memory to the output document.
        /// </summary>
        public void AddPdfPage(string Fullpath, Byte[] PdfBuffer)
        {
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            try
            {
                if (!initialized)
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                // Importing pages is refused in PDF/A mode. This check runs before out-of-process
                // forwarding.
                if (m_PDFA)
                {
                    throw new ApplicationException("Not possible in PDF/A Mode");
                }
                if (m_outofprocess)
                {
                    ((IXExportInterface)XCommon.xexControl).AddPdfPage(Fullpath, PdfBuffer);
                    return;
                }
                ManagePDFDocument(Fullpath);

                MemoryStream mstest = new MemoryStream(PdfBuffer);
                // TestPdfFile returns 0 for non-PDF data and otherwise a version number. The
                // output document is raised to that version when it is lower.
                int i = PdfReader.TestPdfFile(mstest);
                if (i == 0)
                {
                    throw new ApplicationException("Not a Pdf Buffer");
                }
                if (((PdfSharp.Pdf.PdfDocument)m_odocument).Version < i)
                {
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).Version = i;
                }
                // The buffer is opened in import mode and its pages are appended in order. The
                // imported document is then closed.
                PdfDocument importdoc = PdfReader.Open(mstest, PdfDocumentOpenMode.Import);
                Int32 c = importdoc.PageCount;
                for (int p = 0; p < c; ++p)
                {
                    PdfSharp.Pdf.PdfPage page = importdoc.Pages[p];
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).AddPage(page);
                }
                importdoc.Close();
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// COM overload: wraps the interop superdoc in the managed SuperDoc and adds all its pages.
        /// </summary>
        public void AddPages(string Fullpath, object superdoc)
        {
            try
            {
                AddPages(Fullpath, new Zendelor.AddIn.DCore.SuperDoc((Zendelor.DCore.Interop.SuperDoc)superdoc));
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Adds every page of a document-level superdoc, or forwards the whole document to the
        /// remote side.
        /// </summary>
        public void AddPages(string Fullpath, Zendelor.AddIn.DCore.SuperDoc superdoc)
        {
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            try
            {
                if (!initialized)
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                // Only level-1 superdocs are documents; other levels are rejected without being
                // disposed.
                if (superdoc.Level != 1)
                {
                    throw new ArgumentException("Not a Document superdoc");
                }
                try
                {
                    XCommon.CheckLicense(gCtr, "XExportPDF", ref m_batchid);
                }
                catch (Exception)
                {
                    throw;
                }
                if (m_outofprocess)
                {
                    XExportCallback callback = new XExportCallback();
                    List<object> parameters = new List<object>();
                    // Mode 0 selects the remote AddPages. Otherwise the threading and error
                    // handover match AddPage.
                    parameters.Add(0);
                    parameters.Add(Fullpath);
                    parameters.Add(callback);
                    Thread t = new Thread(new ParameterizedThreadStart(AddPagesThread));
                    t.Start(parameters);
                    while (t.ThreadState == System.Threading.ThreadState.Unstarted)
                    {
                        Thread.Sleep(10);
                    };
                    XCommon.DoCallbackCommand(t, callback, superdoc, gCtr);
                    if (threadexception != null)
                    {
                        throw threadexception;
                    }
                    return;
                }
                else
                {
                    // A deleted document is skipped as a whole unless ExportDeleted is set. Each
                    // child goes through AddPage, which repeats the license check and applies the
                    // page filters. The parent is disposed after its children.
                    if (superdoc.State != EDocState.edsDeleted || m_exportdeleted == true)
                    {
                        foreach (Zendelor.AddIn.DCore.SuperDoc child in superdoc.Children)
                        {
                            AddPage(Fullpath, child);
                        }
                        if (m_disposesheets)
                        {
                            superdoc.Dispose();
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Worker body for out-of-process exports. It calls the remote AddPages or AddPage and
        /// stores any exception for the calling thread.
        /// </summary>
        private void AddPagesThread(object data)
        {
            // Cleared first, so an exception left over from an earlier export is not rethrown
            // after a successful one.
            threadexception = null;
            try
            {
                List<object> parameters = data as List<object>;
                // The list holds the mode, the path and the callback in that order, as built by
                // AddPage and AddPages.
                int sdtype = (int)parameters[0];
                String path = (string)parameters[1];
                XExportCallback callback = (XExportCallback)parameters[2];
                if (sdtype == 0)
                {
                    ((IXExportInterface)XCommon.xexControl).AddPages(path, callback);
                }
                else
                {
                    ((IXExportInterface)XCommon.xexControl).AddPage(path, callback);
                }
            }
            catch (Exception e)
            {
                threadexception = e;
            }
        }

        /// <summary>
        /// Closes the current Document and allow it saving
        /// Keep in mind to close an opened Document because there is need for manipulation on open
        /// </summary>
        public void Close()
        {
            // Saves and closes the open document, or does nothing when none is open. Until Close
            // or Dispose runs, the last file holds only the zero-length placeholder created by
            // ManagePDFDocument.
            if (disposed)
            {
                throw new ObjectDisposedException("XPdfWriter");
            }
            if (!initialized)
            {
                throw new ApplicationException("Not initialized. Unable to work");
            }
            if (m_outofprocess)
            {
                ((IXExportInterface)XCommon.xexControl).Close();
                return;
            }
            try
            {
                if (m_odocument != null)
                {
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).Save(m_documentname);
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).Close();
                    ((PdfSharp.Pdf.PdfDocument)m_odocument).Dispose();
                    m_odocument = null;
                    // Linearization writes to a temporary file, deletes the saved original and
                    // moves the temporary file into its place.
                    if (m_linearize)
                    {
                        PDFLinearize.PDFLinearize pl = new PDFLinearize.PDFLinearize();
                        string templinearizefile = Path.GetTempFileName();
                        pl.Linearize(m_documentname, templinearizefile);
                        File.Delete(m_documentname);
                        File.Move(templinearizefile, m_documentname);
                    }
                    // With the name cleared, the next add call creates a new document.
                    m_documentname = "";
                }
            }
            catch
            {
                throw;
            }
        }

        #region IDisposable Member

        /// <summary>
        /// Hidden from COM; COM clients finish through Close.
        /// </summary>
        [ComVisible(false)]
        public void Dispose()
        {
            this.Dispose(true);
            // Finalization is suppressed because the class has no finalizer work beyond what
            // Dispose does.
            GC.SuppressFinalize(this);

        }

        /// <summary>
        /// Clean up for this Instance
        /// Needed to close a PDF document
        /// </summary>
        /// <param name="disposing"></param>
        private void Dispose(bool disposing)
        {
            // Releases everything at most once. An open document is saved through Close, the
            // encoder parameters are disposed, and the remote control is shut down.
            try
            {
                if (!this.disposed)
                {
                    if (disposing)
                    {
                        // Disposing a writer with an open document writes that document out,
                        // including linearization when enabled.
                        if (this.m_odocument != null)
                        {
                            this.Close();
                            m_odocument = null;
                        }
                        if (this.encParmFlash != null)
                        {
                            encParmFlash.Dispose();
                            encParmFlash = null;
                        }
                        if (this.encParmPage != null)
                        {
                            encParmPage.Dispose();
                            encParmPage = null;
                        }
                        if (this.encparmCompLZW != null)
                        {
                            encparmCompLZW.Dispose();
                            encparmCompLZW = null;
                        }
                        if (this.encparmComp != null)
                        {
                            encparmComp.Dispose();
                            encparmComp = null;
                        }
                        if (this.encparmJPEGQual != null)
                        {
                            encparmJPEGQual.Dispose();
                            encparmJPEGQual = null;
                        }
                        if (this.encParms != null)
                        {
                            encParms.Dispose();
                            encParms = null;
                        }
                        if (this.encParamsJPG != null)
                        {
                            encParamsJPG.Dispose();
                            encParamsJPG = null;
                        }
                        if (this.encParmMulti != null)
                        {
                            encParmMulti.Dispose();
                            encParmMulti = null;
                        }
                        // When a remote control exists it is closed and the process semaphore
                        // released and closed, but only if the semaphore is present. The control
                        // reference is dropped in either case.
                        if (XCommon.xexControl != null)
                        {
                            if (XCommon.ProcessSem != null)
                            {
                                ((IXExportInterface)XCommon.xexControl).Close();
                                XCommon.ProcessSem.Release();
                                XCommon.ProcessSem.Close();
                                XCommon.ProcessSem = null;
                            }
                            XCommon.xexControl = null;
                        }
                    }
                    // disposed is set only after cleanup finishes. An exception from Close leaves
                    // the instance undisposed, so Dispose can run again.
                    this.disposed = true;
                }
            }
            catch 
            {
                throw;
            }
        }

        #endregion
    }
}
