/*
 * Resolves the add-in's helper assemblies by writing embedded copies next to the executing
 * assembly. It builds per-page recognition results from data stored in SuperDoc user properties,
 * using the configured document definition and freetext classifier, and caches them back into
 * those properties. It starts a background executable, guards it with a named semaphore and
 * reaches it through an IPC remoting channel and a proxy in xexControl. DoCallbackCommand then
 * answers that process's requests about the current SuperDoc until the worker thread ends.
 * Temporary files created along the way are tracked in one list so DeleteTempFiles can remove them
 * later.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Runtime.InteropServices;
using System.Reflection;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Contexts;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Serialization.Formatters;
using Zendelor.AddIn.DCore;
using Zendelor.AddIn.DRID;
using Zendelor.AddIn.DCID;
using Zendelor.AddIn.LibDGraph2;
using Zendelor.DRecoResult.Interop;
using Pages = Zendelor.DRecoResult.Interop.Pages;
using Document = Zendelor.AddIn.DCID.Document;
using System.Diagnostics;
using System.Security.Principal;
using System.Security.AccessControl;
using System.Runtime;
using System.Runtime.CompilerServices;
using PdfSharp;


namespace XExportExtension
{
    /// <summary>
    /// Holds state shared by the export steps: the temp file list, the debug mask, the semaphore
    /// guarding the background process and the proxy to it.
    /// </summary>
    internal class XExportExtensionCommon
    {

        /// <summary>
        /// Named semaphore created or opened in NewRemoteClass and acquired there before the
        /// background process starts; DomainUnloadHandler gives the slot back and closes it.
        /// </summary>
        public System.Threading.Semaphore ProcessSem;

        /// <summary>
        /// Remoting proxy to the background process's control object, created in NewRemoteClass; it
        /// is kept as Object and cast to IXExportInterface where it is used.
        /// </summary>
        public Object xexControl;

        /// <summary>
        /// Path.GetTempFileName creates an empty file on disk, so the path is recorded in
        /// m_tmpfiles to let DeleteTempFiles remove it later.
        /// </summary>
        public string GetTempFile()
        {
            string tmpFile = System.IO.Path.GetTempFileName();
            m_tmpfiles.Add(tmpFile);
            return tmpFile;
        }

        /// <summary>
        /// AssemblyResolve handler for four names matched by prefix: PDFLinearize, PdfSharp,
        /// ImageLib and XExportExtensionBG. For each, an assembly already loaded in the domain with
        /// the same prefix is returned first. Otherwise the embedded resource is written beside the
        /// executing assembly, but only if no file is there yet, and loaded with LoadFrom. For
        /// example, "PdfSharp, Version=..., Culture=neutral" matches the PdfSharp branch. Names
        /// matching no branch return null, which leaves the request unresolved.
        /// </summary>
        internal Assembly AssResolveEventHandler(Object sender, ResolveEventArgs args)
        {
            string parentdir;
            BinaryWriter writer=null;
            byte[] bFile=null;
            string fullpath="";

            try {
                parentdir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

                if (args.Name.StartsWith("PDFLinearize"))
                {
                    // Returning the loaded copy keeps the domain from loading a second copy of the
                    // same assembly from the file.
                    foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                    {
                        if (assembly.FullName.StartsWith("PDFLinearize"))
                            return assembly;
                    }
                    fullpath = Path.Combine(parentdir, "PDFLinearize.dll");
                    // An existing file is reused as it is, even if it differs from the embedded
                    // resource.
                    if (!File.Exists(fullpath))
                    {
                        bFile = GetBytesFromResource("PDFLinearize.dll");
                        // The writer is closed before LoadFrom, so the file is complete and no
                        // longer locked when it is loaded.
                        writer = new BinaryWriter(new FileStream(fullpath, FileMode.Create, FileAccess.Write, FileShare.None));
                        writer.Write(bFile);
                        writer.Close();
                    }
                    return System.Reflection.Assembly.LoadFrom(Path.Combine(parentdir, "PDFLinearize.dll"));
                 }
                    if (args.Name.StartsWith("PdfSharp"))
                    {
                        foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                        {
                            if (assembly.FullName.StartsWith("PdfSharp"))
                                return assembly;
                        }
                        fullpath = Path.Combine(parentdir, "PdfSharp.dll");
                        if (!File.Exists(fullpath))
                        {
                            bFile = GetBytesFromResource("PdfSharp.dll");
                            writer = new BinaryWriter(new FileStream(fullpath, FileMode.Create, FileAccess.Write, FileShare.None));
                            writer.Write(bFile);
                            writer.Close();
                        }
                        return System.Reflection.Assembly.LoadFrom(Path.Combine(parentdir, "PdfSharp.dll"));
                    }
                    if (args.Name.StartsWith("ImageLib"))
                    {
                        foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                        {
                            if (assembly.FullName.StartsWith("ImageLib"))
                                return assembly;
                        }
                        fullpath = Path.Combine(parentdir, "ImageLib.dll");
                        if (!File.Exists(fullpath))
                        {
                            bFile = GetBytesFromResource("ImageLib.dll");
                            writer = new BinaryWriter(new FileStream(fullpath, FileMode.Create, FileAccess.Write, FileShare.None));
                            writer.Write(bFile);
                            writer.Close();
                        }
                        return System.Reflection.Assembly.LoadFrom(Path.Combine(parentdir, "ImageLib.dll"));
                    }
                    if (args.Name.StartsWith("XExportExtensionBG"))
                    {
                        foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                        {
                            if (assembly.FullName.StartsWith("XExportExtensionBG"))
                                return assembly;
                        }
                        // The background program is loaded from the same directory as this
                        // assembly, not from the anyCPU subfolder that NewRemoteClass may start it
                        // from.
                        fullpath = Path.Combine(parentdir, "XExportExtensionBG.exe");
                        if (!File.Exists(fullpath))
                        {
                            bFile = GetBytesFromResource("XExportExtensionBG.exe");
                            writer = new BinaryWriter(new FileStream(fullpath, FileMode.Create, FileAccess.Write, FileShare.None));
                            writer.Write(bFile);
                            writer.Close();
                        }
                        return System.Reflection.Assembly.LoadFrom(Path.Combine(parentdir, "XExportExtensionBG.exe"));
                    }
                    // Any name without one of the four prefixes falls through to here.
                    return null;
                }
                catch {
                    // Errors while extracting or loading are reported as unresolved instead of
                    // escaping the event. For example, a missing resource yields a null stream and
                    // fails in GetBytesFromResource.
                    return null;
            }
        }

        /// <summary>
        /// On domain unload this returns the semaphore count taken in NewRemoteClass, so a later
        /// instance can acquire it, then closes the handle. Any exception is swallowed so the
        /// unload continues.
        /// </summary>
        internal void DomainUnloadHandler(Object sender, EventArgs args)
        {
            try
            {
                if (ProcessSem != null)
                {
                    ProcessSem.Release();
                    ProcessSem.Close();
                    ProcessSem = null;
                }
            }
            catch { }
        }

        /// <summary>
        /// The manifest name is the fixed folder prefix plus the file name; for example,
        /// "PdfSharp.dll" becomes "XExportExtension.Resources.PdfSharp.dll".
        /// GetManifestResourceStream returns null when no resource has that name.
        /// </summary>
        Stream GetResourceStream(string embeddedFileName)
        {
            Assembly assembly = Assembly.GetCallingAssembly();
            return assembly.GetManifestResourceStream("XExportExtension.Resources." + embeddedFileName );
        }

        /// <summary>
        /// The buffer is sized from the stream's Length and filled in one Read call, then the
        /// stream is disposed.
        /// </summary>
        internal byte[] GetBytesFromResource(string embeddedFileName)
        {
            Stream resStream = GetResourceStream(embeddedFileName);
            byte[] bFile = new Byte[resStream.Length];
            resStream.Read(bFile, 0, (Int32)resStream.Length);
            resStream.Dispose();
            return bFile;
        }

        /// <summary>
        /// The temp file list must exist before GetTempFile, ImageCheck or DeleteTempFiles is used.
        /// </summary>
        public XExportExtensionCommon()
        {
            m_tmpfiles = new List<string>();
        }

        /// <summary>
        /// Bit flags checked by log_debug2: only bit value 2 matters here. For example, a mask of 3
        /// logs (3 &amp; 2 == 2), while a mask of 1 does not.
        /// </summary>
        public int DebugMask { get; set; }
        private List<String> m_tmpfiles;

        /// <summary>
        /// Scans the installed GDI+ encoders and returns the first whose MimeType equals format
        /// exactly, such as "image/tiff". If none matches, the result is null.
        /// </summary>
        internal ImageCodecInfo GetEncoderClsid(string format)
        {
            try
            {
                ImageCodecInfo[] codecs = ImageCodecInfo.GetImageEncoders();
                for (int j = 0; j < codecs.Length; j++)
                {
                    if (codecs[j].MimeType == format)
                        return codecs[j];
                }
                return null;
            }
            catch { 
                throw; 
            }
        }

        /// <summary>
        /// Base name of the optimized recognition result. The empty-freetext paths use it bare,
        /// while the optimizing paths put the classifier prefix in front of it.
        /// </summary>
        private String csCtxOptimizedRecoName = "CtxOptimizedReco";
        /// <summary>
        /// Selects the optimization branch in LoadPageRecoResult and GetRecoResult. Value 2 builds
        /// an optimized result from the classifier's result, and value 1 picks ProcessWord text in
        /// GetRecoResult; it is not reassigned in this class.
        /// </summary>
        private int csRecoOptimizeMode = 2;

        /// <summary>
        /// Runs once per batch: if the current job's SuperDoc Id equals lastbatchid, it returns at
        /// once. The check passes when the LicString parameter is "1", or when LicString ends with
        /// "PDF" and "PDFExport" is "1". For example, a name ending in "PDF" with no own license
        /// but PDFExport = "1" passes. On success the batch Id is stored through the ref parameter.
        /// Without a current job the check runs on every call and lastbatchid is unchanged.
        /// </summary>
        internal void CheckLicense(Controller Controller, String LicString, ref String lastbatchid)
        {
            try
            {
                if ((Controller.CurrentJob != null) && (Controller.CurrentJob.SuperDoc.Id.Equals(lastbatchid)))
                {
                    return;
                }
                if ((!(Licensing.GetLicenseParameterValue(LicString, Controller) == "1"))
                    && (!((LicString.EndsWith("PDF")) && (Licensing.GetLicenseParameterValue("PDFExport", Controller) == "1"))))
                {
                    throw new ApplicationException(String.Format("{0} not licensed", LicString));
                }
                if (Controller.CurrentJob != null)
                {
                    lastbatchid = Controller.CurrentJob.SuperDoc.Id;
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the recognition result for one page. If prefix + "RecoResult" already has data,
        /// it is deserialized as a cache hit. Otherwise the result is built from prefix +
        /// "FreeText" and the document's classifier. When there is no classifier, no freetext, or
        /// no result for that classifier, an empty Pages is returned instead.
        /// </summary>
        internal Pages LoadPageRecoResult(Controller Controller, SuperDoc pageSuperDoc, String prefix, String ClassifierPrefix)
        {
            Pages pages;
            String sName;
            byte[] Binary;
            try
            {
                pages = new PagesClass();
                // A size of zero means nothing has been cached for this prefix yet.
                if (pageSuperDoc.UserPropertySize[prefix + "RecoResult"] == 0)
                {
                    sName = GetDocDefNameForPageSuperDoc(Controller, pageSuperDoc);
                    if (!ExistsClassifierForDocument(Controller, sName, ClassifierPrefix))
                    {
                        log_debug2(Controller, "LoadPageRecoResult", "Warning: No freetext settings available for this page. Using empty freetext.");
                        pages.Clear();
                        // On the cleared object this requests an optimized result under the
                        // unprefixed name with source index -1; this outcome is not written back,
                        // so it is rebuilt on each call.
                        pages.OptimizeReco(0, -1, csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                    }
                    else
                    {
                        if (pageSuperDoc.UserPropertySize[prefix+"FreeText"] == 0)
                        {
                            log_debug2(Controller, "LoadPageRecoResult", "Warning: No freetext available for this page. Using empty freetext.");
                            pages.Clear();
                            pages.OptimizeReco(0, -1, csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                        }
                        else
                        {
                            Binary = (byte[])pageSuperDoc.UserProperty[prefix + "FreeText"];
                            // The stored freetext is read in processed mode before any classifier
                            // lookup on page 0.
                            pages.ReadPageBuffer(ref Binary, EReadPageMode.csLoadProcessed);
                            if (csRecoOptimizeMode == 2)
                            {
                                // The classifier name is looked up again here, because
                                // ExistsClassifierForDocument returns only a bool.
                                String csname = GetClassifierForDocument(Controller, sName, ClassifierPrefix);
                                Int32 recoIndex = pages.GetRecoIndex(0, csname);
                                log_debug2(Controller, "InitFreetextStructures", "Optimizing FreeText of page " + pageSuperDoc.Index + " (Classifier: " + csname + ")");

                                // A negative index means the freetext holds no result for this
                                // classifier on page 0.
                                if (recoIndex < 0)
                                {
                                    log_debug2(Controller, "LoadPageRecoResult", "No freetext for classifier " + csname + " available on SuperDoc " + pageSuperDoc.Id + "! Using empty freetext");
                                    pages.Clear();
                                    pages.OptimizeReco(0, -1, csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                                }
                                else
                                {
                                    // The optimized result is named with the classifier prefix,
                                    // which is the name GetRecoResult looks up.
                                    pages.OptimizeReco(0, recoIndex, ClassifierPrefix + csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                                }
                            }
                            // Only the branch that read real freetext stores its result, so later
                            // calls take the cached path.
                            pageSuperDoc.UserProperty[prefix + "RecoResult"] = pages.WriteBinaryBuffer();
                        }
                    }
                }
                else
                {
                    Binary = (byte[])pageSuperDoc.UserProperty[prefix + "RecoResult"];
                    pages.ReadBinaryBuffer(ref Binary);
                }
                return pages;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Finds the configured document definition for a page. First, the name of the page's front
        /// result is searched among each configured document's pages, and the first document
        /// containing it wins. If that fails, it uses the parent document's result: it takes the
        /// first sheet with a non-empty front name and searches again. Any failure in that fallback
        /// becomes an ApplicationException. If no sheet has a front name, the empty string is
        /// returned.
        /// </summary>
        internal String GetDocDefNameForPageSuperDoc(Controller Controller, SuperDoc pageSuperDoc)
        {
            RID pageRID;
            RID dRID = null;
            String sName;

            try
            {
                sName = "";
                pageRID = pageSuperDoc.ClassData.ToSheet().FrontPage.Result;
                if (pageRID != null) 
                {
                    foreach (Document doc in Controller.Config.CID.Documents)
                    {
                        if (doc.Pages.ItemExists[pageRID.Name])
                        {
                            sName = doc.Name;
                            break;
                        }
                    }
                }
                // This fallback runs when the page has no front result or its name belongs to no
                // document.
                if (String.IsNullOrEmpty(sName))
                {
                    if (pageSuperDoc.Parent != null) 
                    {
                        try
                        {
                            dRID = pageSuperDoc.Parent.ClassData.ToDocument().Result;
                            String firstfrontpagename = "";
                            foreach (Zendelor.AddIn.DRID.Sheet dsh in dRID.Sheets)
                            {
                                if (!String.IsNullOrEmpty(dsh.Front.Name)) 
                                {
                                    firstfrontpagename = dsh.Front.Name;
                                    break;
                                }
                            }
                            if (!String.IsNullOrEmpty(firstfrontpagename))
                            {
                                foreach (Document doc in Controller.Config.CID.Documents)
                                {
                                     if (doc.Pages.ItemExists[firstfrontpagename])
                                     {
                                         sName = doc.Name;
                                         break;
                                     }   
                                }
                                if (String.IsNullOrEmpty(sName))
                                    throw new ApplicationException("Can't get document definition for page '" + pageRID.Name +"'");
                            }
                        }
                        catch
                        {
                            // Every error inside the fallback, including the one thrown just
                            // above, is replaced by the same message.
                            throw new ApplicationException("Can't get document definition for page '" + pageRID.Name + "'");
                        }
                    }
                    else
                    {
                        throw new ApplicationException("Can't get document definition for page '" + pageRID.Name + "'");
                    }
                }
                return sName;
            }
            catch
            {
                throw;
            }
        }


        /// <summary>
        /// Returns true when GetClassifierForDocument yields a non-empty name. Each exception it
        /// raises, such as a missing ConText node or setting, counts as false.
        /// </summary>
        internal bool ExistsClassifierForDocument(Controller Controller, String sName, String ClassifierPrefix)
        {
            try
            {
                bool result = false;
                try
                {
                    if (GetClassifierForDocument(Controller, sName, ClassifierPrefix).Length > 0)
                    {
                        result = true;
                    }
                }
                catch { }
                return result;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Looks through the document's "ConText" custom node for the first setting whose Name
        /// starts with ClassifierPrefix. It then finds the base configuration entry with the same
        /// Name and returns that entry's first classifier name. For example, prefix "Exp" and
        /// setting "ExpA" lead to the base entry "ExpA" and its Classifiers/Classifier[0]/Name. It
        /// throws if the node is missing, no setting has the prefix, or the base configuration
        /// lacks the matched name.
        /// </summary>
        internal String GetClassifierForDocument(Controller Controller, String sName ,String ClassifierPrefix)
        {
            Document doc;
            DNode RidClassifier;
            
            String ConTextSettingName;
            String ConTextClassifierName;
            try
            {
                doc = Controller.Config.CID.Documents[sName];
                if (doc.CustomNode["ConText"] != null)
                {
                    foreach (DNode setting in doc.CustomNode["ConText"].GetDescendants("/ConText"))
                    {                 
                        RidClassifier = setting.GetDescendant("Name");
                        ConTextSettingName = RidClassifier.GetValueString();
                        if (ConTextSettingName.StartsWith(ClassifierPrefix))
                        {
                            foreach (DNode counterpart in Controller.Config.CID.BaseConfiguration.CustomNode["ConText"].GetDescendants("ConText"))
                            {
                                if (counterpart.GetDescendant("Name").GetValueString() == ConTextSettingName)
                                {
                                    RidClassifier = counterpart.GetDescendant("Classifiers/Classifier[0]/Name");
                                    ConTextClassifierName = RidClassifier.GetValueString();
                                    return ConTextClassifierName;
                                }
                            }
                            // A setting that has the prefix but no counterpart in the base
                            // configuration ends the search; later settings are not tried.
                            throw new ApplicationException("No valid setting (" + ConTextSettingName + ") for freetext extraction found for document " + sName);
                        }
                    }
                    throw new ApplicationException("No setting for freetext extraction found for document " + sName);
                }
                else
                {
                    throw new ApplicationException("No settings for freetext extraction found for document " + sName);
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Writes only when DebugMask has bit 2 set. With a controller, the message goes to its log
        /// as an add-in debug2 entry under "XExportExtension". Without one, it goes to Trace as
        /// "&lt;date/time in G format&gt; FunctionName: msg".
        /// </summary>
        internal void log_debug2(Controller Controller, String FunctionName, String msg)
        {
            try
            {
                if ((DebugMask & 2) == 2)
                {
                    if (Controller != null)
                    {
                        Controller.LogMessage(ELogMsgSource.csLogMsgSrc_AddIn, ELogMsgCategory.csLogMsgDebug2, "XExportExtension", FunctionName, msg, null);
                    }
                    else
                    {
                        Trace.WriteLine(DateTime.Now.ToString("G") + " " + FunctionName + ": " + msg);
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Decodes buf into bm. A single-page TIFF may be replaced by the bitmap Image.Bilevel
        /// returns. If GDI+ cannot decode the bytes, they are copied to a temp file, tc converts
        /// that copy into a second temp file, and the bitmap is loaded from there. It returns false
        /// only when this fallback also fails.
        /// </summary>
        public bool ImageCheck(byte[] buf, ref Bitmap bm, TiffClass tc)
        {
            string TmpPath = "";
            string TmpPath2 = "";
            // A Bitmap built from a stream needs that stream open for its lifetime, so ms is not
            // disposed on the success path.
            MemoryStream ms=new MemoryStream(buf);
            bm = null;
            try
            {
                bm = Image.Dpi(new Bitmap(ms));
                // Bilevel is tried only when the TIFF has exactly one page; multi-page TIFFs keep
                // the decoded bitmap unchanged.
                Bitmap bilevel = bm.RawFormat.Equals(ImageFormat.Tiff) && bm.GetFrameCount(FrameDimension.Page) == 1 ? Image.Bilevel(buf, 0, bm) : null;
                // The first bitmap is disposed only when Bilevel returned a replacement.
                if (bilevel != null) { bm.Dispose(); bm = bilevel; }
                return true;
            }
            catch
            {
                try
                {
                    ms.Dispose();
                    ms = null;
                    TmpPath2 = System.IO.Path.GetTempFileName();
                    m_tmpfiles.Add(TmpPath2);
                    // Both temp paths are recorded before use, so DeleteTempFiles can remove them
                    // even if the conversion fails.
                    BinaryWriter writer = new BinaryWriter(new FileStream(TmpPath2, System.IO.FileMode.Create, FileAccess.ReadWrite, FileShare.None));
                    writer.Write(buf);
                    writer.Close();
                    TmpPath = System.IO.Path.GetTempFileName();
                    m_tmpfiles.Add(TmpPath);
                    tc.ConvertToLZW(TmpPath2, TmpPath);

                    // A Bitmap loaded from a path keeps that file locked until it is disposed.
                    // Until then DeleteTempFiles cannot delete TmpPath and leaves it in the list.
                    bm = Image.Dpi(new Bitmap(TmpPath));
                    return true;
                }
                catch
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Deletes every tracked file. Paths that were deleted or were already gone leave the list,
        /// while paths whose deletion threw, for example because a bitmap still holds them, stay
        /// for the next call. Removal happens in a second loop because the list cannot change while
        /// foreach enumerates it.
        /// </summary>
        internal void DeleteTempFiles()
        {
            List<string> tobedeleted = new List<string>();

            foreach (String fileName in m_tmpfiles)
            {
                try
                {
                    if (System.IO.File.Exists(fileName))
                    {
                        System.IO.File.Delete(fileName);
                        tobedeleted.Add(fileName);
                    }
                    else
                    {
                        tobedeleted.Add(fileName);
                    }
                }
                catch
                {
                }
            }
            foreach (String fileName in tobedeleted)
            {
                m_tmpfiles.Remove(fileName);
            }
            tobedeleted.Clear();
        }


        public bool Is64BitProcess
        {
            // A pointer size of 8 bytes means a 64-bit process.
            get { return IntPtr.Size == 8; }
        }

        /// <summary>
        /// A 64-bit process implies a 64-bit OS. Otherwise, a 32-bit process on a 64-bit OS is
        /// detected through WOW64.
        /// </summary>
        public bool Is64BitOS()
        {
            if (Is64BitProcess)
                return true;
            return IsWow64();
        }
        public bool IsWow64()
        {
            var result = false;
            // IsWow64Process is called only on OS version 5.1 or later: 6.1 qualifies, 5.0 does
            // not and yields false. A failed call throws a Win32Exception with the last Win32
            // error.
            if (Environment.OSVersion.Version.Major == 5 && Environment.OSVersion.Version.Minor >= 1 || Environment.OSVersion.Version.Major > 5)
            {
                if (!NativeMethods.IsWow64Process(System.Diagnostics.Process.GetCurrentProcess().Handle, out result))
                    throw new System.ComponentModel.Win32Exception(System.Runtime.InteropServices.Marshal.GetLastWin32Error());
            }
            return result;
        }

        /// <summary>
        /// Starts a fresh background process and connects to it. It replaces any earlier process
        /// and channel, builds an instance suffix, and gets or registers a client IPC channel. It
        /// then acquires the named semaphore, starts XExportExtensionBG.exe and retries
        /// SetServerPID on a proxy until the process answers. The process and channel are handed
        /// back through the ref parameters. Any failure returns false.
        /// </summary>
        internal bool NewRemoteClass(Controller Controller, ref System.Diagnostics.Process remoteproces, ref IpcChannel m_ipcClientChannel, String name)
        {
            String sIID;
            String ExecutableDir;
            String ExecutableName;

            ProcessStartInfo RemoteProcessInfo = new ProcessStartInfo();

            // The old process is killed if still running, and its channel is unregistered before
            // one with the same name is looked up or registered.
            if (remoteproces != null)
            {
                if (!remoteproces.HasExited)
                {
                    remoteproces.Kill();
                }
                ChannelServices.UnregisterChannel(m_ipcClientChannel);
            }

            try
            {
                if (Controller != null)
                {
                    try
                    {
                        // The instance Id is zero-padded to five digits, for example 42 becomes
                        // "00042"; without a controller or on error the suffix is "None".
                        sIID = Controller.Config.InstanceId.ToString("00000");
                    }
                    catch
                    {
                        sIID = "None";
                    }
                }
                else
                {
                    sIID = "None";
                }

                // An already registered channel of this name is reused, since registering a second
                // channel under the same name throws.
                m_ipcClientChannel = ChannelServices.GetChannel(name + "Channel" + sIID + "Client") as IpcChannel;
                if (m_ipcClientChannel == null)
                {
                    IDictionary props = new System.Collections.Hashtable();
                    props["exclusiveAddressUse"] = false;
                    props["portName"] = name + "Channel" + sIID + "Client";
                    props["name"] = name + "Channel" + sIID + "Client";
                    // the pipe's Windows access list: the owner's account (Mono's IPC channel has none)
                    if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                        props["authorizedGroup"] = WindowsIdentity.GetCurrent().User.Translate(typeof(NTAccount)).Value;

                    BinaryServerFormatterSinkProvider provider = new BinaryServerFormatterSinkProvider();
                    // Full lets remoted calls carry object references back to this side, which the
                    // default Low level refuses.
                    provider.TypeFilterLevel = System.Runtime.Serialization.Formatters.TypeFilterLevel.Full;

                    m_ipcClientChannel = new IpcChannel(props, null, provider);
                    ChannelServices.RegisterChannel(m_ipcClientChannel, false);
                }

                if (Is64BitOS())
                {
                    // On a 64-bit OS the executable is taken from the anyCPU subfolder; otherwise
                    // from the directory of this assembly.
                    ExecutableDir = Path.Combine(System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "anyCPU");
                }
                else
                {
                    ExecutableDir = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                }
                
                ExecutableName = Path.Combine(ExecutableDir, "XExportExtensionBG.exe");

                // The semaphore name pairs with the instance suffix, for example name "N" and
                // "00042" give "NSEM00042". It is created with one slot if it does not exist yet.
                ProcessSem = CreateSemaphore(name + "SEM" + sIID,false);
                if (ProcessSem == null)
                {
                    return false;
                }

                // If the slot is not free within 10 ms, one count is put back even though this
                // code did not take it, and the semaphore is reopened and waited on for up to a
                // second. A Release beyond the maximum of 1 throws and ends in the catch, which
                // returns false.
                if (!(ProcessSem.WaitOne(10)))
                {
                    ProcessSem.Release();
                    ProcessSem.Close();
                    ProcessSem = CreateSemaphore(name + "SEM" + sIID,false);
                    if (ProcessSem == null)
                    {
                        return false;
                    }
                    if (!(ProcessSem.WaitOne(1000)))
                    {
                        return false;
                    }
                }

                RemoteProcessInfo.FileName = ExecutableName;
                // The process gets the instance suffix and the name as its two arguments, for
                // example "00042 N", so both sides build the same names.
                RemoteProcessInfo.Arguments = sIID + " "+ name;
                RemoteProcessInfo.UseShellExecute = false;
                remoteproces = System.Diagnostics.Process.Start(RemoteProcessInfo);
            }
            catch
            {
                return false;
            }

            int trys = 0;
            string url = "ipc://" + name + "Channel" + sIID + "/" + name + "Control" + sIID;
            // GetObject only builds a proxy without contacting the server, so the first real call
            // is SetServerPID below.
            xexControl = (IXExportInterface)Activator.GetObject(typeof(IXExportInterface), url);
            // Up to 10 attempts one second apart give the new process about ten seconds to start
            // listening; trys = -1 marks success.
            while (trys < 10)
            {
                try
                {
                    ((IXExportInterface)xexControl).SetServerPID(Process.GetCurrentProcess().Id);
                    trys = -1;
                }
                catch
                {
                    trys++;
                    System.Threading.Thread.Sleep(1000);
                }
                if (trys == -1)
                {
                    break;
                }
            }
            // After ten failures the process is killed; ProcessSem stays held here.
            if (trys != -1)
            {
                remoteproces.Kill();
                return false;
            }
            return true;
        }

        /// <summary>
        /// Serves the background process's requests on this thread while callbackthread is alive.
        /// It polls excb.startcall every 100 ms and dispatches on callfunc.callbackfunc. Each
        /// answer goes into callfunc.result, and endcall is set so the requester can continue.
        /// curSD is the SuperDoc that the requests act on: it starts as baseSuperDoc and changes
        /// only through NextChildSuperDoc. Once the thread has ended, excb is deleted.
        /// </summary>
        public void DoCallbackCommand(System.Threading.Thread callbackthread, XExportCallback excb, SuperDoc baseSuperDoc, Controller controller)
        {
            SuperDoc curSD = baseSuperDoc;
            RID rid;
            while (callbackthread.IsAlive)
            {
                if (excb.startcall.WaitOne(100))
                {
                    switch (excb.callfunc.callbackfunc)
                    {
                        case ECallBackFunc.log_debug2:
                            log_debug2(controller, excb.callfunc.param1, excb.callfunc.param2);
                            excb.endcall.Set();
                            break;
                        
                        case ECallBackFunc.DisposeSuperDoc:
                            // curSD still refers to the disposed object until the next
                            // NextChildSuperDoc request moves it.
                            curSD.Dispose();
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.NextChildSuperDoc:
                            // With three children, intparam 2 selects child 2 and returns true;
                            // intparam 3 resets curSD to the base document and returns false.
                            if (excb.callfunc.intparam < baseSuperDoc.Children.Count)
                            {
                                curSD = baseSuperDoc.Children[excb.callfunc.intparam];
                                excb.callfunc.result = true;
                            }
                            else
                            {
                                curSD = baseSuperDoc;
                                excb.callfunc.result = false;
                            }
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocIsRegular:
                            excb.callfunc.result = (curSD.Kind == EDocKind.csDocKindRegular);
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocIsAttachment:
                            excb.callfunc.result = (curSD.Kind == EDocKind.csDocKindAttachment);
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocHasResult:
                            // param1 "F" selects the front page result; any other value selects
                            // the rear page.
                            if (excb.callfunc.param1 == "F")
                            {
                                rid = curSD.ClassData.ToSheet().FrontPage.Result;
                            }
                            else
                            {
                                rid = curSD.ClassData.ToSheet().RearPage.Result;
                            }
                            excb.callfunc.result = (rid != null);
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocLevel:
                            // A null curSD is reported as level -1.
                            if (curSD != null)
                            {
                                excb.callfunc.result = curSD.Level;
                            }
                            else
                            {
                                excb.callfunc.result = -1;
                            }
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocIsDeleted:
                            excb.callfunc.result = (curSD.State == EDocState.csDocDeleted);
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocGetBlobProperty:
                            // param1 is the user property name; the value is returned after a cast
                            // to byte[], and the string case below works the same way.
                            excb.callfunc.result = (byte[])curSD.UserProperty[excb.callfunc.param1];
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocGetStringProperty:
                            excb.callfunc.result = (String)curSD.UserProperty[excb.callfunc.param1];
                            excb.endcall.Set();
                            break;

                        case ECallBackFunc.SuperDocSheetRotation:
                            Zendelor.AddIn.DRID.RID sheetRID = null;
                            Zendelor.AddIn.DRID.RID psheetRID = null;
                            try
                            {
                                sheetRID = curSD.Parent.ClassData.ToDocument().Result;
                                if (excb.callfunc.param1 == "F")
                                    psheetRID = sheetRID.Sheets[curSD.Index].Front; 
                                else
                                    psheetRID = sheetRID.Sheets[curSD.Index].Back; 
                            }
                            catch
                            {
                                psheetRID = null;
                            }
                            excb.callfunc.result = (psheetRID != null) ? psheetRID.Rotation : 0d;

                            excb.endcall.Set();
                            break;

                        // param1 is the property prefix and param2 the classifier prefix. The page
                        // result is loaded through LoadPageRecoResult, and then the optimized
                        // result named param2 + csCtxOptimizedRecoName is located or built. Every
                        // word box on page 0 is copied into a RecoResultClone, which is returned.
                        case ECallBackFunc.GetRecoResult:
                            String csname="";
                            int recoIndex;
                            Pages m_pages = LoadPageRecoResult(controller, curSD, excb.callfunc.param1, excb.callfunc.param2);
                            XExportExtensionBG.RecoResultClone m_pagescopy = new XExportExtensionBG.RecoResultClone();

                            if (csRecoOptimizeMode == 2)
                            {
                                // The empty-freetext paths of LoadPageRecoResult create the
                                // unprefixed name. So unless param2 is empty, this lookup fails
                                // for them and the block below rebuilds the result under the
                                // prefixed name.
                                recoIndex = m_pages.GetRecoIndex(0, excb.callfunc.param2 + csCtxOptimizedRecoName);
                                if (recoIndex < 0)
                                {
                                    if (!ExistsClassifierForDocument(controller, GetDocDefNameForPageSuperDoc(controller, curSD), excb.callfunc.param2))
                                    {
                                        log_debug2(controller, "LoadPageRecoResult", "Warning: No freetext settings available for this page. Using empty freetext.");
                                        m_pages.Clear();
                                        m_pages.OptimizeReco(0, -1, excb.callfunc.param2 + csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                                        recoIndex = m_pages.GetRecoIndex(0, excb.callfunc.param2 + csCtxOptimizedRecoName);
                                    }
                                    else
                                    {
                                        csname = GetClassifierForDocument(controller, GetDocDefNameForPageSuperDoc(controller, curSD), excb.callfunc.param2);
                                        recoIndex = m_pages.GetRecoIndex(0, csname);
                                        log_debug2(controller, "InitFreetextStructures", "Optimizing FreeText of page " + curSD.Index + " (Classifier: " + csname + ")");
                                        if (recoIndex < 0)
                                        {
                                            log_debug2(controller, "LoadPageRecoResult", "No freetext for classifier " + csname + " available on SuperDoc " + curSD.Id + "! Using empty freetext.");
                                            m_pages.Clear();
                                            m_pages.OptimizeReco(0, -1, excb.callfunc.param2 + csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                                            recoIndex = m_pages.GetRecoIndex(0, excb.callfunc.param2 + csCtxOptimizedRecoName);
                                        }
                                        else
                                        {
                                            m_pages.OptimizeReco(0, recoIndex, excb.callfunc.param2 + csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                                            recoIndex = m_pages.GetRecoIndex(0, excb.callfunc.param2 + csCtxOptimizedRecoName);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                if (!ExistsClassifierForDocument(controller, GetDocDefNameForPageSuperDoc(controller, curSD), excb.callfunc.param2))
                                {
                                    log_debug2(controller, "LoadPageRecoResult", "Warning: No freetext settings available for this page. Using empty freetext.");
                                    m_pages.Clear();
                                    m_pages.OptimizeReco(0, -1, excb.callfunc.param2 + csCtxOptimizedRecoName, EOptimizeMethod.csOptimizeConText);
                                }
                                else
                                {
                                    csname = GetClassifierForDocument(controller, GetDocDefNameForPageSuperDoc(controller, curSD), excb.callfunc.param2);
                                }
                                recoIndex = m_pages.GetRecoIndex(0, csname);
                            }


                            Object[] line;
                            int[] wordindices;
                            for (int line_no = 0; line_no < m_pages.GetLineCount(0, recoIndex); line_no++)
                            {
                                line = m_pages.GetLine(0, recoIndex, line_no);
                                // GetLine returns word indices as boxed objects; each is unboxed
                                // to int before the word boxes are read.
                                wordindices = Array.ConvertAll(line, ObjectToInt);

                                foreach (int i in wordindices)
                                {
                                    XExportExtensionBG.RecoResultClone.Box reckb = new XExportExtensionBG.RecoResultClone.Box();

                                    Box pBox = m_pages.GetWordBox(0, recoIndex, i);

                                    reckb.Bottom = pBox.GetBottom();
                                    reckb.Left = pBox.GetLeft();
                                    reckb.Right = pBox.GetRight();
                                    reckb.Top = pBox.GetTop();
                                    // Mode 1 takes the processed word; other modes take text
                                    // variant 0 of the word.
                                    if (csRecoOptimizeMode == 1)
                                    {
                                        reckb.value = m_pages.ProcessWord(0, recoIndex, i, EWordProcessMethod.csWordProcessFirst);
                                    }
                                    else
                                    {
                                        reckb.value = m_pages.GetWordText(0, recoIndex, i, 0);
                                    }
                                    m_pagescopy.AddBox(reckb);
                                }
                            }
                            // The page object is cleared once its words are copied; only the clone
                            // goes back to the requester.
                            m_pages.Clear();
                            excb.callfunc.result = m_pagescopy;
                            excb.endcall.Set();
                            break;

                        default:
                            // An unknown request stops the worker thread and throws, so the
                            // excb.Delete below is not reached.
                            callbackthread.Abort();
                            throw new NotImplementedException("Illegal CallBack Call");
                    }
                }
            }
            excb.Delete();

        }

        /// <summary>
        /// Unboxing needs an exact boxed int; a boxed short or long, for example, throws
        /// InvalidCastException.
        /// </summary>
        internal int ObjectToInt(Object po)
        {
            try
            {
                return (int)po;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Opens the named semaphore if it exists. A "not found" result is ignored, and any other
        /// open error, such as access denied, returns null. If it is still missing and MustExist is
        /// false, a semaphore with count 1 and maximum 1 is created. Its access rule grants the
        /// world SID Modify and Synchronize, so processes under other accounts can wait on and
        /// release it. wasCreated is not examined, so one created by another process in between is
        /// simply opened.
        /// </summary>
        internal static System.Threading.Semaphore CreateSemaphore(String name, bool MustExist)
        {
            System.Threading.Semaphore sem = null;
            try
            {
                sem = System.Threading.Semaphore.OpenExisting(name);
            }
            catch (System.Threading.WaitHandleCannotBeOpenedException)
            {
            }
            catch
            {
                return null;
            }

            if ((sem == null) && !MustExist)
            {
                SemaphoreSecurity ss = new SemaphoreSecurity();
                SecurityIdentifier worldSid = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                SemaphoreAccessRule rule = new SemaphoreAccessRule(worldSid, System.Security.AccessControl.SemaphoreRights.Modify | System.Security.AccessControl.SemaphoreRights.Synchronize, System.Security.AccessControl.AccessControlType.Allow);
                ss.AddAccessRule(rule);
                bool wasCreated = false;
                sem = new System.Threading.Semaphore(1, 1, name, out wasCreated, ss);
            }
            return sem;
        }
    }
}
