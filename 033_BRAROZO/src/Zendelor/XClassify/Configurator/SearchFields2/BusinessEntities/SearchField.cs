/*
 * Models one search field in the designer: its name, region type and kind, search type, a
 * FieldSettings bundle and, for any search type other than None, a SearchFieldConfig.
 * LoadFromDNode and SaveToDNode move this state between an IDNode tree and the objects. The
 * settings go first, then the serialized per-search strings under CONFIG/SC_* tags, then
 * reflection-driven property nodes under CONFIG and CONFIG_STEP_0/1. Table column inputs live both
 * in the settings' ColumnInputValues list and in the config's TableColumnInputValues dictionary,
 * and load and save copy them across. Custom event accessors record every subscriber so
 * unwireEventHandlers can detach them all at once.
 */
namespace Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities
{
    using Zendelor.DCID.Interop;
    using BRAROZO.X4D.CAT;
    using BRAROZO.X4D.CAT.Search;
    using BRAROZO.X4D.DCore.Extensions.SearchField2;
    using static BRAROZO.X4D.DCore.Extensions.SearchField2.RegionDescriptor;
    using TalneNo.X4D.SearchFieldConfig.Settings;
    using Zendelor.LibDGraph2.Interop;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Text;

	[ComVisible(false)]
    public class SearchField : INotifyPropertyChanged
    {
        /// <summary>
        /// Cleared at the start of each LoadFromDNode and set to the exception message when a
        /// config step throws, so a caller that gets false back can show the reason.
        /// </summary>
        public string LoadErrorMessage = string.Empty;
        /// <summary>
        /// Shadow list of every handler added through PropertyChanged; unwireEventHandlers walks it
        /// to detach handlers without help from the subscribers.
        /// </summary>
        private List<PropertyChangedEventHandler> propertyChanged_Delegates = new List<PropertyChangedEventHandler>();
        public IRegionTemplate RegionTemplate;
        private string _fieldName;
        private RegionKind _regionKind;
        private ERegionType _regionType;
        private SearchType _searchType;
        /// <summary>
        /// Left null by the constructor and set to null by ChangeSearchConfiguration when the
        /// search type is None; ModifySearchType creates it when it is missing.
        /// </summary>
        public SearchFieldConfig FieldConfig;
        private event PropertyChangedEventHandler propertyChanged_EventHandler;
        private event EventHandler fieldConfigModified_EventHandler;
        private List<EventHandler> fieldConfigModified_Delegates = new List<EventHandler>();
        /// <summary>
        /// Created by the constructor and by ChangeSearchConfiguration, and replaced by a loaded
        /// instance when LoadFromDNode finds a configuration that
        /// FieldSettings.IsValidConfiguration accepts. The settings getters below read through it.
        /// </summary>
        private FieldSettings _fieldSettings;

        /// <summary>
        /// Leaves every field at its default, so an instance built this way has no settings and no
        /// config, and the settings getters return null.
        /// </summary>
        private SearchField()
        {

        }

        public SearchField(string fieldName, ERegionType regionType, SearchType searchType, RegionKind regionKind)
        {
            this._fieldName = fieldName;
            this._regionKind = regionKind;
            this._regionType = regionType;
            this._searchType = searchType;
            this._fieldSettings = new FieldSettings();
            // The verify display name starts out equal to the field name; Rename keeps the two in
            // step only while they still match.
            this._fieldSettings.VerifySettings.DisplayName = fieldName;

            // With SearchType.None no config object is built, which Runnable and the None checks
            // in load and save rely on.
            if (searchType != SearchType.None)
                this.FieldConfig = new SearchFieldConfig(this, searchType);
        }

        /// <summary>
        /// Builds a short description. For a field named Total with search type Regexp, the result
        /// is "field 'Total' , searchType=Regexp" followed by the config's own text. An empty name
        /// drops the quoted part.
        /// </summary>
        public override string ToString()
        {
            string result = "field ";
            if (!string.IsNullOrEmpty(this._fieldName))
                result += "'" + this._fieldName + "' ";

            if (this._searchType != SearchType.None)
            {
                result += ", searchType=" + this._searchType.ToString();

                result += this.FieldConfig.ToString();
            }

            return result;
        }

        /// <summary>
        /// Throws away the current settings and config, builds fresh ones for the new type, then
        /// reloads from dn. Values stored in the node for the new type are picked up, and anything
        /// not stored there keeps the freshly created defaults.
        /// </summary>
        internal void ChangeSearchConfiguration(SearchType searchType, DNode dn, string projectFolder)
        {
            this._searchType = searchType;
            this._fieldSettings = new FieldSettings();

            if (searchType != SearchType.None)
                this.FieldConfig = new SearchFieldConfig(this, searchType);
            else
                this.FieldConfig = null;

            this.LoadFromDNode(projectFolder, dn);
        }

        /// <summary>
        /// Raises PropertyChanged first and FieldConfigModified second, so every property change
        /// also counts as a configuration change for FieldConfigModified subscribers.
        /// </summary>
        public void RaisePropertyChangedEvent(string propertyName)
        {
            if (this.propertyChanged_EventHandler != null)
                this.propertyChanged_EventHandler(this, new PropertyChangedEventArgs(propertyName));

            if (this.fieldConfigModified_EventHandler != null)
                this.fieldConfigModified_EventHandler(this, EventArgs.Empty);
        }

        /// <summary>
        /// The accessors keep the backing event and the delegate list in step. Removing a handler
        /// that was never added leaves both unchanged.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                propertyChanged_EventHandler += value;
                propertyChanged_Delegates.Add(value);
            }
            remove
            {
                propertyChanged_EventHandler -= value;
                propertyChanged_Delegates.Remove(value);
            }
        }

        /// <summary>
        /// Same bookkeeping as PropertyChanged; this list feeds the second loop of
        /// unwireEventHandlers.
        /// </summary>
        public event EventHandler FieldConfigModified
        {
            add
            {
                fieldConfigModified_EventHandler += value;
                fieldConfigModified_Delegates.Add(value);
            }
            remove
            {
                fieldConfigModified_EventHandler -= value;
                fieldConfigModified_Delegates.Remove(value);
            }
        }

        public string Name { [DebuggerStepThrough] get { return this._fieldName; } }

        public SearchType SearchType { [DebuggerStepThrough] get { return this._searchType; } }

        public ERegionType RegionType { [DebuggerStepThrough] get { return this._regionType; } }

        public RegionKind RegionKind { [DebuggerStepThrough] get { return this._regionKind;} }

        /// <summary>
        /// Each of these settings getters returns null instead of throwing when no FieldSettings
        /// object exists.
        /// </summary>
        public TalneNo.X4D.SearchFieldConfig.Settings.PostProcessingConfig PostProcessingSettings 
        {
            get
            {
                if (this._fieldSettings != null)
                    return this._fieldSettings.PostProcessingSettings;

                return null;
            }
        }

        public TalneNo.X4D.SearchFieldConfig.Settings.DesignConfig DesignSettings
        {
            get
            {
                if (this._fieldSettings != null)
                    return this._fieldSettings.DesignSettings;

                return null;
            }
        }


        public TalneNo.X4D.SearchFieldConfig.Settings.VerifyConfig VerifySettings
        {
            get
            {
                if (this._fieldSettings != null)
                    return this._fieldSettings.VerifySettings;

                return null;
            }
        }


        public TalneNo.X4D.SearchFieldConfig.Settings.TableExtConfig TableExtConfig
        {
            get
            {
                if (this._fieldSettings != null)
                    return this._fieldSettings.TableExtSettings;

                return null;
            }
        }


        /// <summary>
        /// False only for SearchType.None, the same case in which the constructor leaves
        /// FieldConfig null.
        /// </summary>
        public bool Runnable
        {
            get
            {
                return !(this._searchType == SearchType.None);
            }
        }

        /// <summary>
        /// Returns false for a null node or when a config phase throws, in which case
        /// LoadErrorMessage is set; otherwise returns true. For SearchType.None it returns right
        /// after the settings have been loaded.
        /// </summary>
        internal bool LoadFromDNode(string projectFolder, IDNode dn)
        {
            LoadErrorMessage = string.Empty;

            if (dn == null)
                return false;

            // A node that passes validation is loaded as a whole FieldSettings object. Otherwise
            // only the post-processing, verify and design sections are read, property by property,
            // into the existing settings objects.
            if (FieldSettings.IsValidConfiguration(dn))
            {
                this._fieldSettings = FieldSettings.LoadFromDNode(dn);
                this._fieldSettings.SetDefaultValues();
            }
            else
            {
                // These calls fill in place the objects returned by the getters, and they run
                // outside the try blocks, so an exception here propagates to the caller instead of
                // setting LoadErrorMessage.
                loadByReflection(dn, "POSTPROCESSING", typeof(TalneNo.X4D.SearchFieldConfig.Settings.PostProcessingConfig), this.PostProcessingSettings);
                loadByReflection(dn, "VERIFY", typeof(TalneNo.X4D.SearchFieldConfig.Settings.VerifyConfig), this.VerifySettings);
                loadByReflection(dn, "DESIGN", typeof(TalneNo.X4D.SearchFieldConfig.Settings.DesignConfig), this.DesignSettings);
            }

            if (this._searchType == SearchType.None)
                return true;

            try
            {
                // Each CONFIG/SC_* string is passed to its matching search configuration only when
                // it is present. If projectFolder is non-empty, a copy is also written to
                // nsf2p_load_<name>_<suffix>.xml, for example nsf2p_load_Total_rx.xml, and
                // File.WriteAllText overwrites any earlier file of that name.
                string serializedCfg = Utils.GetDNodeString(dn, "CONFIG/SC_RX");
                if (!string.IsNullOrEmpty(serializedCfg))
                {
                    this.FieldConfig.ConfigRegExpSearch.SetConfiguration(serializedCfg);

                    if (!string.IsNullOrEmpty(projectFolder))
                        File.WriteAllText(Path.Combine(projectFolder, "nsf2p_load_" + this.Name + "_rx.xml"), serializedCfg);
                }

                serializedCfg = Utils.GetDNodeString(dn, "CONFIG/SC_COLUMN");
                if (!string.IsNullOrEmpty(serializedCfg))
                {
                    this.FieldConfig.ConfigColumnSearch.SetConfiguration(serializedCfg);

                    if (!string.IsNullOrEmpty(projectFolder))
                        File.WriteAllText(Path.Combine(projectFolder, "nsf2p_load_" + this.Name + "_col.xml"), serializedCfg);
                }

                serializedCfg = Utils.GetDNodeString(dn, "CONFIG/SC_DT");
                if (!string.IsNullOrEmpty(serializedCfg))
                {
                    this.FieldConfig.ConfigDateSearch.SetConfiguration(serializedCfg);

                    if (!string.IsNullOrEmpty(projectFolder))
                        File.WriteAllText(Path.Combine(projectFolder, "nsf2p_load_" + this.Name + "_dt.xml"), serializedCfg);
                }

                serializedCfg = Utils.GetDNodeString(dn, "CONFIG/SC_NM");
                if (!string.IsNullOrEmpty(serializedCfg))
                {
                    this.FieldConfig.ConfigNumberSearch.SetConfiguration(serializedCfg);

                    if (!string.IsNullOrEmpty(projectFolder))
                        File.WriteAllText(Path.Combine(projectFolder, "nsf2p_load_" + this.Name + "_nm.xml"), serializedCfg);
                }

                serializedCfg = Utils.GetDNodeString(dn, "CONFIG/SC_STABLE");
                if (!string.IsNullOrEmpty(serializedCfg))
                {
                    this.FieldConfig.ConfigTableSearch.SetConfiguration(serializedCfg);

                    if (!string.IsNullOrEmpty(projectFolder))
                        File.WriteAllText(Path.Combine(projectFolder, "nsf2p_load_" + this.Name + "_tab.xml"), serializedCfg);
                }

                serializedCfg = Utils.GetDNodeString(dn, "CONFIG/SC_BC");
                if (!string.IsNullOrEmpty(serializedCfg))
                {
                    this.FieldConfig.ConfigBarcodeSearch.SetConfiguration(serializedCfg);

                    if (!string.IsNullOrEmpty(projectFolder))
                        File.WriteAllText(Path.Combine(projectFolder, "nsf2p_load_" + this.Name + "_bc.xml"), serializedCfg);
                }

                serializedCfg = Utils.GetDNodeString(dn, "CONFIG/SC_KEYVALUE");
                if (!string.IsNullOrEmpty(serializedCfg))
                {
                    this.FieldConfig.ConfigKeyValueSearch.SetConfiguration(serializedCfg);

                    if (!string.IsNullOrEmpty(projectFolder))
                        File.WriteAllText(Path.Combine(projectFolder, "nsf2p_load_" + this.Name + "_kv.xml"), serializedCfg);
                }

                // Called once every serialized string that was present has been applied, whichever
                // ones those were.
                this.FieldConfig.LoadBaseSearchConfigFinished();

                // Copies the persisted column list onto the config's dictionary. A column with
                // mode None that the dictionary does not contain is skipped. An unknown column
                // with any other mode throws, and the catch below turns that into a false return.
                if (this._searchType == SearchType.TableMatch)
                {
                    foreach (ColumnInputValue ci in this._fieldSettings.TableExtSettings.ColumnInputValues)
                    {
                        // The mode is stored as an int and cast back to the enum here;
                        // SyncColumnInputValues does the reverse cast when saving.
                        ColumnInputValueType mode = (ColumnInputValueType)ci.InputMode;
                        if (mode == ColumnInputValueType.None &&
                            this.FieldConfig.TableColumnInputValues.ContainsKey(ci.ColumnName) == false)
                        {
                            continue;
                        }

                        if (this.FieldConfig.TableColumnInputValues.ContainsKey(ci.ColumnName) == false)
                        {
                            throw new Exception("The search configuration doesn't contain input value entry for column " + ci.ColumnName);
                        }

                        // Updates the existing wrapper in place, because
                        // ColumnExtConfig.InputValue has no public setter.
                        ColumnInputValueWrapper iv = this.FieldConfig.TableColumnInputValues[ci.ColumnName].InputValue;
                        iv.InputSource = mode;
                        iv.StaticValue = ci.StaticValue;
                        iv.RefField = ci.RefField;
                        iv.TestValue = ci.TestValue;
                    }
                }
            }
            catch (Exception ex)
            {
                // Reports through Trace, records the message and returns false; any settings
                // already loaded above stay in place.
                Trace.WriteLine("SolutionDesigner::SearchField2::LoadFromDNode: " + this._fieldName + " - exception on loading cfg:\r\n" + ex.Message);
                this.LoadErrorMessage = ex.Message;
                return false;
            }

            try
            {
            // Reflection pass over the writable SearchFieldConfig properties under CONFIG. It runs
            // after the serialized configurations, so these property values are assigned after
            // them.
            loadByReflection(dn, "CONFIG", typeof(SearchFieldConfig), this.FieldConfig);

            if (this._searchType == SearchType.Barcode)
            {
                SyncBarcodeTypes();
            }

            // Key-value searches have two sub-steps, "0" and "1". Each step whose type is not None
            // loads its bindable config from CONFIG_STEP_0 or CONFIG_STEP_1, mirroring the loop in
            // SaveToDNode.
            if (this._searchType == SearchType.KeyValue)
            {
                string[] stepIdx = { "0", "1" };
                foreach (string curStepNr in stepIdx)
                {
                    SearchType curStepType = this.FieldConfig.GetSearchStepType(curStepNr);
                    if (curStepType == SearchType.None)
                        continue;
                    SearchFieldConfig curFieldCfg = this.FieldConfig.FindBindableObject(curStepNr);
                    loadByReflection(dn, "CONFIG_STEP_" + curStepNr, typeof(SearchFieldConfig), curFieldCfg);
                }
            }
            }
            catch (Exception ex)
            {
                // Same reporting as the first catch, so the return value alone does not show which
                // phase failed.
                Trace.WriteLine("SolutionDesigner::SearchField2::LoadFromDNode: " + this._fieldName + " - exception on loading cfg:\r\n" + ex.Message);
                this.LoadErrorMessage = ex.Message;
                return false;
            }
            
            return true;
        }

        /// <summary>
        /// Rebuilds the persisted column list from the dictionary. The list is cleared first, so
        /// with FieldConfig null it ends up empty; otherwise each dictionary entry becomes one
        /// ColumnInputValue named by its key.
        /// </summary>
        internal void SyncColumnInputValues()
        {
            this._fieldSettings.TableExtSettings.ColumnInputValues.Clear();

            if (this.FieldConfig != null)
            {
                foreach (KeyValuePair<string, ColumnExtConfig> kvp in this.FieldConfig.TableColumnInputValues)
                {
                    ColumnInputValueWrapper iv = kvp.Value.InputValue;

                    ColumnInputValue ci = new ColumnInputValue
                    {
                        ColumnName = kvp.Key,
                        InputMode = (int)iv.InputSource,
                        StaticValue = iv.StaticValue,
                        RefField = iv.RefField,
                        TestValue = iv.TestValue
                    };

                    this._fieldSettings.TableExtSettings.ColumnInputValues.Add(ci);
                }
            }
        }

        internal void SyncBarcodeTypes()
        {
            if (this.FieldConfig != null)
            {
                // currently we don't need a sync before saving
                if (this._searchType == SearchType.Barcode)
                {

                }
            }
        }

        /// <summary>
        /// Writes the field into dn and returns a text log. The log starts with the settings' own
        /// SaveToDNode result, and saveConfigElement adds a tag-and-content block for each
        /// non-empty serialized configuration. Column values are synced into the settings first, so
        /// that the settings save includes them.
        /// </summary>
        internal string SaveToDNode(IDNode dn)
        {
            if (this._searchType == SearchType.Barcode)
            {
                SyncBarcodeTypes();
            }

            SyncColumnInputValues();

            string retVal = this._fieldSettings.SaveToDNode(dn);

            // For SearchType.None only the settings are written, and no CONFIG nodes are created.
            if (this._searchType == SearchType.None)
            {
                return retVal;
            }

            saveByReflection(dn, "CONFIG", typeof(SearchFieldConfig), this.FieldConfig);

            if (this.FieldConfig != null && this.FieldConfig.ConfigRegExpSearch != null)
            {
                this.saveConfigElement(dn, "CONFIG/SC_RX", this.FieldConfig.ConfigRegExpSearch.GetConfiguration(), ref retVal);
            }

            if (this.FieldConfig != null && this.FieldConfig.ConfigColumnSearch != null)
            {
                this.saveConfigElement(dn, "CONFIG/SC_COLUMN", this.FieldConfig.ConfigColumnSearch.GetConfiguration(), ref retVal);
            }

            if (this.FieldConfig != null && this.FieldConfig.ConfigDateSearch != null)
            {
                this.saveConfigElement(dn, "CONFIG/SC_DT", this.FieldConfig.ConfigDateSearch.GetConfiguration(), ref retVal);
            }

            if (this.FieldConfig != null && this.FieldConfig.ConfigNumberSearch != null)
            {
                this.saveConfigElement(dn, "CONFIG/SC_NM", this.FieldConfig.ConfigNumberSearch.GetConfiguration(), ref retVal);
            }

            if (this.FieldConfig != null && this.FieldConfig.ConfigBarcodeSearch != null)
            {
                this.saveConfigElement(dn, "CONFIG/SC_BC", this.FieldConfig.ConfigBarcodeSearch.GetConfiguration(), ref retVal);
            }

            if (this.FieldConfig != null && this.FieldConfig.ConfigTableSearch != null)
            {
                this.saveConfigElement(dn, "CONFIG/SC_STABLE", this.FieldConfig.ConfigTableSearch.GetConfiguration(), ref retVal);
            }

            // The key-value configuration comes from GetKeyValueConfigurationForSaving rather than
            // ConfigKeyValueSearch itself. The per-step reflection blocks are written only when
            // that object is not null.
            if (this.FieldConfig.GetSearchType() == SearchType.KeyValue && this.FieldConfig.ConfigKeyValueSearch != null)
            {
                BRAROZO.X4D.CAT.Search.Configuration a = this.FieldConfig.GetKeyValueConfigurationForSaving();
                if (a != null)
                {
                    this.saveConfigElement(dn, "CONFIG/SC_KEYVALUE", a.GetConfiguration(), ref retVal);
                    string[] stepIdx = { "0", "1" };
                    foreach (string curStepNr in stepIdx)
                    {
                        SearchType curStepType = this.FieldConfig.GetSearchStepType(curStepNr);
                        if (curStepType == SearchType.None)
                            continue;
                        SearchFieldConfig curFieldCfg = this.FieldConfig.FindBindableObject(curStepNr);
                        saveByReflection(dn, "CONFIG_STEP_" + curStepNr, typeof(SearchFieldConfig), curFieldCfg);
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// A null or empty string is skipped, so it produces neither a node nor log text. Otherwise
        /// the log gains a block such as "\r\nCONFIG/SC_DT:\r\n" followed by the content, and the
        /// string is set on the node that CreateDescendant returns for the tag path.
        /// </summary>
        internal void saveConfigElement(IDNode dn, string tag, string serializedCfg, ref string xml)
        {
            if (string.IsNullOrEmpty(serializedCfg))
                return;

            xml += "\r\n" + tag + ":\r\n" + serializedCfg;

            DNode n = (DNode)dn.CreateDescendant(tag);
            n.SetValueString(serializedCfg);
        }

        /// <summary>
        /// Removes every CONFIG/SC_* subnode except the one for the current search type; a Date
        /// field, for example, keeps only CONFIG/SC_DT. Nothing is removed for SearchType.None or a
        /// null node.
        /// </summary>
        internal void PurgeNotUsedCfg(IDNode dn)
        {
            if (this._searchType == SearchType.None)
                return;

            if (dn == null)
                return;

            if (this._searchType != SearchType.Regexp)
                dn.RemoveDescendant("CONFIG/SC_RX");

            if (this._searchType != SearchType.ColumnMatch)
                dn.RemoveDescendant("CONFIG/SC_COLUMN");

            if (this._searchType != SearchType.Date)
                dn.RemoveDescendant("CONFIG/SC_DT");

            if (this._searchType != SearchType.Number)
                dn.RemoveDescendant("CONFIG/SC_NM");

            if (this._searchType != SearchType.TableMatch)
                dn.RemoveDescendant("CONFIG/SC_STABLE");

            if (this._searchType != SearchType.Barcode)
                dn.RemoveDescendant("CONFIG/SC_BC");

            if (this._searchType != SearchType.KeyValue)
                dn.RemoveDescendant("CONFIG/SC_KEYVALUE");
            
        }

        /// <summary>
        /// Maps each writable public property of t to the node at &lt;prefix&gt;/&lt;property
        /// name&gt;. Only string, int, bool, double, string dictionary, BarcodeTypes and
        /// ColumnInputValueWrapper properties are handled; properties of other types are ignored.
        /// The property list comes from t, not from the runtime type of cfgInstance.
        /// </summary>
        private void loadByReflection(IDNode dn, string subNodePrefix, Type t, object cfgInstance)
        {
            System.Reflection.PropertyInfo[] pInfos = t.GetProperties();
            foreach (var curPInfo in pInfos)
            {
                if (curPInfo.CanWrite == false)
                    continue;

                if (curPInfo.PropertyType == typeof(string))
                {
                    // Strings, ints and bools are always assigned. Ints and bools pass 0 and false
                    // as defaults, the same values that saveByReflection leaves unwritten.
                    curPInfo.SetValue(cfgInstance, Utils.GetDNodeString(dn, subNodePrefix + "/" + curPInfo.Name), null);
                }
                else if (curPInfo.PropertyType == typeof(int))
                {
                    curPInfo.SetValue(cfgInstance, Utils.GetDNodeInt(dn, subNodePrefix + "/" + curPInfo.Name, 0), null);
                }
                else if (curPInfo.PropertyType == typeof(bool))
                {
                    curPInfo.SetValue(cfgInstance, Utils.GetDNodeBoolean(dn, subNodePrefix + "/" + curPInfo.Name, false), null);
                }
                else if (curPInfo.PropertyType == typeof(double))
                {
                    // A double is assigned only when GetDNodeDouble reports success, so an absent
                    // value leaves the property as it was.
                    double d = 0;
                    if (Utils.GetDNodeDouble(dn, subNodePrefix + "/" + curPInfo.Name, ref d))
                    {
                       curPInfo.SetValue(cfgInstance, d, null);
                    }
                }
                else if (curPInfo.PropertyType == typeof(Dictionary<string,string>))
                {
                    IDNode dnList = dn.GetDescendant(subNodePrefix + "/" + curPInfo.Name);
                    if (dnList == null)
                        continue;

                    // Entries are added to the dictionary the property already holds. A key that
                    // is already present makes Add throw; for the CONFIG passes, LoadFromDNode
                    // catches that and reports a failed load.
                    Dictionary<string, string> lst = curPInfo.GetValue(cfgInstance, null) as Dictionary<string, string>;

                    foreach (IDNode item in (IDNodeCollection)dnList.GetChildrenOfType("item"))
                    {
                        DNode dnK = (DNode)item.GetDescendant("K");
                        // Items without a string K node are skipped, and a missing or non-string V
                        // node becomes an empty value.
                        if (dnK == null || dnK.DataTypeEnum != EDatatypes.edtString)
                            continue;

                        string dnV = string.Empty;
                        DNode dnDesc = (DNode)item.GetDescendant("V");
                        if (dnDesc != null && dnDesc.DataTypeEnum == EDatatypes.edtString)
                            dnV = dnDesc.GetValueString();

                        lst.Add(dnK.GetValueString(), dnV);
                    }
                }
                else if (curPInfo.PropertyType == typeof(Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities.BarcodeTypes))
                {
                    string name = Utils.GetDNodeString(dn, subNodePrefix + "/" + curPInfo.Name);
                    if (string.IsNullOrEmpty(name) == false)
                    {
                        // Parses the enum name that saveByReflection wrote with ToString. A name
                        // that is not a member makes Enum.Parse throw an ArgumentException.
                        object p = Enum.Parse(typeof(Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities.BarcodeTypes), name);
                        curPInfo.SetValue(cfgInstance, p, null);
                    }
                }
                else if (curPInfo.PropertyType == typeof(ColumnInputValueWrapper))
                {
                    // Without a subnode the wrapper is left untouched. With a subnode but an empty
                    // InputSource, only the source is reset to None and the three strings are
                    // kept. A non-empty InputSource is parsed and the three strings are reloaded.
                    IDNode dnWrapper = dn.GetDescendant(subNodePrefix + "/" + curPInfo.Name);
                    if (dnWrapper == null)
                        continue;

                    ColumnInputValueWrapper iv = (ColumnInputValueWrapper)curPInfo.GetValue(cfgInstance, null);

                    ColumnInputValueType current = ColumnInputValueType.None;

                    string dnCurrent = Utils.GetDNodeString(dnWrapper, "InputSource");
                    if (string.IsNullOrEmpty(dnCurrent) == false)
                    {
                        current = (ColumnInputValueType)Enum.Parse(typeof(ColumnInputValueType), dnCurrent);

                        iv.RefField = Utils.GetDNodeString(dnWrapper, "RefField");
                        iv.StaticValue = Utils.GetDNodeString(dnWrapper, "StaticValue");
                        iv.TestValue = Utils.GetDNodeString(dnWrapper, "TestValue");
                    }

                    iv.InputSource = current;
                }
            }
        }

        /// <summary>
        /// Mirror of loadByReflection. A value equal to its type's empty state is not written:
        /// empty string, 0, false, 0.0, empty or null dictionary, BarcodeTypes.None, or an empty
        /// wrapper. Loading such a value back therefore depends on the defaults, and
        /// CreateDescendant is called for the prefix node only for values that are written.
        /// </summary>
        private void saveByReflection(IDNode dn, string subNodePrefix, Type t, object cfgInstance)
        {
            System.Reflection.PropertyInfo[] pInfos = t.GetProperties();
            foreach (var curPInfo in pInfos)
            {
                if (curPInfo.CanWrite == false)
                    continue;

                if (curPInfo.PropertyType == typeof(string))
                {
                    string val = (string)curPInfo.GetValue(cfgInstance, null);
                    if (string.IsNullOrEmpty(val) == false)
                    {
                        DNode dnNew = (DNode)((DNode)dn.CreateDescendant(subNodePrefix)).CreateDescendant(curPInfo.Name);
                        dnNew.SetValueString(val);
                    }
                }
                else if (curPInfo.PropertyType == typeof(int))
                {
                    int val = (int)curPInfo.GetValue(cfgInstance, null);
                    if (val != 0)
                    {
                        DNode dnNew = (DNode)((DNode)dn.CreateDescendant(subNodePrefix)).CreateDescendant(curPInfo.Name);
                        dnNew.SetValueInt(val);
                    }
                }
                else if (curPInfo.PropertyType == typeof(bool))
                {
                    bool val = (bool)curPInfo.GetValue(cfgInstance, null);
                    if (val != false)
                    {
                        DNode dnNew = (DNode)((DNode)dn.CreateDescendant(subNodePrefix)).CreateDescendant(curPInfo.Name);
                        dnNew.SetValueBool(val);
                    }
                }
                else if (curPInfo.PropertyType == typeof(double))
                {
                    double val = (double)curPInfo.GetValue(cfgInstance, null);
                    if (val != 0)
                    {
                        DNode dnNew = (DNode)((DNode)dn.CreateDescendant(subNodePrefix)).CreateDescendant(curPInfo.Name);
                        dnNew.SetValueDouble(val);
                    }
                }
                else if (curPInfo.PropertyType == typeof(Dictionary<string, string>))
                {
                    Dictionary<string, string> val = curPInfo.GetValue(cfgInstance, null) as Dictionary<string, string>;
                    if (val == null || val.Count == 0)
                        continue;

                    DNode dnSec = (DNode)((DNode)dn.CreateDescendant(subNodePrefix)).CreateDescendant(curPInfo.Name);
                    foreach (KeyValuePair<string, string> item in val)
                    {
                        // Each entry becomes an item child with K and V subnodes, the shape
                        // loadByReflection reads back.
                        DNode dnNew = (DNode)dnSec.CreateChild("item", false);
                        DNode dnNew2 = (DNode)dnNew.CreateDescendant("K");
                        dnNew2.SetValueString(item.Key);
                        dnNew2 = (DNode)dnNew.CreateDescendant("V");
                        dnNew2.SetValueString(item.Value);
                    }
                }
                else if (curPInfo.PropertyType == typeof(Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities.BarcodeTypes))
                {
                    Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities.BarcodeTypes val = (Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities.BarcodeTypes)curPInfo.GetValue(cfgInstance, null);
                    if (val != Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities.BarcodeTypes.None)
                    {
                        DNode dnNew = (DNode)((DNode)dn.CreateDescendant(subNodePrefix)).CreateDescendant(curPInfo.Name);
                        dnNew.SetValueString(val.ToString());
                    }
                }
                else if (curPInfo.PropertyType == typeof(ColumnInputValueWrapper))
                {
                    // Skips null or IsEmpty wrappers. Otherwise all four subnodes are written,
                    // with InputSource stored as its enum name so that Enum.Parse can read it on
                    // load.
                    ColumnInputValueWrapper val = (ColumnInputValueWrapper)curPInfo.GetValue(cfgInstance, null);
                    if (val == null || val.IsEmpty())
                        continue;

                    DNode dnNew = (DNode)((DNode)dn.CreateDescendant(subNodePrefix)).CreateDescendant(curPInfo.Name);
                    DNode dnNew2 = (DNode)dnNew.CreateDescendant("InputSource");
                    dnNew2.SetValueString(val.InputSource.ToString());

                    dnNew2 = (DNode)dnNew.CreateDescendant("RefField");
                    dnNew2.SetValueString(val.RefField);

                    dnNew2 = (DNode)dnNew.CreateDescendant("StaticValue");
                    dnNew2.SetValueString(val.StaticValue);

                    dnNew2 = (DNode)dnNew.CreateDescendant("TestValue");
                    dnNew2.SetValueString(val.TestValue);
                }
            }
        }

        /// <summary>
        /// The display name follows the rename only if it still equals the old name, ignoring case.
        /// Renaming total to Sum while DisplayName is TOTAL sets it to Sum, but a custom
        /// DisplayName is kept.
        /// </summary>
        internal void Rename(string newName)
        {
            if (this.VerifySettings != null && this.VerifySettings.DisplayName.Equals(this._fieldName, StringComparison.OrdinalIgnoreCase))
                this.VerifySettings.DisplayName = newName;

            this._fieldName = newName;
        }

        /// <summary>
        /// A missing config is first created with type None and reset with a scan mode chosen by
        /// region kind: LastPageOnly for table columns, FirstPageOnly otherwise. Then the new types
        /// are applied, and the change is announced, which also raises FieldConfigModified.
        /// </summary>
        internal void ModifySearchType(SearchType searchType, SearchType searchTypeStep1, SearchType searchTypeStep2)
        {
            this._searchType = searchType;

            if (this.FieldConfig == null)
            {
                this.FieldConfig = new SearchFieldConfig(this, SearchType.None);
                this.FieldConfig.ResetConfiguration(this._regionKind == RegionKind.TableColumn ? ScanMode.LastPageOnly : ScanMode.FirstPageOnly);
            }

            this.FieldConfig.ModifySearchType(searchType, searchTypeStep1, searchTypeStep2);

            this.RaisePropertyChangedEvent("SearchType");
        }

        /// <summary>
        /// Diagnostic text listing only the PropertyChanged subscribers, one target per line with a
        /// count; returns "&lt;null&gt;" when no handler is attached.
        /// </summary>
        internal string dumpEventHandlers()
        {
            Delegate ev = this.propertyChanged_EventHandler;

            if (ev == null)
                return "<null>";
            if (ev.GetInvocationList().Length == 0)
                return ev.Method.Name + ": <no invocations>";

            int invocations = ev.GetInvocationList().Length;
            StringBuilder targets = new StringBuilder();
            foreach (var p in this.propertyChanged_EventHandler.GetInvocationList())
            {
                targets.Append("\r\n     " + p.Target.ToString());
            }
            return string.Format("Event: {0} still has {1} subscribers, with the following targets [{2}]", "PropertyChanged", invocations, targets.ToString());
        }

        /// <summary>
        /// Detaches every handler recorded by the add accessors of both events and clears both
        /// lists, so later raises reach no one until new handlers are added.
        /// </summary>
        internal void unwireEventHandlers()
        {
            foreach (PropertyChangedEventHandler curPCEH in this.propertyChanged_Delegates)
            {
                this.propertyChanged_EventHandler -= curPCEH;
            }
            this.propertyChanged_Delegates.Clear();

            foreach (EventHandler curPCEH in this.fieldConfigModified_Delegates)
            {
                this.fieldConfigModified_EventHandler -= curPCEH;
            }
            this.fieldConfigModified_Delegates.Clear();
        }

        /// <summary>
        /// Copies the document search mode and the four search-area bounds from another field's
        /// config. Both fields need a non-null FieldConfig.
        /// </summary>
        internal void AssignGeometry(SearchField sf)
        {
            this.FieldConfig.DocSearchMode = sf.FieldConfig.DocSearchMode;
            this.FieldConfig.HorizontalSearchAreaStart = sf.FieldConfig.HorizontalSearchAreaStart;
            this.FieldConfig.VerticalSearchAreaStart = sf.FieldConfig.VerticalSearchAreaStart;
            this.FieldConfig.HorizontalSearchAreaEnd = sf.FieldConfig.HorizontalSearchAreaEnd;
            this.FieldConfig.VerticalSearchAreaEnd = sf.FieldConfig.VerticalSearchAreaEnd;
        }
    }
}
