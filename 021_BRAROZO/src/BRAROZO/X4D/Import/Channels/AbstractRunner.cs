/*
 * Provides the shared base for import channel runners: it holds the channel's configuration and
 * scheduler, exposes configuration values with defaults, and counts batches and errors, while
 * derived runners supply batch listing, import, deletion and state handling. The constructor
 * stores the configuration before clearing the channel's cockpit warning, because that step reads
 * the configuration's id and client. Warnings are written as client or global parameters through
 * the global controller, and are skipped when the connection works on the file system.
 * SetSuperDocUserProperties writes batch properties onto a document, and keeps those without a
 * registered document property in a zipped graph under one user property.
 */
using System;
using System.Collections.Generic;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;

namespace BRAROZO.X4D.Import.Channels
{
    using Zendelor.Import.Interop;
    using BRAROZO.X4D.Import.Common;
    using BRAROZO.X4D.Import.Configuration.Configurations;


    public abstract class AbstractRunner : IRunner
    {
        private const string csValueSeparator = "|";

        private Scheduler pImportApp;
        private BasicConfiguration _Config;
        /// <summary>
        /// Running total of batches, changed only through IncBatchCounter and ResetBatchCounter.
        /// </summary>
        private int pBatchCounter = 0;
        private int _ErrorCounter = 0;
        /// <summary>
        /// Starts empty; the unknownProperties setter replaces the whole dictionary, not its
        /// contents.
        /// </summary>
        private Dictionary<string, string> pUnknownProperties = new Dictionary<string, string>();
        /// <summary>
        /// Starts at -1 so that the first read of ChannelPriority reloads it from Priority.
        /// </summary>
        private int _ChannelPriority = -1;

        #region Constructors

        public AbstractRunner(Scheduler importApp, BasicConfiguration config)
        {
            pImportApp = importApp;
            Config = config;
            // Must come after the Config assignment, because it reads Config.Id and ClientId to
            // address the warning parameter.
            ResetCockpitWarnings();
        }

        #endregion

        #region Abstract Methodes

        public abstract ESTATE SetState(string batchID, ESTATE eState, string ErrorMessage = "");
        public abstract int CleanUpBatches(int maxBatchesToRemove);
        public abstract string GetFirstBatch();
        public abstract EIMPORTSCRIPTRESULT AddBatchesToList(BatchList BatchList);
        public abstract EIMPORTSCRIPTRESULT ImportBatch(string ID);
        public abstract EIMPORTSCRIPTRESULT DeleteBatch(string ID);

        #endregion

        #region Errors and Warnings

        internal void ResetErrors()
        {
            _ErrorCounter = 0;
        }

        internal int ErrorCounter
        {
            get
            {
                return _ErrorCounter;
            }
        }

        /// <summary>
        /// Returns the error result so that a failing step can count and report in one statement,
        /// as in return CountError();.
        /// </summary>
        internal EIMPORTSCRIPTRESULT CountError()
        {
            _ErrorCounter++;
            return EIMPORTSCRIPTRESULT.IMSCRIPT_ERROR;
        }

        internal void WarnCockpit(string WarningMsg, string ChannelName, string ClientName)
        {
            // In file-system mode no controller parameters are written.
            if (Connection.useFileSystem) return;
            // Each channel has its own parameter, named after its configuration id. The message is
            // packed together with channel and client, so message M, channel C and client K become
            // {M|C|K}.
            string parameterName = ".CockpitWarning.ImportChanel" + Config.Id;
            WarningMsg = "{" + WarningMsg + "|" + ChannelName + "|" + ClientName + "}";
            // A client id of zero or above gets a client parameter, and a negative id falls back
            // to a global parameter.
            if (ClientId >= 0) Globals.mController.Config.SetClientParameter(ClientId, parameterName, WarningMsg);
            else Globals.mController.Config.SetGlobalParameter(parameterName, WarningMsg);
        }

        internal void ResetCockpitWarnings()
        {
            if (Connection.useFileSystem) return;
            string parameterName = ".CockpitWarning.ImportChanel" + Config.Id;
            // Writing null clears the warning at the same client or global level that WarnCockpit
            // uses.
            if (ClientId >= 0) Globals.mController.Config.SetClientParameter(ClientId, parameterName, null);
            else Globals.mController.Config.SetGlobalParameter(parameterName, null);
        }

        #endregion

        #region Properties

        protected virtual BasicConfiguration Config
        {
            get { return _Config; }
            set { _Config = value; }
        }

        public string ConfigId
        {
            get
            {
                return Config.Id.ToString();
            }
        }

        public string ConfigName
        {
            get
            {
                string name = "";
                // A negative client id marks a system channel, and for client id 0 ClientName also
                // yields System. With client name X and channel Y the result is X.Y, and a null
                // client name leaves .Y.
                if (Config.ClientId < 0) name = "System";
                else if (ClientName != null) name = ClientName;
                return name + "." + ChannelName;
            }
        }

        public int MapId
        {
            get
            {
                // Any exception while reading or casting the configured map id gives -2, so
                // callers can compare the result against Connection.MapId without a try block.
                try
                {
                    return (int)(MapIdClass)Config.MapId.Value;
                }
                catch (Exception)
                {
                    return -2;
                }
            }
        }

        public int ClientId
        {
            get
            {
                return Config.ClientId;
            }
        }

        public string ClientName
        {
            get
            {
                int clientId = Config.ClientId;
                if (clientId == 0) return "System";
                return Scheduler.GetClientNameById(clientId);
            }
        }

        public string ChannelName
        {
            get
            {
                return Config.DisplayName;
            }
        }

        public bool IsActive
        {
            get
            {
                return Config.IsActive;
            }
        }

        public bool IsEnabled
        {
            get
            {
                return Config.IsEnabled;
            }
            set
            {
                Config.IsEnabled = value;
            }
        }

        public DeleteMode DeleteMode
        {
            get
            {
                if (Config.DeleteMode != null) return (DeleteMode)Config.DeleteMode.Value;
                // Without a configured delete mode, the enum's default value is returned.
                return default(DeleteMode);
            }
        }

        public int DeletionSchedule
        {
            get
            {
                // The setting is read twice through the indexer. When it is absent, every read
                // logs a warning and returns 40000.
                if (Config["Import_CommonProperties_DeletionSchedule"] != null) return (int)Config["Import_CommonProperties_DeletionSchedule"];
                Logging.LogWarning("DeletionSchedule not properly set for import channel " + Config.DisplayName + " on client " + ClientName);
                return 40000;
            }
        }

        public int BatchCounter
        {
            get
            {
                return pBatchCounter;
            }
        }

        public Scheduler ImportApp
        {
            get
            {
                return pImportApp;
            }
        }

        public Dictionary<string, string> BatchProperties
        {
            get
            {
                return (Dictionary<string, string>)Config.BatchProperties.Value;
            }
        }

        public int ChannelPriority
        {
            get
            {
                // Each read counts down by one and wraps to Priority once it goes below zero. With
                // Priority 3, successive reads give 3, 2, 1, 0, 3, 2 and so on; with Priority 0,
                // every read gives 0.
                _ChannelPriority--;
                if (_ChannelPriority < 0) _ChannelPriority = Priority;
                return _ChannelPriority;
            }
        }

        public int Priority
        {
            get
            {
                // A missing priority setting counts as 0.
                if (Config.Priority == null) return 0;
                return (int)Config.Priority.Value;
            }
        }

        public string ProcessInfo
        {
            get
            {
                object info = Config.ProcesssInfo.Value;
                // A null process info value becomes an empty string.
                if (info == null) return "";
                return (string)info;
            }
        }

        public Dictionary<string, string> unknownProperties
        {
            get
            {
                return pUnknownProperties;
            }
            set
            {
                pUnknownProperties = value;
            }
        }

        public int SignalCreationWaitTime
        {
            get
            {
                // Defaults to 2 when the setting is absent.
                if (Config["Import_FileChannels_SignalCreationWaitTime"] == null) return 2;
                return (int)Config["Import_FileChannels_SignalCreationWaitTime"];
            }
        }

        public static string ValueSeparator
        {
            get
            {
                return csValueSeparator;
            }
        }

        #endregion

        #region Methodes

        public virtual void Terminate()
        {
        }

        public int IncBatchCounter(int value = 1)
        {
            // Returns the new total: at 4, IncBatchCounter(3) gives 7, and a negative value counts
            // down.
            pBatchCounter += value;
            return pBatchCounter;
        }

        public int ResetBatchCounter()
        {
            pBatchCounter = 0;
            return pBatchCounter;
        }

        public virtual EIMPORTSCRIPTRESULT Init()
        {
            // Without a global controller the runner reports an error before switching client.
            if (Globals.mController == null) return EIMPORTSCRIPTRESULT.IMSCRIPT_ERROR;
            // Switches the scheduler to this channel's client before derived runners continue
            // their setup.
            Scheduler.SwitchClient(ClientId);
            return EIMPORTSCRIPTRESULT.IMSCRIPT_OK;
        }

        /// <summary>
        /// Maps a batch property name to the document property that stores it; only ProcessInfo is
        /// renamed, to Subset.
        /// </summary>
        private string GetPropertyMapping(string myPropertyName)
        {
            switch (myPropertyName)
            {
                case "ProcessInfo":
                    return "Subset";
            }
            return myPropertyName;
        }

        public void SetSuperDocUserProperties(SuperDoc SuperDoc, Dictionary<string, string> Properties)
        {
            // Only batch-level documents of a client with a positive id receive the ClientId
            // property.
            if (SuperDoc.Level == (int)EDocLevel.crBatch && ClientId > 0) SuperDoc.set_UserProperty("ClientId", ClientId);

            // Properties unknown to the document go into a zipped graph
            DGraph graph = new DGraphClass();
            // Existing unregistered properties are loaded first, so new values merge with them
            // instead of replacing the whole set.
            if (SuperDoc.get_UserPropertySize("UnregisteredProperties") > 0)
            {
                byte[] buffer = (byte[])SuperDoc.get_UserProperty("UnregisteredProperties");
                graph.LoadFromZippedBinaryBuffer(ref buffer);
            }

            foreach (string propertyName in Properties.Keys)
            {
                switch (propertyName)
                {
                    case "ClientId":
                    case "ClientName":
                    case "Priority":
                    case "Attachment":
                        // These keys are never written, either as a document property or into the
                        // graph.
                        continue;
                    case "Date":
                        string dateValue = Properties[propertyName];
                        DateTime date;
                        // A parseable date is cut to the first ten characters of the universal
                        // sortable format, i.e. yyyy-MM-dd. An unparseable value is written as
                        // given.
                        if (DateTime.TryParse(dateValue, out date)) dateValue = date.ToString("u").Substring(0, 10);
                        // Date goes through the same name mapping, but when it is unregistered it
                        // always creates a new child rather than looking up an existing node.
                        if (Scheduler.DocPropertyExists(SuperDoc.Level, GetPropertyMapping(propertyName))) SuperDoc.set_UserProperty(GetPropertyMapping(propertyName), dateValue);
                        else graph.CreateChild(propertyName, true).SetValueString(dateValue);
                        break;
                    default:
                        if (Scheduler.DocPropertyExists(SuperDoc.Level, GetPropertyMapping(propertyName)))
                        {
                            SuperDoc.set_UserProperty(GetPropertyMapping(propertyName), Properties[propertyName]);
                        }
                        else
                        {
                            // An existing node, for example one from the loaded graph, is reused
                            // so that its value is overwritten.
                            DNode node = graph.GetDescendant(propertyName);
                            if (node == null) node = graph.CreateChild(propertyName, true);
                            node.SetValueString(Properties[propertyName]);
                        }
                        break;
                }
            }

            // The graph is saved back only when it holds children, so a document with no
            // unregistered properties does not get this property.
            if (graph.HasChildren()) SuperDoc.set_UserProperty("UnregisteredProperties", graph.SaveToZippedBinaryBuffer());
        }

        #endregion

    }

}
