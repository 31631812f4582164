/*
 * Imports scanned batches from a folder tree into the document system and reports their state
 * through signal files. GetFirstBatch finds the next batch in one of two ways: by a signal file
 * inside each batch folder, or by a signal file in a separate signal folder. It returns the
 * configuration id and the batch name joined by the value separator. ImportBatch then walks the
 * numbered U and D folders and the P page files of that batch, builds a tree of super-documents
 * under one batch object, copies job-file tags onto them as user properties and sends the batch as
 * a job. DeleteBatch removes the data and its signals afterwards, and AddBatchesToList turns
 * signal extensions into waiting, processing, error or finished entries of a batch list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Configuration.Configurations;

using Zendelor.Import.Interop;

using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.Import.Channels
{
    
    /// <summary>
    /// Runner for the standard file layout; all paths, extensions and switches are read from
    /// Config, which the constructor sets to the passed configuration or to null.
    /// </summary>
    internal class StandardRunner : FileBasedRunner
    {
    	
        #region "Consts, ReadOnlys, Variables"
        private const string CNAME = "StandardImport";
        /// <summary>
        /// Cache for SignalExtensions; it stays null until that property is first read and is never
        /// rebuilt afterwards.
        /// </summary>
        protected SignalStateExtensions pSignalExtensions = null;
        /// <summary>
        /// Managed layout of the Win32 find-data record that FindFirstFile fills; field order and
        /// the fixed string sizes must match the native structure, or every field after a mismatch
        /// is read from the wrong offset.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
           private struct WIN32_FIND_DATA
        {
            public uint dwFileAttributes;
            public System.Runtime.InteropServices.ComTypes.FILETIME ftCreationTime;
            public System.Runtime.InteropServices.ComTypes.FILETIME ftLastAccessTime;
            public System.Runtime.InteropServices.ComTypes.FILETIME ftLastWriteTime;
            public uint nFileSizeHigh;
            public uint nFileSizeLow;
            public uint dwReserved0;
            public uint dwReserved1;
            /// <summary>
            /// 260 characters is the Windows MAX_PATH buffer that holds the long file name.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string cFileName;
            /// <summary>
            /// 14 characters hold the short 8.3 name and its terminator.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 14)]
            public string cAlternateFileName;

        }
        /// <summary>
        /// Bit of dwFileAttributes that is set when the found entry is a directory; DirectoryExists
        /// masks the attributes with it.
        /// </summary>
        public const uint FILE_ATTRIBUTE_DIRECTORY = 0x00000010;
        /// <summary>
        /// CharSet.Auto selects the wide-character entry point on Windows, matching the CharSet of
        /// the struct, so both names marshal in the same encoding.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "FindFirstFile", CharSet = CharSet.Auto)]
        private static extern IntPtr FindFirstFile(string lpFileName, out WIN32_FIND_DATA lpFindFileData);

        /// <summary>
        /// Releases a search handle returned by FindFirstFile.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "FindClose", SetLastError = true)]
        private static extern bool FindClose(IntPtr hFindFile);

        /// <summary>
        /// Whether AddBatchesFromSignalDirectory also lists data folders that have no signal file;
        /// an absent setting counts as false, and a value that is not a boolean makes the cast
        /// throw.
        /// </summary>
        private bool ReportMissingSignals
        {
            get
            {
                object Value = this.Config["Import_Standard_ReportMissingSignals"];
                if (Value == null)
                    return false;
                else
                    return (bool)Value;
            }
        }
       
		#endregion
        
		/// <summary>
		/// The handle value FindFirstFile returns when nothing matches or the path is invalid.
		/// </summary>
		private IntPtr INVALID_HANDLE_VALUE = new IntPtr(-1);

        /// <summary>
        /// Config keeps the passed object only when its runtime type is exactly
        /// StandardImportConfig; because GetType is compared for equality, a subclass of it also
        /// ends up as null here.
        /// </summary>
        public StandardRunner(Scheduler importApp, BasicConfiguration config) : base(importApp, config)
		{
			if (config.GetType() == typeof(StandardImportConfig))
                this.Config = (StandardImportConfig)config;
            else
                this.Config = null;
            
        }
        #region "Read job-file (ASCII)"
        /// <summary>
        /// Parses a job file in which every non-empty line holds one element of the form
        /// &lt;Tag&gt;value&lt;/Tag&gt; and returns the values keyed by tag. For example,
        /// "&lt;batchid&gt; 42 &lt;/batchid&gt;" is trimmed, the tag between '&lt;' and the first
        /// '&gt;' is "batchid", both tags are stripped to leave "42", and the known tag is recast
        /// as "BatchId". A line that does not start with '&lt;', has no '&gt;' or lacks the
        /// matching closing tag closes the reader and throws.
        /// </summary>
        public virtual Dictionary<string, string> ReadJobFile(string sFilename)
        {
            Dictionary<string, string> Results = new Dictionary<string, string>();
            StreamReader sr = File.OpenText(sFilename);

            // read until end of file
            while (!sr.EndOfStream)
            {
                string cTag = "";
                // read line from ASCII file
                string sLine = sr.ReadLine().Trim();
                // skip if empty
                if (sLine.Length == 0)
                    continue;
                // error if lines not start with "<"
                if (!sLine.StartsWith("<"))
                {
                    // The reader is closed before each throw so the job file is not left open by a
                    // malformed line.
                    sr.Close();
                    throw new Exception("StandardImport: Wrong content in job file " + sFilename + ": " + sLine);
                }
                // find ">" mark for tag name
                int iBracket = sLine.IndexOf('>');

                // error if no ">" found
                if (iBracket < 0)
                {
                    sr.Close();
                    throw new Exception("StandardImport: Wrong content in job file " + sFilename + ": " + sLine);
                }
                // get tag name
                cTag = sLine.Substring(1, iBracket - 1).Trim();
                // check if opening and closing tags equal
                if (!sLine.Contains("<" + cTag + ">") | !sLine.Contains("</" + cTag + ">"))
                {
                    sr.Close();
                    throw new Exception("StandardImport: Wrong content in job file " + sFilename + ": " + sLine);
                }
                // remove tags from line
                sLine = sLine.Replace("<" + cTag + ">", "").Replace("</" + cTag + ">", "").Trim();
                // Known tags are matched in any letter case and rewritten to the spelling
                // ImportBatch looks up, e.g. "SUBSET" or "subset" both become "Subset"; any other
                // tag is kept exactly as written.
                switch (cTag.ToUpper())
                {
                    case "ATTACHMENT":
                        cTag = "Attachment";
                        break;
                    case "BATCHID":
                        cTag = "BatchId";
                        break;
                    case "CLIENTID":
                        cTag = "ClientId";
                        break;
                    case "CLIENTNAME":
                        cTag = "ClientName";
                        break;
                    case "DEFAULTCOUNTRY":
                        cTag = "DefaultCountry";
                        break;
                    case "PRIORITY":
                        cTag = "Priority";
                        break;
                    case "PROCESSINFO":
                        cTag = "ProcessInfo";
                        break;
                    case "SUBSET":
                        cTag = "Subset";
                        break;
                    case "TABLESEARCH":
                        cTag = "TableSearch";
                        break;
                }
                // A tag that appears a second time, for a known tag even in another letter case,
                // makes Add throw because the dictionary refuses duplicate keys.
                Results.Add(cTag, sLine);
            }

            sr.Close();
            return Results;
        }
        #endregion
		#region "Signals and File System"
		/// <summary>
		/// When true, each batch folder sits directly under the root path and carries its own
		/// signal file; otherwise data and signals live in separate configured folders. An absent
		/// setting means false.
		/// </summary>
		public override bool SignalInBatchFolder
		{
			get
			{
				object Value = this.Config["Import_Standard_SignalInBatchFolder"];
				if (Value == null)
					return false;
				else
					return (bool)Value;
			}
		}
        /// <summary>
        /// The root setting must hold a DirectoryInfo and the data folder a string, or the casts
        /// throw; with signals in the batch folder the data folder setting is read but not used.
        /// </summary>
        public override string ImportDataPath
        {
            get
            {

                string sRootPath = ((DirectoryInfo)Config["Import_FileChannels_RootPath"]).FullName;
                string sDataPath = (string)Config["Import_Standard_DataFolder"];

                if (SignalInBatchFolder)
                    return sRootPath;
                else
                    return System.IO.Path.Combine(sRootPath, sDataPath);
            }
        }

        /// <summary>
        /// Always built from root and signal folder, also when SignalInBatchFolder is set, where
        /// the batch-folder scans do not read it but DeleteBatch still does.
        /// </summary>
        public override string ImportSignalPath
        {
            get
            {
                string sRootPath = ((DirectoryInfo)Config["Import_FileChannels_RootPath"]).FullName;
                string sSignalPath = (string)Config["Import_Standard_SignalFolder"];

                return System.IO.Path.Combine(sRootPath, sSignalPath);
            }
        }
        /// <summary>
        /// Built on first use from the configured extensions and job-file name and then cached, so
        /// later changes to these settings are not seen by this runner instance.
        /// </summary>
        public override SignalStateExtensions SignalExtensions
        {
            get
            {
                if (pSignalExtensions != null)
                    return pSignalExtensions;

                string sextScanned = (string)Config["Import_FileExtensionScanned"];
                string sextImporting = (string)Config["Import_FileExtensionImporting"];
                string sextImported = (string)Config["Import_FileExtensionImported"];
                string sextImportError = (string)Config["Import_FileExtensionError"];

                string sjobFileName = (string)Config["Import_Standard_JobFileName"];
                string sjobFileExt = (string)Config["Import_Standard_JobFileExtension"];
                string sdataFileExt = (string)Config["Import_Standard_DataFileExtension"];


               pSignalExtensions = new CustomSignalStateExtensions(sextScanned, sextImporting, sextImported,
                                                                    sextImportError, sjobFileName, sjobFileExt, sdataFileExt);
                return pSignalExtensions;
            }
        }
		#endregion

        #region "Import Batch"
        /// <summary>
        /// Returns the last count characters, or the whole string when it is shorter. With
        /// "0000000" + 12 this gives "00000012", which is how the U, D and P names get eight
        /// zero-padded digits.
        /// </summary>
        private string Right(string s, int count)
        {
            int iLen = s.Length;
            if (count > iLen)
                return s;

            return s.Substring(iLen - count);
        }

        /// <summary>
        /// Builds one batch from the folder named ID under ImportDataPath and sends it as a job.
        /// The batch folder and each U and D folder may hold a job file whose tags become user
        /// properties of the matching object; pages are the P-named files inside each D folder.
        /// Returns IMPORTED after the job is sent and NOTIMPORTED when the client check rejects the
        /// batch. A missing folder, job file or client, or an invalid image, gives an error result
        /// or an exception.
        /// </summary>
        public override EIMPORTSCRIPTRESULT ImportBatch(string ID)
        {
            // definition
            // --- variables

            string dpath;
            Dictionary<string, string> jobFileData = null;
            string batchId;
            int batchClientId = -1;
            SuperDoc b, u, d, p;
            string updir, ddir, pdir;
            short ui, di, pi;
            int iprio = 0;

            // code
            // ---- initialize variables

            dpath = Path.Combine(this.ImportDataPath, ID);
            // A missing batch folder returns the logged error result instead of throwing.
            if (!Directory.Exists(dpath))
                return Logging.ImportError("Batchdirectory not found: " + dpath + ". Cancel import of batch '" + ID + "'.");

            // ---- check for the job file with additional system-data of the batch
            string jobFilename = Path.Combine(dpath, (this.SignalExtensions.jobFileName + this.SignalExtensions.jobFileExt));

            // A batch-level job file is optional only when the configuration names a client of its
            // own.
            if (File.Exists(jobFilename))
                jobFileData = ReadJobFile(Path.Combine(dpath, this.SignalExtensions.jobFileName + this.SignalExtensions.jobFileExt));
            else
            {
                if (Config.ClientId == 0) //if the used client for import is 0 and no job file is specified, then the import must fail!
                    return Logging.ImportError("Job file with the import details missing: " + jobFilename + ". Cancel import of batch '" + ID + "'.");
                else
                    jobFileData = new Dictionary<string, string>();
            }
            // takes batch-id from jobfile or from folder-name (ID)
            if (jobFileData.ContainsKey("BatchId"))
                batchId = jobFileData["BatchId"];
            else
                batchId = ID;
            // Start from the configured client; the job file can only supply one when this value
            // is below 1.
            batchClientId = Config.ClientId;
            // Client lookup and the client check are skipped entirely when the connection works on
            // the file system.
            if (!Connection.useFileSystem)
            {
            // ClientName is tried before ClientId; a name unknown to the scheduler, an id with no
            // name, or neither tag throws instead of returning an error result.
            if (batchClientId < 1)
            {
                if (jobFileData.ContainsKey("ClientName"))
                {
                    string clientName = jobFileData["ClientName"];
                    int iClientId = Scheduler.GetClientIdByName(clientName);
                    if (iClientId > 0)
                        batchClientId = iClientId;
                    else
                        throw new Exception("StandardImport: No Client specified for batch '" + ID + "'. DefaultImport Client '" + clientName + "' not found in WOM System.");
                }
                else if (jobFileData.ContainsKey("ClientId"))
                {
                    // int.Parse throws on a ClientId value that is not a whole number.
                    int iClientId = int.Parse(jobFileData["ClientId"]);
                    string clientName = Scheduler.GetClientNameById(iClientId);
                    if (clientName.Length > 0)
                        batchClientId = int.Parse(jobFileData["ClientId"]);
                    else
                        throw new Exception("StandardImport: No Client specified for batch '" + ID + "' with Client Id " + iClientId + "!");
                }
                else
                    throw new Exception("StandardImport: No Client specified for batch '" + ID + "'!");
            }
            if (this.Config.ClientId > 0)
            {
                if (batchClientId != this.Config.ClientId)
                {
                    return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_NOTIMPORTED;


                }
            }
            }
            // ---- create batch super-document
            b = Connection.ScriptImportTools.CreateBatch();

            // ---- limit the length of batch-id to the field length in WOM
            int idLength = Globals.mController.Config.DocPropertyMaxSize(EDocKind.EDK_SUPERDOC, "BatchId");
            // Ids longer than the property size are cut, e.g. a 30-character folder name with a
            // size of 20 keeps only its first 20 characters.
            if (batchId.Length > idLength)
                batchId = batchId.Substring(0, idLength);

            // ---- assign user-properties to the batch-document
            b.set_UserProperty("BatchId", batchId);
            // The client stored is the resolved one, or the configured one when the file system is
            // used.
            b.set_UserProperty("ClientId", batchClientId);

            // ---- check for additional batch-properties configured in WOM Setup
            Dictionary<string, string> props = (Dictionary<string, string>)Config.BatchProperties.Value;
            // add properties if not defined by job file
            foreach (string propName in props.Keys)
                if (!jobFileData.ContainsKey(propName))
                    jobFileData.Add(propName, props[propName]);

            // ---- assign priority if defined
            if (jobFileData.ContainsKey("Priority"))
            {
                // job file overrides import config
                if (int.TryParse(jobFileData["Priority"], out iprio))
                    if (iprio > 0)
                        b.Priority = Math.Min(3, iprio); // allowed range: [1..3]
            }
            else if (iprio > 0)
                b.Priority = Math.Min(3, iprio); // allowed range: [1..3]

            // ---- assign subset
            string batchSubset;
            // Subset wins over ProcessInfo, which wins over the runner's own ProcessInfo; an empty
            // result leaves the property unset.
            if (jobFileData.ContainsKey("Subset"))
                batchSubset = jobFileData["Subset"];
            else if (jobFileData.ContainsKey("ProcessInfo"))
                batchSubset = jobFileData["ProcessInfo"];
            else
                batchSubset = this.ProcessInfo;
            if (batchSubset.Length > 0)
                b.set_UserProperty("Subset", batchSubset);

            // ---- assign import locale
            jobFileData.Add("ImportLocale", System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag.Split('-')[0].ToUpper());

            // ---- assign properties to the batch-document defined in the job file
            this.SetSuperDocUserProperties(b, jobFileData);
            // Properties collected in unknownProperties are applied after the job-file ones.
            this.SetSuperDocUserProperties(b, this.unknownProperties);

            // ---- import utis
            ui = 1;
            // The first folder is "U00000001"; the do-while visits it, then continues while the
            // next number exists, so a missing U00000001 still lets U00000002 be read, but any
            // later gap ends the scan.
            updir = Path.Combine(dpath, ("U" + this.Right("0000000" + ui, 8)));
            do
            {
            if (Directory.Exists(updir))
            {
                // Each existing U folder becomes a committed child of the batch before its own job
                // file is read.
                u = b.CreateChild();
                u.State = EDocState.EDS_COMMITED;
                // update u-objekt from job-file
                string uFilename = Path.Combine(updir, (this.SignalExtensions.jobFileName + this.SignalExtensions.jobFileExt));
                // A job file here adds properties to this child only; jobFileData is replaced, so
                // batch-level tags are not applied again below it.
                if (File.Exists(uFilename))
                {
                    jobFileData = ReadJobFile(Path.Combine(updir, (this.SignalExtensions.jobFileName + this.SignalExtensions.jobFileExt)));
                    this.SetSuperDocUserProperties(u, jobFileData);
                }

                // ---- import docs
                di = 1;
                // D folders follow the same numbering and gap rule as the U folders, one level
                // deeper.
                ddir = Path.Combine(updir, ("D" + this.Right("0000000" + di, 8)));
                do
                {
                    if (Directory.Exists(ddir))
                    {
                        // Each D folder becomes a committed child of its U object and may carry
                        // its own job file.
                        d = u.CreateChild();
                        d.State = EDocState.EDS_COMMITED;
                        string dFilename;
                        // update d-objekt from job-file
                        dFilename = Path.Combine(ddir, (this.SignalExtensions.jobFileName + this.SignalExtensions.jobFileExt));
                        if (File.Exists(dFilename))
                        {
                            jobFileData = ReadJobFile(Path.Combine(ddir, (this.SignalExtensions.jobFileName + this.SignalExtensions.jobFileExt)));
                            this.SetSuperDocUserProperties(d, jobFileData);
                        }

                        // ---- import pages
                        pi = 1;
                        // Page names are file prefixes inside the D folder, not subfolders: for
                        // page 1 the front scan is "P00000001FX.tif" in that D folder.
                        pdir = Path.Combine(ddir, ("P" + this.Right("0000000" + pi, 8)));
                        // The FX scan must exist for a page to be read; the JPEG, extra and R
                        // files beside it are optional.
                        string fScanFilename = pdir + "FX.tif";
                        string fJpegFilename = pdir + "FC.jpg";
                        string fExtFilename = pdir + "EX";
                        string rScanFilename = pdir + "RX.tif";
                        string rJpegFilename = pdir + "RC.jpg";
                        string rExtFilename = pdir + "RE";

                        // Pages are read while the next numbered FX scan exists, so the first
                        // missing number ends the document; unlike the U and D loops, no gap is
                        // skipped.
                        while (File.Exists(fScanFilename))
                        {
                            // Cleared so that a page without an attribute file does not inherit
                            // the properties of the previous page.
                            jobFileData = null;
                            // get page attribute
                            EDocKind pType = EDocKind.EDK_PAGE;// context has no attachment attribute
                            // A page attribute file is the page prefix followed by the job-file
                            // extension, next to the page images, and is parsed like any job file.
                            string pAttributeFilename = pdir + this.SignalExtensions.jobFileExt;
                            if (File.Exists(pAttributeFilename))
                            {
                                jobFileData = ReadJobFile(pAttributeFilename);
                                // Only the value TRUE, in any letter case, turns the page objects
                                // into attachments; any other value keeps them as pages.
                                if (jobFileData.ContainsKey("Attachment"))
                                    if (jobFileData["Attachment"].ToUpper() == "TRUE") // attachments currently are documents
                                        pType = EDocKind.EDK_ATTACHMENT;

                            }
                            int pageCount = 1;
                            // Read once per page; the setting must be a boolean or the cast
                            // throws.
                            bool doReformat = (bool)Config["Import_Standard_ReformatImages"];
                            // test for multipage tiff
                            if (doReformat)
                                pageCount = Zendelor.Import.Interop.Utils.GetImgPageCount(fScanFilename);

                            if (pageCount <= 0)
                                throw new Exception("StandardImport: Inavlid image file: " + fScanFilename + ". File contains no pages!");
                            // Each frame gets its own child with the same job-file properties and
                            // the same files; scans and JPEGs are cut to the frame at pageIndex
                            // when reformatting, while the extra files are stored whole on every
                            // child.
                            for (int pageIndex = 0; pageIndex < pageCount; pageIndex++)
                            {
                                p = d.CreateChild();
                                p.Kind = pType;//default is EDK_PAGE
                                p.State = EDocState.EDS_COMMITED;
                                if (jobFileData != null)
                                    this.SetSuperDocUserProperties(p, jobFileData);
                                // scan
                                if (doReformat)
                                    ImportUtilities.AssignImageBLOB(p, "FScanImage", fScanFilename, pageIndex);
                                else
                                    ImportUtilities.AssignBLOB(p, "FScanImage", fScanFilename);
                                // jpg
                                if (File.Exists(fJpegFilename))
                                {
                                    if (doReformat)
                                        ImportUtilities.AssignImageBLOB(p, "FJpegImage", fJpegFilename, pageIndex);
                                    else
                                        ImportUtilities.AssignBLOB(p, "FJpegImage", fJpegFilename);
                                }
                                // ext
                                string[] fExts = Directory.GetFiles(Path.GetDirectoryName(fExtFilename), Path.GetFileName(fExtFilename) + ".*");
                                // Any file named like "P00000001EX.anything" qualifies; when
                                // several exist only the first one GetFiles returns is stored.
                                if (fExts.Count() > 0)
                                    ImportUtilities.AssignBLOB(p, "FExtImage", fExts[0]);
                                // repaired scan
                                if (File.Exists(rScanFilename))
                                    if (doReformat)
                                    ImportUtilities.AssignImageBLOB(p, "RScanImage", rScanFilename, pageIndex);
                                else
                                    ImportUtilities.AssignBLOB(p, "RScanImage", rScanFilename);
                                // repaired jpg
                                if (File.Exists(rJpegFilename))
                                {
                                    if (doReformat)
                                        ImportUtilities.AssignImageBLOB(p, "RJpegImage", rJpegFilename, pageIndex);
                                    else
                                        ImportUtilities.AssignBLOB(p, "RJpegImage", rJpegFilename);
                                }

                                // The R extra file follows the same rule: any extension, first
                                // match only.
                                string[] rExts = Directory.GetFiles(Path.GetDirectoryName(rExtFilename), Path.GetFileName(rExtFilename) + ".*");
                                if (rExts.Count() > 0)
                                    ImportUtilities.AssignBLOB(p, "RExtImage", rExts[0]);
                          
                                    // The scan path is stored only when it fits the property size;
                                    // a longer path is logged as a warning and the page is still
                                    // imported without it.
                                    int iFilenameMaxLength = Globals.mController.Config.DocPropertyMaxSize(EDocKind.EDK_PAGE, "FScanPath");
                                    if (fScanFilename.Length > iFilenameMaxLength)
                                        Logging.LogWarning("The path \"" + fScanFilename + "\" exceeds the size " + iFilenameMaxLength + ". Please increase the size of FScanPath in the document model!");
                                    else
                                        p.set_UserProperty("FScanPath", fScanFilename);

                                // Each page is committed on its own, before its parent document.
                                p.CommitTree();
                            }

                            // next page
                            pi++;
                            // Every file name is rebuilt for the next page number, since the loop
                            // condition tests the new FX scan name.
                            pdir = Path.Combine(ddir, ("P" + this.Right("0000000" + pi, 8)));
                            fScanFilename = pdir + "FX.tif";
                            fJpegFilename = pdir + "FC.jpg";
                            fExtFilename = pdir + "EX";
                            rScanFilename = pdir + "RX.tif";
                            rJpegFilename = pdir + "RC.jpg";
                            rExtFilename = pdir + "RE";

                        }
                        // The document is committed after all of its pages.
                        d.CommitTree();

                    }
                    di++;
                    ddir = Path.Combine(updir, ("D" + this.Right("0000000" + di, 8)));
                } while (Directory.Exists(ddir));
                // The U object is committed after all of its documents.
                u.CommitTree();
            }
            // Next U number; the loop condition decides whether that folder is visited.
            ui++;
            updir = Path.Combine(dpath, ("U" + this.Right("0000000" + ui, 8)));
            }
            while (Directory.Exists(updir));

            // ---- send job to workflow controller
            if (b.Children.Count > 0)
                if (b.Children[0].Children.Count > 0)
                    b.CommitTree();
            // Read back from the batch object, so the logged name is the possibly truncated id.
            string batchName = b.get_UserProperty("BatchId").ToString();
            // The job is sent even when the tree was not committed above because its first child
            // had no children.
            if (Scheduler.SendJob("QWFC", b, 100))
                Logging.LogDebug("Batch: '" + batchName + "' succesfully committed to WOM");
            else
                throw new Exception("StandardImport: Batch '" + batchName + "' created but unable to send to workflow controller. Leaving batch without job.");

            // The batch object is released only when not working on the file system.
            if(!Connection.useFileSystem)
            b.Dispose();
            return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_IMPORTED;
        }
        #endregion
        #region "Delete Batch"
        /// <summary>
        /// Removes the batch data folder with all its contents, then its imported and delete signal
        /// files; File.Delete does not fail for a missing file, so absent signals do not count as
        /// an error. On any exception the imported signal, if still present, is renamed to
        /// ID.delete and ERROR is returned.
        /// </summary>
        public override EIMPORTSCRIPTRESULT DeleteBatch(string ID)
        {
            try // ---- try deleting the batch data
            {
                Directory.Delete(Path.Combine(this.ImportDataPath, ID), true);
                File.Delete(Path.Combine(this.ImportSignalPath, (ID + this.SignalExtensions.extImported)));
                File.Delete(Path.Combine(this.ImportSignalPath, (ID + ".delete")));
                return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_IMPORTED;
            }
            catch (Exception ex) // ---- mark the batch to delete if an error occurs (maybe temporarily)
            {
                string msg = ex.Message;
                string signalFilename = Path.Combine(this.ImportSignalPath, (ID + this.SignalExtensions.extImported));
                if (File.Exists(signalFilename))
                    File.Move(signalFilename, Path.Combine(this.ImportSignalPath, (ID + ".delete")));
                return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_ERROR;
            }
        }
        #endregion
        #region Get First Batch not in use
        /// <summary>
        /// Returns signal and datafile names separated 
        /// by 'value separator' (default '|')
        /// </summary>
        /// <returns></returns>
        private string GetImportBatchFrom_All_batches_in_one_folder_and_signal_files_are_separated()
        {
            string functionName = System.Reflection.MethodBase.GetCurrentMethod().Name;
            string batch = "";
            string importDataPath = (string)Config["ImportDataPath"];

            foreach (string datafilename in System.IO.Directory.GetFiles(importDataPath, "*.*"))
            {
                foreach (string file in System.IO.Directory.GetFiles(ImportSignalPath, System.IO.Path.GetFileNameWithoutExtension(datafilename) + ".*"))
                {
                    string cSignalFileName = System.IO.Path.Combine(ImportSignalPath, file);
                    string cExtension = System.IO.Path.GetExtension(cSignalFileName);
                    if (cExtension == SignalExtensions.extScanned)
                   
                    { 
                        batch = ConfigId + AbstractRunner.ValueSeparator + System.IO.Path.GetFileNameWithoutExtension(file);
                    }
                }
            }
            return batch;
        }


        /// <summary>
        /// Returns the oldest data folder that has a scanned signal and no stateful signal in the
        /// signal path, as configuration id, separator and folder name, or null when none
        /// qualifies.
        /// </summary>
        protected string GetImportBatchFrom_SeparatedSignal()
        {
            DirectoryInfo diDataFolder = new DirectoryInfo(this.ImportDataPath);
            FileSystemInfo[] fsi = diDataFolder.GetFileSystemInfos();
            // Oldest first by creation time, so batches are offered in the order their folders
            // were made.
            FileSystemInfo[] fileSystemInfos = fsi.OrderBy((Candidate) => Candidate.CreationTime).ToArray();

            foreach (FileSystemInfo x in fileSystemInfos)
            {
                // Plain files in the data path are passed over; only folders are batches here.
                if ((x.Attributes & FileAttributes.Directory) == 0) //if it's not a folder, then do nothing
                {
                    continue;
                }

                string DataFilename = x.FullName;
                // The whole folder name, dots included, is matched against signal names of the
                // form name.*.
                string DataFilenameNoExtension = Path.GetFileName(DataFilename);

                DirectoryInfo SignalDirInfo = new DirectoryInfo(this.ImportSignalPath);
                // Signals from the signal folder whose names start with the folder name and a dot.
                FileInfo[] SignalsForFolder = SignalDirInfo.GetFiles(DataFilenameNoExtension + ".*", SearchOption.TopDirectoryOnly).OrderByDescending(f => f.LastAccessTime).ToArray();
                bool SignalFoundFolder = false;
                string SignalFolder = "";

                foreach (FileInfo y in SignalsForFolder)
                {
                    // A read-only signal is logged and otherwise ignored, so it neither offers nor
                    // blocks the batch.
                    if ((y.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                    {
                        Logging.LogWarning("Cannot handle readonly signal file " + y.FullName);
                        continue;
                    }

                    // The extension is lowered before it is compared with the fixed state
                    // extensions and the configured scanned extension.
                    string SignalFileExtension = y.Extension.ToLower();
                    switch (SignalFileExtension)
                    {
                        // These three extensions mean the batch is already being or has been
                        // handled.
                        case ".imported":
                        case ".import_error":
                        case ".importing":
                            SignalFoundFolder = true;
                            break;
                        default:
                            // Any other extension that is not the scanned one is ignored.
                            if (SignalFileExtension == this.SignalExtensions.extScanned)
                            {
                                SignalFolder = this.ConfigId + AbstractRunner.ValueSeparator + Path.GetFileNameWithoutExtension(y.Name);
                            }
                            else
                            {
                                continue;
                            }

                            break;
                    }
                }

                // Only folders that had a scanned signal get this far.
                if (!string.IsNullOrEmpty(SignalFolder))
                {
                    // Designed to only return the first observation of a stateless file that contains a .SCANNED signal in the SignalFolder 
                    // (i.e. SignalFoundFolder returns False) while
                    // giving an ERROR state for any subsequent corresponding .SCANNED/[STATEFUL EXTENSIONS] signal combinations observed.
                    if (SignalFoundFolder == false)
                    {
                        return SignalFolder;
                    }
                    else
                    {
                        // Index 1 is the text after the first '|', the batch name part built
                        // above.
                        string[] SplitSignalFolder = SignalFolder.Split('|');
                        Logging.LogError("The batch " + SplitSignalFolder[1] + " cannot be imported because it is signaled by multiple files!");
                        // After the error is set the loop continues, so a later folder can still
                        // be returned.
                        SetState(SplitSignalFolder[1], ESTATE.ERROR, "The batch cannot be imported because it is signaled by multiple files!");
                    }

                }

            }
            // null, unlike the empty string from GetfirstBatch_IncludingSignal, means there is
            // nothing to import.
            return null;
        }


        /// <summary>
        /// For signals kept in the batch folders: returns configuration id, separator and folder
        /// name for the first subfolder holding a writable file named exactly folder name plus the
        /// scanned extension, or an empty string. Folders come in GetDirectories order, not by age,
        /// and stateful signals are not checked.
        /// </summary>
        private string GetfirstBatch_IncludingSignal()
        {
            string batch = "";
            foreach (string folder in System.IO.Directory.GetDirectories(ImportDataPath))
            {

                string batchId = System.IO.Path.GetFileName(folder);
                foreach (string file in System.IO.Directory.GetFiles(folder, batchId + ".*"))
                {
                    System.IO.FileAttributes attributes = File.GetAttributes((file));
                    string ext = System.IO.Path.GetExtension(file);
                    string fnne = System.IO.Path.GetFileNameWithoutExtension(file);
                    // GetFiles with "id.*" also returns names like "id.a.b", whose stem is "id.a";
                    // these are skipped.
                    if (fnne != batchId)
                        continue;
                    else if (ext.Equals(this.SignalExtensions.extScanned))
                    {
                        // A read-only scanned signal is logged and the search moves on.
                        if ((attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                        {
                            Logging.LogWarning("Cannot handle readonly signal file " + fnne);
                        }
                        else
                            return batch = ConfigId + AbstractRunner.ValueSeparator + batchId;
                    }
                }
            }
            return batch;
        }
        /// <summary>
        /// Strips off the trailing backslash from a path string.
        /// </summary>
        /// <param name="sFolder"></param>
        /// <returns>path without trailing backslash</returns>
        private string UnQualifyPath(string sFolder)
        {
            // Trims, then removes one trailing backslash, e.g. "C:\data\ " becomes "C:\data"; a
            // second trailing backslash would remain.
            sFolder = sFolder.Trim();
            if (sFolder.EndsWith(@"\"))
                return sFolder.Substring(0, sFolder.Length - 1);
            else
                return sFolder;
        }
        /// <summary>
        /// Checks if a given directory path exists.
        /// Uses the WinAPI call FindFirstFile to avoid some limitations of the standard
        /// .Net Framework function IO.Directory.Exists.
        /// </summary>
        /// <param name="sFolder">the Path of the directory to check</param>
        /// <returns>true if directory exists, false if path is not valid or exists but not a directory</returns>
        private bool DirectoryExists(string sFolder)
        {
            WIN32_FIND_DATA findFileData;
            IntPtr hFindFile;
            bool exists;
            // FindFirstFile does not match a directory path that ends in a backslash, hence the
            // trimming first.
            sFolder = UnQualifyPath(sFolder);
            // kernel32 is not there off Windows: the framework's check serves.
            if (Environment.OSVersion.Platform == PlatformID.Unix) return Directory.Exists(sFolder);
            // A path that exists as a file also gives a handle, so the directory bit is checked as
            // well.
            hFindFile = FindFirstFile(sFolder, out findFileData);
            // True only when an entry was found and it has the directory bit, e.g. attributes 0x10
            // or 0x30 pass while 0x20 fails.
            exists= (hFindFile != INVALID_HANDLE_VALUE & (findFileData.dwFileAttributes & FILE_ATTRIBUTE_DIRECTORY) == FILE_ATTRIBUTE_DIRECTORY);
			FindClose(hFindFile);
            return exists;
        }

        /// <summary>
        /// Returns the next batch to import, choosing the lookup by SignalInBatchFolder; an empty
        /// or missing data path yields whatever Logging.NullError returns, cast to string.
        /// </summary>
        public override string GetFirstBatch()
        {
            if (ImportDataPath.Length == 0 | !DirectoryExists(ImportDataPath))
                return (string)Logging.NullError("Invalid import data path for configuration: '" + ConfigName + "' !");

            if (SignalInBatchFolder)
                return GetfirstBatch_IncludingSignal();
            return GetImportBatchFrom_SeparatedSignal();

        }
        #endregion
        #region "Get Batchlist (BRAROZOImport.exe): Status (Waiting, Error, Finished)"

        /// <summary>
        /// Returns the batchlist for BRAROZOImport tool.
        /// Looks into every folder in the ImportSignalPath
        /// Looks into every folder in the ImportDataPath.
        /// Check to see if files in folder are signal files and their extension.
        /// Sets the State according to the extension.
        /// </summary>
        /// <param name="batchlist"></param>
        /// <returns></returns>
        public override EIMPORTSCRIPTRESULT AddBatchesToList(BatchList BatchList)
        {
            // Same path check as GetFirstBatch, but with Directory.Exists and an ImportFailed
            // result.
            if (ImportDataPath.Length == 0 | !System.IO.Directory.Exists(ImportDataPath))
                return Logging.ImportFailed("Invalid import data path for configuration: '" + ConfigName + "' !");

            if (SignalInBatchFolder)
                return AddBatchesFromBatchDirectory(BatchList);
            else
                return AddBatchesFromSignalDirectory(BatchList);

        }

        /// <summary>
        /// For each subfolder of the data path, reads files named after the folder and adds one
        /// list entry per recognised signal, e.g. scanned as waiting and imported as finished. Job
        /// files are in the map but have no case, so they add nothing; two configured extensions
        /// that are equal make the second Add throw.
        /// </summary>
        private EIMPORTSCRIPTRESULT AddBatchesFromBatchDirectory(BatchList BatchList)
        {
            Dictionary<string, SignalStateExtension> sse = new Dictionary<string, SignalStateExtension>();
            sse.Add(this.SignalExtensions.extScanned, SignalStateExtension.Scanned);
            sse.Add(this.SignalExtensions.extImporting, SignalStateExtension.Importing);
            sse.Add(this.SignalExtensions.extImported, SignalStateExtension.Imported);
            sse.Add(this.SignalExtensions.extImportError, SignalStateExtension.ImportError);
            sse.Add(this.SignalExtensions.jobFileExt, SignalStateExtension.JobFileExt);
            foreach (string folder in System.IO.Directory.GetDirectories(this.ImportDataPath))
            {
                // The folder from GetDirectories already includes the data path, which is rooted,
                // so Combine returns it unchanged.
                string subfolder = System.IO.Path.Combine(this.ImportDataPath, folder);
                // GetFileNameWithoutExtension drops everything after the last dot, so a folder
                // "B.1" is searched for "B.*" files.
                string batchId = System.IO.Path.GetFileNameWithoutExtension(subfolder);
                foreach (string file in System.IO.Directory.GetFiles(subfolder, batchId + ".*"))
                {
                    string ext = System.IO.Path.GetExtension(System.IO.Path.Combine(subfolder, file));
                    // Extensions are matched with the dictionary's default comparer, which is
                    // case-sensitive.
                    if (!sse.ContainsKey(ext))
                        continue; //ignore and continue
                    string bid = "";
                    switch (sse[ext])
                    {
                        case SignalStateExtension.Scanned:
                            bid = BatchIdForImport(file);
                            BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(file), ESTATE.WAITING);
                            break;
                        case SignalStateExtension.Importing:
                            bid = BatchIdForImport(file);
                            BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(file), ESTATE.PROCESSING);
                            break;
                        case SignalStateExtension.ImportError:
                            bid = BatchIdForImport(file);
                            BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(file), ESTATE.ERROR);
                            break;
                        case SignalStateExtension.Imported:
                            bid = BatchIdForImport(file);
                            BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(file), ESTATE.FINISHED);
                            break;

                    }
                }
            }
            return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_IMPORTED;
        }
        /// <summary>
        /// For signals kept in a separate folder: lists each data subfolder that has a signal file
        /// of the same name, with the state given by that file's extension, and optionally lists
        /// folders without signals as errors.
        /// </summary>
        protected EIMPORTSCRIPTRESULT AddBatchesFromSignalDirectory(BatchList BatchList)
        {

            Dictionary<string, SignalStateExtension> sse = new Dictionary<string, SignalStateExtension>();
            sse.Add(this.SignalExtensions.extScanned, SignalStateExtension.Scanned);
            sse.Add(this.SignalExtensions.extImporting, SignalStateExtension.Importing);
            sse.Add(this.SignalExtensions.extImported, SignalStateExtension.Imported);
            sse.Add(this.SignalExtensions.extImportError, SignalStateExtension.ImportError);
            sse.Add(this.SignalExtensions.jobFileExt, SignalStateExtension.JobFileExt);
            // The signal folder is checked only after the map is built; a missing folder returns
            // an error result.
            if (ImportSignalPath.Length == 0 | !System.IO.Directory.Exists(ImportSignalPath))
                return Logging.ImportError("Invalid import signalpath  in configuration '" + ConfigName + "'. Directory not found: '" + ImportSignalPath + "' !");

            // create lookup list signals
            List<string> sigs = new List<string>();
            // Names are lowered and stripped of their extension, so folders match signals in any
            // letter case, e.g. signal "Batch7.scanned" matches folder "batch7".
            foreach (string ss in System.IO.Directory.GetFiles(this.ImportSignalPath, "*.*"))
                sigs.Add(System.IO.Path.GetFileNameWithoutExtension(ss).ToLower());

            // add existing objektes
            foreach (string folder in System.IO.Directory.GetDirectories(this.ImportDataPath))
            {
                if (sigs.Contains(System.IO.Path.GetFileNameWithoutExtension(folder).ToLower()))
                {
                    string bid = BatchIdForImport(folder);
                    // Only the first signal file GetFiles returns for the folder decides its
                    // state, even when several exist.
                    string ext = System.IO.Path.GetExtension(System.IO.Directory.GetFiles(this.ImportSignalPath, System.IO.Path.GetFileNameWithoutExtension(folder) + ".*")[0]).ToLower();
                    // Extensions not in the map are skipped without a log entry.
                    if (sse.Keys.Contains(ext))
                    {
                        switch (sse[ext])
                        {
                            case SignalStateExtension.Scanned:
                                BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(folder), ESTATE.WAITING);
                                break;
                            case SignalStateExtension.Importing:
                                BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(folder), ESTATE.PROCESSING);
                                break;
                            case SignalStateExtension.ImportError:
                                BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(folder), ESTATE.ERROR);
                                break;
                            case SignalStateExtension.Imported:
                                BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(folder), ESTATE.FINISHED);
                                break;
                            default:
                                // Reached only for the job-file extension, which is in the map but
                                // has no state; it is logged and no entry is added.
                                Logging.ImportError("Unknown Signal Extension for Signal: '" + System.IO.Directory.GetFiles(this.ImportSignalPath, System.IO.Path.GetFileNameWithoutExtension(folder) + ".*")[0] + "' ImportConfig: '" + ConfigName + "' !");
                                break;
                        }
                    }
                }
                // Import Standard has no caching.
                else if (this.ReportMissingSignals)
                {    // import configuration definitively wants to report missing signals
                    // Such folders are listed with a "(NoSignal)" suffix and the error state, so
                    // they show up without being offered for import.
                    string bid = BatchIdForImport(System.IO.Path.GetFileNameWithoutExtension(folder));
                    BatchList.AddNewItem(bid, System.IO.Path.GetFileNameWithoutExtension(folder) + "(NoSignal)", ESTATE.ERROR);
                }
            }
            return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_IMPORTED;
        }

        #endregion


    }
    
}
