/*
 * Writes images into multi-page TIFF files through a PdfSharp.TiffClass writer held in otc, either
 * in this process or by forwarding every call to a remote control in XCommon.xexControl. The
 * caller constructs the object, calls one Initialize overload, sets properties, adds pages, then
 * calls Close and Dispose; properties and add methods throw until Initialize has run and once
 * Dispose has run. In-process, AddPage and AddPages pull image bytes from superdoc user properties
 * or image files, decode them with XCommon.ImageCheck, and may undo the sheet rotation. DoAdd then
 * resamples to ResultDPI and writes the first page with Save and later pages with SaveAdd.
 * ManageIMGDocument tracks the target path in m_documentname, flushing the writer when the path
 * changes, so repeated calls with one path keep appending to the same file. Out-of-process page
 * adds run the remote call on a worker thread while XCommon.DoCallbackCommand services its
 * callback, and the worker's exception is rethrown on the caller.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Diagnostics;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Lifetime;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using Microsoft.VisualBasic;
using System.Threading;

using Zendelor.AddIn.DCore;
using Zendelor.AddIn.DGraphics;


namespace XExportExtension
{
	[ProgId("Zendelor.XExportExtension.XImgWriter"),Guid("AF3DA4EC-6AB3-4bf0-9B0F-76015DFDDEF9"),
	ClassInterface(ClassInterfaceType.None)]
	public class XImgWriter :
        XImgWriterInterface,IDisposable
    {
        #region Private
            /// <summary>
            /// The TIFF writer, stored as object and cast to PdfSharp.TiffClass at each use; it is
            /// created once in the constructor and reused for every document this instance writes.
            /// </summary>
            private object otc;
		
            /// <summary>
            /// Set only by Dispose(bool); after that every guarded member throws
            /// ObjectDisposedException.
            /// </summary>
            private bool disposed;
            /// <summary>
            /// Controller supplied to Initialize; it is passed to the remote setup, to logging and
            /// to the out-of-process callback handling.
            /// </summary>
            private Controller gCtr = null;
		
            /// <summary>
            /// Debug mask used in-process only; out-of-process the remote control holds the value.
            /// </summary>
            private int gdebug;
            /// <summary>
            /// Set by Initialize; properties throw NotSupportedException and add methods throw
            /// ApplicationException while it is false.
            /// </summary>
            private bool initialized;

            /// <summary>
            /// Shared helper that holds the remote control (xexControl), the process semaphore,
            /// temp-file cleanup, image decoding and logging used throughout this class.
            /// </summary>
            private XExportExtensionCommon XCommon;

            // ipc data
            // client part
            
            private IpcChannel m_ipcClientChannel;

            // server part

            private Process remoteproces;
        #endregion

		/// <summary>
		/// True only after the remote class was created successfully; every property and add method
		/// checks it to decide between forwarding and local work.
		/// </summary>
		private bool m_outofprocess = false;
		/// <summary>
		/// Path of the TIFF currently being written; ManageIMGDocument compares it with each new
		/// path, and Close resets it to empty so the next add treats its path as new.
		/// </summary>
		private string m_documentname = "";

        /// <summary>
        /// Registers XCommon's handlers on the current AppDomain for assembly resolution, domain
        /// unload and process exit before creating the writer, so dependent assemblies can be
        /// located from the first call.
        /// </summary>
        public XImgWriter()
        {
            try 
            {
                XCommon = new XExportExtensionCommon();
                AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(XCommon.AssResolveEventHandler);
                AppDomain.CurrentDomain.DomainUnload += new EventHandler(XCommon.DomainUnloadHandler);
                AppDomain.CurrentDomain.ProcessExit += new EventHandler(XCommon.DomainUnloadHandler);
                // Matches the cDEFAULT compression that NewTiffClass sets on the new writer, so
                // property and writer start in agreement.
                m_Compression = ECompressionType.DEFAULT;
                // Field initializers run before this body, so the writer picks up the JPEG quality
                // of 75 from m_jpegqual.
                NewTiffClass();
            } 
            catch 
            {
                // Bare throw rethrows with the original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Creates a fresh writer and copies the current JPEG quality and default compression into
        /// it; later property setters keep it in sync.
        /// </summary>
        private void NewTiffClass()
        {
            otc = new PdfSharp.TiffClass();
            PdfSharp.TiffClass tc = otc as PdfSharp.TiffClass;
            tc.JPEGQuality = m_jpegqual;
            tc.Compression = PdfSharp.TiffClass.CompressionType.cDEFAULT;
        }

        /// <summary>
        /// COM entry point: casts the untyped application object to the interop Controller and
        /// wraps it, so a wrong type fails with InvalidCastException before any state changes.
        /// </summary>
        new public void Initialize(Object Application)
        {
            try {
                Initialize(new Controller((Zendelor.DCore.Interop.Controller)Application),false);
            } catch {				
                throw;
            }
        }

        /// <summary>
        /// Same as Initialize(Object) but asks for the remote, out-of-process mode.
        /// </summary>
        new public void InitializeOutOfProcess(Object Application)
        {
            try {
                Initialize(new Controller((Zendelor.DCore.Interop.Controller)Application),true);
            } catch {				
                throw;
            }
        }

        /// <summary>
        /// Typed in-process entry point for managed callers.
        /// </summary>
        new public void Initialize(Controller Application)
        {
            try {
                Initialize(Application,false);
            } catch {				
                throw;
            }
        }
		
        /// <summary>
        /// Stores the controller and marks the object initialized; with outofprocess true it also
        /// starts the remote counterpart and switches all later calls to forwarding.
        /// </summary>
        public void Initialize(Controller Application,bool outofprocess)
        {
            if(disposed)
            {
                throw new ObjectDisposedException("XImgWriter");
            }
            try 
            {
                gCtr = Application;
                initialized = true;
				
                if (outofprocess) 
                {

                    // NewRemoteClass fills remoteproces and m_ipcClientChannel through ref and is
                    // given the string "XExportIm"; a false result aborts initialization with an
                    // exception.
                    if (!XCommon.NewRemoteClass(gCtr,ref remoteproces,ref m_ipcClientChannel,"XExportIm"))
                    {
                        throw new ApplicationException("Unable to initialize RemoteClass");
                    }
                    // Set only after the remote class exists, so a failed setup never switches the
                    // object into forwarding mode.
                    m_outofprocess = true;
                }
			
            } 
            catch 
            {				
                throw;
            }
        }
		
        #region Properties

        /// <summary>
        /// Out-of-process the value lives in the remote control; in-process it is kept in gdebug
        /// and copied into XCommon.
        /// </summary>
        new public int DebugMask
        {
            get
            {
                if(disposed)
                {
                    throw new ObjectDisposedException("XImgWriter");
                }
                if(!initialized) 
                { 
                    throw new NotSupportedException("Not initialized. Unable to work");
                }

                if (m_outofprocess) {
                    return ((IXExportInterface)XCommon.xexControl).DebugMask; 
                } 
                return gdebug;
            }
            set
            {
                if(disposed)
                {
                    throw new ObjectDisposedException("XImgWriter");
                }
                if(!initialized) 
                { 
                    throw new NotSupportedException("Not initialized. Unable to work");
                }
                if (m_outofprocess) { 
                    ((IXExportInterface)XCommon.xexControl).DebugMask = value;
                    return;
                }
                gdebug = value;
                // XCommon keeps its own copy of the mask, so the two are written together here.
                XCommon.DebugMask = value;
            }
        }

        /// <summary>
        /// Quality used for JPEG compression, valid from 0 to 100 inclusive; it is copied into the
        /// writer on every accepted change.
        /// </summary>
        private int m_jpegqual = 75;
		
        /// <summary>
        /// In-process the setter checks the range and updates both the field and the writer;
        /// out-of-process the value is passed on without that check here.
        /// </summary>
        new public int JPEGQuality
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }

                if (m_outofprocess) { return ((IXExportInterface)XCommon.xexControl).JPEGQuality; } else { return m_jpegqual; }
			
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                try 
                {
                    if (m_outofprocess) 
                    {
                        ((IXExportInterface)XCommon.xexControl).JPEGQuality = value;
                    } 
                    else 
                    {
                        // Both ends are accepted: 0 and 100 pass, while 101 or -1 are logged and
                        // rejected, leaving the stored quality and the writer unchanged.
                        if ((value >= 0) && (value <= 100)) 
                        {
                            m_jpegqual = value;
                        } 
                        else 
                        {
                            XCommon.log_debug2(gCtr,"JPEGQuality","Illegal value " + value.ToString() + " for JPEGQuality");
                            throw new ApplicationException("Illegal value " + value.ToString() + " for JPEGQuality");
                        }
                        ((PdfSharp.TiffClass)otc).JPEGQuality = m_jpegqual;
                    }
                } 
                catch 
                {
                    throw;
                }
            }
        }
		
        /// <summary>
        /// Selects which image variant AddPage reads from the superdoc; AddPage copies it into a
        /// local, so walking on to the rear image never changes this field.
        /// </summary>
        private EImageToUse m_imagetype;
        /// <summary>
        /// Out-of-process the enum travels as an int and is cast back on read.
        /// </summary>
        new public EImageToUse ImageToUse
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return (EImageToUse)((IXExportInterface)XCommon.xexControl).ImageToUse; } else { return m_imagetype; }
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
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
        /// Target resolution for DoAdd; -1 means keep each image at its own resolution and skip
        /// resampling.
        /// </summary>
        private int m_resultDPI = -1;
        new public int  ResultDPI
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return ((IXExportInterface)XCommon.xexControl).ResultDPI; } else { return m_resultDPI; }
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                // Accepted values are -1 or 51 to 400: 50 and 0 are rejected, 51 and 400 pass, 401
                // is rejected; the check runs before forwarding, so it applies in both modes.
                if ((value > 400)||(value <= 50))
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
        /// When true, AddPage rotates each page back by the rotation recorded on its RID sheet.
        /// </summary>
        private bool m_DoRotation = true;
        new public bool  DoRotation
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return ((IXExportInterface)XCommon.xexControl).DoRotation; } else { return m_DoRotation; }
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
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
        /// When false, AddPage and AddPages skip superdocs whose State is Deleted.
        /// </summary>
        private bool m_exportdeleted = false;
        new public bool  ExportDeleted
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return ((IXExportInterface)XCommon.xexControl).ExportDeleted; } else { return m_exportdeleted; }
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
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
        /// When false, AddPage skips superdocs of kind eDocKindAttachment.
        /// </summary>
        private bool m_exportattachments = false;
        new public bool  ExportAttachments
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return ((IXExportInterface)XCommon.xexControl).ExportAttachments; } else { return m_exportattachments; }
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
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
        /// When true, AddPage adds the matching rear image after each front image in the same call.
        /// </summary>
        private bool m_IncludeRearPages = false;
        new public bool  IncludeRearPages
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return ((IXExportInterface)XCommon.xexControl).IncludeRearPages; } else { return m_IncludeRearPages; }
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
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
        /// Compression chosen by the caller; the setter maps it onto the writer's own compression
        /// enum.
        /// </summary>
        private ECompressionType m_Compression = ECompressionType.DEFAULT;
        new public ECompressionType Compression
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return (ECompressionType)((IXExportInterface)XCommon.xexControl).Compression; } else { return m_Compression; }
            }
            // The stored enum and the writer are updated together; a value outside the listed
            // cases is stored but leaves the writer's compression as it was.
            set
            {
                PdfSharp.TiffClass tc = (PdfSharp.TiffClass)otc;
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) 
                {
                    ((IXExportInterface)XCommon.xexControl).Compression = (int)value;
                } 
                else 
                {
                    m_Compression = value;
                    switch (m_Compression)
                    {
                        case ECompressionType.DEFAULT :
                            tc.Compression = PdfSharp.TiffClass.CompressionType.cDEFAULT;
                            break;
                        case ECompressionType.G3 :
                            tc.Compression = PdfSharp.TiffClass.CompressionType.cG3;
                            break;
                        case ECompressionType.G4 :
                            tc.Compression = PdfSharp.TiffClass.CompressionType.cG4;
                            break;
                        case ECompressionType.JPEG :
                            tc.Compression = PdfSharp.TiffClass.CompressionType.cJPEG;
                            break;
                        case ECompressionType.LZW :
                            tc.Compression = PdfSharp.TiffClass.CompressionType.cLZW;
                            break;
                        case ECompressionType.NONE :
                            tc.Compression = PdfSharp.TiffClass.CompressionType.cNONE;
                            break;
                        case ECompressionType.ZIP :
                            tc.Compression = PdfSharp.TiffClass.CompressionType.cZIP;
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// When true, AddPage and AddPages dispose the superdoc they were given once it is written,
        /// skipped or rejected, so callers must not use it afterwards.
        /// </summary>
        private bool m_disposesheets = true;
        new public bool DisposeSheets
        {
            get
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
                if (m_outofprocess) { return ((IXExportInterface)XCommon.xexControl).DisposeSheets; } else { return m_disposesheets; }
            }
            set
            {
                if(disposed) { throw new ObjectDisposedException("XImgWriter"); }
                if(!initialized) { throw new NotSupportedException("Not initialized. Unable to work"); }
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

        #endregion
		
        #region Public Members
        /// <summary>
        /// Switches the writer to NewName only when it differs from the current target: the old
        /// file is flushed and, if NewName already exists, it is opened through the writer; DoAdd
        /// later picks Save or SaveAdd from isOpen. Example: calls with a.tif, a.tif, b.tif flush
        /// and check a.tif once, do nothing on the second call, then flush a.tif and check b.tif.
        /// </summary>
        private void ManageIMGDocument(string NewName)
        {            
            try
            {
                if (NewName != m_documentname)
                {
                    ((PdfSharp.TiffClass)otc).flush();                    
                    // Cleared while switching, so if a later step throws the old name is not left
                    // in place.
                    m_documentname="";
                    if (File.Exists(NewName))
                    {
                        try 
                        {
                            ((PdfSharp.TiffClass)otc).Open(NewName,true);
                        } 
                        catch 
                        {
                            // A file that cannot be opened is deleted, so DoAdd's Save writes a
                            // new file under the same name.
                            File.Delete(NewName);
                        }
                    }
                }
                // Recorded on every call, including when the name is unchanged.
                m_documentname = NewName;
            } 
            catch {				
                throw;
            }
        }
		
	
        /// <summary>
        /// COM entry point: wraps the interop superdoc in a managed SuperDoc and delegates.
        /// </summary>
        new public void AddPage(System.String Fullpath,Object superdoc)
        {
            try {
                AddPage(Fullpath,new SuperDoc((Zendelor.DCore.Interop.SuperDoc)superdoc));
            } catch {				
                throw;
            }
        }

        /// <summary>
        /// Adds one page superdoc (Level 0), or its front and rear images, to the TIFF at Fullpath;
        /// deleted, attachment and missing-rear cases end early, and temp files are cleaned in the
        /// finally block on every exit.
        /// </summary>
        public void AddPage(System.String Fullpath,SuperDoc superdoc)
        {
            if(disposed)
            {
                throw new ObjectDisposedException("XImgWriter");
            }
		
            PixelFormat inputPixelFormat;
            bool inputgray = false;

            Bitmap srcImg = null;
            // Local copy so the front-to-rear switch at the end of the loop works without touching
            // the ImageToUse property.
            EImageToUse imageType = m_imagetype;

            try 
            {
								
                if(!initialized) 
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }

                // check supplied superdoc
                if (superdoc.Level != 0) 
                {
                    // Even a rejected superdoc is disposed when DisposeSheets is on, before the
                    // exception is thrown.
                    if (m_disposesheets) 
                    {
                        superdoc.Dispose();
                    }
                    throw new ArgumentException("Not a Page superdoc");
                }

                // Out-of-process the local deleted and attachment filters are not applied; the
                // remote AddIPage call runs on a worker thread while this thread services its
                // callback.
                if (m_outofprocess) 
                {
                    XExportCallback cback = new XExportCallback();

                    List<object> Data = new List<object>();
                    // The leading 1 makes AddPagesThread call AddIPage; AddPages passes 0 for
                    // AddIPages.
                    Data.Add(1);
                    Data.Add(Fullpath);
                    Data.Add(cback); 
                    Thread addThread = new Thread(new ParameterizedThreadStart(AddPagesThread));		
                    addThread.Start(Data);
                    // Polls every 10 ms until the worker has left the Unstarted state before
                    // handing it to DoCallbackCommand.
                    while (addThread.ThreadState == System.Threading.ThreadState.Unstarted) 
                    { 
                        System.Threading.Thread.Sleep(10);
                    }
                    // DoCallbackCommand runs on this thread with the worker, the callback, the
                    // superdoc and the controller, and returns before the worker's result is
                    // checked.
                    XCommon.DoCallbackCommand(addThread,cback,superdoc,gCtr);
                    if (threadexception != null)
                    {
                        // Any exception the worker caught is rethrown here on the caller's thread.
                        throw threadexception;
                    }

                    return;
                }
				
                // Deleted pages end the call quietly unless ExportDeleted is set.
                if ((superdoc.State == EDocState.Deleted) && (m_exportdeleted == false))
                {
                    if (m_disposesheets) 
                    {
                        superdoc.Dispose();
                    }
                    return;
                }
                // Attachments end the call quietly unless ExportAttachments is set.
                if ((superdoc.Kind == EDocKind.eDocKindAttachment) && (m_exportattachments == false))
                {
                    if (m_disposesheets) 
                    {
                        superdoc.Dispose();
                    }
                    return;
                }
			
                // setup tiff
                ManageIMGDocument(Fullpath);
				
                // Initial check
                while (true)
                {
                    byte[] imageBuffer = null;
                    string imageFilePath="";
                    // DEFAULT reads the same properties as FScanImage; each variant tries an
                    // in-memory byte buffer first and keeps a file path as fallback.
                    if ((imageType == EImageToUse.FScanImage) || (imageType == EImageToUse.DEFAULT))
                    {
                        imageBuffer = (byte[])superdoc.UserProperty["FScanImage"];
                        imageFilePath = (string)superdoc.UserProperty["FScanPath"];
                    }
                    else if (imageType == EImageToUse.FJpegImage)
                    {
                        imageBuffer = (byte[])superdoc.UserProperty["FJpegImage"];
                        imageFilePath = (string)superdoc.UserProperty["FJpegPath"];
                    }
                    else if (imageType == EImageToUse.FExtImage)
                    {
                        imageBuffer = (byte[])superdoc.UserProperty["FExtImage"];
                        imageFilePath = (string)superdoc.UserProperty["FExtPath"];
                    }
                    else if (imageType == EImageToUse.FProcImage)
                    {
                        // Processed images have no path property, so the fallback path is empty
                        // and File.Exists fails if the buffer is missing.
                        imageBuffer = (byte[])superdoc.UserProperty["FProcImage"];
                        imageFilePath = "";
                    }
                    else if (imageType == EImageToUse.RScanImage)
                    {
                        imageBuffer = (byte[])superdoc.UserProperty["RScanImage"];
                        imageFilePath = (string)superdoc.UserProperty["RScanPath"];
                    }
                    else if (imageType == EImageToUse.RJpegImage)
                    {
                        imageBuffer = (byte[])superdoc.UserProperty["RJpegImage"];
                        imageFilePath = (string)superdoc.UserProperty["RJpegPath"];
                    }
                    else if (imageType == EImageToUse.RExtImage)
                    {
                        imageBuffer = (byte[])superdoc.UserProperty["RExtImage"];
                        imageFilePath = (string)superdoc.UserProperty["RExtPath"];
                    }
                    else if (imageType == EImageToUse.RProcImage)
                    {
                        imageBuffer = (byte[])superdoc.UserProperty["RProcImage"];
                        imageFilePath = "";
                    }

                    // With no buffer the whole file at imageFilePath is read into memory, its
                    // length cast to int.
                    if (imageBuffer == null)
                    {
                        if (File.Exists(imageFilePath))
                        {
                            FileStream RObjectStream = new FileStream(imageFilePath,FileMode.Open,FileAccess.Read);
                            BinaryReader RObjectRead = new BinaryReader(RObjectStream);
                            imageBuffer = new byte[(int)RObjectRead.BaseStream.Length];
                            RObjectRead.Read(imageBuffer,0,(int)RObjectRead.BaseStream.Length);
                            RObjectRead.Close();
                        } 
                        else 
                        {
                            // Values from RScanImage upward are treated as rear images: a missing
                            // rear image ends the call quietly, keeping any front page already
                            // written, while a missing front image throws.
                            if (imageType >= EImageToUse.RScanImage) 
                            {
                                if (m_disposesheets) 
                                {
                                    superdoc.Dispose();
                                }
                                return;
                            }
                            if (m_disposesheets) 
                            {
                                superdoc.Dispose();
                            }
                            throw new ApplicationException("Unable to read Image from file '" + imageFilePath + "'");
                        }
                    }
				
                    // ImageCheck decodes the bytes into srcImg with the writer passed in; a false
                    // result is reported as an unknown format.
                    if (!XCommon.ImageCheck(imageBuffer,ref srcImg,(PdfSharp.TiffClass)otc))
                    {
                        if (m_disposesheets) 
                        {
                            superdoc.Dispose();
                        }
                        throw new ApplicationException("Unknown ImageFormat");
                    }

                    Zendelor.AddIn.DRID.RID localRID=null;
                    Zendelor.AddIn.DRID.RID sheet=null;

                    try
                    {
                        // The sheet comes from the parent document's RID, front or back by
                        // superdoc.Index; any failure here yields null, which later turns rotation
                        // off for this page.
                        localRID = superdoc.Parent.ClassData.ToDocument().Result;
                        if (imageType < EImageToUse.RScanImage)
                        {
                            sheet = localRID.Sheets[superdoc.Index].Front;
                        } 
                        else 
                        {
                            sheet = localRID.Sheets[superdoc.Index].Back;
                        }
                    } 
                    catch 
                    {
                        sheet = null;
                    }

                    try 
                    {
                        inputPixelFormat = srcImg.PixelFormat;
                        inputgray = Zendelor.AddIn.DGraphics.Image.IsGrayscale(srcImg);
						
                        // Rotates only when DoRotation is on, the sheet is known and its rotation
                        // is nonzero; the angle is 360 minus the sheet rotation, so a sheet at 90
                        // is rotated by 270.
                        if (m_DoRotation && (sheet != null) && ((sheet.Rotation-0)!=0))
                        {						
                            // 1bpp im
                            if (srcImg.PixelFormat == PixelFormat.Format1bppIndexed)
                            {
                                Bitmap tempdiff = Zendelor.AddIn.DGraphics.Image.BinaryToGray(srcImg);
                                tempdiff.SetResolution(srcImg.HorizontalResolution,srcImg.VerticalResolution);
                                srcImg.Dispose();
                                srcImg = tempdiff;
                            }
                            if (((srcImg.PixelFormat != PixelFormat.Format24bppRgb)&&(srcImg.PixelFormat != PixelFormat.Format8bppIndexed)))
                            {
                                Bitmap srcImgnew = Zendelor.AddIn.DGraphics.Image.Clone(srcImg,PixelFormat.Format24bppRgb);
                                srcImgnew.SetResolution(srcImg.HorizontalResolution,srcImg.VerticalResolution);
                                srcImg.Dispose();
                                srcImg = srcImgnew;
                            }

                            // rotate
                            Zendelor.AddIn.DGraphics.Rotate rotate = new Zendelor.AddIn.DGraphics.Rotate((float)(360-sheet.Rotation),InterpolationMethod.Bilinear);
                            // The rotated result is cloned and given the source resolution before
                            // the source bitmap is disposed.
                            Bitmap rotateimg = (Bitmap)rotate.Apply(srcImg).Clone();
                            rotateimg.SetResolution(srcImg.HorizontalResolution,srcImg.VerticalResolution);
                            srcImg.Dispose();

                            // Restores the original depth captured before conversion: a 1bpp input
                            // is thresholded back to binary, a grayscale input is filtered back to
                            // gray, anything else is kept as a clone.
                            if (inputPixelFormat == PixelFormat.Format1bppIndexed)
                            {
                                Zendelor.AddIn.DGraphics.IFilter threshold = new Zendelor.AddIn.DGraphics.SISThresholdB();
                                srcImg = threshold.Apply(rotateimg);
                                srcImg.SetResolution(rotateimg.HorizontalResolution,rotateimg.VerticalResolution);
                            } 
                            else 
                            {								
                                if (inputgray)
                                {									
                                    Zendelor.AddIn.DGraphics.IFilter gray = new Zendelor.AddIn.DGraphics.GrayscaleRMY();
                                    srcImg = gray.Apply(rotateimg);
                                }
                                else
                                {
                                    srcImg = Zendelor.AddIn.DGraphics.Image.Clone(rotateimg);
                                }
                            }					
                            rotateimg.Dispose();	
                        }

                    } 
                    catch 
                    {}

                    // DoAdd writes the prepared bitmap into the current TIFF; this method then
                    // disposes its own reference.
                    DoAdd(srcImg);
                    srcImg.Dispose();

                    // Stops after a rear image or when rear pages are not wanted, disposing the
                    // superdoc first if DisposeSheets is on.
                    if ((imageType >= EImageToUse.RScanImage) || (m_IncludeRearPages == false))
                    {
                        if (m_disposesheets) 
                        {
                            superdoc.Dispose();
                        }
                        break;
                    }

                    // Maps each front variant to its rear counterpart for the next pass; DEFAULT
                    // also maps to RScanImage.
                    switch (imageType)
                    {
                        case EImageToUse.FScanImage :
                        case EImageToUse.DEFAULT:
                            imageType = EImageToUse.RScanImage;
                            break;
                        case EImageToUse.FJpegImage:
                            imageType = EImageToUse.RJpegImage;
                            break;
                        case EImageToUse.FExtImage:
                            imageType = EImageToUse.RExtImage;
                            break;
                        case EImageToUse.FProcImage:
                            imageType = EImageToUse.RProcImage;
                            break;
                    }
                }
            } 
            catch 
            {
                throw;
            } 
            finally 
            {
                // Runs on every exit, including the early returns and exceptions, so temp files
                // are removed once per call.
                XCommon.DeleteTempFiles();
            }
        }

        /// <summary>
        /// Writes one bitmap as the next page: if ResultDPI is set and differs from the horizontal
        /// resolution, it converts, resamples and restores the depth, then saves a new file or
        /// appends depending on whether the writer is open.
        /// </summary>
        private void DoAdd(Bitmap srcImg)
        {
            Double hRatio = 1;
            Double vRatio = 1;
            PixelFormat inputPixelFormat = srcImg.PixelFormat;

            try 
            {
                // Forces a full collection and waits for finalizers before each page to free
                // memory held by earlier bitmaps.
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
                // cloneImg starts as the caller's bitmap; the resize path replaces it with new
                // bitmaps, and both save branches dispose whichever bitmap it holds at the end.
                Bitmap cloneImg = srcImg;

				
                //resize listo
                if ((cloneImg.HorizontalResolution != m_resultDPI)&&(m_resultDPI != -1))
                {
					
                    // 1bpp im
                    if (cloneImg.PixelFormat == PixelFormat.Format1bppIndexed)
                    {
                        Bitmap tempdiff = Zendelor.AddIn.DGraphics.Image.BinaryToGray(cloneImg);
                        tempdiff.SetResolution(cloneImg.HorizontalResolution,cloneImg.VerticalResolution);
                        cloneImg.Dispose();
                        cloneImg = tempdiff;
                    }
                    if (((cloneImg.PixelFormat != PixelFormat.Format24bppRgb)&&(cloneImg.PixelFormat != PixelFormat.Format8bppIndexed)))
                    {
                        Bitmap cloneImgnew = Zendelor.AddIn.DGraphics.Image.Clone(cloneImg,PixelFormat.Format24bppRgb);
                        cloneImgnew.SetResolution(cloneImg.HorizontalResolution,cloneImg.VerticalResolution);
                        cloneImg.Dispose();
                        cloneImg = cloneImgnew;
                    }


                    // resize
                    hRatio = 1f/(cloneImg.HorizontalResolution/m_resultDPI);
                    vRatio = 1f/(cloneImg.VerticalResolution/m_resultDPI);					
                    Zendelor.AddIn.DGraphics.Resize resize = new Zendelor.AddIn.DGraphics.Resize((int)(cloneImg.Width*hRatio),(int)(cloneImg.Height*vRatio));
                    Bitmap resizeimg = (Bitmap)resize.Apply(cloneImg).Clone();
                    // The resized bitmap is tagged with the target resolution on both axes.
                    resizeimg.SetResolution(m_resultDPI,m_resultDPI);						
                    cloneImg.Dispose();

                    // Restores the depth of the incoming bitmap: 1bpp is thresholded, 8bpp indexed
                    // is made gray, other formats are cloned unchanged.
                    if (inputPixelFormat == PixelFormat.Format1bppIndexed)
                    {
                        Zendelor.AddIn.DGraphics.IFilter threshold = new Zendelor.AddIn.DGraphics.SISThresholdB();
                        cloneImg = (Bitmap)threshold.Apply(resizeimg).Clone();
                        cloneImg.SetResolution(resizeimg.HorizontalResolution,resizeimg.VerticalResolution);
                    } 
                    else 
                    {
                        if (inputPixelFormat == PixelFormat.Format8bppIndexed)
                        {
                            Zendelor.AddIn.DGraphics.IFilter gray = new Zendelor.AddIn.DGraphics.GrayscaleRMY();
                            cloneImg = (Bitmap)gray.Apply(resizeimg).Clone();
                            cloneImg.SetResolution(resizeimg.HorizontalResolution,resizeimg.VerticalResolution);
                        }
                        else
                        {
                            cloneImg = Zendelor.AddIn.DGraphics.Image.Clone(resizeimg);
                        }
                    }					
                    resizeimg.Dispose();
                }

                // A closed writer means a fresh document, so Save creates m_documentname with this
                // page; an open writer gets the page appended through SaveAdd.
                if (!((PdfSharp.TiffClass)otc).isOpen())
                {
                    try 
                    {
                        ((PdfSharp.TiffClass)otc).Save(m_documentname,false,cloneImg);
                    }
                    catch 
                    {
                        throw;
                    }
                    cloneImg.Dispose();
                } 
                else 
                {
                    try 
                    {
                        ((PdfSharp.TiffClass)otc).SaveAdd(cloneImg);
                    }
                    catch 
                    {
                        throw;
                    }
                    cloneImg.Dispose();
                }
            } 
            catch 
            {
                throw;
            }
        }
	
        /// <summary>
        /// COM entry point: the untyped buffer is cast to byte[] and delegated.
        /// </summary>
        new public void AddTiffPage(System.String Fullpath,object TiffBuffer)
        {
            try {
                AddTiffPage(Fullpath,(byte[]) TiffBuffer);
            } catch {				
                throw;
            }
        }

        /// <summary>
        /// Decodes a buffer and adds it as a page with only DoAdd's resampling, skipping the
        /// rotation, filters and superdoc checks of AddPage.
        /// </summary>
        public void AddTiffPage(System.String Fullpath,byte[] TiffBuffer)
        {
            if(disposed)
            {
                throw new ObjectDisposedException("XImgWriter");
            }
		
            try 
            {
                if(!initialized) 
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                // Out-of-process the buffer is handed whole to the remote AddITiffPage.
                if (m_outofprocess) 
                {
                    ((IXExportInterface)XCommon.xexControl).AddITiffPage(Fullpath,TiffBuffer);
                    return;
                }


                // setup image
                ManageIMGDocument(Fullpath);
				
                // check buffer
                Bitmap srcImg = null;
                if (!XCommon.ImageCheck(TiffBuffer,ref srcImg,(PdfSharp.TiffClass)otc))
                {
                    throw new ApplicationException("Unknown ImageFormat");
                }
				
                // add to document
                DoAdd(srcImg);		
                srcImg.Dispose();

            } 
            catch 
            {
                throw;
            }
            finally 
            {
                XCommon.DeleteTempFiles();
            }
        }

        /// <summary>
        /// Adds an image file keeping its own pixel format.
        /// </summary>
        new public void AddImage(System.String Fullpath,System.String Filename)
        {
            AddImageEx(Fullpath,Filename,EImageType.Default);
        }

        /// <summary>
        /// Reads an image file fully, decodes it and adds every page frame, converting each to the
        /// requested type; with Default the decoded format is kept.
        /// </summary>
        public void AddImageEx(System.String Fullpath,System.String Filename,EImageType imtype)
        {
            if(disposed)
            {
                throw new ObjectDisposedException("XImgWriter");
            }
		
            Bitmap srcImg = null;
            byte[] TiffBuffer = null;
            int frames = 0;

            try 
            {
                if(!initialized) 
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                if (m_outofprocess) 
                {
                    ((IXExportInterface)XCommon.xexControl).AddIImageEx(Fullpath,Filename,(int)imtype);
                    return;
                }

                // setup image
                ManageIMGDocument(Fullpath);

                // The existence check comes after ManageIMGDocument, so the target file is already
                // switched when a missing input throws.
                if (File.Exists(Filename) == false) 
                {
                    throw new ApplicationException("File: " + Filename + " does not exists");
                }
				
                // FileShare.ReadWrite lets the file be read even while another handle has it open
                // for writing.
                using (BinaryReader br = new BinaryReader(File.Open(Filename,FileMode.Open,FileAccess.Read,FileShare.ReadWrite)))
                {
                    TiffBuffer = new byte[(int)br.BaseStream.Length];
                    br.Read(TiffBuffer,0,(int)br.BaseStream.Length);
                }

                // check buffer
                if (!XCommon.ImageCheck(TiffBuffer,ref srcImg,(PdfSharp.TiffClass)otc))
                {
                    throw new ApplicationException("Unknown ImageFormat");
                }


                // only the binary can have more than one frame
                if ((frames = srcImg.GetFrameCount(FrameDimension.Page)) > 1)
                {
                    Bitmap frameBmp = null;
                    int frameIndex = -1;
                    // Pre-increment from -1 visits 0 to frames-1; three frames give indices 0, 1
                    // and 2.
                    while (++frameIndex < frames)
                    {
                        srcImg.SelectActiveFrame(FrameDimension.Page,frameIndex);
                        // Bilevel is tried first for the frame; when it returns null, the active
                        // frame is cloned at full size in its own pixel format.
                        frameBmp = XExportExtension.Image.Bilevel(TiffBuffer, frameIndex, srcImg) ?? srcImg.Clone(new Rectangle(0, 0, srcImg.Width, srcImg.Height), srcImg.PixelFormat);

                        // The need for conversion is judged from the page's own bitmap.
                        switch (imtype)
                        {
                            // Binary thresholds anything not 1bpp, Gray filters anything not 8bpp
                            // indexed, Color clones to 24bpp RGB, and Default keeps the frame as
                            // it is.
                            case EImageType.Binary:
                                if (frameBmp.PixelFormat != PixelFormat.Format1bppIndexed)
                                {
                                    Zendelor.AddIn.DGraphics.IFilter threshold = new Zendelor.AddIn.DGraphics.SISThresholdB();
                                    frameBmp = threshold.Apply((Bitmap)frameBmp.Clone());
                                }
                                break;
                            case EImageType.Gray:
                                if (frameBmp.PixelFormat != PixelFormat.Format8bppIndexed)
                                {
                                    Zendelor.AddIn.DGraphics.IFilter gray = new Zendelor.AddIn.DGraphics.GrayscaleRMY();
                                    frameBmp = gray.Apply((Bitmap)frameBmp.Clone());
                                }
                                break;
                            case EImageType.Color:
                                if (frameBmp.PixelFormat != PixelFormat.Format24bppRgb)
                                {
                                    frameBmp = Zendelor.AddIn.DGraphics.Image.Clone(frameBmp,PixelFormat.Format24bppRgb);
                                }
                                break;
                            case EImageType.Default:
                                break;
                        }

                        // add
                        Bitmap image = frameBmp;
                        // The frame bitmap is disposed in finally, so it is released even when
                        // DoAdd throws.
                        try 
                        {
                            DoAdd(image);
                        } 
                        finally
                        {
                            if (image != null) ((IDisposable)image).Dispose();
                        }						
                    }
                    frameBmp.Dispose();
                } 
                else 
                {
                    // A single-frame image gets the same conversions as each frame in the loop
                    // above.
                    switch (imtype)
                    {
                        case EImageType.Binary:
                            if (srcImg.PixelFormat != PixelFormat.Format1bppIndexed)
                            {
                                Zendelor.AddIn.DGraphics.IFilter threshold = new Zendelor.AddIn.DGraphics.SISThresholdB();
                                srcImg = threshold.Apply((Bitmap)srcImg.Clone());
                            }
                            break;
                        case EImageType.Gray:
                            if (srcImg.PixelFormat != PixelFormat.Format8bppIndexed)
                            {
                                Zendelor.AddIn.DGraphics.IFilter gray = new Zendelor.AddIn.DGraphics.GrayscaleRMY();
                                srcImg = gray.Apply((Bitmap)srcImg.Clone());
                            }
                            break;
                        case EImageType.Color:
                            if (srcImg.PixelFormat != PixelFormat.Format24bppRgb)
                            {
                                srcImg = Zendelor.AddIn.DGraphics.Image.Clone(srcImg,PixelFormat.Format24bppRgb);
                            }
                            break;
                        case EImageType.Default:
                            break;
                    }
                    DoAdd(srcImg);		
                }
                // Releases the decoded source image after all frames or the single page are
                // written.
                srcImg.Dispose();
            } 
            catch 
            {
                throw;
            }
            finally 
            {
                XCommon.DeleteTempFiles();
            }
        }

        /// <summary>
        /// COM entry point: wraps the interop superdoc in a managed SuperDoc and delegates.
        /// </summary>
        new public void AddPages(System.String Fullpath,Object superdoc)
        {
            try {
                AddPages(Fullpath,new SuperDoc((Zendelor.DCore.Interop.SuperDoc)superdoc));
            } catch {				
                throw;
            }
        }

        /// <summary>
        /// Adds every child page of a Level 1 superdoc through AddPage, so per-page filters,
        /// rotation, rear pages and disposal all apply to each child.
        /// </summary>
        public void AddPages(System.String Fullpath,SuperDoc superdoc)
        {
            if(disposed)
            {
                throw new ObjectDisposedException("XImgWriter");
            }
            try 
            {
                if(!initialized) 
                {
                    throw new ApplicationException("Not initialized. Unable to work");
                }
                // check supplied superdoc
                if (superdoc.Level != 1) 
                {
                    throw new ArgumentException("Not a Page superdoc");
                }
                if (m_outofprocess) 
                {
                    XExportCallback cback = new XExportCallback();

                    List<object> Data = new List<object>();
                    // The leading 0 makes AddPagesThread call AddIPages for the whole parent.
                    Data.Add(0);
                    Data.Add(Fullpath);
                    Data.Add(cback); 
                    Thread addThread = new Thread(new ParameterizedThreadStart(AddPagesThread));		
                    addThread.Start(Data);
                    while (addThread.ThreadState == System.Threading.ThreadState.Unstarted) 
                    { 
                        System.Threading.Thread.Sleep(10);
                    }
                    XCommon.DoCallbackCommand(addThread,cback,superdoc,gCtr);

                    if (threadexception != null)
                    {
                        throw threadexception;
                    }

                    return;
                } 
                else 
                {
                    // A deleted parent is skipped with all its children unless ExportDeleted is
                    // set.
                    if ((superdoc.State != EDocState.Deleted) || (m_exportdeleted))
                    {
                        foreach (SuperDoc child in superdoc.Children)		
                        {
                            AddPage(Fullpath,child);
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
        /// Holds the exception caught by the worker thread; the worker clears it at start, and the
        /// caller reads it after DoCallbackCommand returns.
        /// </summary>
        Exception threadexception = null;
        /// <summary>
        /// Worker body for out-of-process adds: it unpacks the list of type, path and callback,
        /// calls AddIPages for type 0 or AddIPage otherwise, and keeps any exception for the caller
        /// instead of letting it end the thread.
        /// </summary>
        private void AddPagesThread(object data)
        {
            threadexception = null;
            try 
            {

                List<object> ThreadData = data as List<object>;
                int type = (int)ThreadData[0];
                string band = (string)ThreadData[1];
                XExportCallback cback = (XExportCallback)ThreadData[2];
                if (type == 0)
                {
                    ((IXExportInterface)XCommon.xexControl).AddIPages(band,cback);
                }
                else
                {
                    ((IXExportInterface)XCommon.xexControl).AddIPage(band,cback);
                }
            }
            catch (Exception x) 
            {
                threadexception = x;
            }
        }

        /// <summary>
        /// Out-of-process it forwards to the remote IClose; in-process it flushes an open writer
        /// and clears the target name, and the writer object stays usable for another document.
        /// </summary>
        new public void Close()
        {
            if(disposed)
            {
                throw new ObjectDisposedException("XImgWriter");
            }
            if(!initialized) 
            {
                throw new ApplicationException("Not initialized. Unable to work");
            }
            if (m_outofprocess) 
            {
                ((IXExportInterface)XCommon.xexControl).IClose();
                return;
            }
            try 
            {
                if (((PdfSharp.TiffClass)otc).isOpen())
                {
                    ((PdfSharp.TiffClass)otc).flush();
                    m_documentname="";
                }	
            } 
            catch 
            {				
                throw;
            }
        }

        /// <summary>
        /// ComVisible(false) keeps Dispose off the COM surface.
        /// </summary>
        [ComVisible(false)]
        new public void Dispose()
        {
            Dispose(true);

            // Take yourself off the Finalization queue
            // to prevent finalization code for this object
            // from executing a second time.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Closes an open writer, shuts down the remote control and its semaphore when present, and
        /// marks the object disposed; a second call does nothing.
        /// </summary>
        private void Dispose(bool disposing)
        {
            try 
            {
                // Check to see if Dispose has already been called.
                if(!this.disposed)
                {
                    // If disposing equals true, dispose all managed 
                    // and unmanaged resources.
                    if(disposing)
                    {
                        // manageddispose code
                        if (((PdfSharp.TiffClass)otc).isOpen())
                        {
                            // Called while disposed is still false, so Close's guard does not
                            // throw.
                            Close();
                        }
                        if (XCommon.xexControl != null)
                        {
                            if (XCommon.ProcessSem != null) 
                            {
                                ((IXExportInterface)XCommon.xexControl).Close();
                                // The semaphore is released after the remote Close, then closed
                                // and set to null.
                                XCommon.ProcessSem.Release();
                                XCommon.ProcessSem.Close();
                                XCommon.ProcessSem = null;
                            }
                            XCommon.xexControl = null;
                        }
                    }

                    // Reached only when no earlier step threw; otherwise disposed stays false and
                    // Dispose can run its steps again.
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
