/*
 * Runs a web verification session against a document-processing platform and writes each request's
 * results as XML or text into a Response. One dedicated STA platform thread owns the platform
 * connection, and public methods pass their work to it through PlatformClass.Invoke, which blocks
 * until that work has run. The constructor wires up the sub-controllers, each holding a
 * back-reference to this controller. Connect must run first, because it creates VerifyCoreInst and
 * Platform, which AfterConnect and most other members dereference. The current document is shared
 * between request threads under _currentDocumentLock, while the work done on it is marshalled to
 * the platform thread.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.IO;
using System.Collections;

using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using Zendelor.DRecoResult.Interop;
using Document = Zendelor.DCore.Interop.Document;
using IRegion = Zendelor.DRID.Interop.IRegion;
using ERegionType = Zendelor.DRID.Interop.ERegionType;
using BRAROZO.X4D.WebVerify.Core.Scripting;
using BRAROZO.X4D.WebVerify.Core.Data;
using System.Threading;
using BRAROZO.X4D.WebVerify.Core.InterfaceImpl;
using Microsoft.Win32;
using Zendelor.LibDGraph2.Interop;
using System.Xml;
using BRAROZO.X4D.WebVerify.Core.Common;
using System.Globalization;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    /// <summary>
    /// Deriving from MarshalByRefObject lets callers in another application domain use an instance
    /// through a proxy instead of a copy.
    /// </summary>
    public class VerifyController : MarshalByRefObject
    {
        /// <summary>
        /// Static, so one culture is shared by every controller instance. SetLanguageId replaces
        /// it, and the platform thread and ApplyCulture read it.
        /// </summary>
        private static CultureInfo _languageCultureInfo = CultureInfo.InvariantCulture;
        
        /// <summary>
        /// Root of the two-level role\profile registry tree that the fallback branch of
        /// FillProfileList enumerates. PlatformClass.Connect builds the same path inline when it
        /// attaches.
        /// </summary>
        public const string VerifyProfileRootPath = @"SOFTWARE\Zendelor\Jalnevo\DCore\Profiles";

        /// <summary>
        /// Passed to the platform on attach in GetPlatform as its listener object.
        /// </summary>
        private CoreListener listener;

        //the document currently being edited
        private VerifyDocument _currentDocument;

        public VerifyScripting VerifyScripting { get; private set; }

        public ProductionDatabaseController ProductionDatabaseController { get; private set; }

        /// <summary>
        /// These defaults pair with each other. SetLanguageId replaces both together, and
        /// LanguageId and LanguageCode return them unchanged.
        /// </summary>
        private int _languageId = 1033;
        private string _languageCode = "en-US";


        public VerifyNavigation VerifyNavigation { get; private set; }
        public HelpController HelpController { get; private set; }
        public VerifyCoreImpl VerifyCoreInst { get; private set; }
        public EventController EventController { get; private set; }

        public UnitModeController UnitModeProcessing { get; private set; }
        public MenuController MenuController { get; private set; }
        public ConfigurationController ConfigurationController { get; private set; }
        public JobController JobController { get; private set; }

        /// <summary>
        /// Guards only the swap and read of the _currentDocument reference, not the document's own
        /// state. It is internal so other classes in the assembly can take the same lock.
        /// </summary>
        internal readonly object _currentDocumentLock = new object();
        /// <summary>
        /// Every sub-controller is created with this controller as its owner. Platform and
        /// VerifyCoreInst stay null until Connect runs.
        /// </summary>
        public VerifyController()
		{
            VerifyNavigation = new VerifyNavigation(this);
            EventController = new EventController(this);
            VerifyScripting = new VerifyScripting(this);
            HelpController = new HelpController(this);
            ProductionDatabaseController = new ProductionDatabaseController(this);
            listener = new CoreListener(this);
            ConfigurationController = new ConfigurationController(this);
            MenuController = new MenuController(this);
            UnitModeProcessing = new UnitModeController(this);
            JobController = new JobController(this);
        }

        /// <summary>
        /// Culture is per thread, so this affects only the calling thread. Each thread that serves
        /// requests must call it itself to pick up the current language.
        /// </summary>
        internal static void ApplyCulture()
        {
            System.Threading.Thread.CurrentThread.CurrentUICulture = _languageCultureInfo;
        }

        //The current document is the one that is being edited

        //VerifyDocument has a reference to the result, the fields etc
        //Result can be null (e.g. no candidates for a document)




        #region Core Interface
        public void SetLanguageId(string languageCode, int lcid) {
            // The LCID and the code are stored as given, without checking that they match. The
            // culture is then built from the code alone.
            _languageId = lcid;
            _languageCode = languageCode;
            // Because _languageCultureInfo is static, the new culture applies to all instances and
            // to threads that call ApplyCulture later. Only the current thread and the Strings
            // resources switch immediately.
            _languageCultureInfo = new CultureInfo(_languageCode);
            System.Threading.Thread.CurrentThread.CurrentUICulture = _languageCultureInfo;
            Strings.Culture = _languageCultureInfo;
        }

        public int LanguageId {
            get {
                return _languageId;
            }
        }

        public string LanguageCode {
            get {
                return _languageCode;
            }
        }


        /// <summary>
        /// Stays null until Connect, which is why IsDisconnected and IsDisconnecting test it for
        /// null.
        /// </summary>
        public PlatformClass Platform { get; private set; }


        /// <summary>
        /// GetPlatform blocks until the platform thread reports a connection id. That id is written
        /// to a Connection element, and the same value is returned through
        /// Platform.ConnectionHandle. JobController.Initialize runs only after Platform has been
        /// assigned.
        /// </summary>
        public int Connect(string profile, Response CurrentResponse)
        {
            // The measurement is stopped before JobController.Initialize, so it covers only core
            // creation and the platform connection.
            Logger.TimeMeasurement tm = Logger.Instance.StartTimeMeasurement();
            VerifyCoreInst = new VerifyCoreImpl(this);
            int connid;
            Platform = PlatformClass.GetPlatform(profile, CurrentResponse, VerifyCoreInst, listener, this, out connid);

            XmlElement _el = CurrentResponse.CreateXMLElement("Connection");
            _el.SetAttribute("Handle", connid.ToString());
            // ExternalHandle always receives the fixed text shown, whatever the connection.
            _el.SetAttribute("ExternalHandle", "$$$");

            tm.Stop();


            JobController.Initialize();

            return Platform.ConnectionHandle;
        }

        /// <summary>
        /// Clears snippet mode, shortcuts and image-type visibility, then reloads the component
        /// configuration. VerifyScripting.OnStart runs last, after that reload. It is called from
        /// AfterConnect on the platform thread.
        /// </summary>
        internal void ResetConfiguration()
        {
            VerifyCoreInst.SnippetMode = false;
            MenuController.ClearShorcuts();
            ConfigurationController.ResetImageTypeVisible();
            ConfigurationController.LoadComponentConfiguration(true);
            VerifyScripting.OnStart();
        }

        /// <summary>
        /// Both steps run inside one Invoke on the platform thread, and the caller blocks until
        /// they finish. An exception from either step reaches the caller wrapped by Invoke.
        /// </summary>
        public void AfterConnect(Response CurrentResponse)
        {
            Logger.TimeMeasurement tm = Logger.Instance.StartTimeMeasurement();
            Platform.Invoke(() => {

                HelpController.LoadHelpFiles();
                ResetConfiguration();
            });
            tm.Stop();
        }

        /// <summary>
        /// The primary source is a DGraph archive under the common application data folder, where
        /// each child of its root is one profile. A profile is listed only when its Visible node is
        /// true; its node type becomes Name and its DisplayName node becomes DisplayName. Any
        /// exception while reading switches to the registry tree under VerifyProfileRootPath.
        /// </summary>
        public void FillProfileList(Response CurrentResponse)
        {
            string rootPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
            rootPath = Path.Combine(rootPath, "Zendelor", "Verify", "Verify_profiles.zip");
            try
            {
                IDGraph dg = new DGraphClass();
                dg.LoadFromFile(rootPath);
                XmlElement profileElem = CurrentResponse.CreateXMLElement("ProfileList");
                foreach(IDNode dn in dg.Root.Children)
                {
                    DNode dd = dn.GetDescendant("DisplayName");
                    string display_name = dd.GetValueString();
                    string name = dn.Type;
                    DNode visnode = dn.GetDescendant("Visible");
                    if (visnode.GetValueBool())
                    {
                        XmlElement profileEnElem = CurrentResponse.CreateXMLElement("Profile", profileElem);
                        profileEnElem.SetAttribute("Name", name);
                        profileEnElem.SetAttribute("DisplayName", display_name);
                    }
                }
            }
            catch(Exception e)
            {
                Logger.Instance.LogException(e);
                // in the case of fail, we return the profiles from the registry.
                XmlElement profileElem = CurrentResponse.CreateXMLElement("ProfileList");

                RegistryKey rootKey = Registry.LocalMachine.OpenSubKey(VerifyProfileRootPath);
                if (rootKey != null)
                {
                    // Example: role key "Station" with subkey "VerifyDefault" gives tmpPath
                    // "Station\VerifyDefault". That contains "Verify", so it is listed with Name
                    // "Station\VerifyDefault". A role or profile name without "Verify" anywhere in
                    // the combined path is skipped.
                    foreach(string keyStr in rootKey.GetSubKeyNames())
                    {
                        string tmpRootPath = Path.Combine(VerifyProfileRootPath, keyStr);
                        foreach (string subKeyStr in Registry.LocalMachine.OpenSubKey(tmpRootPath).GetSubKeyNames())
                        {
                            string tmpPath = Path.Combine(keyStr, subKeyStr);
                            if (tmpPath.IndexOf("Verify", StringComparison.OrdinalIgnoreCase) >= 0) // Mono's registry keeps key names in lower case
                            {
                                XmlElement profileEnElem = CurrentResponse.CreateXMLElement("Profile", profileElem);

                                RegistryKey rootSubkey = Registry.LocalMachine.OpenSubKey(Path.Combine(VerifyProfileRootPath, tmpPath));
                                // The display name falls back to the subkey name. It is replaced
                                // only by a value named exactly "DisplayName", compared
                                // case-sensitively, and the search stops at the first match.
                                string displayName = subKeyStr;

                                if (rootSubkey != null)
                                {
                                    string[] valueNames = rootSubkey.GetValueNames();

                                    foreach (string name in valueNames)
                                    {
                                        if (name == "DisplayName")
                                        {
                                            displayName = rootSubkey.GetValue(name).ToString();
                                            break;
                                        }

                                    }
                                }


                                profileEnElem.SetAttribute("Name", keyStr + "\\" + subKeyStr); // role\profile, as Attach and CheckFSLock read it below Profiles
                                profileEnElem.SetAttribute("DisplayName", displayName);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The lock makes each read and write of the reference consistent across request threads.
        /// The VerifyDocument it returns is not locked, so work on it is routed through
        /// Platform.Invoke.
        /// </summary>
        public VerifyDocument CurrentDocument{
            get {
                VerifyDocument res;
                lock(_currentDocumentLock) {
                    res = _currentDocument; //threadsafe reference retrieval requires lock because of possible SetCurrentDocument calls from other web requests on different server threads
                }
                return res;
            }
            set {
                lock(_currentDocumentLock) {
                    _currentDocument = value;
                }
            }
        }

        /// <summary>
        /// Appends menu, shortcuts and configuration in that order. This method runs on the calling
        /// thread, not through Platform.Invoke.
        /// </summary>
        public void GetConfiguration(Response CurrentResponse)
        {
            MenuController.GetMenu(CurrentResponse);
            MenuController.GetShortcuts(CurrentResponse);
            ConfigurationController.GetConfiguration(CurrentResponse);
        }

        /// <summary>
        /// Runs entirely on the platform thread. docId "-1" leaves the current document: it saves
        /// pending result changes, runs the OnDocExit script and clears IsModified, but keeps
        /// CurrentDocument set. Any other id saves the previous document, loads the new one and
        /// hands its result to the validator. A Status element reports "OK" or "NoResult", and the
        /// document tree is appended whenever a response is given.
        /// </summary>
        public void SetCurrentDocument(string docId, bool forceApproval, Response CurrentResponse = null)
        {
            Platform.Invoke(() => {

                // The "-1" branch dereferences CurrentDocument directly, so a document must
                // already be current.
                if (docId == "-1")
                {
                    CurrentDocument.SaveResultChanging(forceApproval);
                    VerifyScripting.OnDocExit();
                    CurrentDocument.IsModified = false;

                }
                else
                {
                    if (CurrentDocument != null)
                    {
                        // The previous document is saved before the reference is replaced.
                        // SetDocumentClass sets CurrentDocument to null beforehand precisely to
                        // skip this save.
                        CurrentDocument.Save(forceApproval, true);
                    }
                    CurrentDocument = JobController.GetVerifyDocumentById(docId);

                    CurrentDocument.SuperDoc.StartProcessing();
                    XmlElement _el = null;
                    // _el exists only when a response was passed, and every later write to it
                    // repeats this null check.
                    if (CurrentResponse != null) {
                        _el = CurrentResponse.CreateXMLElement("Status");
                    }

                    if (CurrentDocument.Result != null) {
                        if (CurrentDocument.SuperDoc.Children.Count > 0)
                        {
                            // The first child of the SuperDoc becomes the current page. Without
                            // children, the current page is left as it was.
                            CurrentDocument.SetCurrentPage(JobController.GetVerifyPageById(CurrentDocument.SuperDoc.Children[0].Id));
                        }

                        bool error = false;
                        try
                        {
                            Logger.Instance.LogDebug("SetCurrentDocument->Platform.DCoreController.Validator.SetResult on document=" + CurrentDocument.SuperDoc.Id);
                            Platform.DCoreController.Validator.SetResult(CurrentDocument.Result);
                            
                        }
                        catch (Exception setResEx)
                        {
                            // Only a result in ERROR_INVALID_RESULT turns the failure into a
                            // "NoResult" status. In that case OnDocEnter and field-group selection
                            // are skipped. Any other exception propagates out of the Invoke and
                            // reaches the caller wrapped.
                            if (CurrentDocument.Result.ErrorState == EError.ERROR_INVALID_RESULT)
                            {
                                error = true;
                                if (CurrentResponse != null) {
                                    _el.SetAttribute("value", "NoResult");
                                }
                            }
                            else
                            {
                                throw setResEx;
                            }
                        }
                        if (!error)
                        {
                            VerifyScripting.OnDocEnter();
                            // Field group 0 is selected only after the OnDocEnter script has run
                            // on the new document.
                            CurrentDocument.SetCurrentFieldGroup(0, true, true);
                            if (CurrentResponse != null)
                            {
                                _el.SetAttribute("value", "OK");
                            }
                            
                        }
                    }
                    else if (CurrentResponse != null) {
                        // A document without any result reports "NoResult" without touching the
                        // validator or the scripts.
                        _el.SetAttribute("value", "NoResult");
                    }
                }

                if (CurrentResponse != null)
                {
                    // The tree is written for both branches, including leaving with "-1".
                    JobController.CreateDocumentTree(CurrentResponse);
                }
            });
        }


        /// <summary>
        /// Runs on the calling thread: it resets the shadow state, lets the script handle the
        /// chosen row id, then writes the document result with false.
        /// </summary>
        public void SelectRowAfterDBSearch(string rowId, Response CurrentResponse)
        {
            CurrentDocument.ResetShadowState();
            VerifyScripting.OnSelectRow(rowId);
            CurrentDocument.GetResult(CurrentResponse, false);            
        }

        /// <summary>
        /// Queries the current field. Null rows write nothing at all. Otherwise the dialog
        /// configuration from LastDBItemList comes first, followed by one row element per row.
        /// Example: two rows with columns A and B give two row elements, each with two Column
        /// children carrying Name and Value.
        /// </summary>
        public void GetDBData(string[] keys, string[] values, Response CurrentResponse)
        {
            DBRows rows = CurrentDocument.CurrentField.GetDBData(keys, values);
            if (rows != null) {
                buildDBDialogConfiguration(CurrentDocument.CurrentField.LastDBItemList, CurrentResponse);
                XmlElement _resultsEl = CurrentResponse.CreateXMLElement("DBDialogRows");
                XmlElement _rowsEl = CurrentResponse.CreateXMLElement("Rows", _resultsEl);
                foreach (DBRow row in rows) {
                    XmlElement _rowEl = CurrentResponse.CreateXMLElement("row", _rowsEl);
                    _rowEl.SetAttribute("id", row.RowId.ToString());
                    foreach (DBColumn column in row.Columns) {
                        XmlElement _colEl = CurrentResponse.CreateXMLElement("Column", _rowEl);
                        _colEl.SetAttribute("Name", column.ColumnName);
                        _colEl.SetAttribute("Value", column.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Uses the field's own UI configuration, whereas GetDBData uses the item list from the
        /// last query.
        /// </summary>
        public void GetDBDialogConfiguration(Response CurrentResponse)
        {
            buildDBDialogConfiguration(CurrentDocument.CurrentField.GetFieldDBUIConfiguration(), CurrentResponse);
        }

        /// <summary>
        /// A null list writes nothing. Only visible columns are emitted, each with name, display
        /// name, search value and width, and autostart is written as lowercase "true" or "false".
        /// </summary>
        private void buildDBDialogConfiguration(DBColumns itemList, Response CurrentResponse)
        {
            if (itemList != null) {
                XmlElement _resultsEl = CurrentResponse.CreateXMLElement("DBDialogCfg");
                _resultsEl.SetAttribute("autostart", (itemList.AutoStart ? "true" : "false"));
                _resultsEl.SetAttribute("defaultindex", itemList.DefaultIndex.ToString());
                XmlElement _columnsEl = CurrentResponse.CreateXMLElement("Columns", _resultsEl);
                foreach (DBColumn column in itemList) {
                    if (column.Visible) {
                        XmlElement _colEl = CurrentResponse.CreateXMLElement("Column", _columnsEl);
                        _colEl.SetAttribute("name", column.ColumnName);
                        _colEl.SetAttribute("displayname", column.DisplayName);
                        _colEl.SetAttribute("value", column.SearchValue);
                        _colEl.SetAttribute("width", column.Width.ToString());
                    }
                }
            }
        }

        /// <summary>
        /// Works on the front or rear page result of the page's Sheet. If the allowed types are
        /// non-empty, a result whose Name matches any allowed type is kept, a non-matching one is
        /// changed to the first allowed type, and a missing one is created with that type. Example:
        /// result "Invoice" with types ["Letter","Invoice"] stays unchanged, while types ["Letter"]
        /// change it to "Letter".
        /// </summary>
        private void modifyPageRID(bool frontPage, object pageTypes, ISheet drSheet, SuperDoc page)
        {
            RID pageRID = null;
            if (frontPage)
            {
                pageRID = ((Sheet)page.ClassData).FrontPage.Result;
            }
            else
            {
                pageRID = ((Sheet)page.ClassData).RearPage.Result;
            }
            if (pageTypes != null)
            {
                Array arr = pageTypes as System.Array;
                if (arr.Length > 0)
                {
                    if (pageRID != null)
                    {
                        bool update = true;
                        foreach (var t in arr)
                        {
                            if (pageRID.Name == t.ToString())
                            {
                                update = false;
                                break;
                            }
                        }
                        if (update)
                        {
                            Platform.DCoreController.DocHandler.ModifyPageType(pageRID, arr.GetValue(0).ToString());
                        }
                    }
                    else
                    {
                        pageRID = Platform.DCoreController.DocHandler.CreatePageResult(arr.GetValue(0).ToString());
                    }
                    // The result is written back to the sheet even when it was left unchanged.
                    if (frontPage)
                    {
                        ((Sheet)page.ClassData).FrontPage.Result = pageRID;
                    }
                    else
                    {
                        ((Sheet)page.ClassData).RearPage.Result = pageRID;
                    }
                }
            }
            // With null or empty allowed types, an existing result is passed on as it is. A page
            // without any result leaves that side of drSheet unset.
            if (pageRID != null)
            {
                if (frontPage)
                {
                    // drSheet receives pageRID.Clone(), not pageRID itself.
                    drSheet.Front = pageRID.Clone();
                }
                else
                {
                    drSheet.Back = pageRID.Clone();
                }
            }
        }
        
        /// <summary>
        /// Reclassifies the SuperDoc docId as documentName on the platform thread. A new document
        /// result gets one sheet per child page that is not of DOCUMENT kind, filled through
        /// modifyPageRID. It is then built, attached, validated and committed. Afterwards the
        /// cached tree is cleared and the document is reloaded. An unknown documentName throws.
        /// </summary>
        public void SetDocumentClass(string documentName, string docId, Response response)
        {
            Platform.Invoke(() => {
                ICID cid = Platform.DCoreController.Config.CID;
                SuperDoc otherSuperDoc = JobController.SearchSuperDoc(docId);
                if (cid.Documents.get_ItemExists(documentName)) {
                    IDocument cidDoc = cid.Documents[documentName];
                    RID docResult = new RIDClass();
                    docResult.ResultType = EResultType.RESULT_DOCUMENT;
                    ISheet drSheet;

                    foreach (SuperDoc page in otherSuperDoc.Children)
                    {
                        if (page.Kind != EDocKind.DOCUMENT)
                        {
                            drSheet = docResult.Sheets.Create(-1);

                            // The arguments are the total child count and page.Index + 1. Example:
                            // page.Index 2 among 4 children calls GetFrontPages(4, 3). The count
                            // includes children of DOCUMENT kind.
                            modifyPageRID(true, cidDoc.GetFrontPages(otherSuperDoc.Children.Count, page.Index + 1), drSheet, page);
                            modifyPageRID(false, cidDoc.GetBackPages(otherSuperDoc.Children.Count, page.Index + 1), drSheet, page);
                        }
                    }

                    try
                    {
                        VerifyCoreInst.IsCurrentRegionNotAvailable = true; //for safety, disable access request for current region during creation of document result, because it is still based on previous document class
                        // The order is create, build, attach to the Document's ClassData,
                        // complete, set on the validator, evaluate, translate the state to the
                        // SuperDoc, evaluate up the tree, and commit.
                        Platform.DCoreController.DocHandler.CreateDocResult(docResult, documentName);
                        Platform.DCoreController.DocHandler.BuildDocumentResult(docResult);
                        ((Document)otherSuperDoc.ClassData).Result = docResult;
                        Platform.DCoreController.DocHandler.CompleteDocumentResult(otherSuperDoc, docResult);
                        Platform.DCoreController.Validator.SetResult(docResult);
                        Logger.Instance.LogDebug("SetDocumentClass->Platform.DCoreController.Validator.SetResult on document=" + docId);
                        Platform.DCoreController.Validator.EvaluateResult(true);
                        Platform.DCoreController.DocHandler.TranslateResultState(docResult, otherSuperDoc);
                        Platform.DCoreController.Validator.EvaluateAscendingTree(otherSuperDoc);
                        otherSuperDoc.CommitTree();
                    }
                    catch (Exception exc)
                    {
                        // The failure is reported as uncritical, and the reload below still runs.
                        this.EventController.FireUncriticalError(exc);
                    }
                    finally
                    {
                        VerifyCoreInst.IsCurrentRegionNotAvailable = false;
                    }

                    //GC what is cached in GetResult subtree for otherSuperDoc and reload document:
                    JobController.ClearDocumentTree(otherSuperDoc.Id);
                    // Clearing the reference first makes SetCurrentDocument skip saving the old
                    // document. Its nested Invoke runs inline because this code is already on the
                    // platform thread.
                    this.CurrentDocument = null;
                    // No response is passed, so the nested call writes no Status and no tree. The
                    // result, the fields and the tree are written just below instead.
                    SetCurrentDocument(docId, false, null);
                    if (response != null) {
                        CurrentDocument.GetResult(response, false);
                        //the fields are always created here
                        CurrentDocument.GetFieldsConfiguration(response);

                        // update the JobController.documentTree so that the sub-documents aren't lost during the new init
                        JobController.CreateDocumentTree(response);
                    }
                } else {
                    // Thrown inside Invoke, this is caught by the dispatch loop and rethrown to
                    // the caller wrapped as "Exception in Platform Dispatcher: ...".
                    throw new Exception("Document " + documentName + " not found");
                }
            });
        }

        /// <summary>
        /// A null display name from the script falls back to the document's own name, while an
        /// empty one drops the entry.
        /// </summary>
        public void GetDocumentClasses(Response CurrentResponse) {
            Platform.Invoke(() => {
                ICID cid = Platform.DCoreController.Config.CID;
                XmlElement _resultsEl = CurrentResponse.CreateXMLElement("Documents");
                foreach (IDocument doc in cid.Documents) {
                    string dispName = VerifyScripting.OnGetDocumentDisplayName(doc.Name);
                    if (dispName != "") { //an empty display name filters the document type from the list
                        XmlElement _docEl = CurrentResponse.CreateXMLElement("Document", _resultsEl);
                        _docEl.SetAttribute("Name", doc.Name);
                        _docEl.SetAttribute("DisplayName", dispName ?? doc.Name);
                    }
                }
            });
        }

        /// <summary>
        /// Builds a JSON array by hand on the platform thread. Only backslash and double quote are
        /// escaped. String items get id "-1", ListItem items get their own Id, and items of any
        /// other exact type (including subclasses) are skipped. Example: string a"b becomes
        /// {"id":"-1","label": "a\"b", "value":"a\"b"}.
        /// </summary>
        public void GetFieldAutocompletion(string fieldName, string columnName, int rowIndex, Response CurrentResponse)
        {
            //we use Platform.Invoke to make CurrentDocument.GetFieldByName thread-safe
            Platform.Invoke(() => {

                string computationResult = "[";
                const int fieldId = -1; // we can't give back any fieldId because we do not know for which field this completion is asked...
                bool isFirst = true;
                try {
                    VerifyField field = CurrentDocument.GetFieldByName(fieldName, columnName, rowIndex);

                    if (field != null) {
                        foreach (object item in field.GetCompletionList()) {
                            if (item.GetType() == typeof(string)) {
                                string itemstr = ((string)item).Replace("\\", "\\\\").Replace("\"", "\\\"");
                                if (!isFirst) {
                                    computationResult += ",";
                                }
                                isFirst = false;
                                computationResult += "{\"id\":\"" + fieldId + "\",\"label\": \"" + itemstr + "\", \"value\":\"" + itemstr + "\"}";
                            }
                            else if (item.GetType() == typeof(ListItem)) {
                                var litem = (ListItem)item;
                                if (!isFirst) {
                                    computationResult += ",";
                                }
                                isFirst = false;
                                string itemstr = litem.Text.Replace("\\", "\\\\").Replace("\"", "\\\"");
                                computationResult += "{\"id\":\"" + litem.Id + "\",\"label\": \"" + itemstr + "\", \"value\":\"" + itemstr + "\"}";
                            }
                        }
                    }
                }
                catch (System.NullReferenceException) {
                }
                catch (System.Collections.Generic.KeyNotFoundException) {
                }

                // After a caught NullReferenceException or KeyNotFoundException, the items
                // appended so far are kept and the array is still closed. An unknown field
                // therefore yields "[]".
                computationResult += "]";
                CurrentResponse.SetText(computationResult, "text/javascript");
            });
        }

        /// <summary>
        /// Defaults to ExitMode Normal. For a field region, the exit script may return
        /// RETVAL_CANCEL, which switches it to Cancel. A region left in ERROR_LOST_CONNECTION is
        /// reset and re-evaluated, and the document is marked modified. Finally the SuperDoc node
        /// and the document result are written. Without a current document, only the Normal action
        /// is written.
        /// </summary>
        public void ExitField(Response res)
        {
            //we use Platform.Invoke to make CurrentDocument.GetFieldByName thread-safe
            Platform.Invoke(() => {
                if (this.CurrentDocument == null) {
                    XmlElement actionEl = res.CreateXMLElement("Action");
                    actionEl.SetAttribute("ExitMode", "Normal");
                    return;
                }
                CurrentDocument.ResetShadowState();
                XmlElement _el = res.CreateXMLElement("Action");
                _el.SetAttribute("ExitMode", "Normal");

                //scripting..
                if (this.CurrentDocument.CurrentField != null && this.CurrentDocument.SuperDoc.State != EDocState.DOCSTATE_CLOSED)
                {
                    IRegion currRegion = CurrentDocument.CurrentField.Region;

                    if (currRegion.RegionType == ERegionType.REGION_FIELD)
                    {
                        object scriptFieldExitReturnvalue = VerifyScripting.OnFieldExit(currRegion); //evalutes script mt_field_exit and returns value of cs_field_line.script_result
                        if ((scriptFieldExitReturnvalue != null) &&
                           (((Zendelor.Verify.Interop.EReturnValue)scriptFieldExitReturnvalue) == Zendelor.Verify.Interop.EReturnValue.RETVAL_CANCEL))
                        {
                            _el.SetAttribute("ExitMode", "Cancel");
                        }
                    }

                    // The region was captured before the script ran. If the script moved the
                    // current field to another region, the reset is skipped.
                    if (currRegion == this.CurrentDocument.CurrentField.Region && currRegion.ErrorState == EError.ERROR_LOST_CONNECTION)
                    {
                        currRegion.ErrorState = EError.ERROR_OK;
                        // Relies on the numeric order of EState: states at or above
                        // STATE_INCOMPLETE fall back to STATE_ACQUIRED_PENDING.
                        if (((int)currRegion.State) >= ((int)EState.STATE_INCOMPLETE))
                            currRegion.State = EState.STATE_ACQUIRED_PENDING;
                        Platform.DCoreController.Validator.EvaluateRegion(currRegion, false);
                        // Translation and tree evaluation run only when the result and the
                        // SuperDoc lie on opposite sides of STATE_INVALIDATED. Example: result
                        // above it with the SuperDoc at or below it triggers them, while both
                        // above it does not.
                        if ((((int)this.CurrentDocument.Result.State > ((int)EState.STATE_INVALIDATED)) && ((int)this.CurrentDocument.SuperDoc.State <= ((int)EState.STATE_INVALIDATED))) ||
                            (((int)this.CurrentDocument.Result.State < ((int)EState.STATE_INVALIDATED)) && ((int)this.CurrentDocument.SuperDoc.State >= ((int)EState.STATE_INVALIDATED))))
                        {
                            Platform.DCoreController.DocHandler.TranslateResultState(this.CurrentDocument.Result, this.CurrentDocument.SuperDoc);
                            Platform.DCoreController.Validator.EvaluateAscendingTree(this.CurrentDocument.SuperDoc);
                        }
                        CurrentDocument.IsModified = true;
                    }
                }
                //scripting.. done
                JobController.CreateSuperDocNode(this.CurrentDocument.SuperDoc, res.CreateXMLElement("SuperDoc"));
                CurrentDocument.GetResult(res, true); //retrieve subtree for given doc, e.g. including regions/fields...
            });
        }

        /// <summary>
        /// Blocks on the calling thread until an event for eventId is available. Each key and value
        /// pair becomes an attribute, and no event sets HTTP status 504.
        /// </summary>
        public void GetEvents(Response CurrentResponse, int eventId)
        {
            this.EventController.WaitForNextEventAvailable(eventId);
            
            WebVerifyEvent webVerifyEvent = this.EventController.PopEvent(eventId);
            if (webVerifyEvent != null)
            {
                XmlElement _el = CurrentResponse.CreateXMLElement("Event");
                foreach (var eventAttribute in webVerifyEvent)
                {
                    _el.SetAttribute(eventAttribute.Key, eventAttribute.Value);
                }
            }
            else
            {
                CurrentResponse.SetError(504);
            }
        }

        /// <summary>
        /// The job is cancelled on the platform thread while it still dispatches.
        /// Platform.Disconnect then runs on the caller's thread.
        /// </summary>
        public void Disconnect()
        {
            Platform.Invoke(()=> {
                if (!JobController.HasNoJob)
                {
                    JobController.CancelJob(null);
                }
            });
            Platform.Disconnect();
        }
        #endregion

        /// <summary>
        /// Reports false before Connect, when Platform is still null.
        /// </summary>
        public bool IsDisconnected {
            get {
                if (Platform == null) {
                    return false;
                }
                return Platform.IsDisconnected;
            }
        }

        public bool IsDisconnecting {
            get {
                if (Platform == null) {
                    return false;
                }
                return Platform.IsDisconnecting;
            }
        }

        /// <summary>
        /// A single-thread dispatcher around the platform controller. The private constructor means
        /// instances come only from GetPlatform.
        /// </summary>
        public class PlatformClass
        {
            /// <summary>
            /// One dedicated thread is running the platform. All Platform related stuff must be done by the platform thread.
            /// Other commands are marshalled to the platform thread by Invoke().
            /// In particular, DCoreController, CurrentDocument and many other things belong here!
            /// </summary>
            private Thread mythread = null;
            private Zendelor.DCore.Interop.Controller _ctrl = null;

            /// <summary>
            /// The queue doubles as the monitor the platform thread waits on. Its lock also covers
            /// the IsDisconnected check in Invoke, so a task is never enqueued after the loop has
            /// decided to end.
            /// </summary>
            private Queue<DispatcherAction> _tasks = new Queue<DispatcherAction>();
            private PlatformClass()
            {
            }

            /// <summary>
            /// The helper thread calls Invoke and so waits for the action to finish. The thread is
            /// returned so TryInvoke can join it. The local mythread shadows the field, which keeps
            /// pointing at the platform thread.
            /// </summary>
            public Thread BeginInvoke(System.Action a)
            {
                var mythread = new System.Threading.Thread(new ThreadStart(() => {
                    try {
                        Invoke(a);
                    }
                    catch (ThreadAbortException) {
                        Logger.Instance.LogDebug("Platform thread action aborted.");
                    }
                }));
                mythread.Name = "WV BeginInvoke";
                mythread.IsBackground = true;
                mythread.Start();
                return mythread;
            }

            /// <summary>
            /// Work already on the platform thread runs inline, which lets nested Invoke calls (as
            /// in SetDocumentClass) proceed without deadlock. Any other caller enqueues, pulses and
            /// waits on the task's monitor. An exception from the action is rethrown on the caller,
            /// wrapped.
            /// </summary>
            public void Invoke(System.Action a)
            {
                if (Thread.CurrentThread == mythread)
                {
                    a.Invoke();
                    return;
                }

                var task = new DispatcherAction(a);

                // Pulse wakes the platform thread if it is blocked in Monitor.Wait on the queue.
                // The task is enqueued before the pulse, so the woken thread finds it. After the
                // disconnect the platform thread ends, so the task runs here instead.
                bool inPlace;
                lock (_tasks) {
                    inPlace = IsDisconnected;
                    if (!inPlace) _tasks.Enqueue(task);

                    // Pulse means we added an item to the list; wake up a waiting thread.
                    Monitor.Pulse(_tasks);
                }
                if (inPlace) {
                    // In this case the action runs on the caller's thread, so the wait loop below
                    // finds IsFinished already true and does not wait.
                    try { a.Invoke(); } catch (Exception exc) { task.Exception = exc; }
                    task.IsFinished = true;
                }
                // Wait for completion of the posted job!
                lock (task) {
                    // IsFinished is read under the task lock, and the dispatch loop sets it and
                    // calls PulseAll under the same lock. A task finished before the wait starts
                    // is therefore seen without waiting.
                    while (!task.IsFinished) {
                        Monitor.Wait(task);
                    }
                }
                if (task.Exception != null)
                {
                    // Both branches keep the original exception as the inner exception. A message
                    // starting with "Invalid connection" gets a more specific wrapping text.
                    if (task.Exception.Message.StartsWith("Invalid connection")) { //"Invalid connection (0):"
                        throw new Exception("The connection to the server is broken. Maybe the NodeAgent is not up to date (at least Update 4)?", task.Exception);
                    }
                    throw new Exception("Exception in Platform Dispatcher: " + task.Exception.Message, task.Exception);
                }
            }

            /// <summary>
            /// Returns false if the action has not finished within timeoutMs. Only the helper
            /// thread, which merely waits, is aborted; a task already queued can still run on the
            /// platform thread afterwards.
            /// </summary>
            public bool TryInvoke(System.Action a, int timeoutMs) {
                Thread t = BeginInvoke(a);
                bool res = t.Join(timeoutMs);
                if (!res) {
                    t.Abort();
                }
                return res;
            }


            /// <summary>
            /// Starts the platform thread, which creates the platform, connects, then serves the
            /// queue until disconnect. The caller polls every 10 ms until a connection id other
            /// than -1 arrives, or rethrows the exception the thread stored.
            /// </summary>
            public static PlatformClass GetPlatform(string profile, Response CurrentResponse, object Component, CoreListener listener, VerifyController verify, out int connid)
            {
                int _connid = -1;
                PlatformClass platform = null;
                Exception platformConnectException = null;
                System.Threading.Thread thr = new Thread(() => {
                    Thread.CurrentThread.CurrentUICulture = _languageCultureInfo;
                    try {
                        platform = new PlatformClass();
                        _connid = platform.Connect(profile, CurrentResponse, Component, listener, verify);

                        // Each pass takes at most one task under the lock. It ends the thread only
                        // when the queue is empty and the platform is disconnected, and otherwise
                        // waits for a pulse.
                        while (true) {
                            DispatcherAction task = null;

                            // Wait for the next task to appear in the queue:
                            lock (platform._tasks) {
                                if (platform._tasks.Count > 0) {
                                    task = platform._tasks.Dequeue();
                                }
                                else if (platform.IsDisconnected) {
                                    break;  // queue drained after the disconnect: the thread ends
                                }
                                else {
                                    // After waking, the pass ends with task still null, and the
                                    // next pass re-checks the queue from the top.
                                    Monitor.Wait(platform._tasks);
                                }
                            }

                            // And execute it (not in lock region. We don't want new ones to have to wait..)
                            if (task != null) {
                                try {
                                    // The task runs outside the queue lock, so Invoke callers can
                                    // keep enqueuing meanwhile.
                                    task.Action();
                                }
                                catch (Exception exc) {
                                    task.Exception = exc;
                                }
                                // Setting IsFinished and calling PulseAll under the task lock
                                // wakes the Invoke caller waiting on this task.
                                lock (task) {
                                    task.IsFinished = true;
                                    Monitor.PulseAll(task);
                                }
                            }
                        }
                    }
                    catch (Exception ex) {
                        // Tasks have their own try block, so what lands here comes from creating
                        // the platform, connecting or the loop itself. GetPlatform rethrows it
                        // only while still waiting for a connection id.
                        platformConnectException = ex;
                    }
                });
                thr.Name = "WV PlatformThread";
                // The COM interop objects created by Connect live in this single-threaded
                // apartment, which is why platform calls are marshalled to this thread.
                thr.SetApartmentState(System.Threading.ApartmentState.STA);
                // As a background thread it does not keep the process alive. The dispatch loop serves
                // Invoke calls until the disconnect and ends once the queue is then empty; later
                // Invoke calls run on the caller's thread.
                thr.IsBackground = true;
                thr.Start();

                // -1 is the marker for a connection not yet made. Connect replaces it with the
                // controller's connection handle.
                while (_connid == -1) {
                    Thread.Sleep(10);
                    if (platformConnectException != null) {
                        throw platformConnectException;
                    }
                }

                // mythread is set only once the connection exists. Abort spins until then, and
                // Invoke compares against it to decide whether to run inline.
                platform.mythread = thr;
                platform.ConnectionHandle = connid = _connid;

                return platform;
            }

            /// <summary>
            /// Aborts the platform thread itself, not a helper thread.
            /// </summary>
            public void Abort() {
                // It could be necessary to get here before the thread is known!
                while (mythread == null) ;

                mythread.Abort();
            }


            /// <summary>
            /// Carries one action, its completion flag and any captured exception between the
            /// caller and the platform thread. The instance is also the monitor the caller waits
            /// on.
            /// </summary>
            private class DispatcherAction
            {
                public DispatcherAction(System.Action a)
                {
                    Action = a;
                    IsFinished = false;
                    Exception = null;
                }

                public System.Action Action { get; private set; }
                public bool IsFinished { get; set; }
                public Exception Exception { get; set; }
            }



            /// <summary>
            /// Attaches up to five times, pausing one second after each failure, and rethrows the
            /// last failure if none succeeds. It then connects, records the connection handle,
            /// resets the disconnect flags and starts a watcher for disconnect requests. It runs on
            /// the platform thread from GetPlatform.
            /// </summary>
            private int Connect(string profile, Response CurrentResponse, object Component, CoreListener listener, VerifyController verify)
            {
                int _connid = -1;
                Logger.TimeMeasurement tm = Logger.Instance.StartTimeMeasurement();
                _ctrl = new ControllerClass();

                //Verify DCX profile keeps having trouble connecting for some weird server timing reason...
                //Reconnect until it succeeds.
                Exception attachException = null;
                int maxRetries = 5;
                bool attachSucceeded = false;
                // Example: four failures then a success costs four one-second pauses. Five
                // failures cost five pauses and then throw the fifth exception.
                for (; maxRetries > 0; maxRetries--)
                {
                    try
                    {
                        _ctrl.Attach(@"\HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\Jalnevo\DCore\Profiles\" + profile, Component, listener);
                        attachSucceeded = true;
                        break;
                    }
                    catch (Exception ex)
                    {
                        attachException = ex;
                        Logger.Instance.LogException(ex);
                        Thread.Sleep(1000);
                    }
                }
                if (!attachSucceeded)
                {
                    throw attachException;
                }


                _ctrl.Connect();
                IsConnected = true;
                _ctrl.ScriptManager.set_ExtendedProperty("AddTypeLib", "{ADC2BDC7-B28A-11D5-B7D3-0050DA46999B}");
                _connid = _ctrl.Connector.ConnectionHandle;

                tm.Stop();

                // Both flags are cleared only here, after a successful connection.
                IsDisconnected = false;
                IsDisconnecting = false;

                // A background watcher polls every 5 seconds for a disconnect requested by the
                // platform. On a request it notifies the client with a ConnectionClosed event and
                // disconnects. Exceptions inside the loop are swallowed so the watcher keeps
                // polling until this connection disconnects; a new connection starts its own.
                Thread thr = new Thread(new ThreadStart(()=> {
                    while (!IsDisconnecting)
                    { 
                        System.Threading.Thread.Sleep(5000);
                        try
                        {
                            // IsDisconnecting is checked again after the five-second pause, so a
                            // disconnect begun meanwhile sends no ConnectionClosed event.
                            if (!IsDisconnecting && _ctrl.DisconnectRequested)
                            {
                                var dict = new Dictionary<string, string>();
                                verify.EventController.FireAndForgetClientEvent("ConnectionClosed", dict);
                                // Disconnect sets IsDisconnecting, which ends the watcher loop at
                                // its next check.
                                this.Disconnect();
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }));
                thr.IsBackground = true;
                thr.Name = "WV Connect";
                thr.Start();

                
                return _connid;
            }

            /// <summary>
            /// Returns the controller created in Connect. Calls through it belong on the platform
            /// thread.
            /// </summary>
            public Zendelor.DCore.Interop.Controller DCoreController
            {
                get { return _ctrl; }
            }

            /// <summary>
            /// Read under the queue lock by Invoke and by the dispatch loop to decide between
            /// queuing, running in place and ending.
            /// </summary>
            public bool IsDisconnected { get; private set; }
            public bool IsDisconnecting { get; private set; }
            
            public bool IsConnected { get; private set; }

            public int ConnectionHandle { get; private set; }

            /// <summary>
            /// IsDisconnecting is set before the platform call and IsDisconnected after it, even
            /// when the call throws. The pulse wakes the dispatch loop in GetPlatform, which then ends
            /// once its queue is empty; Invoke calls made after this run on the caller's thread.
            /// </summary>
            public void Disconnect()
            {
                // The platform call runs on the thread that calls Disconnect, such as the watcher
                // or VerifyController.Disconnect, not on the platform thread.
                IsDisconnecting = true;
                try
                {
                    DCoreController.Disconnect();
                }
                catch(Exception ex)
                {
                    Logger.Instance.LogException(ex);
                }
                IsDisconnected = true;
                // The pulse is sent under the queue lock so a loop blocked in Monitor.Wait wakes
                // and sees IsDisconnected.
                lock (_tasks) { Monitor.Pulse(_tasks); }
            }

            /// <summary>
            /// Passes a reason text to the platform. It sets neither disconnect flag and sends no
            /// pulse, so the dispatch loop keeps running and Invoke keeps queuing.
            /// </summary>
            public void ForcefullyDisconnect() {
                try {
                    DCoreController.Disconnect("forcefully aborted");
                }
                catch (Exception ex) {
                    Logger.Instance.LogException(ex);
                }
            }
        }
    }
}
