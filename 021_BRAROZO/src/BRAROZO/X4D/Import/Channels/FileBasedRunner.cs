using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

using Zendelor.DCore.Interop;

using Zendelor.Import.Interop;

using BRAROZO.X4D.Import.Configuration.Configurations;
using BRAROZO.X4D.Import.Common;



namespace BRAROZO.X4D.Import.Channels {
  /// <summary>
  /// Base for channels whose batches live as files on disk; a batch's state is the extension of its
  /// signal file, and SetState moves or recreates that file to change state.
  /// </summary>
  public abstract class  FileBasedRunner : AbstractRunner {

    /// <summary>
    /// Concrete runners supply the data folder, signal folder and extension set; the three are
    /// combined with the two switches below to locate signal files.
    /// </summary>
    public abstract string ImportDataPath { get;}
    public abstract string ImportSignalPath { get;}
    public abstract SignalStateExtensions SignalExtensions { get;}


    public FileBasedRunner(Scheduler importApp, BasicConfiguration config) : base(importApp, config) {
    }


    /// <summary>
    /// Together with UseSubFolders this picks where signal files sit: the signal folder, the data
    /// folder, or a per-batch subfolder of the data folder.
    /// </summary>
    public virtual bool SignalInBatchFolder { get { return false; } }
    public virtual bool UseSubFolders { get { return true; } }

    /// <summary>
    /// Repairs a batch that carries more than one signal file by deleting them all and writing a
    /// single Scanned marker in their place. Files must be full paths, and Files[0] must be
    /// non-empty when two or more still exist.
    /// </summary>
    public void ErrorState(string BatchId, List<string> Files) {
      string FilePath = "";
      if (SignalInBatchFolder)
        if (UseSubFolders)
          FilePath = Path.Combine(ImportDataPath, BatchId);
        else
          FilePath = ImportDataPath;
      else
        FilePath = ImportSignalPath;

      // Waits before counting so a writer that is still renaming a marker has time to finish.
      Thread.Sleep(1000);
      int DeleteCount = 0;

      foreach (string File in Files) {
        string FileName = File;
        if (System.IO.File.Exists(FileName))
          DeleteCount++;
      }

      // With fewer than two markers still present there is nothing to repair, so the call returns
      // without touching anything.
      if (DeleteCount < 2)
        return;

      // A longer pause before deleting gives the process holding the batch time to finish and
      // release its files.
      Thread.Sleep(10000);

      foreach (string File in Files) {
        string FileName = File;
        // Delete failures are swallowed; the recount below decides whether the repair worked.
        try {
          System.IO.File.Delete(FileName);
        }
        catch {
        }
      }

      DeleteCount = 0;
      foreach (string File in Files) {
        string FileName = File;
        if (System.IO.File.Exists(FileName))
          DeleteCount++;
      }

      // The marker names are built from the first file's base name, so every file in Files must
      // belong to the same batch.
      string ErrorFile = Path.Combine(FilePath, Path.GetFileNameWithoutExtension(Files[0]) + "." + SignalStateExtension.ImportError);
      string ScannedFile = Path.Combine(FilePath, Path.GetFileNameWithoutExtension(Files[0]) + "." + SignalStateExtension.Scanned);
      // A Scanned file is recreated only when every old marker is gone. CreateNew throws if a
      // Scanned file already exists in FilePath.
      if (DeleteCount == 0) {
        FileStream fs = System.IO.File.Open(ScannedFile, FileMode.CreateNew, FileAccess.Write);
        fs.Close();
        Logging.ImportError("Import created new signal file to replace multiple signal files: " + ScannedFile);
      }
      else
        Logging.ImportError("Cannot correct multiple signal files to " + ScannedFile);
    }


    /// <summary>
    /// Returns an empty string when the file can be opened exclusively for read/write, and
    /// otherwise the open error text. This lets the caller skip a marker that another process still
    /// holds.
    /// </summary>
    private string BadSignalFileStatus(string FileName) {
      FileInfo f = new FileInfo(FileName);
      FileStream s = null;
      try {
        s = f.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None);
      }
      catch (IOException e) {
        return e.Message;
      }
      catch (UnauthorizedAccessException ex) {
        return ex.Message;
      }
      finally {
        if (s != null) s.Close();
      }
      return "";
    }


    /// <summary>
    /// Set signal state in corresponding file for import channels using file system.
    /// </summary>
    /// <param name="batchID">
    /// Id Of the batch for whom state is to be set. That batch must have a corresponding 'batchID.*' signalfile. The latter contains
    /// the current state.
    ///
    /// If special id '...Collect...' is passed then all available signal files are collected for further processing.
    /// </param>
    /// <param name="eState">
    /// New state, i.e. extension for signal-file.
    ///
    /// eState == 2: new state is ESTATE.eImporting
    /// eState == 3: new state is ESTATE.eImported
    /// eState == 4: new state is ESTATE.eError
    ///
    /// Values : ESTATE.eScanned, ESTATE.eImporting, ESTATE.eImported, ESTATE.eError
    /// </param>
    /// <returns>Returns the state that was finally set or 0 if no or a faulty signal file was found (in this case a message has been written to Log.txt).</returns>
    public override ESTATE SetState(string batchID, ESTATE eState, string ErrorMessage = "") {
      string[] batchSignalFileList;
      string BatchSignalFile = "";
      int iFoundCount = 0;

      string FilePath = "";
      if (SignalInBatchFolder)
        if (UseSubFolders)
          FilePath = Path.Combine(ImportDataPath, batchID);
        else
          FilePath = ImportDataPath;
      else
        FilePath = ImportSignalPath;

      List<string> DuplicateSignalFiles = new List<string>();

      // "...Collect..." gathers the signal files of every batch the queue lists as Scanned, and
      // marks them with a per-config READY extension rather than Importing.
      if (batchID == "...Collect...") {
        if (eState != ESTATE.eImporting) //This is only used by script when starting new import!
          return ESTATE.eNone;
        //Scheduled import on ftp server seems to have a bug activating all available jobs on one config
        //no matter if the batch belongs to this configuration!
        BatchList mQueue = new BatchList();
        // The list is filled, cleared and filled again, so only the second pass's contents are
        // used.
        AddBatchesToList(mQueue);
        mQueue.Clear();
        AddBatchesToList(mQueue);
        foreach (BatchListItem mListItem in mQueue) {
          if (mListItem.State != ESTATE.eScanned) continue;
          // Queue ids have the form "configId|batchName" (see BatchIdForImport); sParts[1] is the
          // file base name. An id without '|' throws here.
          string[] sParts = mListItem.Id.Split('|');
          string[] batchFiles = Directory.GetFiles(FilePath, sParts[1] + ".*");
          foreach (string inputFile in batchFiles) {
            string fileName = inputFile;
            string mExt = Path.GetExtension(fileName);
            // This comparison is case-sensitive, unlike the one in the single-batch branch below.
            if (mExt != SignalExtensions.extImportError && mExt != ".READY"
                && mExt != SignalExtensions.extScanned && mExt != SignalExtensions.extImporting && mExt != SignalExtensions.extImported) continue;
            DuplicateSignalFiles.Add(fileName);
          }
        }
        batchSignalFileList = DuplicateSignalFiles.ToArray();
        DuplicateSignalFiles.Clear();
      }
      else {
        //Get all supported BatchSignalFiles for this channel:
        string[] batchFiles = Directory.GetFiles(FilePath, batchID + ".*");
        List<string> batchFilesList = new List<string>();
        foreach (string inputFile in batchFiles) {
          string fileName = inputFile;
          // Extensions are compared in upper case, so "B1.SCANNED" and "B1.scanned" both count as
          // signal files.
          string mExt = (Path.GetExtension(fileName)).ToUpper();
          if (mExt != SignalExtensions.extImportError.ToUpper() && mExt != ".READY"
              && mExt != SignalExtensions.extScanned.ToUpper() && mExt != SignalExtensions.extImporting.ToUpper()
              && mExt != SignalExtensions.extImported.ToUpper()) continue;
          batchFilesList.Add(fileName);
        }
        batchSignalFileList = batchFilesList.ToArray();
      }

      // With no marker, eNone is returned without changing anything on disk.
      if (batchSignalFileList.Length == 0) {
        Logging.ImportError("No signal file for batch with id: '" + batchID + "' found (Config: '" + ConfigName + "').");
        return ESTATE.eNone;
      }

      List<string> AllFilePaths = new List<string>();
      List<string> DupFileNames = new List<string>();
      HashSet<string> ExtensionList = new HashSet<string>();

      // Repeated paths are counted as duplicates here. Any duplicate sends the batch through
      // ErrorState, and no state change happens.
      foreach (string batchSignalFile in batchSignalFileList) {
        // ExtensionList keeps lower-case extensions, so the lookups below match only if the
        // SignalExtensions values are lower case.
        string ext = Path.GetExtension(batchSignalFile).ToLower();
        ExtensionList.Add(ext);
        if (ext == SignalExtensions.extImportError ||
          ext == SignalExtensions.extScanned ||
          ext == SignalExtensions.extImporting ||
          ext == SignalExtensions.extImported) {
          if (DupFileNames.Contains(batchSignalFile)) {
            iFoundCount++;
            DuplicateSignalFiles.Add(batchSignalFile);
            BatchSignalFile = batchSignalFile;
          }
          else
            DupFileNames.Add(batchSignalFile);
        }
      }
      if (DuplicateSignalFiles.Count > 0) {
        Program.Remote.SendLogMessage("Batch in use. Import of" + batchID + " skipped!");
        ErrorState(batchID, DuplicateSignalFiles);
        return ESTATE.eNone;
      }

      List<string> BatchIDs = new List<string>();
      string extOutputFile = SignalExtensions.extImporting;

      // Collect mode writes "<batch>.<configId>.READY" for each collected file, so the READY
      // marker carries the config that claimed it.
      if (batchID == "...Collect...") {
        extOutputFile = "." + Config.Id.ToString() + ".READY";
        foreach (string SignalFile in batchSignalFileList) {
          string FileName = Path.GetFileNameWithoutExtension(Path.GetFileName(SignalFile));
          BatchIDs.Add(FileName);
        }
      }
      else
        BatchIDs.Add(batchID);

      try {
        int iOk = 0;
        bool bOne = false;

        // For a single batch going to Error, the source marker is chosen by state priority:
        // Scanned first, then Importing. If neither is present, ext stays empty, EndsWith("")
        // matches, and the first file is taken.
        if (BatchIDs.Count == 1)
          if (eState == ESTATE.eError) {
            bOne = true;
            string ext = "";

            if (ExtensionList.Contains(SignalExtensions.extScanned))
              ext = SignalExtensions.extScanned;
            else if (ExtensionList.Contains(SignalExtensions.extImporting))
              ext = SignalExtensions.extImporting;

            foreach (string batchSignalFile in batchSignalFileList) {
              if (batchSignalFile.EndsWith(ext)) {
                BatchSignalFile = batchSignalFile;
                break;
              }
            }
          }

        foreach (string tBatchID in BatchIDs) {
          if (!bOne) {
            foreach (string batchSignalFile in batchSignalFileList) {
              // Otherwise the source is the first file whose path contains "<separator><id>.", with the
              // match ignoring case.
              if (batchSignalFile.ToLower().Contains(Path.DirectorySeparatorChar + tBatchID.ToLower() + ".")) {
                BatchSignalFile = batchSignalFile;
                break;
              }
            }
          }
          string BatchPath = "";
          // batchID is overwritten per loop pass, so the notify step and the error texts after the
          // loop refer to the last batch handled.
          batchID = tBatchID;
          switch (eState) {
            case ESTATE.eImported:
              BatchPath = Path.Combine(FilePath, batchID + SignalExtensions.extImported);
              break;
            case ESTATE.eImporting:
              BatchPath = Path.Combine(FilePath, batchID + extOutputFile);
              break;
            case ESTATE.eError:
              BatchPath = Path.Combine(FilePath, batchID + SignalExtensions.extImportError);
              break;
            case ESTATE.eScanned:
              BatchPath = Path.Combine(FilePath, batchID + SignalExtensions.extScanned);
              break;
          }

          // A marker that is locked or access-denied is skipped, not failed; other batches in the
          // same call still proceed.
          string FileStatus = BadSignalFileStatus(BatchSignalFile);
          if (!string.IsNullOrEmpty(FileStatus)) {
            Program.Remote.SendLogMessage(FileStatus + " -> file skipped!");
            Logging.LogWarning(FileStatus + " -> file skipped!");
            continue;
          }
          switch (eState) {
            case ESTATE.eStart: {
                break;
              }
            case ESTATE.eError: {
                System.IO.File.Delete(BatchSignalFile);
                System.IO.File.WriteAllText(BatchPath, ErrorMessage);
                iOk++;
                break;
              }
            case ESTATE.eScanned: {
                System.IO.File.Move(BatchSignalFile, BatchPath);
                System.IO.File.SetLastWriteTime(BatchPath, DateTime.Now);
                iOk++;
                break;
              }
            case ESTATE.eImported: {
                System.IO.File.Move(BatchSignalFile, BatchPath);
                System.IO.File.SetLastWriteTime(BatchPath, DateTime.Now);
                iOk++;
                break;
              }
            // CreateNew on the target acts as a claim: if two importers race, the second fails
            // here and the catch reports "Batch in use". The source creation time is carried over,
            // so the batch keeps its scan age.
            case ESTATE.eImporting: {

                // An existing Importing or READY marker means another run owns the batch.
                if (System.IO.File.Exists(BatchPath)) {
                  Program.Remote.SendLogMessage("Batch in use. Import of" + batchID + " skipped!");
                  return ESTATE.eNone;
                }
                FileStream lStream = System.IO.File.Open(BatchPath, FileMode.CreateNew, FileAccess.Write, FileShare.None);
                System.Windows.Forms.Application.DoEvents();
                DateTime dtFile = System.IO.File.GetCreationTime(BatchSignalFile);
                System.Windows.Forms.Application.DoEvents();
                System.IO.File.Delete(BatchSignalFile);
                System.Windows.Forms.Application.DoEvents();
                lStream.Close();
                System.IO.File.SetCreationTime(BatchPath, dtFile); // /V to save original Creation Time
                System.IO.File.SetLastWriteTime(BatchPath, DateTime.Now);
                iOk++;
                break;
              }
            default:
              throw new Exception("Unknown state '" + eState + "' for batch '" + batchID + "'. Unable to create corresponding signal file!");
          }
        }
        // iOk stays 0 only when every marker was skipped; then eNone is returned and the script
        // state is not notified.
        if (iOk == 0)
          return ESTATE.eNone;
        Connection.ScriptImportTools.Signal.State = (int)eState;
        Connection.ScriptImportTools.Signal.SetValue(batchID, eState, ConfigId);
        return eState;
      }
      catch (Exception e) {
        // Any failure while claiming a batch for import is treated as a concurrent claim, and
        // eNone is returned instead of an exception.
        if (eState == ESTATE.eImporting) {
          Program.Remote.SendLogMessage("Batch in use. Import of" + batchID + " skipped!");
          return ESTATE.eNone;
        }
        throw new Exception("Error setting signal file state '" + eState + "' for batch '" + batchID + "'. Unable to create signal file! Error: " + e.Message);
      }
    }




    /// <summary>
    /// Remove Processed Batches
    /// Processed batches are signal files with extension eIMPORTED.
    /// Data files for signal files
    /// that are older than DeletionSchedule days are deleted. In other words, by calling 
    /// this function, you can garbage collect processed input. Processed batches
    /// are input-directory-aware so that this function can be used when your input data
    /// is distributed into several subdiretories.
    /// </summary>
    /// <param name="maxBatchesToRemove">
    /// If maxBatchesToRemove is positive, the clean-up completes after deleting 'maxBatchesToRemove' batches.
    /// If maxBatchesToRemove is negative, batches marked for deletion are removed, regardless of their 
    /// age given by DeletionSchedule.
    /// </param>
    /// <returns>Returns the number of batches deleted, not the number of files!</returns>
    public override int CleanUpBatches(int maxBatchesToRemove) {
      // Only runners of the currently connected map clean up; the others report 0 deletions.
      if (MapId != Connection.MapId) return 0;

      string[] filesToRemove;
      short numRemoveSignalTot = 0;
      // The key encodes the layout: bit 0 set = signal in the batch folder, bit 1 set =
      // subfolders. So 0 = separate signal folder, 1 = flat data folder, 2 = signal folder plus
      // batch subfolders, 3 = signals inside the subfolders.
      int SignalInBatchFolderKey = 0;
      if (SignalInBatchFolder) SignalInBatchFolderKey++;
      if (UseSubFolders) SignalInBatchFolderKey += 2;

      string ext = SignalExtensions.extImported;
      int days = DeletionSchedule;
      // A negative max means "delete .delete-marked batches now": with days = -1, any file age
      // passes the Days > days test. The count test then stops after the first deletion, because 1
      // < negative is false.
      if (maxBatchesToRemove < 0) { // delete marked batches, regardless of their age
        ext = ".delete";
        days = -1;
      }
      string BatchID, TempDataPath, TempSignalFile, dirPath2, dirPath, importFile, filePath;
      switch (SignalInBatchFolderKey) {
        case 0: { //All signal files are in the same directory
            filesToRemove = Directory.GetFiles(ImportSignalPath, "*" + ext);
            if (filesToRemove.Length > 0)
              foreach (string signalFile in filesToRemove)
                if (DateTime.Now.Subtract(File.GetLastWriteTime(signalFile)).Days > days) {
                  try {
                    foreach (string dataFile in Directory.GetFiles(ImportDataPath, Path.GetFileNameWithoutExtension(signalFile) + ".*"))
                      File.Delete(dataFile);
                    File.Delete(signalFile);
                    numRemoveSignalTot++;
                    if (!(numRemoveSignalTot < maxBatchesToRemove))
                      break;
                  }
                  catch (Exception e) {
                    // A failed delete is recorded nowhere and not counted; the loop moves on to
                    // the next signal file.
                    BatchID = e.Message;
                  }
                }
            break;
          }

        case 1: { // adapted for 'many-batches-per-file' conditions
            // Layout 1 ignores marked-batch deletion entirely.
            if (maxBatchesToRemove < 0)
              break;
            string[] dirPaths = new string[] { ImportDataPath };
            for (int pp = 0; pp < dirPaths.Length; pp++) {
              dirPath = dirPaths[pp];
              // The scan runs over the data folder itself, and here the limit is checked before
              // each file rather than after.
              filesToRemove = Directory.GetFiles(ImportDataPath, "*" + SignalExtensions.dataFileExt);
              for (int ppp = 0; ppp < filesToRemove.Length; ppp++) {
                importFile = filesToRemove[ppp];
                if (numRemoveSignalTot >= maxBatchesToRemove)
                  break;
                string[] signalFiles = Directory.GetFiles(ImportDataPath, Path.GetFileNameWithoutExtension(importFile) + ".*");
                for (int p3 = 0; p3 < signalFiles.Length; p3++) {
                  filePath = signalFiles[p3];
                  ext = Path.GetExtension(Path.Combine(ImportDataPath, filePath));
                  if (ext != SignalExtensions.extImported)
                    continue;
                  if (DateTime.Now.Subtract(File.GetLastWriteTime(filePath)).Days > DeletionSchedule) {
                    try {
                      foreach (string dataFile in Directory.GetFiles(ImportDataPath, Path.GetFileNameWithoutExtension(importFile) + ".*"))
                        File.Delete(dataFile);
                      numRemoveSignalTot++;
                    }
                    catch (Exception e) {
                      BatchID = e.Message;
                      continue;
                    }
                    continue;
                  }
                }
              }
            }
            break;
          }

        case 2: { //Signal files in the signal folder, data files in batch subfolders
            TempDataPath = ImportSignalPath;
            TempSignalFile = ImportDataPath;
            filesToRemove = Directory.GetFiles(TempDataPath, "*" + ext);
            foreach (string signalFile in filesToRemove) {
              if (DateTime.Now.Subtract(File.GetLastWriteTime(signalFile)).Days <= days)
                continue;
              BatchID = Path.GetFileNameWithoutExtension(signalFile);
              // Only batches that DeleteBatch reports as SCR_OK count toward the limit.
              if (DeleteBatch(BatchID) == EIMPORTSCRIPTRESULT.SCR_OK)
                numRemoveSignalTot++;

              if (!(numRemoveSignalTot < maxBatchesToRemove))
                break;
            }
            break;
          }

        case 3: { //Signal files are in the batch subfolders
            string[] dirs = Directory.GetDirectories(ImportDataPath);
            for (int pp = 0; pp < dirs.Length; pp++) {
              dirPath2 = dirs[pp];
              // In layout 3 the subfolder name is the batch id, and the whole subfolder is removed
              // with its signal file.
              BatchID = Path.GetFileNameWithoutExtension(dirPath2);
              TempDataPath = Path.Combine(ImportDataPath, dirPath2);
              filesToRemove = Directory.GetFiles(TempDataPath, BatchID + ".*");
              for (int p3 = 0; p3 < filesToRemove.Length; p3++) {
                filePath = filesToRemove[p3];
                string fileExt = Path.GetExtension(Path.Combine(TempDataPath, filePath));
                if (fileExt != ext)
                  continue;
                if (DateTime.Now.Subtract(File.GetLastWriteTime(filePath)).Days <= days)
                  continue;
                if (System.IO.Directory.Exists(dirPath2)) System.IO.Directory.Delete(dirPath2, true);
                numRemoveSignalTot++;
                if (!(numRemoveSignalTot < maxBatchesToRemove))
                  break;
              }
            }
            break;
          }
      }
      return numRemoveSignalTot;
    }


    /// <summary>
    /// Builds the queue id "configId&lt;separator&gt;baseName"; the Collect branch of SetState
    /// splits on '|' at index 1 to recover baseName.
    /// </summary>
    protected string BatchIdForImport(string batchId) {
      return ConfigId + AbstractRunner.ValueSeparator + Path.GetFileNameWithoutExtension(batchId);
    }
  }
}
