/*
 * Loads and resolves the verify component's settings from three DGraph layers. The layers are the
 * user's private data, the "VERIFY" custom node of the CID base configuration, and a global graph
 * taken from the platform's local config data or from a Verify.dgr file beside the entry assembly.
 * LoadComponentConfiguration(bool) must run first: under the lock it fills the layers, then
 * registers key shortcuts and builds menus through the VerifyController. Typed properties read
 * through GetData, which checks the user, base and global layers in that order; setters write only
 * to the user layer and persist it at once. DCore calls are wrapped in Platform.Invoke, with
 * results passed out through captured locals.
 */
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    public class ConfigurationController
    {
        /// <summary>
        /// Taken by the load path and IsConfigurationLoaded; the property getters and setters below
        /// do not take it.
        /// </summary>
        private readonly            Object                  loadconfigurationlock = new Object();
        private                     VerifyController        _verifyController = null;
        /// <summary>
        /// Holds the global graph; a non-null value is the only test IsConfigurationLoaded uses for
        /// "loaded".
        /// </summary>
        private                     DGraph                  _globalConfiguration = null;
        /// <summary>
        /// Holds the per-user private graph; it stays null until private data exists or
        /// SaveUserPrivateCfg creates it.
        /// </summary>
        private                     DGraph                  _userConfiguration = null;
        /// <summary>
        /// Holds the CID base configuration's "VERIFY" custom node; it stays null when the platform
        /// has no CID.
        /// </summary>
        private                     DGraph                  _baseConfiguration = null;


        /// <summary>
        /// Returns the same monitor object the load path uses, so outside callers can serialize
        /// with loading; C# monitors are reentrant for the owning thread.
        /// </summary>
        public                      Object                  SyncRoot { get { return loadconfigurationlock; } }



        // Configuration lookup priority:

        // high:   userCfg   // private user config
        // med:   basecfg   // base CID config
        // low:   maincfg   // main config

        public ConfigurationController(VerifyController controller)
        {
            _verifyController = controller;


            // Fills the old-ID to new-function maps here so that LoadShortcuts, which runs during
            // loading, can translate key entries; field initializers run before this body, so both
            // dictionaries already exist.
            addVerifyFunctionMapItem("ID_NAVIGATION_ERRORFELDVOR", "JUMP_TO_NEXT_ERRONEOUS_FIELD");
            addVerifyFunctionMapItem("ID_NAVIGATION_FELDVOR", "JUMP_TO_NEXT_FIELD");
            addVerifyFunctionMapItem("ID_NAVIGATION_GROUPVOR", "JUMP_TO_NEXT_FIELDGROUP");
            addVerifyFunctionMapItem("ID_NAVIGATION_GROUPBACK", "JUMP_TO_PREV_FIELDGROUP");

            addVerifyFunctionMapItem("ID_BEARBEITEN_CREATEDOCUMENTSTRUCTURE", "RECREATE_DOCUMENT_RESULT");
            addVerifyFunctionMapItem("ID_DATEI_AUFTRAGBEENDEN", "SAVE_JOB");
            addVerifyFunctionMapItem("ID_DATEI_AUFTRAGABBRECHEN", "CANCEL_JOB");
            addVerifyFunctionMapItem("ID_BEARBEITEN_SHOWDBDIALOG", "SHOW_DB_DIALOG");
            addVerifyFunctionMapItem("ID_BEARBEITEN_HIDEDBDIALOG", "CLOSE_DB_DIALOG");
            addVerifyFunctionMapItem("ID_BEARBEITEN_INSERTROW", "INSERT_TABLE_ROW_BEFORE_CURRENT");
            addVerifyFunctionMapItem("ID_BEARBEITEN_ADDROW", "INSERT_TABLE_ROW_AFTER_CURRENT");
            addVerifyFunctionMapItem("ID_BEARBEITEN_DELETEROW", "DELETE_TABLE_ROW");

            addVerifyFunctionMapItem("ID_DOKUMENT_MERGEWITHNEXTDOCUMENT", "MERGE_WITH_NEXT_DOCUMENT");
            addVerifyFunctionMapItem("ID_DOKUMENT_MERGEWITHPREVDOCUMENT", "MERGE_WITH_PREVIOUS_DOCUMENT");
            addVerifyFunctionMapItem("ID_DOKUMENT_SPLITCURRENTDOCUMENT", "SPLIT_DOCUMENT");
            addVerifyFunctionMapItem("ID_DOKUMENT_SETLASTDOCUMENT", "MERGE_DOCUMENTS_UNTIL_PAGE");

            addVerifyFunctionMapItem("ID_CONTEXT_MARKASANLAGE", "MARK_AS_ATTACHMENT");
            addVerifyFunctionMapItem("ID_CONTEXT_MARKASANLAGE2", "ADD_TO_PREVIOUS_DOCUMENT_AS_ATTACHMENT");
            addVerifyFunctionMapItem("ID_BEARBEITEN_DELETEDOC", "DELETE_DOCUMENT");
            addVerifyFunctionMapItem("ID_BEARBEITEN_RESTOREDOC", "RESTORE_DOCUMENT");
            addVerifyFunctionMapItem("ID_BEARBEITEN_DELETEPAGE", "DELETE_PAGE");
            addVerifyFunctionMapItem("ID_BEARBEITEN_DELETE_ERROR_STATE_PAGE", "RESTORE_PAGE");
            addVerifyFunctionMapItem("ID_BEARBEITEN_SHOWLIST", "SHOW_AUTOCOMPLETION_LIST");
            addVerifyFunctionMapItem("ID_BEARBEITEN_SELECTALLROWS", "TOGGLE_MARKER_MODE");
            addVerifyFunctionMapItem("ID_DATEI_ERRORJOB", "SEND_JOB_TO_SUPERVISOR");

            addVerifyFunctionMapItem("ID_BEARBEITEN_EVAUATERESULT", "REVALIDATE_DOCUMENT");
        }

        /// <summary>
        /// Two dictionaries mirror each other; each pair registered in the constructor has unique
        /// keys on both sides, so a round trip returns the starting name.
        /// </summary>
        private Dictionary<string, string> oldToNewVerifyFunction = new Dictionary<string, string>();
        private Dictionary<string, string> newToOldVerifyFunction = new Dictionary<string, string>();

        private void addVerifyFunctionMapItem(string oldFunction, string newFunction)
        {
            // Uses indexer assignment, so a repeated name overwrites the earlier entry instead of
            // throwing; if two old IDs shared a new name, the reverse map would keep the last one.
            oldToNewVerifyFunction[oldFunction] = newFunction;
            newToOldVerifyFunction[newFunction] = oldFunction;
        }

        private void Clear()
        {
            // Drops the references to all three layers, user layer included, so after a reload the
            // user layer exists only if LoadPrivateComponentConfiguration finds stored data.
            _globalConfiguration = null;
            _userConfiguration = null;
            _baseConfiguration = null;
        }

        private bool IsConfigurationLoaded()
        {
            lock (loadconfigurationlock)
            {
                return (_globalConfiguration != null);
            }
        }

        public void LoadComponentConfiguration(bool forceReload = false)
        {
            lock (loadconfigurationlock)
            {
                // A forced reload clears the layers so that the loaded check below fails and every
                // layer is rebuilt.
                if (forceReload)
                {
                    Clear();
                }
                if (!IsConfigurationLoaded())
                {
                    // Assigned inside the invoked lambda and read afterwards, which is why it is a
                    // captured local rather than a return value.
                    object localGlobalCfg = null;
                    _verifyController.Platform.Invoke(new Action(() =>
                    {
                        // Sets the script manager's "AddTypeLib" extended property in the same
                        // invoked block, before the local config data is fetched.
                        _verifyController.Platform.DCoreController.ScriptManager.ExtendedProperty["AddTypeLib"] = "{ADC2BDC7-B28A-11D5-B7D3-0050DA46999B}";
                        localGlobalCfg = _verifyController.Platform.DCoreController.Config.GetLocalConfigData();
                    }));
                    if (localGlobalCfg != null)
                    {
                        var configuration = new DGraph();
                        // The stored data must be a byte array; any other object makes this cast
                        // throw. A second variable is passed because LoadFromBinaryBuffer takes
                        // the buffer by ref.
                        var buffer = (byte[])localGlobalCfg;
                        var buffer2 = buffer;
                        configuration.LoadFromBinaryBuffer(ref buffer2);
                        // Overload resolution picks the private DGraph overload, which installs
                        // the graph and builds shortcuts and menus.
                        LoadComponentConfiguration(configuration);
                    }
                    else
                    {
                        // Fallback source: Verify.dgr in the directory of the entry assembly.
                        var localAppData = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location), "Verify.dgr");
                        if (File.Exists(localAppData))
                        {
                            Logger.Instance.LogDebug("Configuration file found");
                            var configuration = new DGraph();
                            configuration.LoadFromFile(localAppData);
                            // Serialized so that the file's contents can be stored as the
                            // platform's local config data.
                            var data = configuration.SaveToBinaryBuffer();

                            // store the default config loaded from the standard cfg file as local config data
                            _verifyController.Platform.Invoke(new Action(() =>
                            {
                                // After this write, later loads take the first branch and read the
                                // stored buffer instead of the file.
                                _verifyController.Platform.DCoreController.Config.SetLocalConfigData("DGraph", data);
                            }));

                            LoadComponentConfiguration(configuration);
                        }
                        else
                        {
                            // With neither source present the lock is released and the global
                            // layer stays null, so the next call tries to load again.
                            throw new Exception("Configuration file not found");
                        }
                    }

                    // Must follow the overload call above, because its Clear nulls the user layer;
                    // this is also why the menus are built before any user values are present.
                    LoadPrivateComponentConfiguration();
                }
            }
        }



        #region PrivateComponentConfiguration

        /// <summary>
        /// Builds the key as role display name + "_LOCAL_CONFIG_" + OS user name, so each OS user
        /// gets separate private data per component role.
        /// </summary>
        private string getPrivateCfgName()
        {
            string ret = string.Empty;
            _verifyController.Platform.Invoke(new Action(() =>
            {
                ret = _verifyController.Platform.DCoreController.Config.GetComponentRoleDisplayName() + "_LOCAL_CONFIG_" + Environment.UserName;
            }));
            return ret;
        }

        /// <summary>
        /// Serializes the whole user graph and stores it under the per-user name; callers must make
        /// sure _userConfiguration is non-null, as SaveUserPrivateCfg does.
        /// </summary>
        private void SavePrivateComponentConfiguration()
        {
            _verifyController.Platform.Invoke(new Action(() =>
            {
                var buff = _userConfiguration.SaveToBinaryBuffer();
                _verifyController.Platform.DCoreController.Config.SetPrivateConfigData(getPrivateCfgName(), "DGraph", buff);
            }));
        }

        /// <summary>
        /// When no private data is stored, _userConfiguration is left unchanged, which after a load
        /// means null.
        /// </summary>
        private void LoadPrivateComponentConfiguration()
        {
            _verifyController.Platform.Invoke(new Action(() =>
            {
                object localPrivateCfg = null;

                localPrivateCfg = _verifyController.Platform.DCoreController.Config.GetPrivateConfigData(getPrivateCfgName());
                if (localPrivateCfg != null)
                {
                    var buffer = (byte[])localPrivateCfg;
                    _userConfiguration = new DGraph();
                    var tmp = buffer;
                    _userConfiguration.LoadFromBinaryBuffer(ref tmp);
                }
            }));
        }

        #endregion
        #region Configuration Values

        /// <summary>
        /// Stored as the enum's integer text; if no layer has the node, 0 is cast to EImageTag.
        /// </summary>
        public EImageTag SelectedImage
        {
            get
            {
                return (EImageTag)GetData("Screen\\ImageType", 0);
            }
            set
            {
                // Each set writes to the user layer and saves the whole private graph immediately.
                SaveUserPrivateCfg("Screen\\ImageType", ((int)value).ToString());
            }
        }

        /// <summary>
        /// True only for exactly 1; for example a stored "2" reads as false.
        /// </summary>
        public bool MarkerMode
        {
            get
            {
                return (GetData("Screen\\SELECT_ALL_FIELDS", 0) == 1);
            }
            set
            {
                SaveUserPrivateCfg("Screen\\SELECT_ALL_FIELDS", value ? "1" : "0");
            }
        }

        public bool AlwaysLoadFirstJob
        {
            get
            {
                return (GetData("Global/Property/AUTO_START_JOB", 0) == 1);
            }
        }

        /// <summary>
        /// Defaults to 1, so the job list is shown when no layer defines the property.
        /// </summary>
        public bool ShowJobListAfterStart
        {
            get
            {
                return (GetData("Global/Property/AUTO_START_JOBLIST", 1) == 1);
            }
        }

        /// <summary>
        /// Returns the raw integer, 60 when unset; no range check is applied.
        /// </summary>
        public Int32 ReloadJobListInterval
        {
            get
            {
                return GetData("Global/Property/AUTO_RELOAD_JOBLIST", 60);
            }
        }

        public bool ShowBRAROZOLogo
        {
            get
            {
                return GetData("Global/Property/SHOW_LOGO", 1) == 1;
            }
        }

        /// <summary>
        /// Delegates to IsFunctionEnable, which reports true unless the
        /// "Functions/ALLOW_APPROVED_DOC/Enable" node holds something other than "1".
        /// </summary>
        public bool AllowApproveDocument
        {
            get
            {
                return IsFunctionEnable("ALLOW_APPROVED_DOC");
            }
        }

        public bool IsSaveRotatedImagesOn
        {
            get
            {
                return (GetData("Global/Property/IV_SAVE_ROTATED_IMAGE", 1) == 1);
            }
        }

        public bool IsAutoRotateImagesOn
        {
            get
            {
                return (GetData("Global/Property/IV_AUTO_ROTATE_IMAGE", 1) == 1);
            }
        }

        /// <summary>
        /// Kept in memory only and never persisted; keys are image tag strings.
        /// </summary>
        private Dictionary<string, bool> _imageTypeVisibility = new Dictionary<string, bool>();

        public void SetImageTypeVisible(string ImageTag, bool val)
        {
            _imageTypeVisibility[ImageTag] = val;
        }

        public void ResetImageTypeVisible()
        {
            _imageTypeVisibility.Clear();
        }

        public string SuperDocFilterProperty { get; set; }

        /// <summary>
        /// A tag that was never set counts as visible, so an empty map shows every image type.
        /// </summary>
        public bool IsImageTypeVisible(string ImageTag)
        {
            bool val;
            if (_imageTypeVisibility.TryGetValue(ImageTag, out val))
            {
                return val;
            }
            return true;
        }

        /// <summary>
        /// Returns a copy, so callers can enumerate it while SetImageTypeVisible or
        /// ResetImageTypeVisible change the live map.
        /// </summary>
        public Dictionary<string, bool> GetImageTypeVisibilities()
        {
            return new Dictionary<string, bool>(_imageTypeVisibility);
        }

        /// <summary>
        /// Returns all properties the client UI needs to know:
        /// Some from DCore, some from global and user configuration.
        /// </summary>
        public void GetConfiguration(Response CurrentResponse)
        {
            // Every feature element below is created under this "EnabledFeatures" element;
            // booleans are written as "1" or "0".
            XmlElement features = CurrentResponse.CreateXMLElement("EnabledFeatures", null);

            // DCore Features
            XmlElement pdbXml = CurrentResponse.CreateXMLElement("ProductionDatabase", features);
            XmlElement snippetElement = CurrentResponse.CreateXMLElement("SnippetMode", features);
            snippetElement.SetAttribute("IsEnabled", (_verifyController.VerifyCoreInst.SnippetMode) ? "1" : "0");

            // Global Configuration Features
            XmlElement approveElement = CurrentResponse.CreateXMLElement("AllowSetApproveDocument", features);
            approveElement.SetAttribute("IsEnabled", AllowApproveDocument ? "1" : "0");
            XmlElement exitElement = CurrentResponse.CreateXMLElement("LeaveBatchNeedsConfirmation", features);
            exitElement.SetAttribute("IsEnabled", IsGlobalFlagEnabled("BATCH_EXIT_QUESTIONS") ? "1" : "0");

            // User Configuration Features
            XmlElement markerElement = CurrentResponse.CreateXMLElement("MarkerMode", features);
            markerElement.SetAttribute("IsEnabled", MarkerMode ? "1" : "0");
            XmlElement imageElement = CurrentResponse.CreateXMLElement("SelectedImage", features);
            imageElement.SetAttribute("Value", ((int)SelectedImage).ToString());
            XmlElement loadJobElement = CurrentResponse.CreateXMLElement("AlwaysLoadFirstJob", features);
            loadJobElement.SetAttribute("Value", AlwaysLoadFirstJob ? "1" : "0");
            XmlElement showJobListElement = CurrentResponse.CreateXMLElement("ShowJobListAfterStart", features);
            showJobListElement.SetAttribute("Value", ShowJobListAfterStart ? "1" : "0");
            XmlElement rejectDocElement = CurrentResponse.CreateXMLElement("ReloadJobListInterval", features);
            rejectDocElement.SetAttribute("Value", ReloadJobListInterval.ToString());
            XmlElement authorSumElement = CurrentResponse.CreateXMLElement("ShowLogo", features);
            authorSumElement.SetAttribute("Value", ShowBRAROZOLogo ? "1" : "0");

            // Stays "0" if the parameter lookup throws; when the lookup succeeds, the + "" turns a
            // null result into an empty string.
            var webVerify_Menu_NoHover = "0";
            _verifyController.Platform.Invoke(new Action(() =>
            {
                var isSchemaIndependent = _verifyController.Platform.DCoreController.Config.SupportsFeature(ECoreFeature.coreFeatureProductionDB);
                // The production-database flag needs a DCore call, so its attribute is set inside
                // the invoked block instead of beside the element's creation.
                pdbXml.SetAttribute("IsEnabled", (isSchemaIndependent) ? "1" : "0");

                try
                {
                    webVerify_Menu_NoHover = _verifyController.Platform.DCoreController.Config.GetGlobalParameter("WebVerify:Menu_NoHover") + "";
                }
                catch (Exception ex)
                {
                    Logger.Instance.LogException(ex);
                }
            }));
            var menu_NoHoverElement = CurrentResponse.CreateXMLElement("WebVerify_Menu_NoHover", features);
            menu_NoHoverElement.SetAttribute("IsEnabled", webVerify_Menu_NoHover);

            // Image visibility
            var visibilities = CurrentResponse.CreateXMLElement("ImageVisibility", null);
            // Each stored tag becomes one attribute named after the tag; with an empty map the
            // element has no attributes.
            foreach (var visibility in GetImageTypeVisibilities())
            {
                visibilities.SetAttribute(visibility.Key, visibility.Value ? "1" : "0");
            }
            // Property used for SuperDoc Filtering
            var superDocfilter = CurrentResponse.CreateXMLElement("SuperDocFilterProperty", null);
            superDocfilter.SetAttribute("Name", SuperDocFilterProperty);
        }

        private void SaveUserPrivateCfg(string path, string value)
        {
            // Creates the user layer on first write so that a user without stored private data can
            // still save settings.
            if (_userConfiguration == null)
            {
                _userConfiguration = new DGraph();
            }

            // CreateDescendant builds any missing nodes along the path; the value is stored as a
            // string attribute named "Value".
            var node = _userConfiguration.CreateDescendant(path);
            node.set_Attribute("Value", value);

            SavePrivateComponentConfiguration();
        }

        /// <summary>
        /// retrieves a dgraph node
        /// </summary> 
        private DNode GetDataNode(string path)
        {
            DNode node = null;
            // user cfg has highest priority

            if (_userConfiguration != null)
                node = _userConfiguration.GetDescendant(path);

            if (node == null && _baseConfiguration != null) // base CID config topic: VERIFY)
                node = _baseConfiguration.Root.GetDescendant(path);

            if (node == null && _globalConfiguration != null)
                node = _globalConfiguration.Root.GetDescendant(path);

            return node;
        }

        /// <summary>
        /// Returns the default only when no layer has the node. A node with a non-numeric "Value"
        /// makes int.Parse throw. Example: user layer "2" and global "0" for the same path give 2.
        /// </summary>
        private Int32 GetData(string path, Int32 defaultValue)
        {
            Int32 val = defaultValue;
            DNode node = GetDataNode(path);
            if (node != null)
                val = int.Parse(node.get_Attribute("Value"));
            return val;
        }

        #endregion
        /// <summary>
        /// Replaces every layer with the given global graph, takes the base layer from the CID if
        /// one exists, and then registers shortcuts before building the default menu, help entries
        /// and menu states, in that order.
        /// </summary>
        private void LoadComponentConfiguration(DGraph dgCfg)
        {
            Clear();

            _globalConfiguration = dgCfg;

            _verifyController.Platform.Invoke(new Action(() =>
            {
                if ((_verifyController.Platform.DCoreController.Config.CID) != null)
                {
                    _baseConfiguration = _verifyController.Platform.DCoreController.Config.CID.BaseConfiguration.get_CustomNode("VERIFY");
                }
                
            }));

            LoadShortcuts();
            _verifyController.MenuController.CreateDefaultMenu();
            _verifyController.HelpController.AddHelpToMenu(_verifyController.MenuController.HelpMenu);
            _verifyController.MenuController.LoadMenuStatesConfiguration(null);
        }

        #region KeyCode Handling
        #region Old Verify Shortcut Keys

        /// <summary>
        /// Decodes the Shift bitmask: 4 means Control, 8 means Alt and 16 means Shift. For example,
        /// 20 sets Control and Shift. A missing Shift entry yields an empty string, and int.Parse
        /// throws on it.
        /// </summary>
        private void CreateShortcut(DNode dnKey, string commandId)
        {
            string sKeyName = getNodeStringValue(dnKey, "KeyName");
            string sKeyCode = getNodeStringValue(dnKey, "KeyCode");
            string sCommand = commandId;
            bool bControl = false;
            bool bShift = false;
            bool bAlt = false;
            int iShift = int.Parse(getNodeStringValue(dnKey, "Shift"));

            bControl = ((iShift & 4) > 0);
            bShift = ((iShift & 16) > 0);
            bAlt = ((iShift & 8) > 0);

            _verifyController.MenuController.AddShortcut(sKeyCode, sKeyName, sCommand, 0, bControl, bShift, bAlt);
        }

        /// <summary>
        /// Returns an empty string when the node is null, the path is missing, or the subnode is
        /// not of the string type.
        /// </summary>
        private static string getNodeStringValue(DNode node, String path)
        {
            string retVal = string.Empty;

            if (node != null)
            {
                DNode subnode = node.GetDescendant(path);
                if (subnode != null && subnode.DataTypeEnum == EDatatypes.cfgString)
                {
                    retVal = subnode.GetValueString();
                }
            }

            return retVal;
        }

        // function conversion
        private string convertOldVerifyFunctionNameToNewVerifyFunctionName(string oldVerifyFunctionName)
        {
            if (!string.IsNullOrEmpty(oldVerifyFunctionName) && oldToNewVerifyFunction.ContainsKey(oldVerifyFunctionName))
            {
                return oldToNewVerifyFunction[oldVerifyFunctionName];
            }
            return null;
        }

        /// <summary>
        /// Inverse of the map above; it returns null for null, empty or unknown names.
        /// </summary>
        public string convertNewVerifyFunctionNameToOldVerifyFunctionName(string newVerifyFunctionName)
        {
            if (!string.IsNullOrEmpty(newVerifyFunctionName) && newToOldVerifyFunction.ContainsKey(newVerifyFunctionName))
            {
                return newToOldVerifyFunction[newVerifyFunctionName];
            }
            return null;
        }

        #endregion

        #region Local Configurogram Functions

        /// <summary>
        /// Defaults to enabled: a missing function node, a missing "Enable" child or an exception
        /// all give true. Otherwise only exactly "1" is true, so "0" gives false.
        /// </summary>
        public bool IsFunctionEnable(string function)
        {
            try
            {
                var node = GetDataNode("Functions/" + function);
                if (node != null)
                {
                    var value = node.GetDescendant("Enable");
                    if (value != null)
                    {
                        return (value.GetValueString() == "1");
                    }
                }
            }
            catch (System.Exception ex)
            {
                Logger.Instance.LogException(ex);
            }
            return true;
        }

        /// <summary>
        /// Treats a missing flag as enabled (default 1). A non-numeric value throws in GetData, is
        /// logged here and also yields true.
        /// </summary>
        public bool IsGlobalFlagEnabled(string flagname)
        {            
            try
            {
                return GetData("Global/Property/"+flagname,1) == 1;
            }            
            catch (System.Exception ex)
            {
                Logger.Instance.LogException(ex);
            }
            return true;
        }



        #endregion

        /// <summary>
        /// Each child of "Keys" uses its Type as the old command ID; children without a mapped new
        /// function get no shortcut.
        /// </summary>
        private void LoadShortcuts()
        {
            if (_globalConfiguration != null)
            {
                var keys = _globalConfiguration.Root.GetDescendant("Keys").Children;
                foreach (DNode dnKey in keys)
                {
                    var verifyFunctionName = convertOldVerifyFunctionNameToNewVerifyFunctionName(dnKey.Type);
                    if (!string.IsNullOrEmpty(verifyFunctionName))
                    {
                        CreateShortcut(dnKey, verifyFunctionName);
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Two-letter codes are first widened to a specific culture, for example "de" to "de-DE".
        /// If that fails, "xx-XX" is built from the code. Any culture that still fails to parse
        /// leaves the default 1033.
        /// </summary>
        public static int LanguageToMicrosoftLanguageId(string language)
        {
            if (language.Length == 2)
            {
                try
                {
                    language = CultureInfo.CreateSpecificCulture(language).Name;
                }
                catch (Exception)
                {
                    language = language + "-" + language.ToUpper();
                }
            }
            int id = 1033; // default en-US

            try
            {
                id = new System.Globalization.CultureInfo(language).LCID;
                // map Spanish (modern sort) to the traditional Spanish LCID
                if (id == 3082)
                {
                    id = 1034;
                }
            }
            catch (Exception)
            {
            }

            Logger.Instance.LogInfo("Determined LCID " + id + " for this connection's language " + language + ".");

            return id;
        }
    }
}
