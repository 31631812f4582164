/*
 * Scans one configured folder for image and PDF files and turns a single file, or a collected
 * group of files, into a batch document tree that is sent to the "QWFC" job queue. Small signal
 * files share a data file's base name and carry its state in their extension. GetFirstBatch and
 * AddBatchesToList find files, create scanned signals once a file has been idle long enough, and
 * report batch IDs and states. ImportBatch claims ready signals by renaming them to importing,
 * imports each file's pages into its own child document with retries, then commits and sends the
 * tree. DeleteBatch removes every file sharing a batch's base name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Zendelor.Import.Interop;
using Zendelor.DCore.Interop;
using BRAROZO.X4D.Import.Common;

namespace BRAROZO.X4D.Import.Channels
{
    internal class PlainFolderRunner : StandardRunner
    {
        /// <summary>
        /// Category passed to Logging.SendLogMessage when a batch has been sent successfully.
        /// </summary>
        private const ELogMsgCategory ImportLogCategory = (ELogMsgCategory)1024;

        /// <summary>
        /// The base constructor gets the same config; it is stored again here as Config.
        /// </summary>
        public PlainFolderRunner(Scheduler importApp, BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig config) : base(importApp, config)
        {
            Config = config;
        }

        /// <summary>
        /// The config value must be a DirectoryInfo. A missing entry makes this getter throw before
        /// GetImportPath can test for null.
        /// </summary>
        public override string ImportDataPath
        {
            get
            {
                return ((DirectoryInfo)Config["Import_FileChannels_RootPath"]).FullName;
            }
        }

        /// <summary>
        /// Signal files are created and searched for in the same folder as the data files.
        /// </summary>
        public override string ImportSignalPath
        {
            get { return ImportDataPath; }
        }

        /// <summary>
        /// An absent setting counts as false rather than failing the cast.
        /// </summary>
        public bool SplitDocuments 
        { 
            get 
            {
                if (Config["SplitDocuments"] == null) return false;
                return (bool)Config["SplitDocuments"]; 
            } 
        }

        /// <summary>
        /// An ID starting with "...Collect" claims every ready signal up to MaxFilesPerBatch and
        /// imports the files behind them. Any other ID is used directly as the base name of the
        /// files to import. Failure to initialize the extension, a missing client, a file error
        /// outside the retry loop or a failed send throws. Otherwise the result is DONE_OK if any
        /// page was imported, DONE_ERROR if a file exhausted its retries and nothing was imported,
        /// and NO_MORE_BATCHES when there was nothing to do.
        /// </summary>
        public override EIMPORTSCRIPTRESULT ImportBatch(string ID)
        {
            string ImportPath;
            int ClientId=-1;
            Dictionary<string,string> batchProperties = new Dictionary<string,string>();
            BRAROZO.X4D.Import.XImportExtension.XFileImporter importCtrl=null;

            try
            {
                importCtrl = Scheduler.CreateImportExtension();
                importCtrl.Initialize(BRAROZO.X4D.Import.Common.Globals.mController);
                importCtrl.ExtractText = false;
                // Text is extracted unless Import_IgnoreDocText is true.
                importCtrl.ExtractText = !(bool)Config["Import_IgnoreDocText"];
            }
            catch (Exception ex)
            {
                // Only the message of the original exception is carried into the new one.
                throw new Exception("Unable to initialize Import Extension Module!: '" + ex.Message + "' !");
            }

            ImportPath = ImportDataPath;

            // A missing folder is treated as an empty channel, not as an error.
            if (!Directory.Exists(ImportPath))
            {
                Logging.LogWarning("Folder " + ImportPath + " does not exist, skipping import channel " + ConfigName);

                return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_NO_MORE_BATCHES;
            }
            ClientId = Config.ClientId;

            // A client ID of 1 or more is required only when the connection is not in file-system
            // mode.
            if (!Connection.useFileSystem)
                if (ClientId < 1)
                    throw new Exception("No Client specified for batch '" + ID + "'!");
     
            string batchId = ID;
            if(ID.StartsWith("...Collect"))
            {
                // The round-trip "o" format looks like yyyy-MM-ddTHH:mm:ss.fffffff followed by an
                // offset. Stripping '-', ':' and '.' and keeping the first 15 characters leaves
                // yyyyMMddTHHmmss, which also drops the fraction and the offset.
                string dateString = DateTime.Now.ToString("o");

                // Remove Timezone offset
                dateString = dateString.Replace("-", "").Replace(":", "").Replace(".", "");

                // Remove milliseconds
                dateString = dateString.Substring(0, 15);

                // Collected batches are named after the channel display name plus the timestamp,
                // so they get a readable, time-ordered ID.
                batchId = Config.DisplayName + dateString;
            }
            
            // Long IDs are cut from the end. With a limit of 20 and a 24-character ID, the last
            // four timestamp characters are lost.
            if(batchId.Length>(int)ImportApp.maxBatchIdLength) batchId=batchId.Substring(0,(int)ImportApp.maxBatchIdLength);

            string ProcessInfo = this.ProcessInfo;

            Dictionary<string,string> usrProps =  (Dictionary<string, string>)Config.BatchProperties.Value;

            // By default a file gets 10 retries, so up to 11 attempts. A "#RETRIES" batch
            // property, matched in any case, overrides this if it parses as an integer and is not
            // copied onto the batch. Every other property is copied.
            int retryOnError = 10;
            foreach(string key in usrProps.Keys)
            {
                if (key.ToUpper() == "#RETRIES")
                {
                    int val;
                    if (int.TryParse(usrProps[key], out val))
                        retryOnError = val;
                }
                else
                    if(!batchProperties.ContainsKey(key))
                        batchProperties.Add(key,usrProps[key]);
            }

            // Adds the upper-cased language part of the current culture tag, for example "en-US"
            // becomes "EN". A user property already named ImportLocale makes this Add throw.
            batchProperties.Add("ImportLocale", System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag.Split('-')[0].ToUpper());

            List<string> allowedTypes = GetImportedFileTypes();
            List<string> files = new List<string>();

            if(ID.StartsWith("...Collect"))
            {
                List<string> signalsUsed = new List<string>();
                // Ready signals are named base.<config Id>.READY. Each one is renamed to base plus
                // the importing extension, for example "scan1.7.READY" becomes "scan1" +
                // extImporting, which claims the file for this batch.
                foreach (string getReady in Directory.GetFiles(ImportPath, "*." + Config.Id.ToString() + ".READY"))
                {
                    string filegetReady = getReady;
                    string fileImporting = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(filegetReady)) + this.SignalExtensions.extImporting;
                    fileImporting = Path.Combine(Path.GetDirectoryName(filegetReady), fileImporting);
                    File.Move(filegetReady, fileImporting);
                            
                    signalsUsed.Add(fileImporting);
                    // The limit is checked after the move, so at least one signal is claimed
                    // whenever any exists.
                    if (signalsUsed.Count >= (int)((BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig)Config).MaxFilesPerBatch.Value) break;
                }

                // Ready signals left over the limit are turned back into scanned signals, so they
                // are not claimed by this batch.
                foreach (string checkReady in Directory.GetFiles(ImportPath, "*." + Config.Id.ToString() + ".READY"))
                {
                    string fileReady = checkReady;
                    string fileWait = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(fileReady)) + this.SignalExtensions.extScanned;
                    fileWait = Path.Combine(Path.GetDirectoryName(fileReady), fileWait);
                    File.Move(fileReady, fileWait);
                }

                if (signalsUsed.Count == 0)
                    return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_NO_MORE_BATCHES;

                // Gathers every file whose name begins with a claimed base name. This includes the
                // importing signal itself; non-image extensions are dropped later by the
                // allowedTypes check.
                for (int i=0;i<signalsUsed.Count;i++)
                {
                    string signal = signalsUsed[i];
                    string signalNameSearch = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(signal));
                    string signalPath = Path.GetDirectoryName(signal);

                    foreach (string checkFile in Directory.GetFiles(signalPath, signalNameSearch + ".*"))
                    {
                        string singleFilePath = checkFile;
                        files.Add(singleFilePath);
                    }
                }
            }
            else
            {
                // The pattern ID + ".*" picks up the data files and any signal files with the same
                // base name.
                foreach (string checkFile in Directory.GetFiles(ImportPath, ID + ".*"))
                {
                    string singleFilePath = checkFile;
                    files.Add(singleFilePath);
                }
            }

            // Create the batch
            SuperDoc Batch = Connection.ScriptImportTools.CreateBatch();

            Batch.set_UserProperty("BatchId", batchId);
            Batch.set_UserProperty("ClientId", ClientId);
            if (!string.IsNullOrEmpty(ProcessInfo)) Batch.set_UserProperty("Subset", ProcessInfo);
            // Priority is capped at 3; zero or below leaves the batch priority unchanged.
            if (Priority > 0) Batch.Priority = Math.Min(3, Priority);

            SetSuperDocUserProperties(Batch, batchProperties);
            SetSuperDocUserProperties(Batch, unknownProperties);
           
            // Tree layout: Batch, then one outDocument child, then one batchSubset child per
            // imported file. The jobsToSend test below reads Batch.Children[0].Children, which
            // depends on this shape.
            SuperDoc outDocument = Batch.CreateChild();

            SuperDoc batchSubset=null;
            List<string> processedFilters = new List<string>();
            bool anyFileFailed = false;
            foreach (string checFile in files)
            {
                string file = checFile;
                string Ext = Path.GetExtension(file).ToUpper();

                // Signal files and unsupported formats are skipped by their upper-cased extension.
                if (!allowedTypes.Contains(Ext))
                    continue;

                // Files differing only in extension share one entry. With "a.PDF" and "a.TIF",
                // only the first one listed is imported.
                string fileToProcess = Path.GetFileNameWithoutExtension(file);
                
                // Monofilter issue! Check if this filter was already succesfully created!
                if (processedFilters.Contains(fileToProcess))
                    continue;
                processedFilters.Add(fileToProcess);

                int retry = 0;

                try
                {
                    batchSubset = outDocument.CreateChild();

                    var BinMode = (BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.BinModes)Config["Import_PlainFolder_Binarization"];

                    // Any other binarization setting leaves importCtrl.BinMode as it was set for
                    // an earlier file or by default.
                    if (BinMode == BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.BinModes.VBinDirect)
                        importCtrl.BinMode = BRAROZO.X4D.Import.XImportExtension.eXBinMode.X_BIN_DIRECT;
                    if (BinMode == BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.BinModes.Q3)
                        importCtrl.BinMode = BRAROZO.X4D.Import.XImportExtension.eXBinMode.X_BIN_Q3;

                    importCtrl.VariablePDFFormat = (bool)Config.UseVariablePDFFormat.Value;

                    // Get JPG quality
                    switch ((BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.Qualities)Config["Import_PlainFolder_JPGQuality"])
                    {
                        case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.Qualities.Q_100: importCtrl.JPEGQuality = 100; break;
                        case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.Qualities.Q_75: importCtrl.JPEGQuality = 75; break;
                        case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.Qualities.Q_50: importCtrl.JPEGQuality = 50; break;
                        case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.Qualities.Q_25: importCtrl.JPEGQuality = 25; break;
                    }
                       
                    // Import as color image / Look into subcollections!
                    bool importAsColorImage = (bool)Config["Import_PlainFolder_ImportAsColorImage"];
                    // retry runs from 0 to retryOnError, giving retryOnError + 1 attempts. With a
                    // negative value no attempt is made.
                    while (retry <= retryOnError)
                    {
                        try
                        {

                            if(importAsColorImage)
                                importCtrl.ImportPages(file, BRAROZO.X4D.Import.XImportExtension.XFileTypes.FT_IMAGE_COLOR, batchSubset, true);
                            else
                                importCtrl.ImportPages(file, BRAROZO.X4D.Import.XImportExtension.XFileTypes.FT_TIFF_CCITT4, batchSubset, true);
                            // Committed subsets are what later make jobsToSend true.
                            batchSubset.Commit();
                            break;
                        }
                        catch (Exception ex)
                        {
                            string ErrorMsg = ex.Message;
                            retry++;
                            // After the last attempt the file is marked Error, its subset is
                            // removed, and anyFileFailed stops the loop over the remaining files.
                            if (retry > retryOnError)
                            {
                                Logging.LogError("Closing batch " + batchId + "due to error importing file " + file + " with Import channel " + this.ConfigName + ": " + ErrorMsg);
                                SetState(fileToProcess, ESTATE.STATE_Error, ErrorMsg);
                                outDocument.RemoveChild(batchSubset.Index);
                                anyFileFailed = true;
                                break;
                            }
                            else
                            {
                                try
                                {
                                    // A failed attempt may have added some pages. The subset is
                                    // replaced by an empty child so that the retry does not
                                    // duplicate them.
                                    if (batchSubset.Children.Count > 0)
                                    {
                                        outDocument.RemoveChild(batchSubset.Index);
                                        batchSubset = outDocument.CreateChild();
                                    }
                                }
                                catch(Exception exIgnore)
                                {
                                    // Cleanup errors are swallowed so that the retry still
                                    // happens.
                                    string dummy = exIgnore.Message;
                                }
                                Logging.LogWarning("Error importing file " + file + " with Import channel " + this.ConfigName + " Try " + retry + " of " + retryOnError + ": " + ErrorMsg);
                                // Forces collection and finalization twice, so that objects left
                                // by the failed attempt are finalized before the file is opened
                                // again.
                                GC.Collect();
                                GC.WaitForPendingFinalizers();
                                GC.Collect();
                                GC.WaitForPendingFinalizers();

                                // Increasing time to wait on every retry
                                int WaitTimeMs = Math.Min(retry*500,10000);
                                System.Threading.Thread.Sleep(WaitTimeMs);
                                continue;
                            }
                        }
                    }
                    if (anyFileFailed)
                        break;
                    // Only collected files have their state set to Imported here.
                    if(ID.StartsWith("...Collect"))
                        SetState(fileToProcess, ESTATE.STATE_Imported, "");
                }
                catch (Exception ex)
                {
                    // Any error outside the retry loop, such as a bad configuration cast, discards
                    // the whole batch and throws.
                    Batch.Dispose();
                    throw new Exception("Error converting File '" + file + "'to Jalnevo Document! Error: " + ex.Message);
                }
            }

            if (anyFileFailed)
            {
                // After a failure, importing signals among the gathered files are renamed to
                // scanned signals, so their files become visible to GetFirstFileAsBatch again.
                // Files already renamed or deleted are skipped.
                foreach (string checkWaitFile in files)
                {
                    string fileWait = checkWaitFile;
                    string extWait = Path.GetExtension(fileWait);
                    if (extWait.ToLower() != this.SignalExtensions.extImporting)
                        continue;

                    if (!File.Exists(fileWait))
                    {
                        continue;
                    }

                    string getReady = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(fileWait)) + this.SignalExtensions.extScanned;
                    getReady = Path.Combine(Path.GetDirectoryName(fileWait), getReady);
                    File.Move(fileWait, getReady);
                }
            }

            // The ID is read back from the batch so that the log uses the value actually stored.
            string converterBatchId = (Batch.get_UserProperty("BatchId")).ToString();

            // Determine if there were jobs to send
            bool jobsToSend = false;
            // Jobs exist only if outDocument holds at least one committed subset.
            if (Batch.Children.Count>0)
                if(Batch.Children[0].Children.Count>0)
                    jobsToSend=true;

            // If no jobs are present, don't send link to XWC 
            if(!jobsToSend)
                Batch.State=EDocState.e_DocState_Ignore;
            
            // The tree is committed before it is sent, including when it is marked Ignore.
            Batch.CommitTree();

            // -------------------------------
            // Send Batch to WFC / XWC
            // -------------------------------
            bool sentToWFC = true;
            // The same queue is used either way; only the numeric argument differs between a batch
            // with jobs and an empty one.
            if (jobsToSend)
                sentToWFC = Scheduler.SendJob("QWFC", Batch, 100);
            else
                sentToWFC = Scheduler.SendJob("QWFC", Batch, 102);

            if (sentToWFC)
                Logging.SendLogMessage("Batch: '" + converterBatchId + "' succesfully committed to WOM", ImportLogCategory, "ImportBatch");
            else
            {
                // At this point the batch is already committed, but no job refers to it.
                throw new Exception("Batch '" + converterBatchId + "' created but unable to send to WFC! Leaving Batch without Job!");
            }

            // In file-system mode the batch object is left undisposed.
            if (!Connection.useFileSystem)
                Batch.Dispose();

            if (importCtrl != null)
            {
                importCtrl.Dispose();
                importCtrl = null;
            }

            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            GC.WaitForPendingFinalizers();
            
            // One failed file does not change the result when earlier files produced jobs: the
            // result is still DONE_OK.
            if(jobsToSend)
                return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_DONE_OK;
            else
            {
                if (anyFileFailed)
                    return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_DONE_ERROR;
                else
                    return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_NO_MORE_BATCHES;
            }
        }

        /// <summary>
        /// Unlike ImportBatch, this always requires a client ID of 1 or more and throws when the
        /// folder is missing.
        /// </summary>
        public override EIMPORTSCRIPTRESULT DeleteBatch(string ID)
        {
            string ImportPath = ImportDataPath;

            if (!Directory.Exists(ImportPath))
                throw new Exception("Batchdirectory not found: " + ImportPath + " Cancel import of batch '" + ID + "' !");

            int ClientId = Config.ClientId;
            if (ClientId < 1)
                throw new Exception("No Client specified for batch '" + ID + "'!");

            List<string> Batches = new List<string>();
            // The exact ID "...Collect..." selects every base name that has a ".imported" file.
            // Any other ID is taken as a single base name.
            if (ID == "...Collect...")
            {
                foreach (string checkFile in Directory.GetFiles(ImportPath, "*.imported"))
                {
                    string file = checkFile;
                    Batches.Add(Path.GetFileNameWithoutExtension(file));
                }
            }
            else
                Batches.Add(ID);

            foreach (string checkBatch in Batches)
            {
                string Batch = checkBatch;

                // Deletes the data files together with all signal files sharing the base name.
                foreach (string checkFile in Directory.GetFiles(ImportPath, Batch + ".*"))
                {
                    string file = checkFile;
                    File.Delete(file);
                }
            }

            return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_DONE_OK;
        }

        /// <summary>
        /// Returns upper-cased extensions with a leading dot, matching the ToUpper comparisons used
        /// by callers. ALL gives eight extensions. JPG does not include ".JPEG" and TIF does not
        /// include ".TIFF". Any other setting gives an empty list, so no file is imported or
        /// listed.
        /// </summary>
        private List<string> GetImportedFileTypes()
        {
            List<string> types = new List<string>();
            switch ((BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes)Config["Import_PlainFolder_ImageTypes"])
            {
                // All Types
                case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes.ALL:
                    types.Add(".PDF");
                    types.Add(".BMP");
                    types.Add(".GIF");
                    types.Add(".JPG");
                    types.Add(".JPEG");
                    types.Add(".PNG");
                    types.Add(".TIF");
                    types.Add(".TIFF");
                    break;
                // BMP
                case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes.BMP:
                    types.Add(".BMP");
                    break;
                // GIF
                case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes.GIF:
                    types.Add(".GIF");
                    break;
                // JPG
                case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes.JPG:
                    types.Add(".JPG");
                    break;
                // PDF
                case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes.PDF:
                    types.Add(".PDF");
                    break;
                // PNG
                case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes.PNG:
                    types.Add(".PNG");
                    break;
                // TIFF
                case BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig.ImageTypes.TIF:
                    types.Add(".TIF");
                    break;
            }
            return types;
        }

        /// <summary>
        /// Returns null for an empty or missing folder, so callers can test once.
        /// </summary>
        private String GetImportPath()
        {
            string ImportPath = ImportDataPath;
            if (ImportPath == null) return null;
            if (ImportPath.Length == 0) return null;
            if (!Directory.Exists(ImportPath)) return null;
            return ImportPath;
        }

        /// <summary>
        /// Collects the upper-cased signal extensions along with the fixed ".READY" and ".DELETE"
        /// extensions.
        /// </summary>
        private List<string> SignalList()
        {
            SignalStateExtensions ssx = SignalExtensions;
            // all possible extensions (ready and states, for channels with state mime type)
            List<string> signals = new List<string>() { ssx.extScanned.ToUpper(), ".READY", ".DELETE", 
                ssx.extImporting.ToUpper(),  ssx.extImported.ToUpper(), ssx.extImportError.ToUpper() };
            return signals;
        }
        /// <summary>
        /// Get the first filter from the given folder and gets from the full name the
        /// last component as batch id (a signal must exists to accept a filter)
        /// </summary>
        /// <returns>null if nothing found</returns>
        public override String GetFirstBatch()
        {
            var folderConfig=(BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig)Config;

            // A limit below 1 turns the channel off: nothing is scanned.
            int maxFilesPerBatch=(int)folderConfig.MaxFilesPerBatch.Value;

            if(maxFilesPerBatch<1)
                return null;

            return GetFirstFileAsBatch();
        }

        /// <summary>
        /// Returns null when nothing is ready. It returns "" right after creating a new scanned
        /// signal, so only one signal is created per call. It returns "&lt;config Id&gt;" +
        /// ValueSeparator + base name for a single file, or "&lt;config Id&gt;|...Collect..." when
        /// several files were found.
        /// </summary>
        public string GetFirstFileAsBatch()
        {
            string ImportPath = GetImportPath();

            // Get current batch in import directory
            if (ImportPath == null)
                return null;

            DirectoryInfo di = new DirectoryInfo(ImportPath);

            List<string> allowedtypes = GetImportedFileTypes();
            List<string> validFiles = new List<string>();
            List<string> signalList = SignalList();

            // Retrieve all filters without state signals
            foreach (FileInfo fi in di.GetFiles().OrderBy(FI => FI.LastAccessTime))
            {
                string ext= fi.Extension.ToUpper();

                bool extValid = false;
                // Entries prefixed with "N" or "X" are also accepted; the list from
                // GetImportedFileTypes contains none of these.
                if(allowedtypes.Contains(ext) || allowedtypes.Contains("N"+ext) || allowedtypes.Contains("X"+ext))
                    extValid=true;

                if (!extValid)
                    continue;

                // no ready signal files
                if (ext == ".READY") continue;

                string getCurrThisClient = Path.GetFileNameWithoutExtension(fi.Name);
                bool anySignals = true;

                // Sibling files decide eligibility. A scanned signal makes the file valid. An
                // importing, imported, error, ".DELETE" or ".READY" sibling excludes it, even if
                // the file had just been added as valid.
                foreach (FileInfo docFile in di.GetFiles(getCurrThisClient + ".*"))
                {
                    string docExt = docFile.Extension.ToUpper();
                    if (allowedtypes.Contains(docExt))
                        continue;
                    if (docExt == this.SignalExtensions.extScanned.ToUpper())
                        if (!validFiles.Contains(getCurrThisClient))
                            validFiles.Add(getCurrThisClient);


                    if (docExt == SignalExtensions.extImporting.ToUpper() || docExt == SignalExtensions.extImportError.ToUpper() ||
                        docExt == SignalExtensions.extImported.ToUpper()  || docExt == ".DELETE" ||
                        docExt == ".READY")
                    {
                        anySignals = false;
                        break;
                    }
                }
                if (!anySignals)
                    continue;

                try
                {
                    string getWait = Path.Combine(ImportPath, getCurrThisClient + this.SignalExtensions.extScanned);
                    
                    if (!File.Exists(getWait))
                    {
                        // The signal is only created after the file has not been accessed for
                        // SignalCreationWaitTime seconds.
                        if (DateTime.Now.Subtract(fi.LastAccessTime).TotalSeconds > SignalCreationWaitTime) // wait to ensure completly eported filter
                        {
                            File.WriteAllText(getWait, "");
                            return "";
                        }                        
                    }
                    else
                        if (!validFiles.Contains(getCurrThisClient))
                            validFiles.Add(getCurrThisClient);
                }
                catch (Exception ex)
                {
                    Logging.ImportError("Unable to create signal file for batch directory: '" + getCurrThisClient + "' - Reason '" + ex.Message + "'!");
                }

                // database will try to sent the import-command as long as there are batches available, this avoids repeating it without pauses.
                if ((int)((BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig)Config).MaxFilesPerBatch.Value == 1 && validFiles.Count > 0)
                {
                    break;
                }

            }

            double minutesToWait = (int)((BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig)Config).MinutesToWait.Value;
            // This is taken before the age filter below. If three files are found and two are then
            // filtered out, the result is still a collect ID.
            bool hasCollectedFiles = validFiles.Count>1;

            // Below the batch limit, a file stays only if its scanned signal exists and is at
            // least MinutesToWait old. With MinutesToWait 5, a signal created 3 minutes ago drops
            // the file for this call. A full batch skips this wait.
            if (validFiles.Count < (int)((BRAROZO.X4D.Import.Configuration.Configurations.PlainFolderConfig)Config).MaxFilesPerBatch.Value)
            {
                for (int i = validFiles.Count-1; i >= 0; i--)
                {
                    string removeFile = Path.Combine(ImportPath, validFiles[i] + this.SignalExtensions.extScanned);

                    if (!File.Exists(removeFile))
                    {
                        validFiles.RemoveAt(i);
                        continue;
                    }
                    
                    DateTime fileAge = File.GetCreationTime(removeFile);
                    double minutesCurrentlyCollected = DateTime.Now.Subtract(fileAge).TotalMinutes;

					if (minutesCurrentlyCollected < minutesToWait)
                    {
                        validFiles.RemoveAt(i);
                        continue;
                    }
                }
            }

            if (validFiles.Count == 0)
                return null;
            if (hasCollectedFiles)
                return Config.Id.ToString() + "|...Collect...";
            if (validFiles.Count == 1)
                return Config.Id.ToString() + ValueSeparator + validFiles[0];
            return Config.Id.ToString() + "|...Collect...";
        }

        /// <summary>
        /// Builds the list locally and copies it into the caller's list only at the end. A missing
        /// folder gives DONE_ERROR and adds nothing.
        /// </summary>
        public override EIMPORTSCRIPTRESULT AddBatchesToList(BatchList BatchList)
        {
            // Get current batch in import directory
            String ImportPath = GetImportPath();

            if (ImportPath == null)
                return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_DONE_ERROR;

            DirectoryInfo di = new DirectoryInfo(ImportPath);

            List<string> allowedtypes = GetImportedFileTypes();
            List<string> signalList = SignalList();
            BatchList BL = new BatchList();

            // Maps a data file name to the index of its item in BL.
            Dictionary<string, int> processedFilters = new Dictionary<string, int>();
            foreach (FileInfo fi in di.GetFiles())
            {
                string ext = fi.Extension.ToUpper();

                // no signals
                if (!allowedtypes.Contains(ext))
                    continue;

                string filterBaseName = Path.GetFileNameWithoutExtension(fi.Name);
                // Monofilter issue! Only add every filter once even if more than 1 filter exists for monofilter clients
                if (processedFilters.Keys.Any(k => Path.GetFileNameWithoutExtension(k) == filterBaseName))
                    continue;
                processedFilters.Add(fi.Name, processedFilters.Count);

                BL.AddNewItem(filterBaseName, ChannelName + ":" + filterBaseName, ESTATE.STATE_New);
            }

            foreach (string keyFilterIDWithClient in processedFilters.Keys)
            {
                FileInfo fi = new FileInfo(Path.Combine(ImportPath, keyFilterIDWithClient));

                string ident = BL[processedFilters[keyFilterIDWithClient]].Id;

                // The first sibling that is not a data file decides the state. An unknown
                // extension leaves the item New, and the loop ends after that sibling either way.
                foreach (FileInfo this_client in di.GetFiles(ident + ".*"))
                {
                    string extClient = this_client.Extension.ToUpper();
                    if (allowedtypes.Contains(extClient))
                        continue;

                    ESTATE state = ESTATE.STATE_New;

                    if (extClient == SignalExtensions.extScanned.ToUpper()) state = ESTATE.STATE_Scanned;
                    else if (extClient == SignalExtensions.extImporting.ToUpper()) state = ESTATE.STATE_Importing;
                    else if (extClient == SignalExtensions.extImported.ToUpper()) state = ESTATE.STATE_Imported;
                    else if (extClient == SignalExtensions.extImportError.ToUpper()) state = ESTATE.STATE_Error;

                    BL[processedFilters[keyFilterIDWithClient]].State = state;
                    break;
                }

                string compid;
                // The item ID becomes the config Id joined to the base name by ValueSeparator,
                // which is the same form GetFirstFileAsBatch returns for a single file.
                compid = Config.Id.ToString() + ValueSeparator + ident;

                // BatchId to send is Converter id for the given client + filterid
                BL[processedFilters[keyFilterIDWithClient]].Id = compid;

                // is there a waiting state file? Otherwise create
                if (BL[processedFilters[keyFilterIDWithClient]].State == ESTATE.STATE_New)
                {
                    try
                    {
                        String getWait = Path.Combine(ImportPath, ident + this.SignalExtensions.extScanned);
                        if (!File.Exists(getWait))
                            if (DateTime.Now.Subtract(fi.LastAccessTime).TotalSeconds > SignalCreationWaitTime) // wait to ensure completly eported filter
                            {
                                File.WriteAllText(getWait, "");
                            }
                    }
                    catch (Exception ex)
                    {
                        Logging.ImportError("Unable to create signal file for batch directory: '" + ident + "' - Reason '" + ex.Message + "'!");
                    }
                }

            }

            foreach (BatchListItem BLI in BL)
            {
                BatchList.AddNewItem(BLI.Id, BLI.DisplayName, BLI.State);
            }
            return EIMPORTSCRIPTRESULT.EIMPORTSCRIPTRESULT_DONE_OK;
        }
    }

}
