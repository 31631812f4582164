/*
 * Writes page images into XPS documents and can lay a fully transparent text layer from
 * recognition results over each page. After construction and one of the Initialize overloads,
 * callers add pages by image file (AddImage, AddImageEx), by in-memory buffer (AddTiffPage) or by
 * superdoc (AddPage, AddPages). Each in-process add goes through ManageXPSDocument, which keeps
 * one XpsDoc open per target path, and then hands the bitmap to DoAdd, which resamples,
 * re-encodes, sizes and draws the page. When initialized out of process, settings and page
 * additions are forwarded to a remote control held by XCommon, and superdoc data is served back
 * through a callback loop. Close saves the open document; Dispose also releases the encoder
 * parameters and the remote helper.
 */
using System;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections.Generic;
using Zendelor.DCore.Interop;
using System.Linq;
using System.Threading;
using Zendelor.DRecoResult.Interop;
using System.Diagnostics;
using System.Runtime.InteropServices;
using PdfSharp;

namespace XExportExtension
{
    /// <summary>
    /// Registered for COM under the ProgId below with no generated class interface, so COM clients
    /// reach the writer through XXPSWriterInterface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Zendelor.XExportExtension.XXpsWriter")]
    [Guid("BEE3973A-BB1D-4a69-ABC5-7C11606623F4")]
    public class XXpsWriter : XXPSWriterInterface, IDisposable
    {
        // EncoderParameter objects

        private ImageCodecInfo encinfo = null;
        /// <summary>
        /// JPEG codec found in the constructor. DoAdd saves non-bilevel pages through it with
        /// encParamsJPG, while the TIFF codec above takes bilevel pages with encParms.
        /// </summary>
        private ImageCodecInfo encinfojpg = null;
        private Encoder saveenc;
        private Encoder compenc;
        private Encoder qualenc;
        /// <summary>
        /// Single-entry parameter set holding CCITT Group 4 compression, used when DoAdd re-encodes
        /// a 1 bpp page as TIFF.
        /// </summary>
        private EncoderParameters encParms;
        /// <summary>
        /// Single-entry parameter set holding the JPEG quality. Its entry is replaced each time
        /// JPEGQuality is set in process.
        /// </summary>
        private EncoderParameters encParamsJPG;
        /// <summary>
        /// The save-flag and LZW parameters are built in the constructor and released in Dispose.
        /// None of them is placed into encParms or encParamsJPG.
        /// </summary>
        private EncoderParameter encParmMulti;
        private EncoderParameter encParmPage;
        private EncoderParameter encParmFlash;
        private EncoderParameter encparmComp;
        private EncoderParameter encparmCompLZW;
        /// <summary>
        /// Quality parameter currently held in encParamsJPG. The JPEGQuality setter disposes it and
        /// rebuilds it from m_jpegqual.
        /// </summary>
        private EncoderParameter encparmJPEGQual;

        /// <summary>
        /// JPEG quality from 0 to 100. It is applied to each newly created XpsDoc, to the TiffClass
        /// helper and to encParamsJPG.
        /// </summary>
        private int m_jpegqual = 75;
        private bool m_exportdeleted = false;
        private bool m_exportattachments = false;
        private bool m_Searchable = true;
        private bool m_DoRotation = true;
        private bool m_IncludeRearPages = false;
        /// <summary>
        /// Image source that AddPage reads from a page superdoc. When rear pages are included, each
        /// front value is followed by its rear counterpart.
        /// </summary>
        private EImageToUse m_imagetype = EImageToUse.FScanImage;
        /// <summary>
        /// Target resolution for DoAdd. The value -1 keeps each page at its own resolution.
        /// </summary>
        private int m_resultDPI = -1;
        /// <summary>
        /// When true, AddPage and AddPages dispose the superdoc they were given once it has been
        /// added or skipped.
        /// </summary>
        private bool m_disposesheets = true;
        /// <summary>
        /// Path of the XPS document that is open now, or empty when none is open. ManageXPSDocument
        /// compares it with each requested path to decide whether to switch files.
        /// </summary>
        private string m_documentname = "";
        /// <summary>
        /// TiffClass helper stored as object and cast at each use. It is passed to
        /// XCommon.ImageCheck for decoding and receives JPEG quality updates.
        /// </summary>
        private object otc = null;
        /// <summary>
        /// Document that receives pages. It is null until the first in-process add call and becomes
        /// null again after Close.
        /// </summary>
        private XpsDoc m_document = null;
        private bool disposed = false;
        private Zendelor.AddIn.DCore.Controller gCtr = null;
        /// <summary>
        /// Debug mask. Besides being passed to XCommon, the value -1 makes DoAdd draw a visible
        /// test string instead of recognized text.
        /// </summary>
        private int gdebug = 0;
        /// <summary>
        /// Set by Initialize. Most public members throw until it is true; the ResultDPI setter
        /// checks only disposal.
        /// </summary>
        private bool initialized = false;
        /// <summary>
        /// Prefix that DoAdd combines with csCtxOptimizedRecoName to name the classifier holding
        /// the optimized recognition result. With the defaults the combined name is
        /// ContextEngine_CtxOptimizedReco.
        /// </summary>
        private string mClassifierPrefix = "ContextEngine_";
        private string csCtxOptimizedRecoName = "CtxOptimizedReco";
        /// <summary>
        /// Selects how DoAdd obtains the recognition entry and the word text. Mode 2 reuses or
        /// builds an entry under the combined classifier name and reads word text with GetWordText.
        /// Mode 1 passes each word through ProcessWord with character replacement.
        /// </summary>
        private int csRecoOptimizeMode = 2;
        /// <summary>
        /// Shared helper for license checks, image decoding, logging, temp files and the
        /// out-of-process remote control (xexControl).
        /// </summary>
        private XExportExtensionCommon XCommon = null;
        /// <summary>
        /// Batch identifier, passed by reference to each license check.
        /// </summary>
        private string m_batchid = "";
        /// <summary>
        /// IPC channel and helper process that XCommon.NewRemoteClass fills in during
        /// out-of-process initialization.
        /// </summary>
        private System.Runtime.Remoting.Channels.Ipc.IpcChannel m_ipcClientChannel = null;
        private Process remoteproces = null;
        /// <summary>
        /// True after a successful out-of-process initialization. From then on, settings and page
        /// additions go to XCommon.xexControl instead of the local fields.
        /// </summary>
        private bool m_outofprocess = false;
        /// <summary>
        /// Exception recorded by AddPagesThread. AddPage rethrows it after the callback loop ends.
        /// </summary>
        private Exception threadexception = null;
        
        /// <summary>
        /// Constructor
        /// </summary>
        public XXpsWriter()
        {
            // Assembly resolution, domain unload and process exit are all routed to XCommon.
            // DomainUnloadHandler serves both shutdown events.
            XCommon = new XExportExtensionCommon();
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(XCommon.AssResolveEventHandler);
            AppDomain.CurrentDomain.DomainUnload += new EventHandler(XCommon.DomainUnloadHandler);
            AppDomain.CurrentDomain.ProcessExit += new EventHandler(XCommon.DomainUnloadHandler);

            // Codecs are looked up by MIME type: encinfo writes TIFF and encinfojpg writes JPEG in
            // DoAdd.
            encinfo = XCommon.GetEncoderClsid("image/tiff");
            encinfojpg = XCommon.GetEncoderClsid("image/jpeg");
            saveenc = System.Drawing.Imaging.Encoder.SaveFlag;
            compenc = System.Drawing.Imaging.Encoder.Compression;
            qualenc = System.Drawing.Imaging.Encoder.Quality;
            // Each parameter set has room for exactly one entry. The entries are filled at the end
            // of the constructor: CCITT4 compression for TIFF and the quality value for JPEG.
            encParms = new EncoderParameters(1);
            encParamsJPG = new EncoderParameters(1);
            encParmMulti = new EncoderParameter(saveenc, (long)System.Drawing.Imaging.EncoderValue.MultiFrame);
            encParmPage = new EncoderParameter(saveenc, (long)System.Drawing.Imaging.EncoderValue.FrameDimensionPage);
            encParmFlash = new EncoderParameter(saveenc, (long)System.Drawing.Imaging.EncoderValue.Flush);
            encparmComp = new EncoderParameter(compenc, (long)System.Drawing.Imaging.EncoderValue.CompressionCCITT4);
            encparmCompLZW = new EncoderParameter(compenc, (long)System.Drawing.Imaging.EncoderValue.CompressionLZW);
            // Built from the default quality of 75. The JPEGQuality setter replaces it later.
            encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
            encParms.Param[0] = encparmComp;
            encParamsJPG.Param[0] = encparmJPEGQual;
            // Creates the TiffClass helper that decoding and JPEG quality updates go through.
            NewTiffClass();
        }

        /// <summary>
        /// Replaces the helper in otc with a new TiffClass. The constructor calls it once.
        /// </summary>
        private void NewTiffClass()
        {
            otc = new TiffClass();
        }

        /// <summary>
        /// COM access only Use: Initialize(object Application)
        /// </summary>
        /// <param name="Application">Zendelor Core Application</param>
        /// <remarks></remarks>
        public void Initialize(object Application)
        {
            // Wraps the raw COM controller in the add-in Controller and runs the in-process
            // initialization. Exceptions propagate unchanged.
            try
            {
                Initialize(new Zendelor.AddIn.DCore.Controller((Controller)Application), false);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// COM access only Use: InitializeOutOfProcess(object Application)
        /// </summary>
        /// <param name="Application">Zendelor Core Application</param>
        /// <remarks></remarks>
        public void InitializeOutOfProcess(object Application)
        {
            // Uses the same wrapping as Initialize(object) but requests out-of-process mode, which
            // starts the remote helper.
            try
            {
                Initialize(new Zendelor.AddIn.DCore.Controller((Controller)Application), true);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Initialize with the current zendelor application
        /// </summary>
        /// <param name="Application"></param>
        public void Initialize(Zendelor.AddIn.DCore.Controller Application)
        {
            try
            {
                // Defaults to in-process mode.
                Initialize(Application, false);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Initialize with the current zendelor application
        /// </summary>
        /// <param name="Application"></param>
        /// <param name="outofprocess">True: Run out of process, False: run in process</param>
        public void Initialize(Zendelor.AddIn.DCore.Controller Application, bool outofprocess)
        {
            // A disposed writer cannot be initialized again.
            if (disposed)
            {
                throw (new ObjectDisposedException("XXpsWriter"));
            }
            try
            {
                // The license check may fill m_batchid. Any exception from it is swallowed here,
                // so initialization goes on; AddPage and AddPages repeat the check and let its
                // exceptions through.
                try
                {
                    gCtr = Application;
                    XCommon.CheckLicense(gCtr, "XExportXPS", ref m_batchid);
                }
                catch
                {
                }
                // The writer is marked initialized before the remote helper starts. If the helper
                // fails below, initialized stays true while m_outofprocess stays false.
                initialized = true;
                if (outofprocess == true)
                {
                    // NewRemoteClass fills remoteproces and m_ipcClientChannel. A false result
                    // aborts initialization with an exception.
                    if (XCommon.NewRemoteClass(gCtr, ref remoteproces, ref m_ipcClientChannel, "XExportXps") == false)
                    {
                        throw (new ApplicationException("Unable to initialize RemoteClass"));
                    }
                    m_outofprocess = true;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating the prefix which classifiers should use.
        /// </summary>
        /// <value>Prefix for the classifier names</value>
        public string ClassifierPrefix
        {
            // Every property accessor follows the same order: reject a disposed writer, reject use
            // before Initialize, then use the remote control when out of process or the local
            // field otherwise.
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                // Out of process the value lives only in the remote control, and the local field
                // is neither read nor written.
                if (m_outofprocess == true)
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
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    // The setter reports the uninitialized state with ApplicationException, while
                    // the getter uses NotSupportedException.
                    throw (new ApplicationException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    ((IXExportInterface)XCommon.xexControl).ClassifierPrefix = value;
                }
                else
                {
                    // Takes effect at the next DoAdd call, which builds the classifier name from
                    // this prefix.
                    mClassifierPrefix = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating which picture should be used.
        /// </summary>
        /// <value>ImageType [default, front-scan, front-jpeg, ...]</value>
        public EImageToUse ImageToUse
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    // The remote interface carries the enum as an int, which is cast back here.
                    return (EImageToUse)((IXExportInterface)XCommon.xexControl).ImageToUse;
                }
                else
                {
                    return m_imagetype;
                }
            }
            set
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    ((IXExportInterface)XCommon.xexControl).ImageToUse = ((int)value);
                }
                else
                {
                    // AddPage copies this value at the start of each call, so a change affects the
                    // next page added.
                    m_imagetype = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating the Result DPI
        /// </summary>
        /// <value>-1 (default), min 50, max 400)</value>
        public int ResultDPI
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                // Accepted values are 51 to 400 inclusive, plus -1. For example, 50 and 401 throw,
                // while 300 and -1 pass.
                if ((value > 400) || (value <= 50))
                {
                    if (value != -1)
                    {
                        throw (new ApplicationException("Illegal value " + value.ToString() + " for ResultDPI"));
                    }
                }
                // Before Initialize, m_outofprocess is false, so a value set early goes to the
                // local field.
                if (m_outofprocess == true)
                {
                    ((IXExportInterface)XCommon.xexControl).ResultDPI = value;
                }
                else
                {
                    // DoAdd resamples each page whose horizontal resolution differs from this
                    // value, unless it is -1.
                    m_resultDPI = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to search for locatable 
        /// free OCR text from previous jobs at the designated image 
        /// position above it.
        /// </summary>
        /// <value><c>true</c> to make the source searchable; otherwise, <c>false</c>.</value>
        public bool MakeSearchable
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    return ((IXExportInterface)XCommon.xexControl).MakeSearchable;
                }
                else
                {
                    // When false, DoAdd skips the recognized-text layer and draws only the image.
                    return m_Searchable;
                }
            }
            set
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
        /// Gets or sets a value indicating whether do rotation.
        /// </summary>
        /// <value><c>true</c> if [do rotation]; otherwise, <c>false</c>.</value>
        public bool DoRotation
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    return ((IXExportInterface)XCommon.xexControl).DoRotation;
                }
                else
                {
                    // AddPage reads this value through the property itself, so the disposal and
                    // initialization checks also run there.
                    return m_DoRotation;
                }
            }
            set
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
        /// Gets or sets the debug mask.
        /// </summary>
        /// <value>The debug mask.
        /// 1 To Log File, 2 To Trace, 4 Additional Info, 8 XPath Debug, 16 XPath To Trace, 65535 Everything</value>
        public int DebugMask
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    ((IXExportInterface)XCommon.xexControl).DebugMask = value;
                }
                else
                {
                    gdebug = value;
                    // Only the in-process setter passes the mask on to XCommon for its own
                    // logging.
                    XCommon.DebugMask = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [export deleted].
        /// </summary>
        /// <value><c>true</c> if [export deleted]; otherwise, <c>false</c>.</value>
        public bool ExportDeleted
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    return ((IXExportInterface)XCommon.xexControl).ExportDeleted;
                }
                else
                {
                    // While false, AddPage skips deleted page superdocs and AddPages skips deleted
                    // document superdocs.
                    return m_exportdeleted;
                }
            }
            set
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
        /// Gets or sets a value indicating whether [export attachments].
        /// </summary>
        /// <value><c>true</c> if [export attachments]; otherwise, <c>false</c>.</value>
        public bool ExportAttachments
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    return ((IXExportInterface)XCommon.xexControl).ExportAttachments;
                }
                else
                {
                    // While false, AddPage skips page superdocs of kind dkAttachment.
                    return m_exportattachments;
                }
            }
            set
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
        /// Gets or sets a value indicating whether to include rear pages.
        /// </summary>
        /// <value><c>true</c> if include rear pages; otherwise, <c>false</c>.</value>
        public bool IncludeRearPages
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    return ((IXExportInterface)XCommon.xexControl).IncludeRearPages;
                }
                else
                {
                    // When true, AddPage adds the matching rear image after each front image. A
                    // rear image the superdoc lacks ends that call without error.
                    return m_IncludeRearPages;
                }
            }
            set
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
        /// Gets or sets a value indicating whether [dispose sheets].
        /// </summary>
        /// <value><c>true</c> if [dispose sheets]; otherwise, <c>false</c>.</value>
        public bool DisposeSheets
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
                {
                    return ((IXExportInterface)XCommon.xexControl).DisposeSheets;
                }
                else
                {
                    // Controls whether AddPage and AddPages dispose the superdoc passed to them,
                    // including on several of AddPage's skip and error paths.
                    return m_disposesheets;
                }
            }
            set
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
        /// JPEG-Quality
        /// </summary>
        public int JPEGQuality
        {
            get
            {
                if (disposed)
                {
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                if (m_outofprocess == true)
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
                    throw (new ObjectDisposedException("XXpsWriter"));
                }
                if (initialized == false)
                {
                    throw (new NotSupportedException("Not initialized. Unable to work"));
                }
                try
                {
                    // Out of process the range check is left to the remote control.
                    if (m_outofprocess == true)
                    {
                        ((IXExportInterface)XCommon.xexControl).JPEGQuality=value;
                    }
                    else
                    {
                        // The valid range is 0 to 100 inclusive. Any other value is logged and
                        // rejected before any state changes.
                        if (value >= 0 && value <= 100)
                        {
                            m_jpegqual = value;
                        }
                        else
                        {
                            XCommon.log_debug2(gCtr, "JPEGQuality", "Illegal value " + value.ToString() + " for JPEGQuality");
                            throw (new ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality"));
                        }
                        // The old quality parameter is disposed and a new one is put into
                        // encParamsJPG, so the next JPEG encode in DoAdd uses the new value.
                        encparmJPEGQual.Dispose();
                        encparmJPEGQual = new EncoderParameter(qualenc, m_jpegqual);
                        // An XpsDoc receives the quality only when ManageXPSDocument creates it,
                        // so an open document keeps its earlier value.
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
        /// Makes NewName the open target. A call with the current name does nothing, so consecutive
        /// adds to one path append to one document. A different name first saves, closes and
        /// disposes the open document, then creates a new XpsDoc only if no file with that name
        /// exists. Close clears m_documentname, so adding to a path again after it was closed finds
        /// the written file and throws.
        /// </summary>
        private void ManageXPSDocument(string NewName)
        {
            try
            {
                if (NewName != m_documentname)
                {
                    if (m_document != null)
                    {
                        m_document.Save();
                        m_document.Close();
                        m_document.Dispose();
                        m_document = null;
                        m_documentname = "";
                    }
                    // An existing file is never overwritten or extended. When this throws, the
                    // previous document has already been closed, so no document is left open.
                    if (File.Exists(NewName) == false)
                    {
                        m_document = new XpsDoc(NewName);
                        m_document.JPEGQuality = m_jpegqual;
                        m_documentname = NewName;
                    }
                    else
                    {
                        throw (new ApplicationException("File: " + NewName + " already exists"));
                    }
                }
            }
            catch     
            {
                throw;
            }
        }

        /// <summary>
        /// Adds every frame of an image file to the XPS document at Fullpath, converting each frame
        /// to the requested EImageType first. Temp files held by XCommon are removed in the finally
        /// block whether or not the call succeeds.
        /// </summary>
        public void AddImageEx(string Fullpath, string Filename, EImageType imtype)
        {
            Bitmap tiffImage = null;
            Bitmap tempImg = null;
            byte[] filebytes = null;
            int framecount = 0;
            string TempName="";
            if (disposed)
            {
                throw (new ObjectDisposedException("XXpsWriter"));
            }
            try
            {
                if (initialized == false)
                {
                    throw (new ApplicationException("Not initialized. Unable to work"));
                }
                // Out of process, the remote control receives the paths and the type as an int and
                // does all the work.
                if (m_outofprocess == true)
                {
                    ((IXExportInterface)XCommon.xexControl).AddXImageEx(Fullpath, Filename, (int)imtype);
                    return;
                }
                // The target document is switched or opened before the source file is checked, so
                // a missing source file still leaves the new document open.
                ManageXPSDocument(Fullpath);
                if (File.Exists(Filename) == false)
                {
                    throw (new ApplicationException("File: " + Filename + " does not exists"));
                }
                // The whole file is read into memory with ReadWrite sharing, so a file that
                // another writer still holds open can still be read.
                using (BinaryReader br = new BinaryReader(File.Open(Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                {
                    filebytes = new byte[((int)br.BaseStream.Length)];
                    br.Read(filebytes, 0, (int)br.BaseStream.Length);
                }
                // ImageCheck decodes the bytes into tiffImage through the TiffClass helper and
                // returns false for formats it does not accept.
                if (XCommon.ImageCheck(filebytes, ref tiffImage, ((TiffClass)otc)) == false)
                {
                    throw (new ApplicationException("Unknown ImageFormat"));
                }
                // Each frame is taken as its own bitmap, which DoAdd may dispose, instead of the
                // shared multi-frame image.
                if ((framecount = tiffImage.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)) > 1)
                {
                    tempImg = null;
                    // The pre-increment condition runs framenumber from 0 to framecount - 1; for
                    // example, 3 frames give 0, 1 and 2.
                    for (int framenumber = -1; ++framenumber < framecount; )
                    {
                        tiffImage.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, framenumber);
                        // Image.Bilevel is tried first with the raw bytes and the frame index.
                        // When it returns null, the selected frame is copied at full size in its
                        // own pixel format.
                        tempImg = Image.Bilevel(filebytes, framenumber, tiffImage) ?? tiffImage.Clone(new Rectangle(0, 0, tiffImage.Width, tiffImage.Height), tiffImage.PixelFormat);
                        switch (imtype)
                        {
                            case EImageType.Binary:
                                // The conversion check uses the current frame's own format.
                                if (tempImg.PixelFormat != PixelFormat.Format1bppIndexed)
                                {
                                    // For Binary output, any frame that is not already 1 bpp is
                                    // thresholded by SISThresholdB on a copy.
                                    SISThresholdB bwfilter = new SISThresholdB();
                                    tempImg = bwfilter.Apply((Bitmap)tempImg.Clone());
                                }
                                break;
                            case EImageType.Gray:
                                // For Gray output, any frame that is not 8 bpp indexed goes
                                // through GrayscaleRMY on a copy.
                                if (tempImg.PixelFormat != PixelFormat.Format8bppIndexed)
                                {
                                    GrayscaleRMY grayfilter = new GrayscaleRMY();
                                    tempImg = grayfilter.Apply((Bitmap)tempImg.Clone());
                                }
                                break;
                            case EImageType.Color:
                                // For Color output, any frame that is not 24 bpp RGB is copied
                                // into 24 bpp. Default leaves the frame unchanged.
                                if (tempImg.PixelFormat != PixelFormat.Format24bppRgb)
                                {
                                    tempImg = Image.Clone(tempImg, PixelFormat.Format24bppRgb);
                                }
                                break;
                            default:
                                break;
                        }
                        // DoAdd disposes the bitmap it receives or its replacement, and the using
                        // block disposes the frame bitmap after DoAdd returns.
                        using (Bitmap NewBitmap = tempImg)
                        {
                            DoAdd(NewBitmap);
                        }
                    }
                    tempImg.Dispose();
                }
                else
                {
                    // A single-frame image gets the same conversions as each frame above, applied
                    // to the decoded bitmap itself.
                    switch (imtype)
                    {
                        case EImageType.Binary:
                            if (tiffImage.PixelFormat != PixelFormat.Format1bppIndexed)
                            {
                                SISThresholdB bwfilter = new SISThresholdB();
                                tiffImage = bwfilter.Apply((Bitmap)tiffImage.Clone());
                            }
                            break;
                        case EImageType.Gray:
                            if (tiffImage.PixelFormat != PixelFormat.Format8bppIndexed)
                            {
                                GrayscaleRMY grayfilter = new GrayscaleRMY();
                                tiffImage = grayfilter.Apply((Bitmap)tiffImage.Clone());
                            }
                            break;
                        case EImageType.Color:
                            if (tiffImage.PixelFormat != PixelFormat.Format24bppRgb)
                            {
                                tiffImage = Image.Clone(tiffImage, PixelFormat.Format24bppRgb);
                            }
                            break;
                        default:
                            break;
                    }
                    DoAdd(tiffImage);
                }
                // For a single frame, this is the bitmap that was just passed to DoAdd.
                tiffImage.Dispose();
            }
            catch     
            {
                throw;
            }
            finally
            {
                // Runs on success, on failure and on the out-of-process early return alike.
                XCommon.DeleteTempFiles();
            }
        }

        /// <summary>
        /// Adds an image file without converting its color type.
        /// </summary>
        public void AddImage(string Fullpath, string Filename)
        {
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
        /// COM entry: wraps the interop SuperDoc in the add-in SuperDoc and delegates to the typed
        /// overload.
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
        /// Adds one page superdoc (Level 0) to the document at Fullpath. It takes the image chosen
        /// by ImageToUse, rotates it by the sheet's recognized rotation and adds it with its text
        /// layer. When IncludeRearPages is set, it then repeats these steps for the matching rear
        /// image.
        /// </summary>
        public void AddPage(string Fullpath, Zendelor.AddIn.DCore.SuperDoc superdoc)
        {
            PixelFormat pixelformat = PixelFormat.Format1bppIndexed;
            bool grayscale = false;
            Bitmap PageTiff = null;
            // Local copy of the image selection. The loop below moves it from front to rear
            // without changing m_imagetype.
            EImageToUse imgtouse = m_imagetype;

            if (disposed)
            {
                throw (new ObjectDisposedException("XXpsWriter"));
            }
            try
            {
                if (initialized == false)
                {
                    throw (new ApplicationException("Not initialized. Unable to work"));
                }
                // Only Level 0 superdocs are pages. Any other superdoc is disposed when
                // DisposeSheets is on, then rejected.
                if (superdoc.Level != 0)
                {
                    if (m_disposesheets == true)
                    {
                        superdoc.Dispose();
                    }
                    throw (new ArgumentException("Not a Page superdoc"));
                }
                try
                {
                    // Unlike in Initialize, a failed license check here stops the call.
                    XCommon.CheckLicense (gCtr, "XExportXPS", ref m_batchid);
                }
                catch
                {
                    throw;
                }
                // Out of process, the helper does the work on a separate thread while this thread
                // serves the helper's callback requests for superdoc data. Waiting until the
                // thread has started ensures the callback loop does not start before the helper call
                // has been issued. Any exception the thread recorded is rethrown here.
                if (m_outofprocess == true)
                {
                    XExportCallback Callback = new XExportCallback();
                    List<object> argv = new List<object>();
                    // Argument list read by AddPagesThread: mode 1 selects AddXPage, followed by
                    // the target path and the callback.
                    argv.Add(1);
                    argv.Add(Fullpath);
                    argv.Add(Callback);
                    Thread x = new Thread(AddPagesThread);
                    x.Start(argv);
                    // Polls every 10 ms until the worker thread has left the Unstarted state.
                    while (x.ThreadState == System.Threading.ThreadState.Unstarted)
                    {
                        Thread.Sleep(10);
                    }
                    XCommon.DoCallbackCommand(x, Callback, superdoc, gCtr);
                    if (threadexception != null)
                    {
                        throw (threadexception);
                    }
                    return;
                }
                // Deleted pages are skipped unless ExportDeleted is set. The superdoc is disposed
                // first when DisposeSheets is on.
                if ((superdoc.State == Zendelor.AddIn.DCore.EDocState.dsDeleted) && (m_exportdeleted == false))
                {
                    if (m_disposesheets == true)
                    {
                        superdoc.Dispose();
                    }
                    return;
                }
                // Attachment pages are skipped in the same way unless ExportAttachments is set.
                if ((superdoc.Kind == Zendelor.AddIn.DCore.EDocKind.dkAttachment) && (m_exportattachments == false))
                {
                    if (m_disposesheets == true)
                    {
                        superdoc.Dispose();
                    }
                    return;
                }
                // The target document is opened only after the skip checks, so a skipped page
                // never creates a file.
                ManageXPSDocument(Fullpath);

                while (true)
                {
                    byte[] filebytes = null;
                    string filepath = "";

                    // Picks the stored bytes and the file path for the selected image, with
                    // DEFAULT reading the front scan. The processed images (FProcImage,
                    // RProcImage) have no path, so they can come only from stored bytes.
                    if ((imgtouse == EImageToUse.FScanImage) || (imgtouse == EImageToUse.DEFAULT))
                    {
                        filebytes = (byte[])superdoc.UserProperty["FScanImage"];
                        filepath = (string)superdoc.UserProperty["FScanPath"];
                    }
                    if (imgtouse == EImageToUse.FJpegImage)
                    {
                        filebytes = (byte[])superdoc.UserProperty["FJpegImage"];
                        filepath = (string)superdoc.UserProperty["FJpegPath"];
                    }
                    if (imgtouse == EImageToUse.FExtImage)
                    {
                        filebytes = (byte[])superdoc.UserProperty["FExtImage"];
                        filepath = (string)superdoc.UserProperty["FExtPath"];
                    }
                    if (imgtouse == EImageToUse.FProcImage)
                    {
                        filebytes = (byte[])superdoc.UserProperty["FProcImage"];
                        filepath = "";
                    }
                    if (imgtouse == EImageToUse.RScanImage)
                    {
                        filebytes = (byte[])superdoc.UserProperty["RScanImage"];
                        filepath = (string)superdoc.UserProperty["RScanPath"];
                    }
                    if (imgtouse == EImageToUse.RJpegImage)
                    {
                        filebytes = (byte[])superdoc.UserProperty["RJpegImage"];
                        filepath = (string)superdoc.UserProperty["RJpegPath"];
                    }
                    if (imgtouse == EImageToUse.RExtImage)
                    {
                        filebytes = (byte[])superdoc.UserProperty["RExtImage"];
                        filepath = (string)superdoc.UserProperty["RExtPath"];
                    }
                    if (imgtouse == EImageToUse.RProcImage)
                    {
                        filebytes = (byte[])superdoc.UserProperty["RProcImage"];
                        filepath = "";
                    }
                    // When no bytes are stored, the image is read from the file path instead.
                    if (filebytes == null)
                    {
                        if (File.Exists(filepath) == true)
                        {
                            BinaryReader br = new BinaryReader(new FileStream(filepath, FileMode.Open, FileAccess.Read));
                            filebytes = new byte[((int)br.BaseStream.Length)];
                            br.Read(filebytes, 0, (int)br.BaseStream.Length);
                            br.Close();
                        }
                        else
                        {
                            // A missing rear image ends the call without error. A missing front
                            // image throws. In both cases the superdoc is disposed first when
                            // DisposeSheets is on.
                            if (imgtouse >= EImageToUse.RScanImage)
                            {
                                if (m_disposesheets == true)
                                {
                                    superdoc.Dispose();
                                }
                                return;
                            }
                            else
                            {
                                if (m_disposesheets == true)
                                {
                                    superdoc.Dispose();
                                }
                                throw (new ApplicationException("Unable to read Image from file '" + filepath + "'"));
                            }
                        }
                    }

                    // Decodes the image bytes into PageTiff, or rejects formats that ImageCheck
                    // does not accept.
                    if (XCommon.ImageCheck(filebytes, ref PageTiff, ((TiffClass)otc)) == false)
                    {
                        throw (new ApplicationException("Unknown ImageFormat"));
                    }
                    try
                    {

                        Zendelor.AddIn.DRID.RID DocRid = null;
                        Zendelor.AddIn.DRID.RID SheetRid = null;
                        try
                        {
                            // The rotation comes from the parent document's recognition result for
                            // this sheet index, front or back. Any failure along that chain leaves
                            // SheetRid null, and rotation is skipped.
                            DocRid = superdoc.Parent.ClassData.ToDocument().Result;
                            if (imgtouse < EImageToUse.RScanImage)
                            {
                                SheetRid = DocRid.Sheets[superdoc.Index].Front;
                            }
                            else
                            {
                                SheetRid = DocRid.Sheets[superdoc.Index].Back;
                            }
                        }
                        catch
                        {
                            SheetRid = null;
                        }

                        // The original format and grayness are recorded before rotation so the
                        // rotated bitmap can be turned back into the same kind.
                        pixelformat = PageTiff.PixelFormat;
                        grayscale = Image.IsGrayscale(PageTiff);
                        if ((DoRotation == true)
                            && (SheetRid != null)
                            && (SheetRid.Rotation != 0.0f))
                        {
                            // The rotate filter is fed only 8 bpp indexed or 24 bpp RGB. A bilevel
                            // page goes to gray first and other formats go to 24 bpp, each keeping
                            // the source resolution.
                            if (PageTiff.PixelFormat == PixelFormat.Format1bppIndexed)
                            {
                                Bitmap NewBitmap = Image.BinaryToGray(PageTiff);
                                NewBitmap.SetResolution(PageTiff.HorizontalResolution, PageTiff.VerticalResolution);
                                PageTiff.Dispose();
                                PageTiff = NewBitmap;
                            }
                            if ((PageTiff.PixelFormat != PixelFormat.Format24bppRgb)
                                && (PageTiff.PixelFormat != PixelFormat.Format8bppIndexed))
                            {
                                Bitmap NewBitmap = Image.Clone(PageTiff, PixelFormat.Format24bppRgb);
                                NewBitmap.SetResolution(PageTiff.HorizontalResolution, PageTiff.VerticalResolution);
                                PageTiff.Dispose();
                                PageTiff = NewBitmap;
                            }
                            // The filter is given 360 minus the recorded rotation; for example, a
                            // recorded 90 gives 270, with bilinear interpolation.
                            Rotate rotatefilter = new Rotate((float)(360.0 - SheetRid.Rotation), InterpolationMethod.Bilinear);
                            Bitmap rotatedbitmap;
                            rotatedbitmap = (Bitmap)rotatefilter.Apply(PageTiff).Clone();
                            rotatedbitmap.SetResolution(PageTiff.HorizontalResolution, PageTiff.VerticalResolution);
                            PageTiff.Dispose();
                            // Returns the rotated bitmap to the original kind: thresholded back to
                            // bilevel, regrayed, or copied. Only the bilevel branch copies the
                            // resolution explicitly.
                            if (pixelformat == PixelFormat.Format1bppIndexed)
                            {
                                SISThresholdB bwfilter = new SISThresholdB();
                                PageTiff = bwfilter.Apply(rotatedbitmap);
                                PageTiff.SetResolution(rotatedbitmap.HorizontalResolution, rotatedbitmap.VerticalResolution);
                            }
                            else if (grayscale == true)
                            {
                                GrayscaleRMY grayfilter = new GrayscaleRMY();
                                PageTiff = grayfilter.Apply(rotatedbitmap);
                            }
                            else
                            {
                                PageTiff = Image.Clone(rotatedbitmap);
                            }
                            rotatedbitmap.Dispose();
                        }
                    }
                    catch
                    {
                        throw;
                    }

                    // Front images are tagged F and rear images R. DoAdd uses the tag to pick the
                    // front or rear recognition result.
                    if (imgtouse < EImageToUse.RScanImage)
                    {
                        DoAdd(PageTiff, superdoc, "F");
                    }
                    else
                    {
                        DoAdd(PageTiff, superdoc, "R");
                    }
                    // The loop stops after a rear image, or after the front one when rear pages
                    // are not requested. Otherwise the switch below moves to the rear counterpart
                    // and the loop adds it.
                    if ((imgtouse >= EImageToUse.RScanImage) || (m_IncludeRearPages == false))
                    {
                        if (m_disposesheets == true)
                        {
                            superdoc.Dispose();
                            break;
                        }
                        else
                        {
                            break;
                        }
                    }

                    // Maps each front selection to its rear counterpart. DEFAULT and FScanImage
                    // both map to RScanImage.
                    switch (imgtouse)
                    {
                        case EImageToUse.DEFAULT:
                            imgtouse = EImageToUse.RScanImage;
                            break;
                        case EImageToUse.FScanImage:
                            imgtouse = EImageToUse.RScanImage;
                            break;
                        case EImageToUse.FJpegImage:
                            imgtouse = EImageToUse.RJpegImage;
                            break;
                        case EImageToUse.FExtImage:
                            imgtouse = EImageToUse.RExtImage;
                            break;
                        case EImageToUse.FProcImage:
                            imgtouse = EImageToUse.RProcImage;
                            break;
                    }

                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Adds a bitmap without a superdoc, so no recognized text is drawn; a debug mask of -1
        /// still draws the test string.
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
        /// Places one bitmap on a new XPS page and takes ownership of it: the bitmap, or whatever
        /// replaced it, is disposed before return. The steps are resampling to ResultDPI when set,
        /// re-encoding (JPEG for non-bilevel, CCITT4 TIFF for bilevel), sizing the page in
        /// 1/96-inch units and drawing the image. For document page superdocs with a recognition
        /// result, it then draws each recognized word in transparent text at its position.
        /// </summary>
        private void DoAdd(Bitmap srcImg, Zendelor.AddIn.DCore.SuperDoc superdoc, string prefix)
        {
            Resize resizeFilter;
            double width_ratio = 1.0;
            double height_ratio = 1.0;
            PixelFormat pixelformat = srcImg.PixelFormat;
            string classifierName = mClassifierPrefix + csCtxOptimizedRecoName;
            bool grayscale = Image.IsGrayscale(srcImg);
            // Forces a full collection and waits for pending finalizers before new bitmaps are
            // made for this page.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            Bitmap PageTiff = srcImg;
            bool useLocalizedText = false;
            // Resampling runs only when ResultDPI is set and differs from the horizontal
            // resolution; the vertical resolution is not compared.
            if (PageTiff.HorizontalResolution != m_resultDPI)
            {
                if (m_resultDPI != -1)
                {
                    // The resize filter is fed only 8 bpp indexed or 24 bpp RGB. A bilevel page
                    // becomes gray and other formats become 24 bpp.
                    if (PageTiff.PixelFormat == PixelFormat.Format1bppIndexed)
                    {
                        Bitmap NewBitmap = Image.BinaryToGray(PageTiff);
                        NewBitmap.SetResolution(PageTiff.HorizontalResolution, PageTiff.VerticalResolution);
                        PageTiff.Dispose();
                        PageTiff = NewBitmap;
                    }
                    if ((PageTiff.PixelFormat != PixelFormat.Format24bppRgb) && (PageTiff.PixelFormat != PixelFormat.Format8bppIndexed))
                    {
                        Bitmap NewBitmap = Image.Clone(PageTiff, PixelFormat.Format24bppRgb);
                        NewBitmap.SetResolution(PageTiff.HorizontalResolution, PageTiff.VerticalResolution);
                        PageTiff.Dispose();
                        PageTiff = NewBitmap;
                    }
                    // Each ratio is the target DPI over the source DPI. For example, 300 dpi to
                    // 150 dpi gives 0.5, so 2480 x 3508 px becomes 1240 x 1754 px. The same ratios
                    // later scale the word boxes.
                    width_ratio = 1.0f / (PageTiff.HorizontalResolution / m_resultDPI);
                    height_ratio = 1.0f / (PageTiff.VerticalResolution / m_resultDPI);
                    resizeFilter = new Resize((int)(PageTiff.Width * width_ratio), (int)(PageTiff.Height * height_ratio));
                    Bitmap tempbitmap = resizeFilter.Apply(PageTiff);
                    tempbitmap.SetResolution(m_resultDPI, m_resultDPI);
                    PageTiff.Dispose();
                    // The resampled bitmap is returned to the source kind: thresholded if the
                    // input was bilevel, regrayed if it was grayscale, otherwise copied.
                    if (pixelformat == PixelFormat.Format1bppIndexed)
                    {
                        SISThresholdB bwfilter = new SISThresholdB();
                        PageTiff = bwfilter.Apply(tempbitmap);
                        PageTiff.SetResolution(tempbitmap.HorizontalResolution, tempbitmap.VerticalResolution);
                    }
                    else if (grayscale == true)
                    {
                        GrayscaleRMY grayfilter = new GrayscaleRMY();
                        PageTiff = grayfilter.Apply(tempbitmap);
                    }
                    else
                    {
                        PageTiff = Image.Clone(tempbitmap);
                    }
                    tempbitmap.Dispose();
                }
            }
            // A Bitmap built from a stream relies on that stream for its whole lifetime, so
            // mstream must stay open while PageTiff is used.
            MemoryStream mstream = new MemoryStream();
            // Non-bilevel pages not already decoded from JPEG are re-encoded as JPEG at the
            // current quality. Bilevel pages not already decoded from TIFF are re-encoded as
            // CCITT4 TIFF. In both cases the page is reloaded from the encoded stream.
            if ((PageTiff.RawFormat.Guid != ImageFormat.Jpeg.Guid) && (PageTiff.PixelFormat != PixelFormat.Format1bppIndexed))
            {
                PageTiff.Save(mstream, encinfojpg, encParamsJPG);
                PageTiff.Dispose();
                mstream.Position = 0;
                PageTiff = new Bitmap(mstream);
            }
            else if ((PageTiff.RawFormat.Guid != ImageFormat.Tiff.Guid) && (PageTiff.PixelFormat == PixelFormat.Format1bppIndexed))
            {
                PageTiff.Save(mstream, encinfo, encParms);
                PageTiff.Dispose();
                mstream.Position = 0;
                PageTiff = new Bitmap(mstream);
            }
            // Adds a new page to the open document.
            XpsPage xpspage = m_document.AddPage();
            // XPS page units are 1/96 inch, so the size is pixels divided by DPI times 96, rounded
            // up. For example, 2480 px at 300 dpi gives 793.6, which becomes 794.
            xpspage.Width = Math.Ceiling(((PageTiff.Width / PageTiff.HorizontalResolution) * 96));
            xpspage.Height = Math.Ceiling(((PageTiff.Height / PageTiff.VerticalResolution) * 96));
            // Alpha 0 makes the text brush fully transparent, so the drawn words do not show over
            // the image.
            Color m_brush_color = Color.FromArgb(0, Color.White);
            // The page draws a copy of the bitmap. The copy's size also sets the size of the
            // measuring surface below.
            Bitmap NewPageTiff = (Bitmap)PageTiff.Clone();
            xpspage.DrawImage(NewPageTiff, 0, 0);
            SizeF textsize = new SizeF();
            System.Drawing.Font myfont = null;
            String ClassifierToUse = "";
            // The text layer is used only when MakeSearchable is on, a superdoc is given, its kind
            // is dkDocument, and the sheet has a recognition result for the requested side.
            if (m_Searchable == true)
            {
                if (superdoc is Zendelor.AddIn.DCore.SuperDoc)
                {
                    if (superdoc.Kind == Zendelor.AddIn.DCore.EDocKind.dkDocument)
                    {
                        Zendelor.AddIn.DRID.RID myRID;
                        if (prefix == "F")
                        {
                            myRID = superdoc.ClassData.ToSheet().FrontPage.Result;
                        }
                        else
                        {
                            myRID = superdoc.ClassData.ToSheet().RearPage.Result;
                        }
                        useLocalizedText = (myRID != null) && m_Searchable;
                    }
                }
            }
            if ((useLocalizedText == true) || (gdebug == -1))
            {
                // An off-screen 24 bpp surface the size of the page, used only to measure strings
                // in pixels.
                Bitmap p_Bitmap = new Bitmap(NewPageTiff.Width, NewPageTiff.Height, PixelFormat.Format24bppRgb);
                Graphics p_DrawingSurface = Graphics.FromImage(p_Bitmap);
                p_DrawingSurface.PageUnit = GraphicsUnit.Pixel;
                if (gdebug != -1)
                {
                    // These factors convert image pixels to 1/96-inch page units. At 300 dpi each
                    // factor is 0.32, so a word starting at x = 1000 px is placed at 320.
                    float DotsH = 96.0f / NewPageTiff.HorizontalResolution;
                    float DotsV = 96.0f / NewPageTiff.VerticalResolution;
                    // Loads the recognition results for side F or R. The calls below all read page
                    // index 0 of what is returned.
                    Zendelor.DRecoResult.Interop.Pages pages = XCommon.LoadPageRecoResult(gCtr, superdoc, prefix, mClassifierPrefix);
                    int recoindex;
                    if (csRecoOptimizeMode == 2)
                    {
                        // In mode 2 an existing entry under the combined classifier name is
                        // reused. If there is none and the document has no classifier under the
                        // prefix, an empty entry is built from index -1. If it has a classifier,
                        // that classifier's result is optimized into the combined name, or an
                        // empty entry is built when it has no result on this page.
                        recoindex = pages.GetRecoIndex(0, classifierName);
                        if (recoindex < 0)
                        {
                            if (XCommon.ExistsClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix) == false)
                            {
                                XCommon.log_debug2(gCtr, "LoadPageRecoResult", "Warning: No freetext settings available for this page. Using empty freetext.");
                                pages.Clear();
                                pages.OptimizeReco(0, -1, classifierName, EOptimizeMethod.optNone);
                                recoindex = pages.GetRecoIndex(0, classifierName);
                            }
                            else
                            {
                                ClassifierToUse = XCommon.GetClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix);
                                recoindex = pages.GetRecoIndex(0, ClassifierToUse);
                                XCommon.log_debug2(gCtr, "InitFreetextStructures", "Optimizing FreeText of page " + superdoc.Index + " (Classifier: " + ClassifierToUse + ")");
                                if (recoindex < 0)
                                {
                                    XCommon.log_debug2(gCtr, "LoadPageRecoResult", "No freetext for classifier " + ClassifierToUse + " available on SuperDoc " + superdoc.Id + "! Using empty freetext.");
                                    pages.Clear();
                                    pages.OptimizeReco(0, -1, classifierName, EOptimizeMethod.optNone);
                                    recoindex = pages.GetRecoIndex(0, classifierName);
                                }
                                else
                                {
                                    pages.OptimizeReco(0, recoindex, classifierName, EOptimizeMethod.optNone);
                                    recoindex = pages.GetRecoIndex(0, classifierName);
                                }
                            }
                        }
                    }
                    else
                    {
                        // In other modes the index is looked up under ClassifierToUse without
                        // optimizing. ClassifierToUse stays empty when the document has no
                        // classifier.
                        if (XCommon.ExistsClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix) == false)
                        {
                            XCommon.log_debug2(gCtr, "LoadPageRecoResult", "Warning: No freetext settings available for this page. Using empty freetext.");
                            pages.Clear();
                            pages.OptimizeReco(0, -1, classifierName, EOptimizeMethod.optNone);
                        }
                        else
                        {
                            ClassifierToUse = XCommon.GetClassifierForDocument(gCtr, XCommon.GetDocDefNameForPageSuperDoc(gCtr, superdoc), mClassifierPrefix);
                        }
                        recoindex = pages.GetRecoIndex(0, ClassifierToUse);
                    }

                    // Walks every line of the chosen result. Each line lists word indices as
                    // objects, which XCommon.ObjectToInt converts to int.
                    for (int linenumber = 0; linenumber <= (pages.GetLineCount(0, recoindex) - 1); ++linenumber)
                    {
                        object[] words = pages.GetLine(0, recoindex, linenumber);
                        int[] wordIndicesArray = Array.ConvertAll<object, int>(words, XCommon.ObjectToInt); ;
                        foreach (int wordnumber in wordIndicesArray)
                        {
                            // Box coordinates are in pixels of the page before resampling, so they
                            // are scaled by the resize ratios; for example, at ratio 0.5 a left
                            // edge of 800 becomes 400.
                            IBox boxptr = pages.GetWordBox(0, recoindex, wordnumber);
                            int ytop_raw = boxptr.GetBottom();
                            int x = (int)(boxptr.GetLeft() * width_ratio);
                            int xw = (int)(boxptr.GetRight() * width_ratio);
                            int y = (int)(boxptr.GetTop() * height_ratio);
                            string StringValue;
                            // Mode 1 reads each word through ProcessWord with character
                            // replacement. Other modes read it with GetWordText.
                            if (csRecoOptimizeMode == 1)
                            {
                                StringValue = pages.ProcessWord(0, recoindex, wordnumber, EWordProcessMethod.wpmReplaceChars);
                            }
                            else
                            {
                                StringValue = pages.GetWordText(0, recoindex, wordnumber, 0);
                            }

                            // The text rectangle starts at the word's top-left in page units,
                            // shifted down by 10 units, and takes the word's width with zero
                            // height. For example, at 300 dpi a box from x = 1000 to 1500 px gives
                            // left 320 and width 160.
                            RectangleF rect = new RectangleF((float)(x * DotsH), (float)((y * DotsV) + 10), (float)((xw - x) * DotsH), 0);
                            // Tries font sizes 4, 6, ... up to 72 and stops at the first size
                            // whose measured width reaches half the box width in pixels, then uses
                            // one size less. For example, with a 500 px box the threshold is 250;
                            // if size 20 measures 240 and size 22 measures 264, size 21 is used.
                            // If no size reaches the threshold, the size-72 font remains.
                            for (int n = 4; n <= 72; n += 2)
                            {
                                myfont = new Font("Courier New", n, System.Drawing.FontStyle.Regular);
                                textsize = p_DrawingSurface.MeasureString(StringValue, myfont);
                                if (textsize.Width >= ((xw - x) * 0.5))
                                {
                                    myfont = new Font("Courier New", n - 1, System.Drawing.FontStyle.Regular);
                                    break;
                                }
                            }
                            xpspage.DrawString(StringValue, myfont, m_brush_color, rect);
                        }
                    }

                    // Clears the loaded results once all words of the page are drawn.
                    pages.Clear();
                }
                else
                {
                    // Debug mode -1 draws a fixed opaque black test string at a fixed position
                    // instead of recognized text, sized the same way against a width of 100.
                    m_brush_color = Color.FromArgb(255, Color.Black);
                    String StringValue = "Test String";
                    RectangleF rect = new RectangleF(10, 50, 100, 0);
                    for (int n = 4; n <= 72; n += 2)
                    {
                        myfont = new Font("Courier New", n, System.Drawing.FontStyle.Bold);
                        textsize = p_DrawingSurface.MeasureString(StringValue, myfont);
                        if (textsize.Width >= (100))
                        {
                            myfont = new Font("Courier New", n - 1, System.Drawing.FontStyle.Bold);
                            break;
                        }
                    }
                    xpspage.DrawString(StringValue, myfont, m_brush_color, rect);
                    xpspage.DrawString(StringValue, myfont, m_brush_color, rect);
                }
                // Releases the measuring surface and its bitmap.
                p_DrawingSurface.Dispose();
                p_Bitmap.Dispose();
            }
            // Disposes the final page bitmap. This is srcImg itself when no resampling or
            // re-encoding replaced it.
            PageTiff.Dispose();
        }

        /// <summary>
        /// COM entry: the buffer must be a byte array.
        /// </summary>
        public void AddTiffPage(string Fullpath, object TiffBuffer)
        {
            try
            {
                AddTiffPage(Fullpath, (byte[])TiffBuffer);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Adds one page from an in-memory image buffer decoded by XCommon.ImageCheck. No superdoc
        /// is given, so only the debug mask can add text.
        /// </summary>
        public void AddTiffPage(string Fullpath, byte[] TiffBuffer)
        {
            Bitmap PageTiff = null;

            if (disposed)
            {
                throw (new ObjectDisposedException("XXpsWriter"));
            }
            try
            {
                if (initialized == false)
                {
                    throw (new ApplicationException("Not initialized. Unable to work"));
                }
                // Out of process, the whole buffer is handed to the remote control.
                if (m_outofprocess == true)
                {
                    ((IXExportInterface)XCommon.xexControl).AddXTiffPage(Fullpath, TiffBuffer);
                    return;
                }
                ManageXPSDocument(Fullpath);
                if (XCommon.ImageCheck(TiffBuffer, ref PageTiff, ((TiffClass)otc)) == false)
                {
                    throw (new ApplicationException("Unknown ImageFormat"));
                }
                DoAdd(PageTiff);
            }
            catch
            {
                throw;
            }
        }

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
        /// Adds every child page of a document superdoc (Level 1) through AddPage. Each child gets
        /// AddPage's own handling of deleted pages, attachments and DisposeSheets, and out of
        /// process each child takes AddPage's remote path.
        /// </summary>
        public void AddPages(string Fullpath, Zendelor.AddIn.DCore.SuperDoc superdoc)
        {
            if (disposed)
            {
                throw (new ObjectDisposedException("XXpsWriter"));
            }
            try
            {
                if (initialized == false)
                {
                    throw (new ApplicationException("Not initialized. Unable to work"));
                }
                // Only Level 1 superdocs are documents. Unlike in AddPage, a rejected superdoc is
                // not disposed.
                if (superdoc.Level != 1)
                {
                    throw (new ArgumentException("Not a Document superdoc"));
                }
                try
                {
                    XCommon.CheckLicense(gCtr, "XExportXPS", ref m_batchid);
                }
                catch
                {
                    throw;
                }
                // A deleted document is skipped whole, without being disposed, unless
                // ExportDeleted is set.
                if ((superdoc.State != Zendelor.AddIn.DCore.EDocState.dsDeleted) || (m_exportdeleted == true))
                {
                    foreach (Zendelor.AddIn.DCore.SuperDoc subdoc in superdoc.Children)
                    {
                        AddPage(Fullpath, subdoc);
                    }
                    // The parent is disposed only after all of its children have been added.
                    if (m_disposesheets == true)
                    {
                        superdoc.Dispose();
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Worker thread for the out-of-process path. It calls the remote AddXPages for mode 0 or
        /// AddXPage otherwise, passing the callback, and keeps any exception in threadexception for
        /// the calling thread to rethrow.
        /// </summary>
        private void AddPagesThread(object data)
        {
            // Cleared at the start so that an exception left from an earlier page is not rethrown
            // for this one.
            threadexception = null;
            try
            {
                List<object> args = data as List<object>;
                int mode = (int)args[0];
                string fullpath = (string)args[1];
                XExportCallback cb = (XExportCallback)args[2];
                if (mode == 0)
                {
                    ((IXExportInterface)XCommon.xexControl).AddXPages(fullpath, cb);
                }
                else
                {
                    ((IXExportInterface)XCommon.xexControl).AddXPage(fullpath, cb);
                }
            }
            catch (Exception ex)
            {
                threadexception = ex;
            }
        }

        /// <summary>
        /// Saves and closes the open document, and out of process calls the remote XClose instead.
        /// A later add to the same path fails, because the file now exists.
        /// </summary>
        public void Close()
        {
            if (disposed)
            {
                throw (new ObjectDisposedException("XXpsWriter"));
            }
            if (initialized == false)
            {
                throw (new ApplicationException("Not initialized. Unable to work"));
            }
            if (m_outofprocess == true)
            {
                ((IXExportInterface)XCommon.xexControl).XClose();
                return;
            }
            try
            {
                // Does nothing when no document is open, so repeated calls are harmless.
                if (m_document != null)
                {
                    m_document.Save();
                    m_document.Close();
                    m_document.Dispose();
                    m_document = null;
                    m_documentname = "";
                }
            }
            catch
            {
                throw;
            }
        }

        [ComVisible(false)]
        public void Dispose()
        {
            // Runs the full cleanup.
            Dispose(true);
            // Take yourself off the Finalization queue 
            // to prevent finalization code for this object
            // from executing a second time.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Cleanup runs only on the first call; later calls do nothing. With disposing false, the
        /// writer is only marked disposed.
        /// </summary>
        private void Dispose(bool disposing)
        {
            try
            {
                if (!disposed)
                {
                    // If disposing equals true, dispose all managed 
                    // and unmanaged resources.
                    if (disposing)
                    {
                        // Close runs before disposed is set, so its disposal check still passes.
                        if (m_document != null)
                        {
                            Close();
                            m_document = null;
                        }
                        if (encParmFlash != null)
                        {
                            encParmFlash.Dispose();
                            encParmFlash = null;
                        }
                        if (encParmPage != null)
                        {
                            encParmPage.Dispose();
                            encParmPage = null;
                        }
                        if (encparmCompLZW != null)
                        {
                            encparmCompLZW.Dispose();
                            encparmCompLZW = null;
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
                        if (encParamsJPG != null)
                        {
                            encParamsJPG.Dispose();
                            encParamsJPG = null;
                        }
                        if (encParmMulti != null)
                        {
                            encParmMulti.Dispose();
                            encParmMulti = null;
                        }
                        // When a remote control exists and the process semaphore is present, the
                        // control is closed and the semaphore is released and closed. The control
                        // reference is cleared in either case.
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
                    // From here on, every public member that checks disposal throws
                    // ObjectDisposedException.
                    disposed = true;
                }
            }
            catch
            {
                throw;
            }
        }
    }
}
