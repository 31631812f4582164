/*
 * Runs an import channel whose batch handling lives in a VSTA add-in, forwarding each runner
 * operation as an event through an ImportEvents handler. Init must run first, because it builds
 * that handler from the configured add-in name and the configuration id and sets the extraction
 * options on the connection's extensions; Terminate releases the handler again. Batch ids handed
 * out by GetFirstBatch carry the configuration id as a prefix, and batch lists from the add-in are
 * copied into the caller's list.
 */
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.Import.Channels
{
    using Zendelor.Import.Interop;
    using BRAROZO.X4D.Import.Common;
    using BRAROZO.X4D.Import.Configuration.Configurations;


    public class VSTAAddInRunner : AbstractRunner, IScriptRunner
    {
        // A Dictionary for all kind of callers. The key is the called import channel name.
        public static Dictionary<string, Dictionary<string, string>> Callers = new Dictionary<string, Dictionary<string, string>>();

        private Extensions m_Extensions;

        private string AddInName = null;
        private ImportEvents ScriptHandler = null;
        private int InitLevel = 0;


        #region Constructors

        public VSTAAddInRunner(Scheduler importApp, VSTAAddInConfig config)
            : base(importApp, config)
        {
            Config = config;
        }

        #endregion

        public override EIMPORTSCRIPTRESULT Init()
        {
            // Switches to the channel's client. The value this method returns is the add-in's init
            // result, not the base result.
            base.Init();
            // Extensions Object
            m_Extensions = new Extensions();
            m_Extensions.InitializeGlobalInstance();

            // Text extraction is on unless the configuration says to ignore document text; both
            // flags are set on the connection's extensions object.
            Connection.ScriptImportTools.Extensions.ExtractSourceText = !(bool)Config.IgnoreDocText.Value;
            Connection.ScriptImportTools.Extensions.UseVariablePDFFormat = (bool)Config.UseVariablePDFFormat.Value;
            AddInName = Config["Import_VSTA_Addin"].ToString();
            string ScriptEventsUID = Config.Id.ToString();
            ScriptHandler = new ImportEvents(AddInName, ScriptEventsUID);
            return ScriptHandler.FireEventOnInit();
        }

        #region Properties

        public Extensions Extensions
        {
            get
            {
                return m_Extensions;
            }
        }

        #endregion

        public override void Terminate()
        {
            base.Terminate();
            // After this, Init has to run again before any method that fires add-in events.
            ScriptHandler.Terminate();
            ScriptHandler = null;
        }

        #region Methodes

        /// <summary>
        /// No state is recorded; the requested state is returned unchanged.
        /// </summary>
        public override ESTATE SetState(string batchID, ESTATE eState, string ErrorMessage = "")
        {
            /* nothing to do here */
            return eState;
        }

        public override int CleanUpBatches(int maxBatchesToRemove)
        {
            // Only a channel that is on the connection's map and is enabled asks the add-in for
            // its batch list; every path returns zero.
            if (MapId != Connection.MapId) return 0;
            int removeCounter = 0;
            if (!IsEnabled) return removeCounter;
            // Eine Liste aller Batches holen
            BatchList batchesList = ScriptHandler.FireEventOnGetBatchList(Config.Id.ToString());
            if (batchesList == null) return removeCounter;
            return removeCounter;


        }
        /// <summary>
        /// given ID is a complete path with file name
        /// </summary>
        /// <param name="ID"></param>
        /// <returns></returns>
        public override EIMPORTSCRIPTRESULT ImportBatch(string ID)
        {
            return ScriptHandler.FireEventOnImportBatch(ID);
        }
        public EIMPORTSCRIPTRESULT BatchError(int ErrNumber, string Id)
        {
            return ScriptHandler.FireEventOnImportError(ErrNumber, Id);
        }

        public override EIMPORTSCRIPTRESULT DeleteBatch(string ID)
        {
            return ScriptHandler.FireEventOnDeleteBatch(ID);
        }
        #endregion

        public override string GetFirstBatch()
        {
            if (InitLevel == 1) InitLevel = 2;
            string fn = ScriptHandler.FireEventOnGetFirstBatch();
            InitLevel = 1;
            // A batch name is prefixed with the configuration id and a bar, so id 12 and name
            // a.pdf give 12|a.pdf. Null, meaning no batch, passes through without a prefix.
            if (fn != null) fn = ConfigId + "|" + fn;
            return fn;
        }
        public override EIMPORTSCRIPTRESULT AddBatchesToList(BatchList BatchList)
        {
            BatchList batchesList = ScriptHandler.FireEventOnGetBatchList(Config.Id.ToString());   // Eine Liste aller Batches holen
            // A missing list from the add-in counts as an error and leaves the target list
            // untouched.
            if (batchesList == null) return EIMPORTSCRIPTRESULT.IMSCRIPT_ERROR;
            // Each item is copied into the caller's list with its id, display name and state.
            foreach (BatchListItem item in batchesList) BatchList.AddNewItem(item.Id, item.DisplayName, item.State);
            return EIMPORTSCRIPTRESULT.IMSCRIPT_OK;
        }

    }

}
