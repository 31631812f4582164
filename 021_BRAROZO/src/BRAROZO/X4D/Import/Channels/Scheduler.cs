namespace BRAROZO.X4D.Import.Channels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Threading;
    using System.Windows.Forms;
    using Zendelor.DCore.Interop;
    using Zendelor.Import.Interop;
    using BRAROZO.X4D.Import.Configuration;
    using BRAROZO.X4D.Import.Configuration.Configurations;
    using BRAROZO.X4D.Import.Common;
    using BRAROZO.X4D.Import.XImportExtension;
    using System.IO;

    /// <summary>
    /// Coordinator for import channels
    /// </summary>    
    public class Scheduler
    {
        #region constant

        private const string VERSION_DESCRIPTION = "BRAROZOXtraxt Import Channels";
        //[Version] - Current version for scheduler; should be updated once every release
        private const string VERSION = "1.60";
        private const string CNAME = "Scheduler";

        #endregion

        #region com wrapper functions

        #region XClient

        internal static bool SwitchClient(int ClientId)
        {
            return true; //not needed anymore 
        }


        internal static int GetClientIdByName(string Name)
        {
            return Globals.mController.Config.GetClientIdByName(Name);
        }
        internal static string GetClientNameById(int Id)
        {
            if (!ClientIsEnabled(Id)) return null;
            return Globals.mController.Config.GetClientNameById(Id);
        }
        #endregion

        #region controller

        /// <summary> - Send Job to controller
        /// </summary>
        /// <returns> true if successful </returns>		
        internal static bool SendJob(string Queue, SuperDoc Super, int Command)
        {
            // A sent batch is no longer the script tools' current batch, so a later error cannot send it to QTrash too.
            if (!Globals.mController.SendJob(Queue, Super, Command)) return false;
            Connection.ScriptImportTools.Dispose();
            return true;
        }


        /// <summary>
        /// used to test if a doc property exists in Receiver!
        /// @return true if the doc property exists else false
        /// </summary>
        /// <param name="Level"></param>
        /// <param name="Name"></param>
        /// <returns></returns> 
		internal static bool DocPropertyExists(int Level, string Name)
        {
            return Globals.mController.Config.DocPropertyExists(Level, Name);
        }

        internal static XFileImporter CreateImportExtension()
        {
            XFileImporter xindex = new XFileImporter();
            xindex.Initialize(Globals.mController);
            return xindex;
        }

        #endregion

        #endregion

        #region Variable definitions

        private DateTime g_LastCleanupDate;
        private bool g_CleanupNotFinished;

        //[Generic]
        private string cfg_DefaultClientName = "";
        //[Automatic Batch Cleanup]
        private short cfg_CleanUpStartAt = 1; //Time to start first batch cleanup; 1 = 1am, 24 = 11.59 pm 
        private short cfg_CleanUpStopAt = 6; //Time to stop batch cleanup; 1 = 1am, 24 = 11.59 pm; in order to avoid running processes with a long Task timeout cfg_CleanUpStopAt < 24
        private short cfg_MaxBatchesToRemoveAtOnce = 10; //maximum number of batches cleaned up at one cycle through; > 0

        private BatchList LastBatchList = new BatchList();

        //[ImportChannels]
        private KeyedCollection<string, AbstractRunner> myImportModules;

        bool ActiveLoop = false;
        int LastClient = 0;

        #endregion

        #region Properties

        /// <summary>
        /// The number of import modules defined
        /// </summary>
        public int ModuleCount
        {
            get
            {
                return myImportModules == null ? 0 : myImportModules.Count;
            }
        }

        /// <summary>
        /// Accessor to the import modules
        /// </summary>
        /// <param name="ID">ID is the section name in the .ini file</param>
        /// <returns></returns>
        public AbstractRunner this[string ID]
        {
            get
            {
                return myImportModules == null ? null : myImportModules.Contains(ID) ? myImportModules[ID] : null;
            }
        }
        /// <summary>
        /// Get the maximal length of the doc. property BatchId in current map
        /// </summary>
        public int maxBatchIdLength
        {
            get
            {
                // 3 = batch level
                return Globals.mController.Config.DocPropertyMaxSize((int)EDocLevel.crBatch, "BatchId");               
            }        
        }

        /// <summary>
        /// Accessor for the ClientName of the default client of the restart job.
        /// </summary>
        public String DefaultClientName { get { return cfg_DefaultClientName; } }

        #endregion

        #region Interface Implementation

        /// <summary>
        /// Clears references to initialized importers.
        /// </summary>
        public void Terminate()
        {
            //wait briefly for GetFirstBatch to become inactive
            int i = 0;
            // Terminate waits at most one 100 ms cycle, because the counter breaks out after the
            // first pass.
            while (!ActiveLoop)
            {
                Thread.Sleep(100);
                i++;
                Application.DoEvents();
                if (i >= 1) break;

            }
            // Resetting the flag stops OnGetBatchList from scanning after the modules have been
            // cleared.
            ActiveLoop = false;
            if (myImportModules != null) myImportModules.Clear();
        }

        /// <summary>
        /// called by import Job after job starts, reads ini-size for all channels
        /// </summary>
        public EIMPORTSCRIPTRESULT Init(ReadOnlyCollection<BasicConfiguration> ImportChannels)
        {           
            Dictionary<string, string> xref = new Dictionary<string, string>();
			myImportModules = new ImportModuleCollection();
            ImportUtilities.loadImportSettingsFromXML(this, ImportChannels, myImportModules, xref);

            bool error = false;

            List<AbstractRunner> runnerCollection = myImportModules.ToList();

            foreach (AbstractRunner impCfg in runnerCollection)
            {

                try
                {
                    // Channels of disabled clients are skipped silently, while disabled channels
                    // are logged.
                    if(!ClientIsEnabled(impCfg.ClientId))
                    {
                        continue;
                    }    
                    if (!impCfg.IsEnabled)
                    {
                        Logging.LogAlways(impCfg.GetType().Name + " for client " + impCfg.ClientName + " is not enabled and will not be initialized!");
                        continue;
                    }
                    if (impCfg.MapId != Connection.MapId) continue;
                    Logging.LogAlways("Initializing " + impCfg.GetType().Name + " for client " + impCfg.ClientName);
                    // CurrentRunner is set before Init so that code running during Init can reach
                    // the active channel.
                    Globals.CurrentRunner = impCfg;
                    impCfg.Init();
                }
                catch (Exception e)
                {
                    // A channel that fails to initialize is disabled, so later scans skip it; the
                    // other channels still initialize.
                    impCfg.IsEnabled = false;
                    Logging.ImportError(e.Message + "\r\nError stack: " + e.StackTrace);
                    error = true;
                }
            }

            // Cleanup is marked as pending from the start, so the first scan runs it.
            g_LastCleanupDate = DateTime.Now;
            g_CleanupNotFinished = true;

            if (error)
                return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR;
            return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
        }

        /// <summary>
        /// Transfers document set to job files
        /// </summary>
        /// <param name="Id">Batch ID previously returned by OnGetBatchList</param>
        public EIMPORTSCRIPTRESULT OnImportBatch(string Id)
        {
            if (myImportModules == null) return Logging.ImportError("No import configurations found!");
            if (myImportModules.Count < 1) return Logging.ImportError("No import configurations found!");
            EIMPORTSCRIPTRESULT ret = EIMPORTSCRIPTRESULT.IMPORTSCRIPT_FAILED;
            // config id + file id               
            string[] parts = Id.Split(AbstractRunner.ValueSeparator.ToCharArray());

            if (parts.Count() == 0)
                // BatchID parts could not be split; invalid
                return Logging.ImportFailed("Invalid Format for BatchID: '" + Id + "' Cancel Import!");

            string configId = parts[0];
            AbstractRunner impCfg = myImportModules[configId];
            try
            {
                SwitchClient(impCfg.ClientId);
                // A channel from a different map is not imported here; the restart result defers
                // it until the next restart.
                if (impCfg.MapId != Connection.MapId) return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_RESTART;
                Program.Remote.SendLogMessage("Importing " + parts[1]);
                ESTATE curState = SetState(impCfg, parts[1], ESTATE.ES_IMPORTING);
                // An ES_INAUSE state means the batch is held elsewhere, so the import is deferred
                // with a restart instead of being run twice.
                if (curState == ESTATE.ES_INAUSE) return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_RESTART;
                Globals.CurrentRunner = impCfg;
                Globals.CurrentBatchName = Path.GetFileName(parts[1]);
                ret = impCfg.ImportBatch(parts[1]);

                // if we could not import it, we go to a error state ...

                if (ret == EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK)
                {
                    // The batch passes through IMPORTED before NONE, so the remote monitor sees
                    // the successful state before it is cleared.
                    SetState(impCfg, parts[1], ESTATE.ES_IMPORTED);
                    SetState(impCfg, parts[1], ESTATE.ES_NONE);
                    impCfg.IncBatchCounter(1);
                    Connection.ScriptImportTools.Signal.Delete();
                    // ready ... 
                    if (impCfg.DeleteMode == DeleteMode.AfterImport)
                        return impCfg.DeleteBatch(parts[1]);
                }
                else if (ret == EIMPORTSCRIPTRESULT.IMPORTSCRIPT_FAILED)
                {
                    // Import not ok, send job to trash
                    try
                    {
                        Connection.ScriptImportTools.SendCurrentBatchToTrash("Import Error");
                    }
                    catch (Exception Error)
                    {
                        string Tmp = Error.Message;
                    }
                    // we set the state to error
                    Logging.NullError("Import Error");
                    // Setting the state can fail as well; it is caught so the error result is
                    // still returned.
                    try { SetState(impCfg, parts[1], ESTATE.ES_ERROR, "Import Error, check log file!"); }
                    catch (Exception E) { Logging.NullError(E.Message); }
                    return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR;
                }
            }
            catch (System.IO.IOException E)
            {
                string errText;
                errText = E.Message;
                if (E.InnerException != null) errText += "\r\n" + E.InnerException.Message;
                string ErrorMessage = "Error in OnImportBatch on import Channel " + impCfg.ChannelName + " used by client " + impCfg.ClientName + "\r\nError text: " + errText + "\r\nError stack: " + E.StackTrace;
                if (E.InnerException != null) ErrorMessage += E.InnerException.StackTrace;

                //Move Batch to trash
                Connection.ScriptImportTools.SendCurrentBatchToTrash(ErrorMessage);
                Logging.ImportError(ErrorMessage);
                Program.Remote.SendLogMessage(ErrorMessage);

                // we set the state to error
                Logging.NullError(E.Message);
                try { SetState(impCfg, parts[1], ESTATE.ES_ERROR, E.Message); }
                catch (Exception ex) { Logging.NullError(ex.Message); }
                return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR;

            }
            catch (Exception E)
            {
                string errText;
                errText = E.Message;
                
                if (E.InnerException != null) errText += "\r\n" + E.InnerException.Message;

                string ErrorMessage = "Error in OnImportBatch on import Channel " + impCfg.ChannelName + " used by client " + impCfg.ClientName+ "\r\nError text: " + errText + "\r\nError stack: " + E.StackTrace;
                if (E.InnerException != null) ErrorMessage += E.InnerException.StackTrace;
    


                //Move Batch to trash
                Connection.ScriptImportTools.SendCurrentBatchToTrash(ErrorMessage);
                Logging.ImportError(ErrorMessage);
                Program.Remote.SendLogMessage(ErrorMessage);

                // we set the state to error
                Logging.NullError(E.Message);
                try { SetState(impCfg, parts[1], ESTATE.ES_ERROR, E.Message); }
                catch (Exception ex) { Logging.NullError(ex.Message); }
                return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR;

            }
            return ret;
        }

        /// <summary>
        /// "Signal" Job about presence of new Batches; log Start of batch search
        /// </summary>
        /// <returns></returns>
        public void ActivateOnGetBatchList()
        {
            ActiveLoop = true;
        }


        /// <summary>
        /// lists all batches which are ready to be imported (and their states)
        /// </summary>
        public BatchList OnGetBatchList()
        {
            // Without an active signal the previous list is returned, so an overlapping call does
            // not scan the channels again.
            if (!ActiveLoop) return LastBatchList;

            // The loop is marked inactive during the scan and active again only after cleanup,
            // which keeps the scan from running twice at once.
            ActiveLoop = false;
            if (myImportModules == null) return (BatchList)Logging.ErrorReturningObject("No import configurations found!", LastBatchList);
            if (myImportModules.Count < 1) return (BatchList)Logging.ErrorReturningObject("No import configurations found!", LastBatchList);
            // return the found batches ...
            // Clear the existing
            BatchList ret = new BatchList();
            ret.Clear();
            foreach (AbstractRunner impCfg in myImportModules)
            {
                if (!ClientIsEnabled(impCfg.ClientId)) continue;   //Client is not configured in Instantiation Tool or do not exist on server --> Channel is disabled
                if (impCfg.MapId != Connection.MapId) continue;   //Import channels belonging to a different map should not be processed - wait for next restart
                if(impCfg.IsEnabled) impCfg.AddBatchesToList(ret);
            }
            CheckAndDoCleanup();
            // If the scan throws, ActiveLoop stays false, and later calls keep returning the last
            // list until ActivateOnGetBatchList is called.
            ActiveLoop = true;
            return ret;
        }

        /// <summary>
        /// Checks if client with id ClientId is enabled, according toindexing configuration
        /// </summary>
        /// <param name="ClientId"></param>
        /// <returns></returns>
        private static bool ClientIsEnabled(int ClientId)
        {
            // While disconnected, every client counts as disabled, so no channel is scanned or
            // initialized.
            if (!Connection.Connected) return false; 
            // Client ids below 1 stand for channels without a client and are always treated as
            // enabled.
            if (ClientId < 1) return true;
            try
            {
                Dictionary<int, string> clients = ImportUtilities.GetClients();
                return clients.ContainsKey(ClientId);
            }
            catch (Exception E)
            {
                string despiteDatabaseConnectionProblem = E.Message;
                return false;
            }
        }

        /// <summary>
        /// this function is called when OnResumeImport was successful
        /// the list is order by imported channels, every channels contains differents predefined customer
        /// every channel contains batches which are in a initialized state and 1 batch which is in import state
        /// use following sequence: xx1, xx2, xx3, xx4, yy1, yy2, ...; "xx" = name of channel, number = first, second, ... batch
        /// define a counter with "0" and count further
        /// </summary>
        /// <returns>
        /// returns the first batch of the list
        /// </returns>
        public BatchListItem OnGetFirstBatch()
        {
            if (myImportModules == null) return (BatchListItem)Logging.NullError("No import configurations found!");
            if (myImportModules.Count < 1) return (BatchListItem)Logging.NullError("No import configurations found!");

            CheckAndDoCleanup();

            string id = "";
            for (int i = 0; i < myImportModules.Count; i++)
            {
                // A channel with priority steps LastClient back, so it is polled again on the next
                // iteration.
                LastClient++;
                // Round robin over the channels: LastClient is advanced before use, so each call
                // starts one channel past the last one polled.
                LastClient %= myImportModules.Count;
                AbstractRunner client = myImportModules.ElementAt(LastClient);
                if (client.MapId != Connection.MapId) continue;   //Import channels belonging to a different map should not be processed - wait for next restart
                if (!client.IsEnabled) continue;
                if (!client.IsActive) continue;
                if (!ClientIsEnabled(client.ClientId)) continue;
                // channels with priority are polled again in the next pass
                if (client.ChannelPriority > 0) LastClient--;

                // A channel that throws is skipped and the loop moves on, so one failing channel
                // does not block the others in this pass.
                try
                {
                    // OutDatedException and IOException are ignored without logging; they are
                    // treated as a channel that has no batch this time.
                    id = client.GetFirstBatch();
                }
                catch (OutDatedException OutE)
                {
                }
                catch (IOException IOE)
                {
                    string Tmp = IOE.Message;
                }
                catch (Exception CatchE)
                {
                    string errText;
                    errText = CatchE.Message;
                    if (CatchE.InnerException != null) errText += "\r\n" + CatchE.InnerException.Message;
                    string ErrorMessage = "Error in GetFirstBatch on import Channel " + client.ChannelName + " used by client " + client.ClientName + "\r\nError text: " + errText + "\r\nError stack: " + CatchE.StackTrace;
                    if (CatchE.InnerException != null) ErrorMessage += CatchE.InnerException.StackTrace;
                    Logging.ImportError(ErrorMessage);
                    Program.Remote.SendLogMessage(ErrorMessage);
                    continue;
                }

                // we have found a batch
                if (id != null)
                    if (id.Length > 0)
                        return new BatchListItem(id, id, ESTATE.ES_INITIALIZED);
            }
            // return null object
            return null;
        }

        /// <summary>
        /// import batch wants to resume
        /// if more than one batches are in processing condition the last batch obtain error condition
        /// </summary>
        public EIMPORTSCRIPTRESULT OnResumeImport()
        {
            if (myImportModules == null) return Logging.ImportError("No import configurations found!");
            if (myImportModules.Count < 1) return Logging.ImportError("No import configurations found!");
            AbstractRunner LastConfig;
            // The signal holds the interrupted batch in SG_INFO and the channel config id in
            // SG_COMPANY.
            string SignalBatch = Connection.ScriptImportTools.Signal.GetValue(ESIGNALATTRIBUTE.SG_INFO).ToString();
            string SignalConfigId = Connection.ScriptImportTools.Signal.GetValue(ESIGNALATTRIBUTE.SG_COMPANY).ToString();

            if (SignalBatch != "")
            {
                if (!myImportModules.Contains(SignalConfigId))
                    return Logging.ImportError("Configuration not Found: '" + SignalConfigId + "' Unable to set Signal for Batch '" + SignalBatch + "' will ignore this Batch now!");
                LastConfig = myImportModules[SignalConfigId];
                if (LastConfig != null)
                {
                    // Putting the state back to NONE lets the interrupted batch be picked up again
                    // by the normal scan.
                    try { SetState(LastConfig, SignalBatch, ESTATE.ES_NONE); }
                    catch (Exception E)
                    {
                        Logging.ImportError(" Unable to set Signal for Batch '" + SignalBatch + "' for import configuration '" + SignalConfigId + "' will ignore this Batch now! Error: " + E.Message);
                        SetState(LastConfig, SignalBatch, ESTATE.ES_ERROR, "Unable to set Signal for Batch '" + SignalBatch + "' for import configuration '" + SignalConfigId + "' will ignore this Batch now! Error: " + E.Message);
                        return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR;
                    }
                }
            }
            else Logging.ImportError("No Batch to resume found for Config: '" + SignalConfigId + "' !");

            // The signal is deleted on every path that reaches this point, even when no batch was
            // recorded.
            Connection.ScriptImportTools.Signal.Delete();
            return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
        }

        /// <summary>
        /// Error happened handling document
        /// </summary>
        /// <param name="ErrNumber">error number when error occured running script. if the batch has to stop it is negativ (<=-1) and if the zendelor server stops, too.
        /// if the batch must not stop the number is positiv (>=1)</param>
        /// <param name="Id">id of batch</param>
        public EIMPORTSCRIPTRESULT OnImportError(int ErrNumber, string Id)
        {
            Logging.ImportError("Error in Import on Batch: " + Id + " ErrorNumber: " + ErrNumber + " setting errorState to Signalfile");
            //Now we need to clean up to be able to restart ...
            string[] parts = Id.Split(AbstractRunner.ValueSeparator.ToCharArray());
            // Ids that have no separator are only logged; no state is changed for them.
            if (parts.Length > 1)
            {
                string configId = parts[0];
                if (myImportModules.Contains(configId))
                {
                    AbstractRunner config = myImportModules[configId];
                    SetState(config, parts[1], ESTATE.ES_ERROR, "Error in Import on Batch: " + Id + " ErrorNumber: " + ErrNumber + "!");
                    // A script channel hands the error on to its script's OnImportError.
                    if (config is VSTAAddInRunner) ((VSTAAddInRunner)config).BatchError(ErrNumber, parts[1]);
                }
            }
            // do return respond signal error correct to indiviual and default autorestart procedure
            return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
        }

        /// <summary>
        /// modules gives implemenation chance to do something by rollback script execution
        /// </summary>
        public EIMPORTSCRIPTRESULT OnRollBack()
        {
            if (myImportModules == null) return Logging.ImportError("No import configurations found!");
            if (myImportModules.Count < 1) return Logging.ImportError("No import configurations found!");
            Signal currentSignal = Connection.ScriptImportTools.Signal;
            string currentBatch = "";
            string tempConfigId = "";
            // Only a signal left in IMPORTING state is rolled back; an ERROR signal is only
            // deleted, and NONE or any other state is left as it is.
            switch ((ESTATE)currentSignal.State)
            {
                case ESTATE.ES_IMPORTING:
                    // not reached yet...
                    break;
                case ESTATE.ES_ERROR:
                    currentSignal.Delete();
                    return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
                case ESTATE.ES_NONE:
                default:
                    return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
            }
            try
            {
                currentBatch = Connection.ScriptImportTools.Signal.GetValue(ESIGNALATTRIBUTE.SG_INFO).ToString();
                // This reads the config id from SG_CLIENT, whereas OnResumeImport reads it from
                // SG_COMPANY.
                tempConfigId = Connection.ScriptImportTools.Signal.GetValue(ESIGNALATTRIBUTE.SG_CLIENT).ToString();
            }
            catch (Exception E)
            {
                Logging.ImportError("Error while retrieving current signal information: Probably System.DBNull as Return Value: " + E.Message);
            }
            if (!myImportModules.Contains(tempConfigId))
            {
                Logging.ImportError("Configuration not Found: '" + tempConfigId + "' Unable to reset Signal for Batch '" + currentBatch + "' will ignore this Batch now!");
                Connection.ScriptImportTools.Signal.Delete();
                return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
            }            
            if (currentBatch.Length == 0) Logging.ImportError("No Batch to resume found for : '" + tempConfigId + "' !");

            AbstractRunner value = myImportModules[tempConfigId];
            // set it back
            try { SetState(value, currentBatch, ESTATE.ES_INITIALIZED); }
            catch (Exception E) { Logging.ImportError("Unable to reset signal for batch '" + currentBatch + "' for Configuration '" + tempConfigId + "' will ignore this Batch now! Error: " + E.Message); }
            Connection.ScriptImportTools.Signal.Delete();
            return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
        }
        #endregion

        /// <summary>
        /// Checks if a client has been deleted (return true) or added (return false) after scanner method initialize).
        /// </summary>
        /// <returns></returns>
        public bool CheckClients4Update()
        {
            Dictionary<int, string> clients = ImportUtilities.GetClients();

            // A change in the number of clients already shows an update, so the keys need not be
            // compared.
            if (clients.Count != ImportUtilities.ClientsById.Count) return true;

            foreach (int curClientId in clients.Keys)
                if (!ImportUtilities.ClientsById.ContainsKey(curClientId)) return true;

            return false;
        }


        /// <summary>
        /// generic help functions 
        /// 
        /// </summary>
        /// <param name="batchID"></param>
        /// <param name="eState"></param>
        /// <param name="ErrorMessage"></param>
        /// <returns></returns>
        private ESTATE SetState(AbstractRunner importConfig, string batchID, ESTATE eState, string ErrorMessage = "")
        {
            ESTATE ret = importConfig.SetState(batchID, eState, ErrorMessage);
            // The local state is always set first; with NoProgress set, only the logging and the
            // remote report are skipped.
            if (Program.Remote.NoProgress) return ret;
            Logging.LogDebug("Set import state " + eState + " for batch " + batchID + " of channel " + importConfig.ClientName + "." + importConfig.ChannelName );
            // The remote monitor receives the batch as ConfigId|batch, so it can be told apart
            // across channels that use the same batch name.
            batchID = importConfig.ConfigId + "|" + batchID;
            Program.Remote.SendState(batchID, eState);
            return ret;
        }

        /// <summary>
        /// Help function to trigger cleanup of machine instances
        /// </summary>
        /// <returns></returns>
        private EIMPORTSCRIPTRESULT CheckAndDoCleanup()
        {                     
            bool errorOccured = false;
            g_LastCleanupDate = DateTime.Now;
            g_CleanupNotFinished = false;
            // Each channel is handled on its own; a failure is counted and logged, and the
            // remaining channels are still processed.
            foreach (AbstractRunner importConfig in myImportModules)
            {
                try
				{
                    if (importConfig.DeleteMode != DeleteMode.BeforeImport)
                    {
                        // With -1 as the limit, channels that do not delete before import are
                        // cleaned without a cap.
                        ImportUtilities.CleanUpBatches(importConfig , -1);
                        continue;
                    }
                    // A full quota of removed batches means more may be waiting, so the next pass
                    // is flagged to continue.
                    if (ImportUtilities.CleanUpBatches(importConfig, cfg_MaxBatchesToRemoveAtOnce) == cfg_MaxBatchesToRemoveAtOnce) 
                       g_CleanupNotFinished = true; //if number of cleaned batches is at maximum at least one additional pass is needed
                    // A successful pass resets the error sequence, so the log backoff starts again
                    // at the next failure.
                    importConfig.ResetErrors();
                }
                catch (System.Exception E)
                {
                	importConfig.CountError();
                    //increase time between log messages exponentially
                    int count = (int)Math.Log10(importConfig.ErrorCounter); //count = 0 -  9, 1 = 10 - 99, 2 = 100 - 999 ...
                    // From 100000 errors in a row, the warning is logged only once per 10000
                    // errors.
                    int mod = 10000; //count >= 5
                    if (count < 5) mod = (int)Math.Pow(10, count);
                    if (importConfig.ErrorCounter % mod == 0) Logging.LogWarning("Warning: " + importConfig.ErrorCounter + " errors in sequence for Client " + importConfig.ClientName +  " Channel " + importConfig.ChannelName + ": " + E.Message);
                    errorOccured = true;
                }

                	                            
            }
            if (errorOccured) return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR;
            return EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK;
        }
    }
}
