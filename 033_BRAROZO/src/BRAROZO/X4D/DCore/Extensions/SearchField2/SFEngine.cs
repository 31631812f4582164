/*
 * Runs the configured SF2 searches (regular expression, column match, table match, date, number,
 * barcode and two-step key/value) over a SuperDoc's free text and writes the results into result
 * documents (RID). The engine is prepared in a fixed order: OnConnect publishes it under the
 * extended property "AE::SearchField2", InitializeNewCID builds a ConfigHandler and loads the
 * search fields and constraints, and OnClientEntered makes the client context available.
 * OnClientLeaved and Dispose release the CAT database DataSet and the cached SuperDoc free text.
 * Public entry points unwrap COM pointers, resolve the search field (from _fields or from an
 * inline XML configuration), attach the CAT DB on demand and call Run, which calls the CAT search
 * Engine and maps its output through MatchMapper. searchResultToRID copies a result, its
 * master-data subfields and its alternatives into the RID, and ExecuteGeneratingConstraint checks
 * and fills the constraint groups registered while loading.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Zendelor.DCore.Interop;
using _Controller = Zendelor.DCore.Interop._Controller;
using ELogMsgCategory = Zendelor.DCore.Interop.ELogMsgCategory;
using Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities;
using SearchType = Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities.SearchType;
using SearchType2 = BRAROZO.X4D.SearchField2.Interface.SearchType;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using IRect = Zendelor.DRID.Interop.IRect;
using IRegion = Zendelor.DRID.Interop.IRegion;
using DateSearch = BRAROZO.X4D.CAT.Search.DateSearch;
using NumberSearch = BRAROZO.X4D.CAT.Search.NumberSearch;
using BarcodeSearch = BRAROZO.X4D.CAT.Search.BarcodeSearch;
using Zendelor.DRID.Interop;
using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.CAT.Search;
using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.SearchField2.Interface;
using BRAROZO.X4D.CAT;
using System.Drawing;
using BRAROZO.X4D.CAT.Extended;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.FreeText;
using TalneNo.X4D.SearchFieldConfig.Settings;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    /// <summary>
    /// COM-visible with a fixed class id and no generated class interface, so COM callers reach it
    /// through ISF2Engine. Because it derives from MarshalByRefObject, it can also be used through
    /// a remoting proxy; InitializeLifetimeService below keeps such a proxy from expiring.
    /// </summary>
    [Guid("5A159B25-3442-4EEE-877D-345984D16FD5"),
    ClassInterface(ClassInterfaceType.None)]
    public class SFEngine : MarshalByRefObject, ISF2Engine, IDisposable
    {
        /// <summary>
        /// Passed as the title argument of every message sent to the controller log in traceLow.
        /// </summary>
        private const string csTitle = "Extensions.SF2.SFEngine";
        /// <summary>
        /// These two categories are built by casting raw values to ELogMsgCategory. They are used
        /// only by trace_debug2 and trace_debug3 and are not named members of the enum.
        /// </summary>
        private const ELogMsgCategory crMsgDebug2 = (ELogMsgCategory)0x800;
        private const ELogMsgCategory crMsgDebug3 = (ELogMsgCategory)0x1000;
        /// <summary>
        /// Set in the finally block of Dispose. From then on trace and traceException bypass the
        /// controller and write through Extender.safeTrace, and every search entry point throws
        /// ObjectDisposedException.
        /// </summary>
        private bool _disposed = false;

        /// <summary>
        /// Created in the constructor before _matchMapper, because its traceDebug method is handed
        /// to MatchMapper as the logging callback.
        /// </summary>
        private TraceServiceFake _t = null;

        /// <summary>
        /// Host controller. It supplies configuration, logging, the CAT database utilities, field
        /// formatting and the script manager. When it is null, traceLow falls back to
        /// Extender.safeTrace.
        /// </summary>
        internal _Controller _ctr = null;
        /// <summary>
        /// Read in OnConnect from the "x4dv5" feature flag. It decides whether attachCATDB takes
        /// the DataSet from the DCat2 database or loads one from disk, and whether cleanCATDB
        /// disposes it.
        /// </summary>
        private bool _x4dv5;

        /// <summary>
        /// Search fields keyed by search/region name, replaced by loadProjectConfig. The field is
        /// null until the first load, so every method that reads it depends on InitializeNewCID
        /// having run.
        /// </summary>
        private Dictionary<string, SearchField> _fields = null;
        /// <summary>
        /// True when at least one loaded field has a search type other than None.
        /// ExecuteOnCompleteSearches returns false at once while it is false.
        /// </summary>
        private bool _searchesExist = false;
        /// <summary>
        /// True when any field, or either step of a key/value field, needs master data (column or
        /// table match, or a barcode search with a table). attachCATDB does nothing unless it is
        /// set.
        /// </summary>
        private bool _catDbNeeded;
        /// <summary>
        /// Set only by OnClientEntered and cleared on client leave, on config reload and on
        /// dispose. GetDefinedSearches and GetSearchConfiguration throw while it is false.
        /// </summary>
        private bool _clientContextAvailable;
        /// <summary>
        /// Guards loadProjectConfig so that repeated calls reuse the loaded fields;
        /// InitializeNewCID clears it to force a reload.
        /// </summary>
        private bool _cfgLoaded;
        private ConfigHandler _cfgHandler;
        /// <summary>
        /// Marks that _catdb holds a usable DataSet. It is set only after a successful attach, so a
        /// failed attach is retried on the next call.
        /// </summary>
        private bool _catDdAttached = false;
        /// <summary>
        /// Master-data DataSet used to read result rows by RowId in searchResultToRID and passed to
        /// the CAT Engine and MatchMapper. It is null until attachCATDB succeeds.
        /// </summary>
        private DataSet _catdb = null;
        /// <summary>
        /// Name read from the SF2/Freetext/DefaultFreetext custom node, or empty. It is passed to
        /// every Engine.DoSimpleSearches call.
        /// </summary>
        private string _defaultFreetextName = null;
        /// <summary>
        /// Turns raw Engine results into SearchResult objects. It is built in the constructor with
        /// the engine's debug trace as callback.
        /// </summary>
        private MatchMapper _matchMapper = null;

        /// <summary>
        /// Created in OnConnect only when the host component implements IVerifyCore, so it stays
        /// null in other hosts. It is disposed with the engine.
        /// </summary>
        internal VerifyHandler Verify;

        /// <summary>
        /// Free text of the SuperDoc last searched, cached by SuperDoc id in
        /// loadFreeTextForSuperDoc. It also supplies the page-to-sheet index map used by
        /// reindexSheetIndex.
        /// </summary>
        private SuperFreeText _ft;

        #region Dispose

        /// <summary>
        /// Releases the CAT DB, the cached free text and the verify handler in that order. Any
        /// exception is only traced, and the finally block always marks the engine disposed and
        /// clears the state flags, so a failing release still leaves the engine unusable rather
        /// than half-open.
        /// </summary>
        void IDisposable.Dispose()
        {
            Extender.safeTrace("SFEngine::Dispose", "");
            try
            {
                cleanCATDB();
                if (_ft != null)
                {
                    Extender.safeTrace("Dispose", "dispose _ft");
                    ((IDisposable)_ft).Dispose();
                    _ft = null;
                }

                if (Verify != null)
                {
                    ((IDisposable)Verify).Dispose();
                    Verify = null;
                }
            }
            catch (Exception e)
            {
                Extender.safeTraceException("SFEngine::IDisposable.Dispose", e);
            }
            finally
            {
                _disposed = true;
                _clientContextAvailable = false;
                _cfgLoaded = false;
                _catDdAttached = false;
            }
        }

        #endregion


        #region Trace Requests

        /// <summary>
        /// Convenience wrappers that fix the log category and forward to trace. The debug2 and
        /// debug3 variants use the cast categories declared at the top.
        /// </summary>
        internal void trace_warn(string source, string message)
        {
            trace(ELogMsgCategory.crMsgWarning, source, message);
        }

        internal void trace_debug(string source, string message)
        {
            trace(ELogMsgCategory.crMsgDebug, source, message);
        }

        internal void trace_debug2(string source, string message)
        {
            trace(crMsgDebug2, source, message);
        }

        internal void trace_debug3(string source, string message)
        {
            trace(crMsgDebug3, source, message);
        }

        /// <summary>
        /// Central trace entry. After dispose it goes straight to Extender.safeTrace, because the
        /// controller may already be gone; otherwise it calls traceLow. Exceptions from logging are
        /// swallowed after a safe trace, so a logging failure never interrupts a search.
        /// </summary>
        internal void trace(ELogMsgCategory category, string source, string message)
        {

            try
            {
                if (_disposed)
                {
                    Extender.safeTrace(source, message);
                    return;
                }
                traceLow(category, source, message);
            }
            catch (Exception e)
            {
                Extender.safeTraceException("trace", e);
            }
        }

        /// <summary>
        /// Formats the exception as "TypeName: Message" and logs it as an error, with the same
        /// disposed fallback and swallowing of logging failures as trace. Callers rethrow the
        /// original exception themselves.
        /// </summary>
        internal void traceException(string source, Exception e)
        {
            try
            {
                string message = e.GetType().ToString() + ": " + e.Message;
                if (_disposed)
                {
                    Extender.safeTrace(source, message);
                    return;
                }
                traceLow(ELogMsgCategory.crMsgError, source, message);
            }
            catch (Exception e1)
            {
                Extender.safeTraceException("traceException", e1);
            }
        }

        /// <summary>
        /// Writes to the controller log with csTitle as title, or to Extender.safeTrace when no
        /// controller is set (for example when the engine was built with a null controller).
        /// </summary>
        private void traceLow(ELogMsgCategory category, string source, string message)
        {
            if (_ctr == null)
            {
                Extender.safeTrace(source, message);
                return;
            }
            _ctr.LogMessage(ELogMsgSource.crMessage, category, csTitle, source, message, null);
        }

        #endregion

        /// <summary>
        /// Returning null gives the remoting object an unlimited lease, so a proxy held by the host
        /// does not expire while idle.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        internal static string GetAltValueTag(string fieldName, int altIndex)
        {
            return "@sf2@av@" + fieldName + "@" + altIndex.ToString();
        }

        internal string RejectChar = "@";

        public SFEngine(_Controller App)
        {
            _ctr = App;
            _t = new TraceServiceFake(this);
            _matchMapper = new MatchMapper(_t.traceDebug);
        }

        /// <summary>
        /// Returns the assembly's file version followed by a space and the assembly path, read from
        /// the file on disk.
        /// </summary>
        public string GetVersion()
        {
            string location = this.GetType().Assembly.Location;
            FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(location);
            return versionInfo.FileVersion + " " + location;
        }

        /// <summary>
        /// Feature values 0 through 4 are reported as supported; any other value is logged as
        /// unknown and yields false. An exception while checking is traced and also yields false.
        /// </summary>
        public bool SupportsFeature(SF2EngineFeatures feature)
        {
            try
            {
                if ((int)feature == 0)
                {
                    return true;
                }

                if ((int)feature == 1)
                {
                    return true;
                }

                if ((int)feature == 2)
                {
                    return true;
                }

                if ((int)feature == 3)
                {
                    return true;
                }

                if ((int)feature == 4)
                {
                    return true;
                }

                trace(ELogMsgCategory.crMsgWarning, "SupportsFeature", "unknown feature " + (int)feature);
            }
            catch (Exception ex)
            {
                Extender.safeTraceException("SupportsFeature", ex);
                string stackTrace = string.Empty;
                stackTrace += " exception " + ex.Message;
                trace(ELogMsgCategory.crMsgError, "SupportsFeature", stackTrace);
            }

            return false;
        }

        /// <summary>
        /// Reflects the last configuration load; it is false before loadProjectConfig has run.
        /// </summary>
        public bool SearchesConfigured
        {
            get
            {
                return _searchesExist;
            }
        }

        /// <summary>
        /// Exposes the live dictionary, not a copy, so callers see a reload only when they read the
        /// property again.
        /// </summary>
        public Dictionary<string, SearchField> SearchFields
        {
            get
            {
                return _fields;
            }
        }

        /// <summary>
        /// Must run before the other setup calls: it publishes this engine under
        /// "AE::SearchField2", reads the x4dv5 flag used by the CAT DB handling, and creates the
        /// verify handler when the host component supports it.
        /// </summary>
        internal void OnConnect()
        {

            this._ctr.set_ExtendedProperty("AE::SearchField2", this);
            this._x4dv5 = this._ctr.Config.IsFeatureSupported("x4dv5");

            if (this._ctr.Component != null && this._ctr.Component is Zendelor.Verify.Interop.IVerifyCore)
            {
                Verify = new VerifyHandler(this, this._ctr.Component);
            }

        }

        /// <summary>
        /// Re-publishes the engine, replaces the ConfigHandler and clears both flags before
        /// loading, so loadProjectConfig really reloads and the public search API stays blocked
        /// until OnClientEntered runs again.
        /// </summary>
        internal void InitializeNewCID()
        {
            trace_debug("InitializeNewCID", "");
            this._ctr.set_ExtendedProperty("AE::SearchField2", this);

            _cfgHandler = new ConfigHandler(this);
            _cfgLoaded = false;
            _clientContextAvailable = false;
            loadProjectConfig();
        }

        /// <summary>
        /// The trace includes client id and name only when the ECM feature is not supported. When
        /// searches need master data, the CATDB2Mode extended property is checked. Only an explicit
        /// false aborts with an exception; a missing or non-bool value lets the client context
        /// open.
        /// </summary>
        internal void OnClientEntered()
        {
            trace_debug("OnClientEntered", this._ctr.Config.SupportsFeature(ECoreFeature.crFeatureECM) ? "" : string.Format("Client: {0} - {1}", this._ctr.Config.ClientId, this._ctr.Config.ClientName));

            if (_catDbNeeded)
            {
                object catDb2Mode = this._ctr.get_ExtendedProperty("CATDB2Mode");
                if (catDb2Mode is bool && !(bool)catDb2Mode)
                {
                    throw new InvalidOperationException("Freetext searches definied but CATDB is not running in CATDB2 mode");
                }

            }

            _clientContextAvailable = true;
        }

        /// <summary>
        /// Closes the client context and drops the CAT DB and the cached free text, so the next
        /// search attaches and loads them again for the new client.
        /// </summary>
        internal void OnClientLeaved()
        {
            _clientContextAvailable = false;
            cleanCATDB();
            if (_ft != null)
            {
                Extender.safeTrace("OnClientLeaved", "dispose _ft");
                ((IDisposable)_ft).Dispose();
                _ft = null;
            }
        }

        /// <summary>
        /// Clears the field and the attached flag before disposing, so a later attachCATDB reloads
        /// even if Dispose throws. In v5 mode the DataSet comes from the DCat2 database object and
        /// is only released, not disposed.
        /// </summary>
        private void cleanCATDB()
        {
            try
            {
                DataSet catdb = _catdb;
                if (catdb != null)
                {
                    _catdb = null;
                    _catDdAttached = false;
                    if (!_x4dv5)
                    {
                        Extender.safeTrace("cleanCATDB", "dispose _catdb");
                        catdb.Dispose();
                    }
                }
            }
            catch (Exception e)
            {
                Extender.safeTraceException("cleanCATDB", e);
            }
        }

        /// <summary>
        /// Loads once per CID (guarded by _cfgLoaded). It reads RejectChar and the default
        /// free-text name, loads the search fields, derives _searchesExist and _catDbNeeded, and
        /// registers one constraint collection per document definition with the script manager. It
        /// requires _cfgHandler, which InitializeNewCID creates.
        /// </summary>
        internal void loadProjectConfig()
        {
            if (_cfgLoaded)
            {
                return;
            }

            trace_debug("LoadProjectConfig", "load configuration");

            DGraph graph;
            DNode node;
            CID cid = this._ctr.Config.CID;
            this.RejectChar = cid.BaseConfiguration.GlobalParameter.RejectChar;
            // Reset before reading the custom node, so a configuration without
            // SF2/Freetext/DefaultFreetext ends up with an empty name, not one left from a
            // previous CID.
            _defaultFreetextName = string.Empty;

            graph = cid.BaseConfiguration.get_CustomNode("SF2");
            if (graph != null)
            {
                node = graph.GetDescendant("Freetext");
                if (node != null)
                {
                    node = node.GetDescendant("DefaultFreetext");
                    // The default name is taken only from a string-typed node; a node of another
                    // type is ignored and the name stays empty.
                    if (node != null && node.DataTypeEnum == EDatatypes.sgVarTypeString)
                    {
                        this._defaultFreetextName = node.GetValueString();
                    }
                }
            }

            _fields = _cfgHandler.LoadFields(cid);
            _searchesExist = false;
            _catDbNeeded = false;

            // The scan stops as soon as both flags are true, because later fields cannot change
            // either flag.
            if (_fields.Count > 0)
            {
                foreach (KeyValuePair<string, SearchField> kv in _fields)
                {
                    SearchField searchField = kv.Value;
                    if (searchField.SearchType != SearchType.None)
                    {
                        _searchesExist = true;
                    }


                    if (searchField.SearchType == SearchType.ColumnMatch || searchField.SearchType == SearchType.TableMatch)
                    {
                        _catDbNeeded = true;
                    }

                    else if (searchField.SearchType == SearchType.Barcode)
                    {
                        // A barcode search needs the master data only when its options name a
                        // table; without a table it runs on free text alone.
                        if (!string.IsNullOrEmpty(searchField.FieldConfig.BarcodeSearchConfig.Options.Table))
                        {
                            _catDbNeeded = true;
                        }
                    }

                    else if (searchField.SearchType == SearchType.KeyValue)
                    {
                        // Key/value searches consist of step "0" and step "1", and either step
                        // being a column or table match requires the CAT DB.
                        foreach (string step in new string[] { "0", "1" })
                        {
                            SearchType type = searchField.FieldConfig.GetSearchStepType(step);
                            if (type == SearchType.ColumnMatch || type == SearchType.TableMatch)
                            {
                                _catDbNeeded = true;
                            }
                        }
                    }

                    if (_searchesExist && _catDbNeeded)
                    {
                        break;
                    }
                }
            }

            // register constraints
            foreach (KeyValuePair<string, string> docDef2Template in _cfgHandler.DocDefs2DocTemplates)
            {
                string definitionName = docDef2Template.Key;
                string templateName = docDef2Template.Value;

                ConstraintInfoCollection cic = new ConstraintInfoCollection(definitionName);

                // Builds one constraint per qualifying region of the document template. A region
                // qualifies when it is a scalar search field whose effective type (step "1" for
                // key/value) is column or table match and that has at least one output field.
                foreach (string regionName in _cfgHandler.DocTemp2RegionsMapping[templateName])
                {
                    if (!_fields.ContainsKey(regionName))
                    {
                        continue;
                    }

                    SearchField sf = _fields[regionName];
                    if (sf.SearchType == SearchType.None || sf.RegionKind != RegionDescriptor.RegionKind.Scalar)
                    {
                        continue;
                    }

                    SearchType t = sf.SearchType == SearchType.KeyValue
                                        ? sf.FieldConfig.GetSearchStepType("1")
                                        : sf.SearchType;
                    sf.FieldConfig.FindBindableObject("1");

                    if (!(t == SearchType.ColumnMatch || t == SearchType.TableMatch))
                    {
                        continue;
                    }
                    if (sf.PostProcessingSettings.OutputFields.Count <= 0)
                    {
                        continue;
                    }

                    HashSet<string> usedTargets = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                    // The name is "EXTDR:SF2:" followed by the region name;
                    // ExecuteGeneratingConstraint strips this 10-character prefix to find the
                    // search field again, and the same prefix marks messages written into
                    // constraint fields.
                    ConstraintInfo ci = new ConstraintInfo() { CtName = "EXTDR:SF2:" + regionName };
                    // The search field itself is added first, followed by its distinct target
                    // fields.
                    ci.Fields.Add(new FieldInfo(sf.Name, true, false));

                    foreach (TalneNo.X4D.SearchFieldConfig.Settings.OutputField of in sf.PostProcessingSettings.OutputFields)
                    {
                        // Target names are compared case-insensitively. A target equal to the
                        // search field is only warned about, and a target repeated for several
                        // columns is added once, with a warning for each repeat.
                        if (of.FieldName.Equals(regionName, StringComparison.OrdinalIgnoreCase))
                        {
                            this.trace(ELogMsgCategory.crMsgWarning, "LoadProjectConfig", "the search field " + regionName + " is addtionally configured as a target field");
                        }
                        else if (usedTargets.Add(of.FieldName))
                        {
                            ci.Fields.Add(new FieldInfo(of.FieldName, false, false));
                        }
                        else
                        {
                            this.trace_warn("LoadProjectConfig", "freetext search " + regionName + " misconfigured: target field " + of.FieldName + " is defined to receive the values from master data from several columns");
                        }
                    }

                    // A constraint holding only the search field has nothing to fill and is
                    // dropped with a warning.
                    if (ci.Fields.Count > 1)
                    {
                        cic.Constraints.Add(ci);
                    }
                    else
                    {
                        this.trace(ELogMsgCategory.crMsgWarning, "LoadProjectConfig", "constraint " + ci.Name + " contains only one field and will be ignored");
                    }
                }

                if (cic.Constraints.Count > 0)
                {
                    trace_debug("LoadProjectConfig", "  register constraint " + cic);
                    // Registration passes a two-element array of definition name and constraint
                    // collection; definitions without any qualifying constraint are not
                    // registered.
                    this._ctr.ScriptManager.set_ExtendedProperty("Extender::ExtenderConstraint", new object[] { definitionName, cic });
                }
            }

            // Set only after fields and constraints have loaded, so an exception during loading
            // leaves the flag false and the next call tries again.
            _cfgLoaded = true;
        }

        /// <summary>
        /// Returns false without touching anything when no search needs master data, and true when
        /// a DataSet is already attached. Otherwise it takes the DCat2 DataSet (v5) or loads a
        /// DataSet from the CAT database base directory. Failures throw, and the attached flag
        /// stays false.
        /// </summary>
        private bool attachCATDB()
        {
            if (!_catDbNeeded)
            {
                return false;
            }
            if (_catDdAttached)
            {
                return true;
            }


            if (this._x4dv5)
            {
                trace_debug("attachCATDB", "aquire CATDB (v5)");
                CATDB5Handler handler = new CATDB5Handler
                {
                    ctr = this._ctr
                };
                this._catdb = handler.GetCATDB5();
            }
            else
            {

                trace_debug("attachCATDB", "load CATDB");
                Zendelor.DCat.Interop.Database catdb = this._ctr.Utilities.CATDatabase;
                // Apply returns 0 on success, and Result then holds the base directory; for any
                // other return code Result is put into the exception message instead.
                int res = catdb.Apply("GetBaseDirectory", null);
                String baseDirectory = catdb.Result;
                if (res != 0)
                {
                    throw new InvalidOperationException("CATDatabase::GetBaseDirectory() failed with: " + baseDirectory);
                }

                DataSet localDb = new DataSet();
                localDb.LoadFromDirectory(baseDirectory);
                _catdb = localDb;
            }

            _catDdAttached = true;
            return true;
        }

        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        ///  in the begining of "move mode" step
        ///   Get the list of defined searches for the 'Move'' step.
        /// </summary>
        /// <returns>list with search names, empty list if nothing is defined</returns>
        #endregion
        public List<SearchDescriptor> GetDefinedSearches()
        {

            try
            {
                if (!this._clientContextAvailable)
                {
                    throw new InvalidOperationException("Application context is not available");
                }

                trace_debug2("GetDefinedSearches", "");


                List<SearchDescriptor> result = new List<SearchDescriptor>();
                foreach (SearchField searchField in _fields.Values)
                {
                    if (searchField.SearchType == SearchType.None)
                    {
                        continue;
                    }

                    SearchDescriptor item = new SearchDescriptor();
                    item.Name = searchField.Name;
                    item.SearchScope = SearchScope.SearchNoScope;
                    item.Type = SearchType2.NoSearchtype;

                    switch (searchField.RegionKind)
                    {
                        case RegionDescriptor.RegionKind.Scalar:
                            item.SearchScope = _cfgHandler.IsRegionAttachedToDocTemplates(searchField.Name)
                                ? SearchScope.SearchInTableLookup
                                : SearchScope.SearchInPage;
                            break;
                        case RegionDescriptor.RegionKind.TableColumn:
                            item.SearchScope = SearchScope.SearchInTableColumn;
                            break;
                        case RegionDescriptor.RegionKind.HelpRegion:
                            break;
                    }

                    switch (searchField.SearchType)
                    {
                        case SearchType.Regexp:
                            item.Type = SearchType2.Regex;
                            break;
                        case SearchType.ColumnMatch:
                            item.Type = SearchType2.ColumnMatch;
                            break;
                        case SearchType.TableMatch:
                            item.Type = SearchType2.TableMatch;
                            break;
                        case SearchType.KeyValue:
                            item.Type = SearchType2.WithDependencies;
                            break;
                        case SearchType.Date:
                            item.Type = SearchType2.Date;
                            break;
                        case SearchType.Number:
                            item.Type = SearchType2.Number;
                            break;
                        case SearchType.Barcode:
                            item.Type = SearchType2.Barcode;
                            break;
                        case SearchType.None:
                            break;
                    }

                    result.Add(item);
                }

                return result;
            }
            catch (Exception e)
            {
                traceException("GetDefinedSearches", e);
                throw;
            }
        }

        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        ///  in the "configuration" step
        ///   Get the search configuration for the given search.
        /// 
        ///  To get the complete configuration of all search features add "@&lt;#&gt;@FULLCONFIG" at the end of the search name
        /// </summary>
        /// <param name="searchName">search name</param>
        /// <returns>search configuration as XML</returns> 
        #endregion
        public object GetSearchConfiguration(string searchName)
        {
            try
            {
                if (!this._clientContextAvailable)
                {
                    throw new InvalidOperationException("Application context is not available");
                }

                if (string.IsNullOrEmpty(searchName))
                {
                    throw new ArgumentNullException("searchName");
                }

                // 'enhanced' search are handled here too, cf. ASYNC_SEARCH_EXTN_ENHANCED_API
                string searchParam = "";
                // The suffix is split off only when the separator starts after index 1. For
                // example, "Invoice@<#>@FULLCONFIG" gives sep 7, name "Invoice" and parameter
                // "FULLCONFIG"; the separator is five characters long, hence sep + 5.
                int sep = searchName.IndexOf("@<#>@", 0);
                if (sep > 1)
                {
                    searchParam = searchName.Substring(sep + 5);
                    searchName = searchName.Substring(0, sep);
                }

                if (!_fields.ContainsKey(searchName))
                {
                    throw new ArgumentException("Unknown search " + searchName, "searchName");
                }

                trace_debug2("GetSearchConfiguration", searchName);
                SearchField sf = _fields[searchName];

                // returns the entire wrapped SF config
                if (searchParam == "FULLCONFIG")
                {
                    if (sf.SearchType == SearchType.None)
                    {
                        throw new InvalidOperationException("This call is not valid for search type " + sf.SearchType.ToString());
                    }

                    // The full configuration is a fresh graph whose root holds SEARCHTYPE as an
                    // integer, the field's saved configuration with unused parts purged, and is
                    // returned as formatted UTF-8 XML.
                    DGraph searchCfg = new DGraphClass();
                    searchCfg.Root.CreateDescendant("SEARCHTYPE").SetValueInt((int)sf.SearchType);
                    sf.SaveToDNode(searchCfg.Root);
                    sf.PurgeNotUsedCfg(searchCfg.Root);
                    string tmp = Encoding.UTF8.GetString(searchCfg.SaveToXMLBuffer());
                    searchCfg.WriteFormattedXML = true;
                    tmp = Encoding.UTF8.GetString(searchCfg.SaveToXMLBuffer());
                    return tmp;
                }

                // return search type specific config in the documented fashion

                object cfg;
                switch (sf.SearchType)
                {
                    case SearchType.Regexp:
                        cfg = sf.FieldConfig.RegExpSearchConfig;
                        break;
                    case SearchType.ColumnMatch:
                        cfg = sf.FieldConfig.ColumnSearchConfig;
                        break;
                    case SearchType.TableMatch:
                        cfg = sf.FieldConfig.TableSearchConfig;
                        break;
                    case SearchType.Date:
                        cfg = sf.FieldConfig.DateSearchConfig;
                        break;
                    case SearchType.Number:
                        cfg = sf.FieldConfig.NumberSearchConfig;
                        break;
                    case SearchType.Barcode:
                        cfg = sf.FieldConfig.BarcodeSearchConfig;
                        break;
                    case SearchType.KeyValue:
                        {
                            // For key/value searches only the bindable configuration of step "1"
                            // is returned, converted into the configuration of a plain search
                            // step.
                            sf.FieldConfig.GetSearchStepType("1");
                            SearchFieldConfig bindableCfg = sf.FieldConfig.FindKeyValueConfig("1");
                            cfg = bindableCfg.GetConfigAsSearchStep();
                        }
                        break;
                    default:
                        throw new InvalidOperationException("This call is not valid for search type " + sf.SearchType.ToString());

                }

                // The checks compare exact runtime types, so only these six configuration classes
                // produce output. Any other object leads to a null return.
                if (cfg.GetType() == typeof(RexpSearch))
                {
                    return (cfg as RexpSearch).GetConfiguration();
                }

                if (cfg.GetType() == typeof(ColumnSearch))
                {
                    return (cfg as ColumnSearch).GetConfiguration();
                }

                if (cfg.GetType() == typeof(TableSearch))
                {
                    return (cfg as TableSearch).GetConfiguration();
                }

                if (cfg.GetType() == typeof(DateSearch))
                {
                    return (cfg as DateSearch).GetConfiguration();
                }

                if (cfg.GetType() == typeof(NumberSearch))
                {
                    return (cfg as NumberSearch).GetConfiguration();
                }

                if (cfg.GetType() == typeof(BarcodeSearch))
                {
                    return (cfg as BarcodeSearch).GetConfiguration();
                }

                return null;
            }
            catch (Exception e)
            {
                traceException("GetSearchConfiguration", e);
                throw;
            }
        }

        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        /// in the 2nd "Move" step
        /// .executes all searches that can be exeduted according to documents type fields
        /// </summary>
        /// <param name="sdDocument">current SuperDoc</param>
        /// <param name="resultFields">document to fill in</param>
        /// <returns>true if at least one seach served a field</returns>
        #endregion

        public bool ExecuteOnCompleteSearches(SuperDoc sdDoc, RID docResult)
        {
            if (this._disposed)
            {
                throw new ObjectDisposedException("SearchField2::SFEngine");
            }

            try
            {
                if (sdDoc == null)
                {
                    throw new ArgumentNullException("sdDocument");
                }
                if (docResult == null)
                {
                    throw new ArgumentNullException("docResult");
                }
                string definitionName = docResult.Name;

                if (String.IsNullOrEmpty(definitionName))
                {
                    throw new ArgumentNullException("docDefName");
                }
                trace_debug("ExecuteOnCompleteSearches", "doc type " + definitionName);

                if (!_searchesExist)
                {
                    return false;
                }

                // Attaching happens before the queue is built; its failures reach the outer catch
                // and are rethrown after tracing.
                attachCATDB();

                try
                {
                    bool hit = false;
                    string templateName = null;
                    if (!_cfgHandler.DocDefs2DocTemplates.TryGetValue(definitionName, out templateName))
                    {
                        throw new InvalidOperationException("unknown document defintion " + definitionName);
                    }

                    // get input fields (scalars only)
                    Dictionary<string, IField> inputFields = new Dictionary<string, IField>(StringComparer.OrdinalIgnoreCase);
                    List<SearchInfo> queue = new List<SearchInfo>();
                    foreach (KeyValuePair<string, SearchField> sfPair in _fields)
                    {
                        SearchField sf = sfPair.Value;
                        if (sf.SearchType == SearchType.None)
                        {
                            continue;
                        }

                        if (!_cfgHandler.IsRegionContainedInDocTemplate(templateName, sf.Name))
                        {
                            continue;
                        }
                        if (sf.RegionKind != RegionDescriptor.RegionKind.Scalar)
                        {
                            continue;
                        }

                        SearchInfo info = new SearchInfo(this, sf, docResult, inputFields);
                        queue.Add(info);
                    }

                    if (queue.Count < 1)
                    {
                        return false;
                    }

                    // Loading the free text is deferred until at least one search is queued, and a
                    // SuperDoc without free text ends the run with false instead of an exception.
                    if (!loadFreeTextForSuperDoc(sdDoc))
                    {
                        this.trace(ELogMsgCategory.crMsgWarning, "ExecuteOnCompleteSearches", "no freetext exist for SuperDoc " + sdDoc.Id + ", aboring searches!");
                        return false;
                    }

                    bool requireAllInputFieldsNotEmpty = true;
                    int loops = 1;
                    // Each round rebuilds the trimmed non-empty values of all input fields. A
                    // search with input fields that are not all filled waits; one without input
                    // fields always runs.
                    while (queue.Count > 0)
                    {
                        trace(ELogMsgCategory.crMsgDebug, "ExecuteOnCompleteSearches", "search loop " + loops.ToString());

                        Dictionary<string, string> nonEmptyFields = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                        foreach (KeyValuePair<string, IField> kv in inputFields)
                        {
                            string fieldValue = kv.Value.Value.Text.Trim();
                            if (!String.IsNullOrEmpty(fieldValue))
                            {
                                nonEmptyFields.Add(kv.Key, fieldValue);
                            }
                        }

                        List<SearchInfo> remove = new List<SearchInfo>();
                        foreach (SearchInfo sinfo in queue)
                        {
                            Dictionary<string, string> requiredFields = sinfo.InputFields;
                            HashSet<string> requiredFieldNames = new HashSet<string>(requiredFields.Keys, StringComparer.OrdinalIgnoreCase);

                            // In the relaxed round this check is skipped, so every remaining
                            // search runs with whatever inputs are present.
                            if (requireAllInputFieldsNotEmpty && requiredFieldNames.Count > 0 && !requiredFieldNames.IsSubsetOf(nonEmptyFields.Keys))
                            {
                                continue;
                            }

                            try
                            {
                                // The search is queued for removal before it runs, so a search
                                // that is skipped for a filled target or that throws is still
                                // taken out and never retried.
                                remove.Add(sinfo);

                                if (sinfo.SearchOnlyIfTargetEmpty)
                                {
                                    IField targetField = docResult.Regions[sinfo.SearchField.Name] as IField;
                                    string tmp = targetField.Value.Text.Trim();
                                    if (!String.IsNullOrEmpty(tmp))
                                    {
                                        trace(ELogMsgCategory.crMsgDebug, "ExecuteOnCompleteSearches", "field " + sinfo.SearchField.Name + "=" + tmp + " - skip search");
                                        continue;
                                    }
                                }

                                Dictionary<string, string> inputValues = null;
                                // Input values are keyed by the CAT DB column name (the dictionary
                                // value of InputFields), not by the field name. For example, field
                                // "VendorNo" mapped to column "ID" with text "4711" gives { "ID":
                                // "4711" }. Fields still empty are left out.
                                if (requiredFieldNames.Count > 0 && nonEmptyFields.Count > 0)
                                {
                                    inputValues = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                                    foreach (KeyValuePair<string, string> tf in requiredFields)
                                    {
                                        if (nonEmptyFields.ContainsKey(tf.Key))
                                        {
                                            inputValues.Add(tf.Value, nonEmptyFields[tf.Key]);
                                        }
                                    }
                                }

                                SearchResult searchResult = Run(sinfo.SearchField, sdDoc, true, null, inputValues, docResult);

                                if (searchResult != null)
                                {
                                    if (searchResultToRID(searchResult, docResult, null))
                                    {
                                        hit = true;
                                    }
                                }
                            }
                            catch (Exception e1)
                            {
                                trace(ELogMsgCategory.crMsgError, "ExecuteOnCompleteSearches", "error " + e1.GetType().ToString() + " during execution search " + sinfo.SearchField.Name + ": " + e1.Message);
                            }
                        }

                        foreach (SearchInfo sinf in remove)
                        {
                            queue.Remove(sinf);
                        }

                        // When a strict round runs nothing, one relaxed round follows. When a
                        // relaxed round also removes nothing, the loop ends. Since the relaxed
                        // round runs every remaining search, the queue normally empties there.
                        if (remove.Count == 0)
                        {
                            if (requireAllInputFieldsNotEmpty)
                            {
                                // we need a final loop
                                trace(ELogMsgCategory.crMsgDebug, "ExecuteOnCompleteSearches", "do final loop w/o input values");
                                requireAllInputFieldsNotEmpty = false;
                            }
                            else
                            {
                                // end of end game
                                break;
                            }
                        }

                        ++loops;
                    }

                    return hit;
                }
                catch (Exception e)
                {
                    Extender.safeTraceException("ExecuteOnCompleteSearches", e);

                    string message = string.Empty;
                    message = message + " exception " + e.Message;

                    this.trace(ELogMsgCategory.crMsgError, "ExecuteOnCompleteSearches", message);
                    return false;
                }
            }
            catch (Exception e)
            {
                traceException("ExecuteOnCompleteSearches", e);
                throw;
            }
        }

        /// <summary>
        /// Checks one constraint built by loadProjectConfig. When the key field's value and the
        /// current subfield values match exactly one master-data row, nothing is changed. Otherwise
        /// the key value alone must select a row; that row's output columns are then written into
        /// the target fields. A missing or non-unique row marks the other constraint fields with a
        /// message and returns false. The result is returned boxed as object.
        /// </summary>
        internal object ExecuteGeneratingConstraint(string ctName, RID docResult, Dictionary<string, IField> fields)
        {
            if (this._disposed)
            {
                throw new ObjectDisposedException("SearchField2::SFEngine");
            }

            try
            {
                if (docResult == null)
                {
                    throw new ArgumentNullException("docResult");
                }
                if (fields == null)
                {
                    throw new ArgumentNullException("fields");
                }
                // A constraint needs the key field plus at least one target, so fewer than two
                // fields return false without any check.
                if (fields.Count < 2)
                {
                    return false;
                }

                string definitionName = docResult.Name;

                if (String.IsNullOrEmpty(definitionName))
                {
                    throw new ArgumentNullException("docDefName");
                }
                trace_debug("ExecuteGeneratingConstraint", "doc type " + definitionName);

                // Strips the 10-character "EXTDR:SF2:" prefix of the constraint name;
                // "EXTDR:SF2:Vendor" gives the search field "Vendor".
                string searchName = ctName.Substring(10);

                SearchField searchField = _fields[searchName];
                SearchType t = searchField.SearchType == SearchType.KeyValue
                                   ? searchField.FieldConfig.GetSearchStepType("1")
                                   : searchField.SearchType;
                if (t != SearchType.ColumnMatch && t != SearchType.TableMatch)
                {
                    return false;
                }

                SearchFieldConfig cfg = searchField.FieldConfig.FindBindableObject("1");

                IField f = docResult.Regions[searchName] as IField;

                string f1 = f.Value.Text.Trim();
                // An empty key value clears all other constraint fields and marks the key field
                // invalid. A value containing RejectChar clears the others but leaves the key
                // field's state unchanged.
                if (String.IsNullOrEmpty(f1) || f1.Trim().Length == 0)
                {
                    markCtsFieldsInvalid(fields, f, f.Name + " is empty");
                    f.State = EState.Invalid;
                    return false;
                }
                if (!String.IsNullOrEmpty(RejectChar) && f1.Contains(RejectChar))
                {
                    markCtsFieldsInvalid(fields, f, f.Name + " is invalid");
                    return false;
                }

                // Messages left by an earlier check of this same constraint (those starting with
                // its name) are removed before re-evaluating.
                foreach (IField fx in fields.Values)
                {
                    if (fx.ConstraintMessage.StartsWith("EXTDR:SF2:" + searchName))
                    {
                        fx.ConstraintMessage = string.Empty;
                    }
                    if (fx.ErrorDescription.StartsWith("EXTDR:SF2:" + searchName))
                    {
                        fx.ErrorDescription = string.Empty;
                    }
                }

                string table = (t == SearchType.ColumnMatch) ? cfg.CmTable : cfg.TbTable;
                // For column match, the result column falls back to the searched column when no
                // separate result column is configured; for table match it has no fallback and may
                // be empty, which is only warned about.
                string resColumn = (t == SearchType.ColumnMatch) ? (String.IsNullOrEmpty(cfg.CmResultColumn) ? cfg.CmColumn : cfg.CmResultColumn) : cfg.TbResultColumn;
                if (String.IsNullOrEmpty(resColumn))
                {
                    trace_warn("ExecuteGeneratingConstraint", "result column is not defined for the freetext search " + searchField.Name);
                }

                Zendelor.DCat.Interop.Database catdb = this._ctr.Utilities.CATDatabase;
                List<object> types = new List<object>();
                types.Add(3);


                // alg: full match resColumn&itsvalue + all other oo result-columns (fetched from table)
                // if not found or more than one result, match resColumn&itsvalue only
                // if still now match (empty or too many) => false
                // else: select master data row
                // assign sub fields
                string colValues = f1;
                // The first lookup combines the key value in the result column with the current
                // text of every existing target field under its output column. Columns already
                // present are skipped, so only the first output field for each column contributes,
                // and the type list gains one entry per added column.
                Dictionary<string, string> valColumns = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                valColumns.Add(resColumn, f1);
                foreach (OutputField of in searchField.PostProcessingSettings.OutputFields)
                {
                    if (valColumns.ContainsKey(of.ColumnName))
                    {
                        continue;
                    }

                    string subField = of.FieldName;
                    if (!docResult.Regions.get_ItemExists(subField))
                    {
                        continue;
                    }

                    IField subF = docResult.Regions[subField] as IField;
                    string subValue = subF.Value.Text;
                    valColumns.Add(of.ColumnName, subValue);
                    types.Add(3);

                    colValues += "#" + subValue;
                }

                object fmMatch = catdb.FullMatch(table, valColumns.Keys.ToArray(), valColumns.Values.ToArray(), types.ToArray(), 1);

                // Exactly one row matching all current values means the fields already agree with
                // the master data, so nothing is assigned.
                if (fmMatch != null && fmMatch.GetType().IsArray && (fmMatch as Array).Length == 1)
                {
                    return true;
                }

                int masterRow = -1;

                int masterRows = 0;
                // The second lookup uses only the key value. A count of 0 or of at least 100 (the
                // same number passed as the last argument) leaves masterRow at -1; from 1 to 99
                // rows the first returned row index is used.
                object matchResult = catdb.FullMatch(table, new string[] { resColumn }, new string[] { f1 }, new object[] { 3 }, 100);
                if (matchResult != null && matchResult.GetType().IsArray)
                {
                    masterRows = (matchResult as Array).Length;
                    if (masterRows == 0)
                    {
                        trace_debug2("ExecuteGeneratingConstraint", "  no master data entries for " + resColumn + "=" + f1);
                    }
                    else if (masterRows < 100)
                    {
                        int[] rowIdxs = Array.ConvertAll<object, int>((object[])matchResult, delegate(object x) { return Convert.ToInt32(x); });
                        masterRow = rowIdxs[0];
                    }
                    else
                    {
                        trace_debug2("ExecuteGeneratingConstraint", "  too much (" + masterRows + ") master data entries for " + resColumn + "=" + f1);
                    }
                }

                if (masterRow < 0)
                {
                    markCtsFieldsInvalid(fields, f, searchName + "=" + f1 + " is not found in the master data");
                    f.State = EState.Invalid;
                    return false;
                }

                HashSet<IField> targetFields = new HashSet<IField>();

                // Values are read once per distinct column from the chosen row, so two output
                // fields fed by the same column share one read.
                Dictionary<string, string> columnValues = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                foreach (OutputField of in searchField.PostProcessingSettings.OutputFields)
                {
                    string fieldName = of.ColumnName;
                    if (!columnValues.ContainsKey(fieldName))
                    {
                        string value = catdb.Select(table, fieldName, masterRow);
                        columnValues.Add(fieldName, value);
                    }
                }


                // With several rows for the key value, the row is accepted only if its complete
                // set of output-column values matches exactly as many rows as the key alone did.
                // This means all those rows carry identical output values; otherwise the result
                // counts as ambiguous.
                if (masterRows > 1)
                {
                    object fullMatch = catdb.FullMatch(table, columnValues.Keys.ToArray(), columnValues.Values.ToArray(), types.ToArray(), 100);
                    if (fullMatch == null || !fullMatch.GetType().IsArray || masterRows != (fullMatch as Array).Length)
                    {
                        markCtsFieldsInvalid(fields, f, "no unique entry in the master data for " + searchName + "=" + f1);
                        f.State = EState.Invalid;
                        return false;
                    }
                }

                // now assign all target subfields
                foreach (OutputField of in searchField.PostProcessingSettings.OutputFields)
                {
                    string fieldName = of.ColumnName;
                    string targetName = of.FieldName;
                    if (docResult.Regions.get_ItemExists(targetName))
                    {
                        string value = columnValues[fieldName];
                        IField targetField = docResult.Regions[targetName] as IField;
                        // A target is written only when its text differs from the master data. It
                        // then takes the key field's bounding box and becomes interactive; targets
                        // missing from the document are warned about and skipped.
                        if (value != targetField.Value.Text)
                        {
                            trace_debug2("ExecuteGeneratingConstraint", "  assign target subfield " + targetName + "=" + value);
                            IValue iValue = targetField.Value;
                            iValue.Text = value;
                            iValue.BoundingBox.Assign(f.BoundingBox);
                            targetField.State = EState.Interactive;
                            targetFields.Add(targetField);
                        }
                    }
                    else
                    {
                        this.trace(ELogMsgCategory.crMsgWarning, "ExecuteGeneratingConstraint", "target subfield " + targetName + " is missing");
                    }
                }

                if (targetFields.Count > 0)
                {
                    trace_debug2("ExecuteGeneratingConstraint", "some fields modified");
                }

                return true;
            }
            catch (Exception e)
            {
                traceException("ExecuteGeneratingConstraint", e);
                throw;
            }
        }

        /// <summary>
        /// Clears the value of every constraint field except the key field f and puts the message
        /// into its constraint message. Error descriptions starting with the SF2 constraint prefix
        /// are removed, while other error descriptions are kept.
        /// </summary>
        private void markCtsFieldsInvalid(Dictionary<string, IField> fields, IField f, string message)
        {
            trace_debug2("markCtsFieldsInvalid", "  " + message);
            foreach (IField x in fields.Values)
            {
                if (x.Name == f.Name)
                {
                    continue;
                }

                x.Value.Clear();
                x.ConstraintMessage = message;
                if (x.ErrorDescription.StartsWith("EXTDR:SF2:"))
                {
                    x.ErrorDescription = string.Empty;
                }
            }
        }

        // implements the FormatFields flag
        private string formatValue(SearchField sf, string targetField, string value)
        {
            if (!String.IsNullOrEmpty(RejectChar) && !String.IsNullOrEmpty(value))
            {
                value = value.Replace("\uE000", RejectChar);
            }

            EFormatFieldFlag flags = (EFormatFieldFlag)0;
            object precision = null;
            // Only date, decimal and number regions go through the controller's FormatField. Dates
            // may get the US-date flag from post-processing; decimals take the precision of the
            // target field's region template when it is above 0; any other region type returns the
            // value after substitution only.
            switch (sf.RegionType)
            {
                case ERegionType.sgRegionDate:
                    if (sf.PostProcessingSettings != null && sf.PostProcessingSettings.FormatDate_As_US_Date)
                    {
                        flags = EFormatFieldFlag.crFlagUSDate;
                    }
                    break;
                case ERegionType.sgRegionDecimal:
                    CID cfg = this._ctr.Config.CID;
                    if (!String.IsNullOrEmpty(targetField) && cfg != null && cfg.RegionTemplates.get_ItemExists(targetField))
                    {
                        IDecimalTemplate dec = cfg.RegionTemplates[targetField].RegionParameter as IDecimalTemplate;
                        if (dec.Precision > 0)
                        {
                            precision = dec.Precision;
                        }
                    }
                    break;
                case ERegionType.sgRegionNumber:
                    break;
                default:
                    return value;
            }

            string formatted = this._ctr.Utilities.FormatField(sf.RegionType, value, flags, precision);
            // An empty formatting result, or one equal to the input, leaves the value unchanged,
            // so a formatter that cannot parse the value does not blank the field.
            if (!String.IsNullOrEmpty(formatted) && formatted != value)
            {
                trace_debug2("formatValue", sf.Name + ": '" + value + "' => '" + formatted + "'");
                return formatted;
            }
            return value;
        }

        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        /// in the "Search" or "Assign Alternatives" step:
        /// For searches with result sets: Assign a result of a search (IList&lt;string&gt;, from ExecuteSearch) to a field. (known as 'Option A' of the 'Single Search' scenario)
        /// </summary>
        /// <param name="match">search result</param>
        /// <param name="fieldRid">pointer to result (document) to assign the result to</param>
        /// <returns>true:  a field was filled with values, false: nothing was assigned</returns>
        #endregion
        public bool SearchResultToRID(SearchResult match, long ridPtr)
        {
            if (match == null)
            {
                throw new ArgumentNullException("match");
            }
            if (ridPtr == 0)
            {
                throw new ArgumentNullException("ridPtr");
            }

            RID rid = (RID)Marshal.GetObjectForIUnknown((IntPtr)ridPtr);
            return searchResultToRID(match, rid, null);
        }


        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        /// in the "Search" or "Assign Alternatives" step:
        /// For searches with result sets: Assign a result of a search (IList&lt;string&gt;, from ExecuteSearch) to a field. (known as 'Option A' of the 'Single Search' scenario)
        /// </summary>
        /// <param name="match">search result</param>
        /// <param name="fieldRid">pointer to result (document) to assign the result to</param>
        /// <param name="targetField">name of the field, which the result should be assigned to</param>
        /// <returns>true:  a field was filled with values, false: nothing was assigned</returns>
        #endregion
        public bool SearchResultToRID(SearchResult match, long ridPtr, string targetField)
        {
            if (match == null)
            {
                throw new ArgumentNullException("match");
            }
            if (ridPtr == 0)
            {
                throw new ArgumentNullException("ridPtr");
            }

            RID rid = (RID)Marshal.GetObjectForIUnknown((IntPtr)ridPtr);

            if (String.IsNullOrEmpty(targetField))
            {
                throw new ArgumentNullException("targetField");
            }

            return searchResultToRID(match, rid, targetField);
        }



        /// <summary>
        /// Writes one search result into the RID: the main value with its SF2 attributes,
        /// master-data subfields for column/table matches, the collected alternatives, and finally
        /// clears everything when a non-best result has conflicting values. Returns true when the
        /// main field or any subfield received a value. The search name must be known, and the CAT
        /// DB is attached first because subfields read rows from _catdb.
        /// </summary>
        private bool searchResultToRID(SearchResult match, RID rid, string outputFieldName)
        {
            if (!_fields.ContainsKey(match.SearchName))
            {
                throw new InvalidOperationException("Unknown search(field) '" + match.SearchName + "'");
            }
            trace_debug("SearchResultToRID", match.SearchName);

            bool hit = false;
            attachCATDB();

            // preprocessCustomConfg may strip an inline XML configuration from outputFieldName
            // (passed by ref) and return a custom field; otherwise the loaded field of the match's
            // search is used.
            SearchField sf = preprocessCustomConfg(ref outputFieldName);
            if (sf == null)
            {
                sf = _fields[match.SearchName];
            }


            SearchType type = sf.SearchType == SearchType.KeyValue
                                  ? sf.FieldConfig.GetSearchStepType("1")
                                  : sf.SearchType;
            SearchFieldConfig bindableCfg = sf.FieldConfig.FindBindableObject("1");

            string fieldValue = formatValue(sf, outputFieldName, match.Value);

            // Without an explicit target the result goes to the field named like the search. A
            // missing field is only traced, and subfields are still filled.
            string fieldName = outputFieldName;
            if (string.IsNullOrEmpty(fieldName))
            {
                fieldName = sf.Name;
            }

            IField field = null;
            if (rid.Regions.get_ItemExists(fieldName))
            {
                field = rid.Regions[fieldName] as IField;
            }
            if (field == null)
            {
                trace_debug("SearchResultToRID", "result field doesn't exist: " + fieldName + ", continue to fill other output fields");
            }
            else
            {
                hit = true;
                // These attributes record the producing search and the formatted main value; for
                // column/table matches the master-data row id is stored as well.
                field.Attributes["@sf2@searchname"] = match.SearchName;
                field.Attributes["@sf2@mv"] = fieldValue;
                IValue iValue = field.Value;
                iValue.Text = fieldValue;
                iValue.SheetIndex = match.SheetIndex;
                iValue.BoundingBox.SetCoordinates(match.BoundingBox.Left, match.BoundingBox.Top, match.BoundingBox.Right, match.BoundingBox.Bottom);
                trace_debug2("SearchResultToRID", "assign \"" + iValue.Text + "\" from match " + match.ToString());

                if (type == SearchType.ColumnMatch || type == SearchType.TableMatch)
                {
                    field.Attributes["@sf2@rowid"] = match.RowId.ToString();
                }
            }

            if (type == SearchType.ColumnMatch || type == SearchType.TableMatch)
            {
                string resultColumn = (type == SearchType.ColumnMatch) ? bindableCfg.CmResultColumn : bindableCfg.TbResultColumn;
                string table = (type == SearchType.ColumnMatch) ? bindableCfg.CmTable : bindableCfg.TbTable;
                // assign target subfields
                if (sf.PostProcessingSettings.OutputFields.Count > 0 && match.RowId >= 0)
                {
                    string colValues = fieldValue;
                    foreach (OutputField of in sf.PostProcessingSettings.OutputFields)
                    {
                        string columnName = of.ColumnName;
                        string subField = of.FieldName;
                        if (!rid.Regions.get_ItemExists(subField))
                        {
                            trace_debug2("SearchResultToRID", "target subfield " + subField + " is missing");
                            continue;
                        }

                        string value = _catdb.Tables[table].Rows[match.RowId][columnName].ToString();
                        if (columnName != resultColumn)
                        {
                            colValues += "#" + value;
                        }
                        if (String.IsNullOrEmpty(value))
                        {
                            continue;
                        }

                        value = formatValue(_fields[subField], subField, value);
                        IField subF = rid.Regions[subField] as IField;
                        hit = true;
                        IValue iValue = subF.Value;
                        iValue.Text = value;
                        iValue.SheetIndex = match.SheetIndex;
                        iValue.BoundingBox.SetCoordinates(match.BoundingBox.Left, match.BoundingBox.Top, match.BoundingBox.Right, match.BoundingBox.Bottom);
                        trace_debug2("SearchResultToRID", "  assign target subfield " + subField + "=" + value + " (" + colValues + ")");
                    }
                }
            }

            // Alternatives are added only when the main field exists, collection is enabled and
            // the match has more than one alternative. Existing alternatives are keyed as
            // "text#left#bottom#right#top#sheet" case-insensitively, so a match already present is
            // not added twice.
            if (field != null && sf.PostProcessingSettings.CollectAlternatives && match.Alternatives.Count > 1)
            {
                HashSet<string> existingAlternatives = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                foreach (IValue alt in field.Alternatives)
                {
                    if (bboxIsMagic(alt.BoundingBox))
                    {
                        continue;
                    }

                    string alternative = string.Format("{0}#{1}#{2}#{3}#{4}#{5}", 
                        alt.Text, 
                        alt.BoundingBox.Left, 
                        alt.BoundingBox.Bottom, 
                        alt.BoundingBox.Right, 
                        alt.BoundingBox.Top,
                        alt.SheetIndex);
                    existingAlternatives.Add(alternative);
                }

                if (type == SearchType.ColumnMatch || type == SearchType.TableMatch)
                {
                    string resultColumn = (type == SearchType.ColumnMatch) ? bindableCfg.CmResultColumn : bindableCfg.TbResultColumn;
                    string table = (type == SearchType.ColumnMatch) ? bindableCfg.CmTable : bindableCfg.TbTable;

                    foreach (SimpleMatch alias in match.Alternatives)
                    {
                        string alternative = "";

                        // An alternative whose box has the shape tested by bboxIsMagic skips the
                        // position-based duplicate check.
                        if (!bboxIsMagic(alias.BoundingBox))
                        {
                            alternative = string.Format("{0}#{1}#{2}#{3}#{4}#{5}", 
                                alias.Value,
                                alias.BoundingBox.Left,
                                alias.BoundingBox.Bottom,
                                alias.BoundingBox.Right,
                                alias.BoundingBox.Top,
                                alias.SheetIndex);
                            if (!existingAlternatives.Add(alternative))
                            {
                                trace(ELogMsgCategory.crMsgDebug, "SearchResultToRID", "    skip match " + alias.ToString());
                                continue;
                            }
                        }

                        // Takes the first "@sf2@rowid@" attribute that parses as an integer. Only
                        // a value above 0 enables row-based deduplication, either by value,
                        // position and row together or, by default, by row id alone (for example
                        // "17###row###"), so two matches on the same master-data row give one
                        // alternative.
                        int lastAliasRow = -1;
                        string[] alternativeAttrs = field.Attributes.Keys;
                        foreach (string key in alternativeAttrs)
                        {
                            if (key.StartsWith("@sf2@rowid@"))
                            {
                                string as_string = field.Attributes[key].ToString();
                                if (int.TryParse(as_string, out lastAliasRow))
                                {
                                    break;
                                }
                            }
                        }

                        if (lastAliasRow > 0)
                        {
                            if (sf.PostProcessingSettings.DontFilterByRowId)
                            {
                                alternative = string.Format("{0}#{1}#{2}#{3}#{4}#{5}#{6}", 
                                    alias.Value, 
                                    alias.BoundingBox.Left, 
                                    alias.BoundingBox.Bottom, 
                                    alias.BoundingBox.Right, 
                                    alias.BoundingBox.Top,
                                    alias.SheetIndex,
                                    alias.RowId);
                            }
                            else
                            {
                                alternative = string.Format("{0}###row###", alias.RowId);
                            }
                            if (!existingAlternatives.Add(alternative))
                            {
                                trace(ELogMsgCategory.crMsgDebug, "SearchResultToRID", "    skip match " + alias.ToString());
                                continue;
                            }
                        }

                        // The row id is stored under the alternatives count taken before the new
                        // value is created, which is the index that later attribute lookups use.
                        field.Attributes["@sf2@rowid@" + field.Alternatives.Count] = alias.RowId.ToString();

                        string alt = alias.Value;
                        // For free-text regions, each non-empty output column value is appended to
                        // the alternative text after "#" (except the result column), and is also
                        // stored under GetAltValueTag for the target field. For example, "ACME"
                        // with City "Berlin" becomes "ACME#Berlin".
                        if (alias.RowId >= 0 && sf.RegionType == ERegionType.sgRegionFreeText)
                        {
                            foreach (OutputField of in sf.PostProcessingSettings.OutputFields)
                            {
                                string value = _catdb.Tables[table].Rows[alias.RowId][of.ColumnName].ToString();
                                if (of.ColumnName != resultColumn && !String.IsNullOrEmpty(value))
                                {
                                    alt += "#" + value;
                                }
                                if (!String.IsNullOrEmpty(value))
                                {
                                    field.Attributes[GetAltValueTag(of.FieldName, field.Alternatives.Count)] = value;
                                }
                            }
                        }

                        // Create new IValue
                        IValue newValue = field.Alternatives.Create(-1);

                        // Set it's text to the match value
                        newValue.Text = formatValue(sf,field.Name, sf.RegionType == ERegionType.sgRegionFreeText ? alt : alias.Value);

                        // Set the rest of it's attributes
                        newValue.SheetIndex = alias.SheetIndex;
                        newValue.BoundingBox.SetCoordinates(alias.BoundingBox.Left, alias.BoundingBox.Top, alias.BoundingBox.Right, alias.BoundingBox.Bottom);

                        trace(ELogMsgCategory.crMsgDebug, "SearchResultToRID", "assign alt" + newValue.Index + "=\"" + newValue.Text + "\" from match " + alias.ToString());
                    }
                }
                else
                {
                    // Searches without master data deduplicate only by value, box and sheet and
                    // add the formatted value.
                    foreach (SimpleMatch alias in match.Alternatives)
                    {
                        string alternative = string.Format("{0}#{1}#{2}#{3}#{4}#{5}", 
                            alias.Value, 
                            alias.BoundingBox.Left, 
                            alias.BoundingBox.Bottom, 
                            alias.BoundingBox.Right, 
                            alias.BoundingBox.Top,
                            alias.SheetIndex);
                        if (!existingAlternatives.Add(alternative))
                        {
                            trace(ELogMsgCategory.crMsgDebug, "SearchResultToRID", "    skip match " + alias.ToString());
                            continue;
                        }

                        IValue newValue = field.Alternatives.Create(-1);
                        newValue.Text = formatValue(sf, field.Name, alias.Value);
                        newValue.SheetIndex = alias.SheetIndex;
                        newValue.BoundingBox.SetCoordinates(alias.BoundingBox.Left, alias.BoundingBox.Top, alias.BoundingBox.Right, alias.BoundingBox.Bottom);
                        trace(ELogMsgCategory.crMsgDebug, "SearchResultToRID", "assign alt" + newValue.Index + "=\"" + newValue.Text + "\" from match " + alias.ToString());
                    }
                }
            }

            // clear unsufficient results 
            // in case of non-unique results: clear result field and all fields fetched from matching record in 'direct mode' configurations
            if (field != null && !match.Best)
            {
                HashSet<string> tmpAlts = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                if (!String.IsNullOrEmpty(match.Value))
                {
                    tmpAlts.Add(match.Value);
                }

                foreach (IValue altVal in field.Alternatives)
                {
                    if (String.IsNullOrEmpty(altVal.Text))
                    {
                        continue;
                    }

                    string vx = altVal.Text;
                    int ix = vx.IndexOf('#');
                    if (ix > 1)
                    {
                        vx = vx.Substring(0, ix);
                    }
                    if (tmpAlts.Add(vx))
                    {
                        break;
                    }
                }

                foreach (SimpleMatch altval in match.Alternatives)
                {
                    if (!String.IsNullOrEmpty(altval.Value) && tmpAlts.Add(altval.Value))
                    {
                        break;
                    }
                }

                if (tmpAlts.Count > 1)
                {
                    trace(ELogMsgCategory.crMsgDebug, "SearchResultToRID", "field alternatives are non-unique - clear result");

                    field.Value.Clear();
                    foreach (OutputField of in sf.PostProcessingSettings.OutputFields)
                    {
                        string name = of.FieldName;
                        if (!rid.Regions.get_ItemExists(name))
                        {
                            continue;
                        }

                        IField outF = rid.Regions[name] as IField;
                        outF.Clear();
                    }
                }
            }

            trace(ELogMsgCategory.crMsgDebug, "SearchResultToRID", "return " + hit);
            return hit;
        }

        /// <summary>
        /// Tests for a box at the origin with height 30; such boxes are left out of the
        /// existing-alternatives set and of the position-based duplicate check.
        /// </summary>
        private bool bboxIsMagic(IRect box)
        {
            return box.Left == 0 && box.Top == 0 && box.Height() == 30;
        }

        private bool bboxIsMagic(Rectangle box)
        {
            return box.X == 0 && box.Y == 0 && box.Height == 30;
        }


        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        /// in the 1st "move step"
        /// 
        /// Direct execution of a search from the SuperDoc provided
        /// should be used in the move action for customer script functions. If movemode is launced via GUI SDK try to use the executeSearches (searchIndex)
        /// </summary>
        /// <param name="sdDocument">current SuperDoc</param> 
        /// <param name="searchName">if empty, return  the value; otherwise restart search and excute the search for the field; </param>
        /// <returns>search result</returns>
        #endregion
        public SearchResult ExecuteSearch(long sdDocPtr, string searchName)
        {
            if (sdDocPtr == 0)
            {
                throw new ArgumentNullException("sdDocPtr");
            }

            SuperDoc superDoc = (SuperDoc)Marshal.GetObjectForIUnknown((IntPtr)sdDocPtr);
            return executeSearch(superDoc, searchName);
        }

        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        /// in the 1. or 2. "move step"
        /// Direct execution of a search from the RID provided - can be used in the move action for customer script functions. :
        ///  if movemode is launced via GUI SDK try to use the executeSearches (searchIndex) 
        /// @param sdDocument  current superDoc
        /// @param searchName  if empty,  return  the value;otherwise restart search and excute the search for the field;
        /// </summary>
        /// <returns>search result</returns>
        #endregion

        public SearchResult ExecuteSearch(long sdDocPtr, string searchName, string regExp)
        {
            if (sdDocPtr == 0)
            {
                throw new ArgumentNullException("sdDocPtr");
            }

            SuperDoc superDoc = (SuperDoc)Marshal.GetObjectForIUnknown((IntPtr)sdDocPtr);
            return executeSearchWithRegExp(superDoc, searchName, regExp);
        }

        #region Documentation of methods !!!!DOUBLE-COPY!!!!

        /// <summary>
        /// in the 1. or 2. "move step":
        /// Direct execution of a search from the RID provided - can be used in the move action for customer script functions.
        /// 
        /// if movemode is launced via GUI SDK try to use the executeSearches (searchIndex) 
        /// 
        /// inputValues contains a collection with input .NET key value pairs for table search (SIMPLELOOKUP) patterns: 
        /// the key is the column name in the CAT DB and the value is the input for this colum. the parameter will override "input type: static value" settings.
        /// </summary>
        /// <param name="sdDocument">current superDoc</param>
        /// <param name="searchName">if empty, return the value; otherwise restart search and excute the search for the field; </param>
        /// <param name="inputValues">#</param>
        /// <returns>search result</returns>
        #endregion
        public SearchResult ExecuteSearchWithInputValues(long sdDocPtr, string searchName, Dictionary<string, string> inputValues)
        {
            if (sdDocPtr == 0)
            {
                throw new ArgumentNullException("sdDocPtr");
            }

            SuperDoc superDoc = (SuperDoc)Marshal.GetObjectForIUnknown((IntPtr)sdDocPtr);
            return executeSearchWithInputValues(superDoc, searchName, inputValues);
        }
        /// <summary>
        /// Variant that takes the input values of a table match from the reference fields of the
        /// given RID; both pointers must be non-zero.
        /// </summary>
        public SearchResult ExecuteSearchWithInputValues(long sdDocPtr, string searchName, long ridPtr)
        {
            if (sdDocPtr == 0)
            {
                throw new ArgumentNullException("sdDocPtr");
            }

            SuperDoc superDoc = (SuperDoc)Marshal.GetObjectForIUnknown((IntPtr)sdDocPtr);

            if (ridPtr == 0)
            {
                throw new ArgumentNullException("ridPtr");
            }

            RID rid = (RID)Marshal.GetObjectForIUnknown((IntPtr)ridPtr);
            return executeSearchWithInputValues(superDoc, searchName, rid);
        }

        // "[field][@<?xml version='1.0' encoding='UTF-8'?>xml config]"
        private SearchField preprocessCustomConfg(ref string searchName)
        {
            if (string.IsNullOrEmpty(searchName))
            {
                return null;
            }

            int sep = searchName.IndexOf("@<?xml version='1.0' encoding='UTF-8'?>", 0);
            if (sep < 1)
            {
                return null;
            }

            string xmlCfg = searchName.Substring(sep + 1);
            searchName = searchName.Substring(0, sep);

            if (!_fields.ContainsKey(searchName))
            {
                throw new ArgumentException("Unknown search " + searchName, "searchName");
            }
            SearchField baseSf = _fields[searchName];

            DGraph tmpCfg = new DGraphClass();
            byte[] xmlAsBytes = Encoding.UTF8.GetBytes(xmlCfg);
            tmpCfg.LoadFromXMLBuffer(ref xmlAsBytes);

            DNode tmpRoot = tmpCfg.Root;
            SearchType searchType = (SearchType)tmpRoot.GetDescendant("SEARCHTYPE").GetValueInt();

            SearchField customSf = new SearchField(searchName, baseSf.RegionType, searchType, baseSf.RegionKind);

            if (!customSf.LoadFromDNode(null, tmpCfg.Root))
            {
                throw new InvalidOperationException("Invalid custom search configuration for " + searchName + ": " + customSf.LoadErrorMessage);

            }
            trace_debug2("preprocessCustomConfg", searchName + ": custom SF2 config loaded");
            return customSf;
        }

        // cf. ##!ASYNC_SEARCH_EXTN_##935
        private SearchResult executeSearch(SuperDoc sdDoc, string searchName)
        {

            if (this._disposed)
            {
                throw new ObjectDisposedException("SearchField2::SFEngine");
            }

            if (string.IsNullOrEmpty(searchName))
            {
                throw new ArgumentNullException("searchName");
            }

            SearchField customSf = preprocessCustomConfg(ref searchName);
            if (customSf == null)
            {
                if (!_fields.ContainsKey(searchName))
                {
                    throw new ArgumentException("Unknown search " + searchName, "searchName");
                }
                customSf = _fields[searchName];
            }

            trace_debug("ExecuteSearch", "search " + searchName);

            attachCATDB();
            return Run(customSf, sdDoc, true, null, null, null);
        }

        // cf. ##!ASYNC_SEARCH_EXTN_##936
        private SearchResult executeSearchWithRegExp(SuperDoc sdDoc, string searchName, string regExp)
        {
            if (this._disposed)
            {
                throw new ObjectDisposedException("SearchField2::SFEngine");
            }

            if (string.IsNullOrEmpty(searchName))
            {
                throw new ArgumentNullException("searchName");
            }

            SearchField customSf = preprocessCustomConfg(ref searchName);
            if (customSf == null)
            {
                if (!_fields.ContainsKey(searchName))
                {
                    throw new ArgumentException("Unknown search " + searchName, "searchName");
                }
                customSf = _fields[searchName];
            }

            trace_debug("executeSearchWithRegExp", " search " + searchName + ", regExp=" + regExp);

            attachCATDB();
            // The kind check uses step "1" for key/value searches, so a key/value search whose
            // second step is a regular expression also accepts a pattern.
            SearchType t = customSf.SearchType;
            if (t == SearchType.KeyValue)
            {
                t = customSf.FieldConfig.GetSearchStepType("1");
            }

            if (t != SearchType.Regexp && t != SearchType.Barcode)
            {
                throw new InvalidOperationException("Search " + searchName + " must be of kind 'regular expression search'");
            }

            return Run(customSf, sdDoc, true, regExp, null, null);
        }

        // cf. ##!ASYNC_SEARCH_EXTN_##937
        private SearchResult executeSearchWithInputValues(SuperDoc sdDoc, string searchName, Dictionary<string, string> inputValues)
        {
            if (this._disposed)
            {
                throw new ObjectDisposedException("SearchField2::SFEngine");
            }

            if (string.IsNullOrEmpty(searchName))
            {
                throw new ArgumentNullException("searchName");
            }

            SearchField customSf = preprocessCustomConfg(ref searchName);
            if (customSf == null)
            {
                if (!_fields.ContainsKey(searchName))
                {
                    throw new ArgumentException("Unknown search " + searchName, "searchName");
                }
                customSf = _fields[searchName];
            }

            trace_debug("ExecuteSearchWithInputValues", "search " + searchName);

            attachCATDB();
            return Run(customSf, sdDoc, true, null, inputValues, null);
        }

        /// <summary>
        /// Passes the RID to Run, which derives table-match input values from it only when no input
        /// dictionary is given.
        /// </summary>
        private SearchResult executeSearchWithInputValues(SuperDoc sdDoc, string searchName, RID rid)
        {
            if (this._disposed)
            {
                throw new ObjectDisposedException("SearchField2::SFEngine");
            }

            if (string.IsNullOrEmpty(searchName))
            {
                throw new ArgumentNullException("searchName");
            }

            SearchField customSf = preprocessCustomConfg(ref searchName);
            if (customSf == null)
            {
                if (!_fields.ContainsKey(searchName))
                {
                    throw new ArgumentException("Unknown search " + searchName, "searchName");
                }
                customSf = _fields[searchName];
            }


            trace_debug("ExecuteSearchWithInputValues", "(from RID) search " + searchName);
            attachCATDB();
            return Run(customSf, sdDoc, true, null, null, rid);
        }
        
        /// <summary>
        /// Keeps the free text of one SuperDoc. The same id reuses it; a different id disposes the
        /// old one first. When loading fails, the new object is disposed and _ft stays null, so the
        /// next call tries again.
        /// </summary>
        private bool loadFreeTextForSuperDoc(SuperDoc sdDoc)
        {
            if (_ft != null)
            {
                if (_ft.SuperDocId == sdDoc.Id)
                {
                    return true;
                }

                ((IDisposable)_ft).Dispose();
                _ft = null;
            }

            trace_debug2("loadFreeTextForSuperDoc", sdDoc.Id);
            _ft = new SuperFreeText();
            if (!_ft.Load(sdDoc))
            {
                ((IDisposable)_ft).Dispose();
                _ft = null;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Collects, for each lookup column whose input source is External, the trimmed text of its
        /// reference field in the RID, keyed by column. Missing configuration, missing or non-field
        /// regions and empty texts are skipped with warnings (empty texts silently). An empty
        /// result and any exception both return null.
        /// </summary>
        private Dictionary<string, string> prepareInputValuesFromRID(BRAROZO.X4D.CAT.Search.Configuration search, SearchField sf, RID rid)
        {
            try
            {
                if (rid == null)
                {
                    return null;
                }
                if (sf == null)
                {
                    return null;
                }

                Dictionary<string, string> res = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                foreach (ColumnConfig col in search.SimpleLookup.Columns)
                {
                    if (!sf.FieldConfig.TableColumnInputValues.ContainsKey(col.Column))
                    {
                        trace_warn("prepareInputValuesFromRID", "missing value configuration for column  " + col.Column + " in search " + sf.Name);
                        continue;
                    }
                    ColumnInputValueWrapper wrapper = sf.FieldConfig.TableColumnInputValues[col.Column].InputValue;
                    if (wrapper.InputSource != ColumnInputValueType.External)
                    {
                        continue;
                    }
                    if (String.IsNullOrEmpty(wrapper.RefField))
                    {
                        trace_warn("prepareInputValuesFromRID", "missing name of reference field configuration for column " + col.Column + " in search " + sf.Name);
                        continue;
                    }

                    if (rid.Regions.get_ItemExists(wrapper.RefField))
                    {
                        IRegion reg = rid.Regions[wrapper.RefField];
                        if (reg.RegionType != Zendelor.DRID.Interop.ERegionType.sgRegionField)
                        {
                            trace_warn("prepareInputValuesFromRID", "region " + wrapper.RefField + " has an inappropriate type " + reg.RegionType + " to provide an input value for column " + col.Column + " in search " + sf.Name);
                            continue;
                        }

                        IField refField = reg as IField;
                        string val = refField.Value.Text.Trim();
                        if (!String.IsNullOrEmpty(val))
                        {
                            res.Add(col.Column, val);
                        }
                    }
                    else
                    {
                        trace_warn("prepareInputValuesFromRID", "field " + wrapper.RefField + " was expected to provide an input value for column " + col.Column + " in search " + sf.Name);
                    }

                }
                return res.Count > 0 ? res : null;
            }
            catch (Exception e)
            {
                trace(ELogMsgCategory.crMsgError, "prepareInputValuesFromRID", "preparing search " + sf.Name + ": " + e.Message);
                return null;
            }
        }

        private void prepareSearch(BRAROZO.X4D.CAT.Search.Configuration search, SearchField sf)
        {
            prepareSearch(search, sf, null);
        }

        private void prepareSearch(BRAROZO.X4D.CAT.Search.Configuration search, SearchField sf, Dictionary<string, string> inputValues)
        {
            // The search area is given in percent: each fraction is multiplied by 100 and
            // truncated. For example, a horizontal start of 0.1 and end of 0.5 gives x 10 and
            // width 40.
            Rectangle sarea = new Rectangle((int)(100 * sf.FieldConfig.HorizontalSearchAreaStart), (int)(100 * sf.FieldConfig.VerticalSearchAreaStart), (int)(100 * (sf.FieldConfig.HorizontalSearchAreaEnd - sf.FieldConfig.HorizontalSearchAreaStart)), (int)(100 * (sf.FieldConfig.VerticalSearchAreaEnd - sf.FieldConfig.VerticalSearchAreaStart)));
            search.SearchArea = new BRAROZO.X4D.CAT.FreeText.Region();
            search.SearchArea.Percent = true;
            search.SearchArea.AddIncludingRectangle(sarea);

            // Every lookup column of a table match gets an input string, empty when the external
            // value is not supplied. A column without input configuration throws, and Run then
            // traces the error and returns null.
            if (sf.SearchType == SearchType.TableMatch)
            {
                foreach (ColumnConfig col in search.SimpleLookup.Columns)
                {
                    if (!sf.FieldConfig.TableColumnInputValues.ContainsKey(col.Column))
                    {
                        throw new InvalidOperationException("Internal error: missing value configuration for column " + col.Column + " in search " + sf.Name);
                    }

                    ColumnInputValueWrapper wrapper = sf.FieldConfig.TableColumnInputValues[col.Column].InputValue;

                    string value = string.Empty;
                    switch (wrapper.InputSource)
                    {
                        case ColumnInputValueType.Static:
                            {
                                value = wrapper.StaticValue;
                            }
                            break;
                        case ColumnInputValueType.External:
                            {
                                if (inputValues != null && inputValues.ContainsKey(col.Column))
                                {
                                    value = inputValues[col.Column];
                                }
                            }
                            break;
                    }

                    col.SetInputString(value);
                    if (!string.IsNullOrEmpty(value))
                    {
                        _t.traceDebug("prepareSearch", "  assign column input value " + col.Column + "=" + value);
                    }
                }
            }

            // The reference date comes from the static value or, for external input, from
            // inputValues["ReferenceDate"], falling back to the test value. It is written into the
            // shared field configuration, so it stays set for later runs.
            if (sf.SearchType == SearchType.Date)
            {
                ColumnInputValueWrapper wrapper = sf.FieldConfig.DateSearch_RefDateConfig;

                string value = string.Empty;
                string key = "ReferenceDate";
                switch (wrapper.InputSource)
                {
                    case ColumnInputValueType.Static:
                        {
                            value = wrapper.StaticValue;
                        }
                        break;
                    case ColumnInputValueType.External:
                        {
                            if (inputValues != null && inputValues.ContainsKey(key))
                            {
                                value = inputValues[key];
                            }
                            else
                            {
                                value = wrapper.TestValue;
                            }
                        }
                        break;
                }

                sf.FieldConfig.DateSearchConfig.Options.ReferenceDate = value;
                if (!string.IsNullOrEmpty(value))
                {
                    _t.traceDebug("prepareSearch", "  assign ReferenceDate=" + value);
                }
            }

            // Date steps of key/value searches use the key "ReferenceDate:0" or "ReferenceDate:1"
            // with the same fallback rules.
            if (sf.SearchType == SearchType.KeyValue)
            {
                foreach (string stepNo in new string[] { "0", "1" })
                {
                    SearchType t = sf.FieldConfig.GetSearchStepType(stepNo);
                    if (t == SearchType.Date)
                    {
                        SearchFieldConfig cfg = sf.FieldConfig.FindBindableObject(stepNo);
                        ColumnInputValueWrapper wrapper = cfg.DateSearch_RefDateConfig;

                        string value = string.Empty;
                        string key = "ReferenceDate:" + stepNo;
                        switch (wrapper.InputSource)
                        {
                            case ColumnInputValueType.Static:
                                {
                                    value = wrapper.StaticValue;
                                }
                                break;
                            case ColumnInputValueType.External:
                                {
                                    if (inputValues != null && inputValues.ContainsKey(key))
                                    {
                                        value = inputValues[key];
                                    }
                                    else
                                    {
                                        value = wrapper.TestValue;
                                    }
                                }
                                break;
                        }

                        cfg.DateSearchConfig.Options.ReferenceDate = value;
                        if (!string.IsNullOrEmpty(value))
                        {
                            _t.traceDebug("prepareSearch", "  assign ReferenceDate=" + value);
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Executes one search and returns its mapped result, or null on any failure or missing
        /// configuration. Regular-expression and barcode overrides are written into the shared
        /// configuration and always restored in the finally block. Non-empty results have their
        /// page indexes converted to sheet indexes, and the result is tagged with the field name.
        /// </summary>
        private SearchResult Run(SearchField sf, SuperDoc sdDoc, bool verbose, string regExp, Dictionary<string, string> inputValues, RID rid)
        {
            SearchResult res = null;

            RexpSearch rexpSearch = null;
            string restorePattern = null;

            BarcodeSearch barcodeSearch = null;
            string restoreValueRegex = null;

            try
            {
                trace(ELogMsgCategory.crMsgDebug, "Run", sf.Name);

                BRAROZO.X4D.CAT.Search.Configuration search = sf.FieldConfig.GetActiveConfiguration();
                if (verbose)
                {
                    trace(ELogMsgCategory.crMsgDebug, "Run", "cfg:\r\n" + search.GetConfiguration());
                }

                String resultTable = string.Empty;
                String resultTableResultColumn = string.Empty;
                bool clearTableComplement = false;


                // Key/value searches report step 1 to the mapper, and their result table and
                // columns come from the step "1" configuration.
                int stepNo = sf.SearchType == SearchType.KeyValue ? 1 : 0;

                SearchType searchType = sf.SearchType == SearchType.KeyValue
                                    ? sf.FieldConfig.GetSearchStepType("1")
                                    : sf.SearchType;
                SearchFieldConfig bindableCfg = sf.FieldConfig.FindBindableObject("1");

                if (searchType == SearchType.ColumnMatch)
                {
                    resultTable = bindableCfg.CmTable;
                    resultTableResultColumn = bindableCfg.CmResultColumn;
                }
                else if (searchType == SearchType.TableMatch)
                {
                    resultTable = bindableCfg.TbTable;
                    resultTableResultColumn = bindableCfg.TbResultColumn;
                }
                else if (searchType == SearchType.Barcode)
                {
                    resultTable = bindableCfg.BarcodeSearchConfig.Options.Table;
                    resultTableResultColumn = bindableCfg.BcResultColumn;
                }

                // A result column is dropped when no table is configured, so the mapper never
                // looks up a column without a table.
                if (String.IsNullOrEmpty(resultTable) && !String.IsNullOrEmpty(resultTableResultColumn))
                {
                    trace_warn("Run", "search " + sf.Name + ": a non-empty table column=" + resultTableResultColumn + "' is configured but no table xpecified");
                    resultTableResultColumn = "";
                }


                if (!loadFreeTextForSuperDoc(sdDoc))
                {
                    throw new Exception("Could not load freetext from SuperDoc " + sdDoc.Id);
                }

                BRAROZO.X4D.CAT.FreeText.FreeText ft = _ft.FreeText;
                // The branches below select on the field's own search type; the step-resolved type
                // is used only for the result table. A key/value search with a regex override
                // changes SimpleSearchList[1], a plain regex search SimpleSearchList[0].
                if (sf.SearchType == SearchType.Regexp)
                {
                    if (!string.IsNullOrEmpty(regExp))
                    {
                        rexpSearch = search.SimpleSearchList[0] as RexpSearch;
                        if (rexpSearch.Pattern != regExp)
                        {
                            restorePattern = rexpSearch.Pattern;
                            rexpSearch.Pattern = regExp;
                        }
                    }

                    // Reads the pattern after any override, so a passed pattern makes an otherwise
                    // empty regex search runnable.
                    if (String.IsNullOrEmpty((search.SimpleSearchList[0] as RexpSearch).Pattern))
                    {
                        trace_warn("Run", "search " + sf.Name + " is missing configuration elements and will be ignored");
                        return null;
                    }

                    prepareSearch(search, sf);
                    _t.traceDebug("Run", "call DoSimpleSearches()");
                    // Regex, date and number searches get no CAT DB, because they work on the free
                    // text alone.
                    SimpleSearchResult simpleres = Engine.DoSimpleSearches(search, ft, null, _defaultFreetextName);
                    res = _matchMapper.SimpleResultToLookupMatch(_catdb, sf.PostProcessingSettings,  simpleres, resultTable, resultTableResultColumn, stepNo, clearTableComplement, verbose);

                }
                else if (sf.SearchType == SearchType.Date || sf.SearchType == SearchType.Number)
                {
                    prepareSearch(search, sf, inputValues);
                    _t.traceDebug("Run", "call DoSimpleSearches()");
                    SimpleSearchResult simpleres = Engine.DoSimpleSearches(search, ft, null, _defaultFreetextName);
                    res = _matchMapper.SimpleResultToLookupMatch(_catdb, sf.PostProcessingSettings,  simpleres, resultTable, resultTableResultColumn, stepNo, clearTableComplement, verbose);

                }
                else if (sf.SearchType == SearchType.Barcode)
                {
                    if (!string.IsNullOrEmpty(regExp))
                    {
                        barcodeSearch = search.SimpleBarcodeSearch;
                        if (barcodeSearch.Options.ValueRegex != regExp)
                        {
                            restoreValueRegex = barcodeSearch.Options.ValueRegex;
                            barcodeSearch.Options.ValueRegex = regExp;
                        }
                    }

                    prepareSearch(search, sf);
                    _t.traceDebug("Run", "call DoBarcodeSearch()");
                    BarcodeCaptureCollection barcodeRes = Engine.DoBarcodeSearch(search, ft, _catdb);
                    res = _matchMapper.BarcodeResultToLookupMatch(_catdb, sf.PostProcessingSettings,  barcodeRes, resultTable, resultTableResultColumn, stepNo, clearTableComplement, verbose);

                }
                else if (sf.SearchType == SearchType.ColumnMatch)
                {
                    if (String.IsNullOrEmpty(sf.FieldConfig.CmTable) || String.IsNullOrEmpty(sf.FieldConfig.CmColumn))
                    {
                        trace_warn("Run", "search " + sf.Name + " is missing configuration elements and will be ignored");
                        return null;
                    }

                    prepareSearch(search, sf);
                    _t.traceDebug("Run", "call DoSimpleSearches()");
                    SimpleSearchResult simpleres = Engine.DoSimpleSearches(search, ft, _catdb, _defaultFreetextName);
                    res = _matchMapper.SimpleResultToLookupMatch(_catdb, sf.PostProcessingSettings,  simpleres, resultTable, resultTableResultColumn, stepNo, clearTableComplement, verbose);

                }
                else if (sf.SearchType == SearchType.TableMatch)
                {
                    if (String.IsNullOrEmpty(sf.FieldConfig.TbTable))
                    {
                        trace_warn("Run", "search " + sf.Name + " is missing configuration elements and will be ignored");
                        return null;
                    }
                    // Input values read from the RID are used only when the caller supplied none;
                    // the mapper is told whether the lookup has strategies configured.
                    if (inputValues == null && rid != null)
                    {
                        inputValues = prepareInputValuesFromRID(search, sf, rid);
                    }

                    prepareSearch(search, sf, inputValues);

                    _t.traceDebug("Run", "call DoSimpleSearches()");
                    SimpleSearchResult simpleres = Engine.DoSimpleSearches(search, ft, _catdb, _defaultFreetextName);
                    res = _matchMapper.TableResultToLookupMatch(_catdb, sf.PostProcessingSettings,  simpleres, resultTable, resultTableResultColumn, search.SimpleLookup.Strategies.Count > 0, verbose);
                }
                else if (sf.SearchType == SearchType.KeyValue)
                {
                    if (!String.IsNullOrEmpty(regExp) && sf.FieldConfig.GetSearchStepType("1") == SearchType.Regexp)
                    {
                        rexpSearch = search.SimpleSearchList[1] as RexpSearch;
                        if (rexpSearch.Pattern != regExp)
                        {
                            restorePattern = rexpSearch.Pattern;
                            rexpSearch.Pattern = regExp;
                        }
                    }

                    prepareSearch(search, sf, inputValues);
                    _t.traceDebug("Run", "call DoSimpleSearches()");
                    SimpleSearchResult simpleres = Engine.DoSimpleSearches(search, ft, _catdb, _defaultFreetextName);
                    res = _matchMapper.SimpleResultToLookupMatch(_catdb, sf.PostProcessingSettings,  simpleres, resultTable, resultTableResultColumn, stepNo, clearTableComplement, verbose);

                }
                else
                {
                    throw new NotImplementedException("SearchType=" + sf.SearchType);
                }

                // page index => sheet index
                if (res != null && !res.IsEmpty)
                {
                    // Both the best match and each alternative are mapped, so every SheetIndex
                    // handed out refers to the document's sheets instead of free-text pages.
                    reindexSheetIndex(res);
                    foreach (SimpleMatch alt in res.Alternatives)
                    {
                        reindexSheetIndex(alt);
                    }

                }
            }
            catch (Exception e)
            {
                // Exceptions are logged and turned into a null result, so callers such as
                // ExecuteOnCompleteSearches simply see no hit.
                trace(ELogMsgCategory.crMsgError, "Run", "search failed with exception " + e.Message);
                res = null;
            }
            finally
            {
                if (restorePattern != null && rexpSearch != null)
                {
                    rexpSearch.Pattern = restorePattern;
                }

                if (restoreValueRegex != null && barcodeSearch != null)
                {
                    barcodeSearch.Options.ValueRegex = restoreValueRegex;
                }
            }

            if (res != null)
            {
                res.SearchName = sf.Name;
                if (verbose)
                {
                    _t.traceDebug("Run", "result: " + res.ToString());
                }
            }

            return res;
        }

        /// <summary>
        /// Replaces a free-text page index with the mapped sheet index; indexes not in the map are
        /// kept. It requires _ft to be loaded, which Run has already done.
        /// </summary>
        private void reindexSheetIndex(SimpleMatch m)
        {
            if (!_ft.PageIndex2SheetIndex.ContainsKey(m.SheetIndex))
            {
                return;
            }

            int sheetIndex = _ft.PageIndex2SheetIndex[m.SheetIndex];
            if (sheetIndex != m.SheetIndex)
            {
                _t.traceDebug("recalSheetIndex", m.SheetIndex.ToString() + "=>" + sheetIndex.ToString());
                m.SheetIndex = sheetIndex;
            }
        }

        /// <summary>
        /// Adapter that routes MatchMapper's and prepareSearch's debug and warning messages through
        /// the engine's trace, so they follow the engine's controller and disposed fallbacks.
        /// </summary>
        private class TraceServiceFake
        {
            private SFEngine _parent;

            public TraceServiceFake(SFEngine parent)
            {
                this._parent = parent;
            }

            internal void traceDebug(string source, string message)
            {
                this._parent.trace(ELogMsgCategory.crMsgDebug, source, message);
            }

            internal void traceWarn(string source, string message)
            {
                this._parent.trace(ELogMsgCategory.crMsgWarning, source, message);
            }
        }



        /// <summary>
        /// In v5 mode the controller's CAT database is expected to be a DCat2 Database, and its
        /// DataSet is used directly without loading files.
        /// </summary>
        private class CATDB5Handler
        {
            internal _Controller ctr;
            internal DataSet GetCATDB5()
            {
                BRAROZO.X4D.CAT.DCat2.Database db = ctr.Utilities.CATDatabase as BRAROZO.X4D.CAT.DCat2.Database;
                return db.DataSet;
            }
        }

        /// <summary>
        /// Work item of ExecuteOnCompleteSearches: the search, whether it runs only into an empty
        /// target, and its required input fields mapped to CAT DB column names.
        /// </summary>
        private class SearchInfo
        {
            public SearchField SearchField;
            public Dictionary<string, string> InputFields;
            public bool SearchOnlyIfTargetEmpty;
            public SearchInfo(SFEngine _t, SearchField sf, RID docResult, Dictionary<string, IField> allInputFields)
            {
                SearchField = sf;
                SearchOnlyIfTargetEmpty = sf.PostProcessingSettings.SearchOnlyIfTargetEmpty;
                InputFields = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

                // Only table matches have input fields: column inputs with InputMode 2 and a
                // reference field present in the document. Non-field regions are warned about and
                // skipped; each field is recorded once here and once in the shared dictionary of
                // all input fields.
                if (sf.SearchType == SearchType.TableMatch)
                {
                    foreach (ColumnInputValue cv in sf.TableExtConfig.ColumnInputValues)
                    {
                        if (cv.InputMode == 2 && !String.IsNullOrEmpty(cv.RefField))
                        {
                            string field = cv.RefField;
                            if (!docResult.Regions.get_ItemExists(field))
                            {
                                continue;
                            }

                            IRegion iregion = docResult.Regions[field];
                            if (iregion.RegionType != Zendelor.DRID.Interop.ERegionType.sgRegionField)
                            {
                                _t.trace(ELogMsgCategory.crMsgWarning, "SearchInfo", "input field " + field + " is expected to be a scalar field, but real type is " + iregion.RegionType);
                            }
                            else
                            {
                                IField iField = iregion as IField;
                                if (!InputFields.ContainsKey(field))
                                {
                                    InputFields.Add(field, cv.ColumnName);
                                }
                                if (!allInputFields.ContainsKey(field))
                                {
                                    allInputFields.Add(field, iField);
                                }
                            }
                        }
                    }
                }
            }
        }

        private static int n(object x)
        {
            return Convert.ToInt32(x);
        }


    }

}
