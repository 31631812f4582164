/*
 * Loads and saves a graph of import channel settings from one of three stores: the controller's
 * local config data, a configuration repository created by late binding, or a binary file.
 * Construction loads the graph and turns each child of the ImportChannels node into a
 * BasicConfiguration. Saving writes those objects back, raises the Version node and writes the
 * graph to the same store. saveToX4D first rereads the store and throws OutDatedException when
 * another writer saved a higher version. One static lock object and one static changed flag are
 * shared by all instances, and the lock state is kept as attributes on ImportChannels.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Zendelor.LibDGraph2.Interop;
using Zendelor.WOM.Interop;
using Zendelor.DCID.Interop;
using BRAROZO.X4D.Import.Configuration.Configurations;
using BRAROZO.X4D.Import.Configuration.Exceptions;
using Microsoft.VisualBasic;
using System.Reflection;

namespace BRAROZO.X4D.Import.Configuration
{
    /// <summary>
    /// Thrown by saveToX4D when the stored Version number is higher than the version this instance
    /// last loaded or wrote.
    /// </summary>
    public class OutDatedException : Exception { }


    public class ConfigurationHandling : MarshalByRefObject
    {
        /// <summary>
        /// Each repository access creates a new repository object from this ProgID through
        /// Interaction.CreateObject.
        /// </summary>
        public const string csObjCR = "WOM.ConfigurationRepository"; // do actually not link, so we can run without COM references - or at least give it a try if the dependenies are missing
        /// <summary>
        /// Category id under which the repository lists the system project's global configuration;
        /// getSystemProjectCID expects exactly one entry there.
        /// </summary>
        private const int csSysCfgProjectId = -3;


        #region Variables

        /// <summary>
        /// The working graph. LoadDGraphFromConfig replaces it with a freshly read instance on
        /// every call, so Lock, UnLock, isLocked and LoadConfig drop unsaved node edits;
        /// GetConfigVersonFromX4D puts the previous graph back.
        /// </summary>
        private DGraph mConfiguration;
        private Zendelor.DCore.Interop.Controller mController;

        /// <summary>
        /// Set only after the graph was read successfully or created empty; saveToX4D and
        /// saveConfigurationAsXMLFile throw ConfigurationNotLoadedException while it is false.
        /// </summary>
        private bool mConfigurationLoaded = false;

        /// <summary>
        /// Channel objects built from the graph; saveToX4D writes them back in list order, and
        /// entries marked for deletion stay here until the ImportConfigurations getter removes
        /// them.
        /// </summary>
        private List<BasicConfiguration> mImportChannels = new List<BasicConfiguration>();

        /// <summary>
        /// Passed to every repository call; the file constructor sets it to zero.
        /// </summary>
        private int mConnID;
        /// <summary>
        /// Selects the store: true reads and writes the controller's local config data; false with
        /// mRunningWithFileSystem uses a binary file; both false use the configuration repository.
        /// </summary>
        private bool mRunningWithDCore = true;
        private bool mRunningWithFileSystem = false;
        private string mConfigFilePath = null;

        /// <summary>
        /// Ids of the repository configuration whose name contains "import", found by
        /// LoadDGraphFromConfig and reused by SaveCurrentConfig to write back; -1 means none has
        /// been found.
        /// </summary>
        private int mICfgId = -1;
        private int mIBlobId = -1;

        /// <summary>
        /// Version this instance last loaded or wrote. It starts at -1, and GetConfigVersion never
        /// returns a negative value for a missing node, so the first LoadConfig always builds the
        /// channel list.
        /// </summary>
        private int ConfigVersion = -1;

        /// <summary>
        /// Taken from ConfigurationCounter by the two constructors that receive a connection id;
        /// the other constructors leave it at 0.
        /// </summary>
        private int _Id;

        internal bool RunningWithFileSystem { get { return mRunningWithFileSystem; } }

        /// <summary>
        /// Raised by every constructor.
        /// </summary>
        private static int ConfigurationCounter = 0;

        /// <summary>
        /// Static, so every instance in the process waits on the same monitor when reading or
        /// writing a graph.
        /// </summary>
        internal static object mConfigurationLock = new object();
        /// <summary>
        /// Static, so a change flagged through one instance makes saveToX4D write on any other
        /// instance too.
        /// </summary>
        internal static bool mConfigurationChanged = false;
        /// <summary>
        /// Static cache shared by all instances; LoadConfig and GetAllAvailableChannelTypes
        /// overwrite it.
        /// </summary>
        internal static CID pSystemProjectCID = null;
        internal CID SystemProjectCID
        {
            get
            {
                // getSystemProjectCID returns null in controller and file modes, so in those modes
                // the cache stays empty and this fetches again on every access.
                if (pSystemProjectCID == null)
                    pSystemProjectCID = getSystemProjectCID;

                return pSystemProjectCID;
            }
        }

        /// <summary>
        /// This works only within the database ore with completly path (/////Configs/XXXX) and project id system.
        /// Therefor it shoud not called by system. For acessing the technical channels use SystemProjectCID
        /// </summary>
        private CID GetProjectCID(int ProjectId)
        {
            //just for the CockpitCalls   -> Src.ImportChannelDisplay.FillListBoxWithClients((DCore.Interop.Controller)c).
            try
            {
                // In file mode the project CID comes from Jalnevo.xml two directories above the
                // config file. In repository mode it is the last entry listed for the category.
                // Any failure returns null.
                if (!mRunningWithDCore)
                    return null;

                if (mRunningWithFileSystem)
                {
                    // We are just parsing a Jalnevo.xml so try to return this bullshit
                    string path = mConfigFilePath;
                    // With mConfigFilePath C:\P\Import\cfg.bin the two GetParent calls give
                    // C:\P\Import and then C:\P, the folder where the XML file is looked up.
                    path = System.IO.Directory.GetParent(path).FullName;    // /Import/
                    path = System.IO.Directory.GetParent(path).FullName;
                    path = System.IO.Path.Combine(path,"Jalnevo.xml");

                    if (!System.IO.File.Exists(path))
                        return null;

                    CID ret_xtractcid = new CIDClass();
                    ret_xtractcid.LoadFromFile(path, EPersistFormat.X4_XML_UTF8);
                    return ret_xtractcid;

                }

                // try to retrieve the (by the configurator generated) cid of the parent project (new for V7)
                TCOMPCFGINFO[] cfgList = new TCOMPCFGINFO[0];
                ConfigurationRepository cr = (ConfigurationRepository)Interaction.CreateObject(csObjCR);

                // The filter is passed as the text "CategoryId=" followed by the id, for example
                // "CategoryId=12".
                bool result = cr.GetGlobalCfgList(mConnID, "CategoryId=" + ProjectId, ref cfgList);
                if (!result)
                    return null;

                byte[] buffer = new byte[0];
                // GetUpperBound(0) picks the last listed entry; an empty list throws here and the
                // catch turns that into null.
                cr.GetGlobalCfgBlockData(mConnID, cfgList[cfgList.GetUpperBound(0)].lId, ref buffer);

                CID proCid = new CIDClass();
                byte[] temp = (byte[])buffer;
                proCid.LoadFromBuffer(ref temp);
                return proCid;
            }
            catch(Exception e)
            {
                return null;
            }
                
            
        }

        /// <summary>
        /// Because we are runnint DirectCALL embedded, we cannot be shure if the project is activated, so this method will load the project config itself
        /// </summary>
        /// <returns>a list containing all the processnames</returns>
        internal string[] GetProjectProcessnames(int ProjectId)
        {
            // No CID gives an empty array, so callers never receive null.
            CID cid = GetProjectCID(ProjectId);
            if (cid == null)
                return new string[] { };
            // The array is sized from Count first and then filled in enumeration order.
            int count = cid.ProcessInfos.Count;
            string[] ret = new string[count];

            int InfoCount = 0;
            foreach (IProcessInfo info in cid.ProcessInfos)
            {
                ret[InfoCount] = info.Name;
                InfoCount++;
            }
            return ret;
        }

        //// the use of Controller.Config.GetGlobalCfgData(0) to load DGraph doesn't work
        //// This Function works under CODES, so we use DB in order to load the Configuration
        public CID getSystemProjectCID
        {
            get
            {
                // Only repository mode, with both mode flags false, reads anything here.
                if (mRunningWithDCore)
                {
                    return null;
                }
                if (mRunningWithFileSystem)
                    return null;

                TCOMPCFGINFO[] cfgList = new TCOMPCFGINFO[0];
                ConfigurationRepository cr = (ConfigurationRepository)Interaction.CreateObject(csObjCR);

                // File Systems e.g. list only 1 project
                bool result = cr.GetGlobalCfgList(mConnID, "CategoryId=" + csSysCfgProjectId, ref cfgList);
                if (!result)
                    return null;

                // Zero or several entries under the system category give null rather than picking
                // one.
                if (cfgList.Length != 1)
                    return null;

                byte[] buffer = new byte[0];
                cr.GetGlobalCfgBlockData(mConnID, cfgList[0].lId, ref buffer);

                CID proCid = new CIDClass();
                byte[] temp = (byte[])buffer;
                proCid.LoadFromBuffer(ref temp);
                return proCid;
            }
        }



       
        private void WaitForDebugger()
        {
            // The process waits for a debugger only when "DEBUG" appears in an argument (not in the
            // program's path). The wait is 20 polls of one second, up to about 20 seconds per construction.
            if (System.Environment.GetCommandLineArgs().Skip(1).Any(a => a.ToUpper().Contains("DEBUG")))
            {
                int timeout = 0;
                while (timeout < 20)
                {
                    if (System.Diagnostics.Debugger.IsAttached)
                        break;
                    System.Threading.Thread.Sleep(1000);
                    timeout++;
                }
            }
        }
        #endregion


        #region Constructors
        /// <summary>
        /// Controller mode with a connection id. LoadConfig reports a failed load by throwing
        /// CouldNotLoadConfigurationException with the cause attached.
        /// </summary>
        public ConfigurationHandling(int ConnID, Zendelor.DCore.Interop.Controller Controller)
        {
            mController = Controller;
            WaitForDebugger();
            ConfigurationCounter++;
            _Id = ConfigurationCounter;
            mConnID = ConnID;
            mRunningWithDCore = true;
            if (!LoadConfig())
            {
                throw new CouldNotLoadConfigurationException();
            }
            
        }


        /// <summary>
        /// Repository mode: graphs are read from and written to the configuration repository using
        /// ConnID.
        /// </summary>
        public ConfigurationHandling(int ConnID)
        {
            WaitForDebugger();
            ConfigurationCounter++;
            _Id = ConfigurationCounter;
            mConnID = ConnID;
            mRunningWithDCore = false;
            if (!LoadConfig())
            {
                throw new CouldNotLoadConfigurationException();
            }
        }


        /// <summary>
        /// Controller mode without a connection id, so mConnID and _Id stay 0.
        /// </summary>
        public ConfigurationHandling(Zendelor.DCore.Interop.Controller Controller)
        {
            WaitForDebugger();
            ConfigurationCounter++;
            mRunningWithDCore = true;
            mController = Controller;
            if (!LoadConfig())
            {
                throw new CouldNotLoadConfigurationException();
            }
        }

        //For use in standalone applications without DCore.
        public ConfigurationHandling(string PathToConfigFile)
        {
            WaitForDebugger();
            ConfigurationCounter++;
            mRunningWithDCore = false;
            mRunningWithFileSystem = true;
            mConfigFilePath = PathToConfigFile;
            mController = null;
            mConnID = 0;
            if (!LoadConfig())
            {
                throw new CouldNotLoadConfigurationException();
            }
        }


        #endregion

        #region public lock/unlock configuration for saving

        public bool Lock(string lockedbyUser, string lockedbyComponent)
        {
            // Reloading inside the shared lock makes the check and the setting of the attributes
            // one step for all instances in this process, and the check sees the stored state, not
            // a stale graph.
            lock (mConfigurationLock)
            {
                LoadDGraphFromConfig();
                if (isLocked())
                    throw new ConfigurationIsLocked();

                DNode ic = mConfiguration.GetDescendant("ImportChannels");
                ic.set_Attribute("Locked", "true");
                ic.set_Attribute("lockedbyUser", lockedbyUser);
                ic.set_Attribute("lockedbyComponent", lockedbyComponent);
                // Stored as local time text in the current culture's format.
                ic.set_Attribute("lockedSince", DateTime.Now.ToString());
                SaveOverStoredVersion();
            }
            return true;
        }

        public bool UnLock()
        {
            lock (mConfigurationLock)
            {
                // Reloads before clearing so the save keeps the stored channels, not this
                // instance's unsaved graph; the attributes are cleared without comparing the
                // caller with lockedbyUser.
                LoadDGraphFromConfig();
                DNode ic = mConfiguration.GetDescendant("ImportChannels");
                ic.set_Attribute("Locked", "false");
                ic.set_Attribute("lockedbyUser", "");
                ic.set_Attribute("lockedbyComponent", "");
                ic.set_Attribute("lockedSince", "");
                SaveOverStoredVersion();
            }
            return true;
        }

        // Saves the just reloaded graph on top of the stored version. An instance that was
        // already outdated gets its own version back, so it still counts as outdated.
        private void SaveOverStoredVersion()
        {
            int ownVersion = ConfigVersion;
            int storedVersion = GetConfigVersion();
            // Example: own version 4, stored 6. ConfigVersion becomes 6, SaveCurrentConfig writes
            // 7, then ConfigVersion goes back to 4, so a later saveToX4D sees 4 < 7 and throws.
            // With own 6 and stored 6 the instance keeps 7.
            if (ownVersion < storedVersion)
                ConfigVersion = storedVersion;
            SaveCurrentConfig();
            if (ownVersion < storedVersion)
                ConfigVersion = ownVersion;
        }

        //we store and read this information always from DGraph
        public bool isLocked()
        {
            bool IsLocked = false;
            lock (mConfigurationLock)
            {
                LoadDGraphFromConfig();
                DNode ic = mConfiguration.GetDescendant("ImportChannels");
                string lvalue = ic.get_Attribute("Locked");

                // A missing or empty attribute counts as unlocked. Convert.ToBoolean accepts
                // "true" and "false" in any letter case and throws FormatException on other text.
                if (!String.IsNullOrEmpty(lvalue))
                    IsLocked = Convert.ToBoolean(lvalue);

            }
            return IsLocked;
        }

        #endregion

        #region Importchannel-Handling (currently only one possile)

        /// <summary>
        /// Reading this property also finishes pending deletions. Channels carrying the delete
        /// marker are removed only when a controller is present or in file mode; in repository mode
        /// they stay in the list and are just left out of the result.
        /// </summary>
        public ReadOnlyCollection<BasicConfiguration> ImportConfigurations
        {
            get
            {
                var ret = new List<BasicConfiguration>();
                bool ConfigChanged = false;
                foreach (var conf in mImportChannels.ToArray())
                {
                    if (conf.NodeId == "@@@DeleteThisImportChannel@@@")
                    {
                        if (mController != null || mRunningWithFileSystem)
                        {   // delete this import channel
                            if (mController != null)
                            {
                                // Warning parameter tied to the channel, cleared at client scope
                                // when the channel has a client and at global scope otherwise.
                                string paramName = ".CockpitWarning.ImportChanel" + conf.Id;
                                bool success = true;
                                if (conf.ClientId >= 0)
                                {
                                    string lPhysicalName;
                                    try
                                    {
                                        // The name is not used; the lookup only checks that the
                                        // client still exists, and a failure skips clearing the
                                        // client parameter while the channel is still removed.
                                        lPhysicalName = mController.Config.GetClientNameById(conf.ClientId);
                                    }
                                    catch
                                    {
                                        success = false;
                                    }
                                }
                                if (conf.ClientId >= 0)
                                {
                                    if (success)
                                        mController.Config.SetClientParameter(conf.ClientId, paramName, null);
                                }
                                else
                                    mController.Config.SetGlobalParameter(paramName, null);
                            }
                            mImportChannels.Remove(conf);
                            ConfigChanged = true;
                        }
                    }
                    else
                        ret.Add(conf);
                }

                // saveToX4D writes only when the shared changed flag is set, as
                // RemoveImportConfiguration does, and it can throw OutDatedException out of this
                // getter.
                if (ConfigChanged) saveToX4D();//force save


                return ret.AsReadOnly();
            }
        }

        
        public void AddImportConfiguration(BasicConfiguration conf)
        {
            lock (mConfigurationLock)
            {
                mConfigurationChanged = true;
                mImportChannels.Add(conf);
                conf.Handler = this;

                // The save raises ConfigVersion to match the store; decrementing it makes
                // LoadConfig see a mismatch and rebuild mImportChannels from the stored graph.
                // Example: 5 becomes 6 on save, back to 5, LoadConfig reads 6 and reloads. The
                // list then holds new objects in place of conf.
                saveToX4D();
                ConfigVersion--;
                LoadConfig();

            }
        }

        public void RemoveImportConfiguration(BasicConfiguration conf)
        {
            lock (mConfigurationLock)
            {
                // The channel is only marked; this save still writes it with the marker as its
                // node id, and the ImportConfigurations getter removes it later.
                conf.NodeId = "@@@DeleteThisImportChannel@@@";
                conf.IsEnabled = true;
                mConfigurationChanged = true;
                saveToX4D();
            }
        }

        public void RemoveAllImportConfigurations()
        {
            lock (mConfigurationLock)
            {
                // Only the in-memory list and the flag change; nothing is written until saveToX4D.
                mImportChannels.Clear();
                mConfigurationChanged = true;
            }
        }

        #endregion

        #region Save Xml

        public void saveConfigurationAsXMLFile(string configFile, bool replaceExisitingFile)
        {
            if (System.IO.File.Exists(configFile))
            {
                if (!replaceExisitingFile)
                {
                    throw new System.IO.IOException("File already exists");
                }
                else
                {
                    System.IO.File.Delete(configFile);
                }

            }

            //save
            if (mConfiguration == null || !mConfigurationLoaded)
                throw new ConfigurationNotLoadedException();

            // Writes the in-memory graph, including unsaved edits, not the stored one.
            mConfiguration.SaveToXMLFile(configFile);
        }

        #endregion


        #region internal properties
        internal bool ConfigurationChanged
        {
            get
            {
                // Backed by the static flag, so setting it affects every instance.
                return mConfigurationChanged;
            }
            set
            {
                mConfigurationChanged = value;
            }
        }
        #endregion

        #region Save

        public bool saveToX4D()
        {
            // Runs before taking the lock. GetConfigVersonFromX4D rereads the store into a
            // temporary graph. Example: this instance loaded 5 and another one saved 6, so the
            // save is refused.
            int currentVersion = GetConfigVersonFromX4D();
            if (ConfigVersion < currentVersion)
                throw new OutDatedException();

            lock (mConfigurationLock)
            {
                if (mConfiguration == null || !mConfigurationLoaded)
                    throw new ConfigurationNotLoadedException();

                //Only if the configuration has changed
                if (!mConfigurationChanged)
                    return false;



                //get the clients
                var zzz = new object[] { };
                if (mController != null)
                {
                    // Each entry is read as an object array with the client id at index 0 and the
                    // name at index 1; a repeated id or name makes Dictionary.Add throw.
                    object wut = mController.Config.GetClientList();

                    if (wut == null)
                        return false; // Abbruch
                    zzz = (object[])wut;
                }

                var clientIds = new Dictionary<int, string>();
                var clientNames = new Dictionary<string, int>();
                foreach (object o in zzz)
                {
                    if (o == null)
                        continue;
                    var x = (object[])o;
                    clientIds.Add((int)x[0], x[1].ToString());
                    clientNames.Add(x[1].ToString(), (int)x[0]);
                }


                //SerializeObject
                var conf_node = mConfiguration.CreateDescendant("ImportChannels");
                // The node is emptied and rebuilt from mImportChannels, so the list fully replaces
                // whatever channels the graph held.
                conf_node.RemoveAllChildren();

                foreach (BasicConfiguration mImportChannelConfig in mImportChannels)
                {
                    if (mController != null)
                    {
                        // In controller mode, channels whose positive ClientId is no longer in the
                        // client list are left out of the stored graph but stay in
                        // mImportChannels; ClientId 0 or below is always written.
                        if (mImportChannelConfig.ClientId > 0)
                        {
                            if (!clientIds.ContainsKey(mImportChannelConfig.ClientId))
                                continue;
                        }
                    }

                    mImportChannelConfig.SaveAsDNode(conf_node.CreateChild("Channel", System.Reflection.Missing.Value));
                }
                SaveCurrentConfig();
                // Cleared only after a successful write, so a failing save leaves the change
                // pending.
                mConfigurationChanged = false;
            }
            return true;

        }


        private void SaveCurrentConfig()
        {
            lock (mConfigurationLock)
            {
                // The version is raised and written into the Version node before serializing, so
                // the stored data carries the new number.
                ConfigVersion++;
                SetConfigVersion();
                if (mRunningWithDCore)
                {
                    mController.Config.SetLocalConfigData("DGraph", mConfiguration.SaveToBuffer(EPersistFormat.DGRAPH_BINARY));
                }
                else if (mRunningWithFileSystem)
                {
                    mConfiguration.SaveToBinaryFile(mConfigFilePath);
                }
                else
                {
                    byte[] buffer = mConfiguration.SaveToBuffer(EPersistFormat.DGRAPH_BINARY);
                    ConfigurationRepository cr = (ConfigurationRepository)Interaction.CreateObject(csObjCR);

                    // Writes back to the entry found by the last LoadDGraphFromConfig.
                    cr.SetCompCfgBlockData(mConnID, mICfgId, "updated", mIBlobId, ref buffer);
                }
            }
        }

        #endregion

        #region Configuration Version

        /// <summary>
        /// This method reads the version of the stored configuration
        /// </summary>
        private int GetConfigVersonFromX4D()
        {

            // LoadDGraphFromConfig replaces the working graph and its flags; they are saved here
            // and restored below, so the instance keeps its own graph and only the freshly read
            // one is used for the version.
            int mICfgId__ = mICfgId;
            DGraph mConfiguration_ = mConfiguration;
            DGraph mConfiguration__ = mConfiguration;
            bool mConfigurationLoaded_ = mConfigurationLoaded;


            lock (mConfigurationLock)
            {
                if (LoadDGraphFromConfig() == ConfigurationLoadFact.ErrorInExistingConfiguration)
                    throw new UnknownFormatConfigurationException();

                mConfiguration__ = mConfiguration;
                mConfiguration = mConfiguration_;
                mICfgId = mICfgId__;
                mConfigurationLoaded = mConfigurationLoaded_;

            }

            return GetConfigVersion(mConfiguration__);
        }


        public int GetConfigVersion()
        {
            return GetConfigVersion(mConfiguration);
        }
        private int GetConfigVersion(DGraph mConfiguration)
        {
            // No graph or no Version node counts as version 0, so a newly created store is at 0.
            if (mConfiguration == null)
                return 0;

            DNode VersionNode = mConfiguration.GetDescendant("Version");
            if (VersionNode == null)
                return 0;

            return VersionNode.GetValueInt();
        }

        internal void SetConfigVersion()
        {
            if (mConfiguration == null)
                return;

            DNode VersionNode = mConfiguration.GetDescendant("Version");
            // A missing Version node is created as a direct child of the root.
            if (VersionNode == null)
                VersionNode = mConfiguration.CreateChild("Version");

            VersionNode.SetValueInt(ConfigVersion);
        }
        #endregion

        #region Configuration Loading
        public bool LoadConfig()
        {
            try
            {
                lock (mConfigurationLock)
                {

                    // The graph is reloaded even when the version is unchanged, so unsaved node
                    // edits are dropped while mImportChannels is kept.
                    if (LoadDGraphFromConfig() == ConfigurationLoadFact.ErrorInExistingConfiguration)
                        throw new UnknownFormatConfigurationException();

                    int cV = GetConfigVersion();
                    // Same version means the channel objects already match the store and are not
                    // rebuilt.
                    if (cV == ConfigVersion)
                        return true;
                    ConfigVersion = cV;
                    pSystemProjectCID = getSystemProjectCID;
                    mImportChannels.Clear();
                    LoadImportChannelConfig();
                }
                return true;
            }

            catch (Exception e)
            {
                // Every failure inside, including an unknown stored format, reaches the caller as
                // CouldNotLoadConfigurationException with the original exception attached.
                throw new CouldNotLoadConfigurationException(e.Message, e);
            }
        }

        public VSTAAddInConfig GetVSTAConfig(string AddInName)
        {
            if (mImportChannels == null)
                return null;

            foreach (var mImportChannelConfig in mImportChannels)
            {
                // Exact type comparison, so subclasses of VSTAAddInConfig are skipped; the first
                // channel whose add-in value matches the name as text wins.
                if (mImportChannelConfig.GetType() != typeof(VSTAAddInConfig))
                    continue;

                var ret = (VSTAAddInConfig)mImportChannelConfig;
                if (ret.addin.Value.ToString() == AddInName)
                    return ret;
            }

            return null;
        }

        /// <summary>
        /// Loads Configuration
        /// </summary>
        /// <remarks></remarks>

        private void LoadImportChannelConfig()
        {
            lock (mConfigurationLock)
            {

                DNode ic = mConfiguration.GetDescendant("ImportChannels");

                if (ic == null)
                    return;

                foreach(DNode node in ic.Children)
                {
                    string nodeid = node.get_Attribute(BasicConfiguration.NODEID_ATTRIBUTE);
                    BasicConfiguration conf = null;
                    // that is what we get when a new DGraph is retrieved
                    switch(node.get_Attribute("type"))
                    {
                        case "PlainFolderConfig":conf = new PlainFolderConfig(nodeid);
                            break;
                        case "StandardImportConfig":conf = new StandardImportConfig(nodeid);
                            break;
                        case "VSTAAddInConfig":conf = new VSTAAddInConfig(nodeid);
                            break;
                        case "XMailFetcherConfig":conf = new XMailFetcherConfig(nodeid);
                            break;

                    }
                    if(conf == null)
                        continue;
                    conf.LoadFromDNode(node);
                    // this may change if we have more than:
                    conf.Handler = this;
                    if (conf is VSTAAddInConfig)
                        conf.InitializationParameter = ((VSTAAddInConfig)conf).addin.Value;
                    mImportChannels.Add(conf);
                }
            }
        }


        private ConfigurationLoadFact LoadDGraphFromConfig()
        {
            lock (mConfigurationLock)
            {
                // Every call starts from a new empty graph with the loaded flag cleared, whichever
                // store is used.
                mConfiguration = new DGraphClass();
                mConfigurationLoaded = false;

                object m_oBuf = null;
                if (mRunningWithDCore)
                    m_oBuf = mController.Config.GetLocalConfigData();
                else
                {
                    if (mRunningWithFileSystem)
                    {
                        // The file is read directly without the format check applied to buffers
                        // below.
                        mConfiguration.LoadFromBinaryFile(mConfigFilePath);
                        mConfigurationLoaded = true;
                        return ConfigurationLoadFact.ExistingConfigurationLoaded;
                    }

                    TCOMPCFGINFO[] cfgList = new TCOMPCFGINFO[0];
                    ConfigurationRepository cr = (ConfigurationRepository)Interaction.CreateObject(csObjCR);

                    cr.GetCompCfgList(mConnID, ref cfgList);
                    foreach (TCOMPCFGINFO cfg in cfgList)
                    {
                        // The first repository configuration whose name contains "import" in any
                        // letter case is used. If none matches, mICfgId keeps its previous value,
                        // -1 before the first match, and an empty graph is created below.
                        if (cfg.sName.ToLower().Contains("import"))
                        {
                            mICfgId = cfg.lId;
                            mIBlobId = cfg.lBlobId;
                            break;
                        }
                    }

                    if (mICfgId != -1)
                    {
                        byte[] buffer = new byte[0];
                        cr.GetCompCfgBlockData(mConnID, mICfgId, ref buffer);

                        m_oBuf = buffer;
                    }

                }

                if (m_oBuf == null)
                {

                    // Nothing is stored here; the empty graph reaches the store only on the next
                    // save.
                    mConfiguration.CreateDescendant("/ImportChannels");

                    mConfigurationLoaded = true;
                    return ConfigurationLoadFact.ConfigurationJustInitialized;
                }

                byte[] temp = (byte[])m_oBuf;
                EPersistFormat format = mConfiguration.LoadFromBuffer(ref temp);
                // Any format other than DGRAPH_BINARY leaves the loaded flag false, and LoadConfig
                // and GetConfigVersonFromX4D turn it into UnknownFormatConfigurationException.
                if (format == EPersistFormat.DGRAPH_BINARY)
                {
                    mConfigurationLoaded = true;
                    return ConfigurationLoadFact.ExistingConfigurationLoaded;
                }

                return ConfigurationLoadFact.ErrorInExistingConfiguration;
            }
        }






        #endregion

        public Dictionary<string, Type> GetAllAvailableChannelTypes()
        {
            pSystemProjectCID = getSystemProjectCID;

            var ret = new Dictionary<string, Type>();

            // Only concrete BasicConfiguration types from this assembly are listed: each is keyed
            // by its GUID text, except VSTAAddInConfig, which gets one entry per available add-in
            // name. A repeated key makes Dictionary.Add throw.
            foreach (Type astype in Assembly.GetExecutingAssembly().GetTypes())
            {
                if (!typeof(BasicConfiguration).IsAssignableFrom(astype) || astype.IsAbstract)
                    continue;

                if (astype == typeof(VSTAAddInConfig))
                {
                    // VSTA
                    var list = VSTAAddInConfig.AvailableVSTAAddins;
                    foreach (string vstaname in list)
                    {
                        ret.Add(vstaname, astype);
                    }
                }
                else
                    ret.Add(astype.GUID.ToString(), astype);
            }

            return ret;
        }

    }

}
