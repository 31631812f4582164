/*
 * Dispatches browser requests for the verification UI to the VerifyController and its
 * sub-controllers. Each request URL names a command in its path and carries arguments in its query
 * string. InvokeMethod parses the query into a QueryParams dictionary and creates a Response
 * tagged with the request id. It then runs the matching branch, which fills that Response, and
 * returns it. The Cmd constants double as the command vocabulary, and the constructor checks that
 * each one's value matches its name. Per-instance state is the controller, the handle returned by
 * Connect and the newest field-content request id. Disconnect escalates through increasingly
 * forceful shutdown steps when the normal one does not finish in time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using BRAROZO.X4D.WebVerify.Core.Common;
using BRAROZO.X4D.WebVerify.Core.Controller;
using BRAROZO.X4D.WebVerify.Core.InterfaceImpl;
using System.Xml;

namespace BRAROZO.X4D.WebVerify.Core
{
    public class Program
    {

        /// <summary>
        /// Every command constant's value must equal its name without the "Cmd" prefix, because the
        /// constructor enforces that scheme through reflection.
        /// </summary>
        public const string CmdConnect = "Connect";
        public const string CmdAfterConnect = "AfterConnect";
        public const string CmdGetJobList = "GetJobList";
        public const string CmdGetProfileList = "GetProfileList";
        public const string CmdGetJob = "GetJob";
        public const string CmdGetImage = "GetImage";
        public const string CmdGetFieldConfiguration = "GetFieldConfiguration";
        public const string CmdGetFieldContent = "GetFieldContent";
        public const string CmdSaveJob = "SaveJob";
        public const string CmdSetCurrentField = "SetCurrentField";
        public const string CmdSetCurrentDocument = "SetCurrentDocument";
        public const string CmdSetCurrentPage = "SetCurrentPage";
        public const string CmdSetCurrentFieldGroup = "SetCurrentFieldGroup";
        public const string CmdGetFieldAutocompletion = "GetFieldAutocompletion";
        public const string CmdCancelJob = "CancelJob";
        public const string CmdPeekField = "PeekField";
        public const string CmdPeekRect = "PeekRect";
        public const string CmdExitField = "ExitField";
        public const string CmdPrepareExitDocument = "PrepareExitDocument";
        public const string CmdPrepareExitBatch = "PrepareExitBatch";
        public const string CmdGetDBData = "GetDBData";
        public const string CmdSelectDBRow = "SelectDBRow";
        public const string CmdPrepareDbSearch = "PrepareDbSearch";
        public const string CmdGetEvents = "GetEvents";
        public const string CmdAnswerEvent = "AnswerEvent";
        public const string CmdExecuteServerSideMenuAction = "ExecuteServerSideMenuAction";
        public const string CmdGetNextErroneousField = "GetNextErroneousField";
		public const string CmdGetDocumentList = "GetDocumentList";
		public const string CmdSetDocumentClass = "SetDocumentClass";
		public const string CmdDisconnect = "Disconnect";
        public const string CmdGetConfiguration = "GetConfiguration";
		public const string CmdInsertTableRow = "InsertTableRow";
		public const string CmdDeleteTableRow = "DeleteTableRow";
        public const string CmdSendToSupervisor = "SendToSupervisor";
        public const string CmdPushNoOp = "PushNoOp";
        public const string CmdKeepalive = "Keepalive";
		public const string CmdMergeDocuments = "MergeDocuments";
        public const string CmdMergeDocumentsUntilPage = "MergeDocumentsUntilPage";
        public const string CmdSplitDocument = "SplitDocument";
        public const string CmdMarkAsAttachnment = "MarkAsAttachnment";
        public const string CmdAddToPreviousDocumentAsAttachment = "AddToPreviousDocumentAsAttachment";
        public const string CmdDeleteDocument = "DeleteDocument";
        public const string CmdRestoreDocument = "RestoreDocument";
        public const string CmdRevalidateDocument = "RevalidateDocument";
        public const string CmdDeletePage = "DeletePage";
        public const string CmdRestorePage = "RestorePage";
		public const string CmdServerSideLogging = "ServerSideLogging";
        public const string CmdGetUiStrings = "GetUiStrings";
        public const string CmdSetErrorFlag = "SetErrorFlag";
        public const string CmdGetHelpFile = "GetHelpFile";
        public const string CmdGetImageData = "GetImageData";
        public const string CmdGetImageTile = "GetImageTile";
        public const string CmdRotateImageClockwise = "RotateImageClockwise";
        public const string CmdRotateImageCounterClockwise = "RotateImageCounterClockwise";
        public const string CmdSetMarkerMode = "SetMarkerMode";

        /// <summary>
        /// Query-string dictionary. Keys and values are URL-unescaped, and a repeated key keeps the
        /// last value seen.
        /// </summary>
        public class QueryParams : Dictionary<string, string> {

            public QueryParams(string uri) {
                if (uri.Length > 0) {
                    // u.Query starts with '?', so everything after it is taken; if there is no
                    // '?', IndexOf returns -1 and the whole string is used.
                    string param = uri.Substring(uri.IndexOf('?') + 1);
                    foreach (string item in param.Split('&')) {
                        var pair = item.Split('=');
                        string key = pair[0];
                        // A parameter without '=' such as "flag" is stored with an empty value.
                        string val = pair.Length > 1 ? pair[1] : "";
                        key = Uri.UnescapeDataString(key);
                        val = Uri.UnescapeDataString(val);
                        base[key] = val;
                    }
                }
            }

            /// <summary>
            /// Returns deflt only when the key is absent; a present but empty value comes back as
            /// "".
            /// </summary>
            public string GetValue(string key, string deflt = ""){
                string v;
                if (TryGetValue(key, out v))
                    return v;
                else
                    return deflt;
            }

            /// <summary>
            /// Only the exact text "1" counts as true, so "true" or "yes" read as false.
            /// </summary>
            public bool GetValueBool(string key, bool deflt = false){
                return GetValue(key, deflt ? "1" : "0") == "1";
            }

            /// <summary>
            /// The default is round-tripped through ToString, so an absent key yields deflt. A
            /// present key with a non-numeric or empty value makes int.Parse throw FormatException.
            /// </summary>
            public int GetValueInt(string key, int deflt = 0) {
                return int.Parse(GetValue(key, deflt.ToString()));
            }
        }



        /// <summary>
        /// One controller per Program instance; it holds all session state that the commands act
        /// on.
        /// </summary>
        private VerifyController VerifyController = new VerifyController();
        /// <summary>
        /// Set from the result of the Connect command; it stays -1 until then.
        /// </summary>
        int ConnectionHandle = -1;


        /// <summary>
        /// Highest RequestId processed for GetFieldContent, used to drop responses that arrive out
        /// of order.
        /// </summary>
        int LatestGetFieldContentRequestId = -1;

        /// <summary>
        /// Any public static field whose name is not "Cmd" plus its value throws here. For example,
        /// CmdGetJob = "GetJob" passes, but CmdGetJob = "LoadJob" would stop construction.
        /// </summary>
        public Program() {
            foreach (var field in typeof(Program).GetFields(BindingFlags.Public | BindingFlags.Static)) {
                if (!field.Name.StartsWith("Cmd") || field.Name != ("Cmd" + (string)field.GetValue(null))) {
                    throw new InvalidProgramException("command key has wrong content: Program." + field.Name + ". Please set its value according to the scheme!");
                }
            }
        }


        /// <summary>
        /// Builds and fills one Response per call. An unrecognized command throws, and some
        /// branches leave the response unfilled.
        /// </summary>
        public Response InvokeMethod(string url) {

            // A dummy scheme and host make the relative request text parseable as an absolute URI.
            // "GetJob?JobId=3" then has AbsolutePath "/GetJob" and Query "?JobId=3".
            var u = new Uri("http://foo/" + url);
            var queryParams = new QueryParams(u.Query);

            int id = queryParams.GetValueInt("RequestId", -1);
            int i2id = queryParams.GetValueInt("ImageRequest2Id", -1);
       
            // ImageRequest2Id takes priority over RequestId when present. For example,
            // RequestId=5&ImageRequest2Id=9 tags the response with 9.
            Response currentResponse = new Response(i2id == -1 ? id : i2id);

            // Strips the leading '/' to get the bare command name that the branches below compare
            // against.
            string cmd = u.AbsolutePath.Substring(1);

            // Runs before every command, so culture-dependent formatting in any branch uses the
            // configured language.
            VerifyController.ApplyCulture();
            if (cmd == CmdConnect){
                string language = queryParams.GetValue("Lang", null);

                // The language code from the client is converted to a Windows language id before
                // the controller stores both values.
                int winlangid =  ConfigurationController.LanguageToMicrosoftLanguageId(language);
                VerifyController.SetLanguageId(language, winlangid);
                // queryParams["Profile"] uses the dictionary indexer, which throws
                // KeyNotFoundException if the parameter is missing; the other required parameters
                // below behave the same way.
                ConnectionHandle = VerifyController.Connect(queryParams["Profile"], currentResponse);
                
            }
            else if (cmd == CmdAfterConnect) {
                VerifyController.AfterConnect(currentResponse);
            }
			else if (cmd == CmdGetJobList){
                VerifyController.JobController.GetJobList(currentResponse);
            }
            else if (cmd == CmdGetImage) {
                var pg = VerifyController.JobController.GetVerifyPageById(queryParams["DocId"]);
                pg.GetImage(queryParams.GetValue("ImageSource", null), currentResponse);
            }
            else if (cmd == CmdGetImageData) {

                // Failures here are logged and swallowed, so the caller gets whatever the response
                // holds rather than an exception.
                try {
                    var pg = VerifyController.JobController.GetVerifyPageById(queryParams["PageId"]);
                    pg.GetImageData(queryParams.GetValue("ImageSource", null), currentResponse);
                }
                catch (Exception ex) {
                    Logger.Instance.LogException(ex);
                }
            }
            else if (cmd == CmdRotateImageClockwise){
                var pg = VerifyController.JobController.GetVerifyPageById(queryParams["PageId"]);
                pg.RotateImageBy90Degrees(queryParams.GetValue("ImageSource", null), true);
            }
            else if (cmd == CmdRotateImageCounterClockwise){
                var pg = VerifyController.JobController.GetVerifyPageById(queryParams["PageId"]);
                pg.RotateImageBy90Degrees(queryParams.GetValue("ImageSource", null), false);
            }

            else if (cmd == CmdGetImageTile) {

                // The platform reference is read once outside the lambda, and the tile work runs
                // through its TryInvoke instead of on the request thread.
                VerifyController.PlatformClass platform = VerifyController.Platform;
                // The lambda captures queryParams and currentResponse, so it fills the same
                // response that is returned below.
                Action action = () =>
                {
                    try {
                        var pg = VerifyController.JobController.GetVerifyPageById(queryParams["PageId"]);
                        pg.GetImageTile(queryParams.GetValue("ImageSource", null),
                                        queryParams.GetValueInt("SourceX1", 0),
                                        queryParams.GetValueInt("SourceY1", 0),
                                        queryParams.GetValueInt("SourceX2", 0),
                                        queryParams.GetValueInt("SourceY2", 0),
                                        queryParams.GetValueInt("TargetWidth", 0),
                                        queryParams.GetValueInt("TargetHeight", 0),
                                        currentResponse);
                    }
                    catch (Exception ex) {
                        Logger.Instance.LogException(ex);
                    }
                };
                // TryInvoke reports false when the action does not complete within 5000 ms.
                bool timedOut = !platform.TryInvoke(action, 5000);
                if (timedOut) {
                    // A timeout is reported to the client as HTTP-style status 504.
                    currentResponse.SetError(504);
                }
            }
			
            else if (cmd == CmdGetFieldContent){
	            // Only a newer request id is processed; an older one returns an empty response.
	            // For example, after id 12, a late id 10 is skipped, while -1 always passes.
	            if (id > this.LatestGetFieldContentRequestId || id == -1){
		            // Storing -1 resets the threshold, so any later positive id is accepted again.
		            this.LatestGetFieldContentRequestId = id;
                    VerifyController.CurrentDocument.FieldChange(
                        queryParams.GetValue("FieldName", null),
                        queryParams.GetValue("FieldText", null),
                        queryParams.GetValue("RequestId", null),
                        queryParams.GetValue("ColumnName", null),
                        queryParams.GetValueInt("RowIndex", -1),
                        queryParams.GetValueInt("FieldValueId", -1),
                        currentResponse);
	            }
            }
			else if (cmd == CmdMergeDocuments){
				// The false flag distinguishes a plain merge from
				// AddToPreviousDocumentAsAttachment, which calls the same method with true.
				VerifyController.UnitModeProcessing.MergeDocuments (queryParams["DocId1"], queryParams["DocId2"], false, currentResponse);
			}

            else if (cmd == CmdMergeDocumentsUntilPage){
				VerifyController.UnitModeProcessing.MergeDocumentsUntilPage(queryParams.GetValueInt("BeginDocId", 0), queryParams.GetValueInt("EndPageId", 0), currentResponse);
			}

			else if (cmd == CmdSplitDocument){
                VerifyController.UnitModeProcessing.SplitDocument(queryParams["DocId"], queryParams["PageId"], currentResponse);
			}
            else if (cmd == CmdMarkAsAttachnment) {
                VerifyController.UnitModeProcessing.MarkAsAttachment(queryParams["DocId"], queryParams["PageId"], currentResponse);
            }
            else if (cmd == CmdAddToPreviousDocumentAsAttachment) {
                VerifyController.UnitModeProcessing.MergeDocuments(queryParams["DocId1"], queryParams["DocId2"], true, currentResponse);
            }
            else if (cmd == CmdDeleteDocument) {
                VerifyController.UnitModeProcessing.DeleteSuperDoc(queryParams["DocId"], queryParams["Comment"], currentResponse);
			}
            else if (cmd == CmdRestoreDocument){
                VerifyController.UnitModeProcessing.RestoreSuperDoc(queryParams["DocId"], currentResponse);
			}
            else if (cmd == CmdRevalidateDocument) {
                if (VerifyController.CurrentDocument != null) {
                    VerifyController.CurrentDocument.RevalidateDocument(currentResponse);
                }
            }
			else if (cmd == CmdDeletePage){
                // Pages are deleted through the same routine as documents, with an empty comment.
                VerifyController.UnitModeProcessing.DeleteSuperDoc(queryParams["PageId"], string.Empty, currentResponse);
			}
			else if (cmd == CmdRestorePage){
                VerifyController.UnitModeProcessing.RestoreSuperDoc(queryParams["PageId"], currentResponse);
			}

			else if (cmd == CmdSaveJob){
                VerifyController.JobController.SaveJob(currentResponse, queryParams.GetValueInt("JobResult", 0));
			}
            else if (cmd == CmdGetJob){
                VerifyController.JobController.GetJob(queryParams["JobId"], currentResponse);
			}
			else if (cmd == CmdGetProfileList){
                VerifyController.FillProfileList(currentResponse);
            }
            else if (cmd == CmdGetFieldConfiguration){
                VerifyController.CurrentDocument.GetFieldsConfiguration(currentResponse);
            }
            else if (cmd == CmdSetCurrentField){
                // The shadow state is reset before moving focus, and the field result is fetched
                // afterwards with the flag set to true.
                VerifyController.CurrentDocument.ResetShadowState();
                // With a ColumnName the target is a table cell addressed by column and row;
                // otherwise the field name alone is used, with an empty column and row -1.
                if (queryParams.ContainsKey("ColumnName")) {
                    VerifyController.CurrentDocument.SetCurrentField(queryParams["FieldName"], queryParams["ColumnName"], queryParams.GetValueInt("RowIndex", -1), true, queryParams["NavigationMode"]);
                }
                else {
                    VerifyController.CurrentDocument.SetCurrentField(queryParams["FieldName"], string.Empty, -1, true, queryParams["NavigationMode"]);
                }
                VerifyController.CurrentDocument.GetResult(currentResponse, true);
            }
            else if (cmd == CmdSetCurrentDocument){
                // Statistics are saved from the full parameter set before the current document
                // changes.
                VerifyController.ProductionDatabaseController.SaveStatistic(queryParams);
                // ApprovedByUser is treated as true whenever the key is present, whatever its
                // value.
                VerifyController.SetCurrentDocument(queryParams["DocId"], queryParams.ContainsKey("ApprovedByUser"), currentResponse);
            }

			else if (cmd == CmdDeleteTableRow){
                VerifyController.CurrentDocument.DeleteTableLine(queryParams["TableName"], queryParams.GetValueInt("RowIdx", 0), currentResponse);
			}
			else if (cmd == CmdInsertTableRow){
                VerifyController.CurrentDocument.InsertTableLine(queryParams["TableName"], queryParams.GetValueInt("RowIdx", 0), currentResponse);
			}

            else if (cmd == CmdSetCurrentPage){
                VerifyController.CurrentDocument.SetCurrentPage (VerifyController.JobController.GetVerifyPageById(queryParams["PageId"]));
            }
            else if (cmd == CmdGetFieldAutocompletion){
                VerifyController.GetFieldAutocompletion(queryParams.GetValue("FieldName", null), queryParams.GetValue("ColName", null), queryParams.GetValueInt("RowIndex", -1), currentResponse);
            }
            else if (cmd == CmdSendToSupervisor){
                VerifyController.JobController.SendToSupervisor(queryParams["Comment"], currentResponse);
            }
            else if (cmd == CmdSetErrorFlag){
                VerifyController.JobController.GetVerifyDocumentById(queryParams["DocId"]).SetDocumentErrorFlag(queryParams["Comment"]);
			}
            else if (cmd == CmdCancelJob){
                VerifyController.JobController.CancelJob(currentResponse);
            }
            else if (cmd == CmdGetConfiguration){
                VerifyController.GetConfiguration(currentResponse);
            }

            else if (cmd == CmdExitField){
                VerifyController.ExitField(currentResponse);
            }
            else if (cmd == CmdPrepareExitDocument){
                if (VerifyController.CurrentDocument != null){ // prepareexit may even work without any job
	                VerifyController.CurrentDocument.PrepareExitDocument(currentResponse);
                }
                else{
                    // Without a current document the client still receives an Action element, one
                    // that tells it to exit silently.
                    XmlElement e = currentResponse.CreateXMLElement("Action", null);
                    e.SetAttribute("ExitMode", "Silent");
                }
            }
            else if (cmd == CmdPrepareExitBatch){
                // Only the value "1" marks the job as canceled.
                VerifyController.JobController.PrepareExitBatch(queryParams.GetValue("IsJobCanceled", "0") == "1", currentResponse);
            }

            else if (cmd == CmdPeekRect){
                // Without a current document or page the request is a no-op and returns an empty
                // response.
                if (VerifyController.CurrentDocument != null && VerifyController.CurrentDocument.CurrentPage != null) {
                    VerifyController.CurrentDocument.CurrentPage.PeekRect (
                        queryParams.GetValueInt("x1", 0),
                        queryParams.GetValueInt("y1", 0),
                        queryParams.GetValueInt("x2", 0),
                        queryParams.GetValueInt("y2", 0),
                        queryParams.GetValueBool("shiftKey", false),
                        queryParams.GetValueBool("altKey", false),
                        queryParams.GetValueBool("ctrlKey", false),
                        currentResponse);
                }
            }
            else if (cmd == CmdPeekField){
                if (VerifyController.CurrentDocument == null) {
                    Logger.Instance.LogProblem("CurrentDocument == null");
                }
                if (VerifyController.CurrentDocument.CurrentPage == null) {
                    Logger.Instance.LogProblem("CurrentDocument.CurrentPage == null");
                }
                VerifyController.CurrentDocument.CurrentPage.PeekField(
                    queryParams["x"],
                    queryParams["y"],
                    queryParams.GetValueBool("shiftKey", false),
                    queryParams.GetValueBool("altKey", false),
                    queryParams.GetValueBool("ctrlKey", false),
                    currentResponse);
            }
            else if (cmd == CmdGetDBData){
                // Every query parameter, including RequestId, is passed as two parallel arrays.
                // Dictionary enumerates Keys and Values in matching order, so index i pairs a key
                // with its value.
                VerifyController.GetDBData( queryParams.Keys.ToArray(), queryParams.Values.ToArray(), currentResponse);
            }
            else if (cmd == CmdSelectDBRow){
                VerifyController.SelectRowAfterDBSearch(queryParams["RowId"], currentResponse);
            }
            else if (cmd == CmdPrepareDbSearch){
                VerifyController.GetDBDialogConfiguration(currentResponse);
            }

            else if (cmd == CmdGetEvents){

                // A request without EventId is rejected with a message asking the user to reload
                // the page.
                if (!queryParams.ContainsKey("EventId")) throw new Exception("Due to technical reasons, the browser cache has to be resetted. Please press Ctrl+F5! This should happen only a single time.");
                int realEventId = int.Parse(queryParams["EventId"]);
                VerifyController.GetEvents(currentResponse, realEventId);
            }
            else if (cmd == CmdAnswerEvent){
                int realEventId = int.Parse(queryParams["EventId"]);
                WebVerifyEventAnswer ans = new WebVerifyEventAnswer();

                // Only parameters prefixed with "EventResult_" (12 characters) form the answer,
                // with the prefix removed. For example, EventResult_Button=OK becomes
                // ans["Button"] = "OK".
                foreach (var kvp in queryParams) {
                    if (kvp.Key.StartsWith("EventResult_"))
                        ans[kvp.Key.Substring(12)] = kvp.Value;
                }
                VerifyController.EventController.AnswerEvent(realEventId, ans);
            }
            else if (cmd == CmdExecuteServerSideMenuAction){
                string functionName = queryParams["Function"];
                int menuCallIdentifier = -1; //Additional information for programfields to identify the clicked menuentry
                int.TryParse(queryParams["MenuCallIdentifier"], out menuCallIdentifier);
                
                VerifyController.MenuController.CallMenuEntry(functionName, menuCallIdentifier);
                // After the menu action runs, the current document's result is returned with the
                // flag false, unlike SetCurrentField.
                VerifyController.CurrentDocument.GetResult(currentResponse, false);
            }
            else if (cmd == CmdGetNextErroneousField){
                VerifyController.VerifyNavigation.GetNextErroneousField(currentResponse);
            }
            else if (cmd == CmdGetDocumentList){
                VerifyController.GetDocumentClasses(currentResponse);
            }
            else if (cmd == CmdSetDocumentClass){
                VerifyController.SetDocumentClass(queryParams["Name"], queryParams["DocId"], currentResponse);
            }
            else if (cmd == CmdDisconnect) {
                // The termination flag is set on the response before disconnecting, so it is part
                // of what is returned even if the shutdown escalates.
                currentResponse.SetTerminationFlag();
			    Disconnect();
            }

            else if (cmd == CmdPushNoOp){        
                  VerifyController.EventController.FireAndForgetClientEvent("NoOp", null);
            }
            else if (cmd == CmdServerSideLogging){
                Logger.Instance.LogInfo(queryParams["LogMessage"]);
            }

            else if (cmd == CmdGetUiStrings){
                // Optional registry overrides for the suite and product names; null means the
                // resource text keeps its built-in names.
                string productName = Microsoft.Win32.Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\WebVerify", "ProductName", null) as string;
                string suiteName = Microsoft.Win32.Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\WebVerify", "SuiteName", null) as string;
                string language = queryParams.GetValue("Lang", null);

                var root = currentResponse.CreateXMLElement("I18N", null);
                var stringRoot = currentResponse.CreateXMLElement("Strings", root);
                var langRoot = currentResponse.CreateXMLElement("Language", root);
                langRoot.SetAttribute("LangName", language);
                // The requested culture is loaded alongside en-US; both calls ask the resource
                // manager to create the set and to try parent cultures.
                ResourceSet resourceSet                 = Strings.ResourceManager.GetResourceSet(new System.Globalization.CultureInfo(language), true, true);
                ResourceSet resourceSetDefaultFallback  = Strings.ResourceManager.GetResourceSet(new System.Globalization.CultureInfo("en-US"), true, true);
                // Keys come from the en-US set, so it defines which strings are sent. A key
                // present only in another language's set is never sent.
                foreach (System.Collections.DictionaryEntry e in resourceSetDefaultFallback){
                    string name = e.Key.ToString();

                    // Look if a language string has been overridden in the registry.
                    // this could be used for multi language customer projects.
                    string registryString = Microsoft.Win32.Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\WebVerify", "ui_" + language.ToLower() + "_" + name, null) as string;
                    // Lookup order for each key: the registry value "ui_<lang>_<key>", then the
                    // requested language, then the en-US text below.
                    string text = registryString != null ? registryString : resourceSet.GetString(name);

                    // no fine language found
                    if (text == null) {
                        Logger.Instance.LogInfo("Default UI String used as fallback: " + e.Key);
                        text = resourceSetDefaultFallback.GetString(name);
                    }
                    // replace name if one is found in the registry
                    if (suiteName != null) text = text.Replace("BRAROZOJalnevo", suiteName);
                    // Built-in brand names in each string are replaced only when the matching
                    // registry value exists.
                    if (productName != null) text = text.Replace("WebVerify", productName);

                    var stringElement = currentResponse.CreateXMLElement("String", stringRoot);
                    stringElement.SetAttribute("Key", e.Key.ToString());
                    stringElement.SetAttribute("Value", text);
                }
                var metaString1 = currentResponse.CreateXMLElement("String", stringRoot);
                metaString1.SetAttribute("Key", "WebVerifyVersionString");
                // Adds a synthetic entry with the product version and the assembly build number,
                // appended after the resource strings.
                metaString1.SetAttribute("Value", "Version " + InterfaceImpl.VerifyCoreImpl._GetVersion() + " (Build " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build + ")");
                var metaString2 = currentResponse.CreateXMLElement("String", stringRoot);
                metaString2.SetAttribute("Key", "WebVerifyVersionString2");
                // Turns the assembly build and revision numbers into a timestamp: build counts
                // days and revision counts two-second steps from a fixed base date, plus one hour.
                // For example, build 100 and revision 1800 give the base plus 100 days, 1 hour and
                // 3600 seconds.
                metaString2.SetAttribute("Value", new DateTime(2000, 01, 01).AddDays(System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build).AddHours(1).AddSeconds(System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision*2).ToString());
            }
            
            else if (cmd == CmdKeepalive) {

            }
            else if (cmd == CmdGetHelpFile) {
                // A missing Path becomes "", which the help controller resolves against the
                // process working directory.
                string path = queryParams.GetValue("Path", "");
                byte[] data;
                string mime;

                // An unknown file yields an empty BLOB with a MIME type still derived from the
                // extension.
                VerifyController.HelpController.GetHelpFile(path, out data, out mime);
                currentResponse.SetBLOB(data, mime);

            }
            else if (cmd == CmdSetMarkerMode) {
                // Only "1" turns marker mode on; any other value or a missing Value turns it off.
                VerifyController.ConfigurationController.MarkerMode = queryParams.GetValue("Value", "") == "1";
            }
            else {
                // Both the raw URL and the parsed command are included in the message to help
                // diagnose the request.
                throw new InvalidDataException("Command '" + url + "' not understood. Parsed command: '" + cmd + "'");
            }

            // Branches that wrote nothing still return the response, which carries the request id.
            return currentResponse;



        }


        /// <summary>
        /// Shuts down in up to four escalating steps, each bounded by a timeout: a normal
        /// disconnect, a forced disconnect, a platform abort, and finally aborting the helper
        /// threads and closing the connection handle directly.
        /// </summary>
        public void Disconnect() {
            if (VerifyController.Platform == null) return; // never connected

            // The handle is read up front so the final CloseConnection step can still use it if
            // the platform state is unusable later.
            int connection = VerifyController.Platform.DCoreController.Connector.ConnectionHandle;

            // The normal disconnect gets 20000 ms on the platform's invoke path.
            bool success = VerifyController.Platform.TryInvoke(() =>
            {
                VerifyController.Disconnect();
            }, 20000);

            if (!success) {
                Logger.Instance.LogInfo("Forcefully disconnecting from DCore.");

                // The forced disconnect runs on a separate background thread, so a hang cannot
                // block the caller for more than the 3000 ms join, nor keep the process alive.
                Thread thread = new Thread(() =>
                {
                    try {
                        VerifyController.Platform.ForcefullyDisconnect();
                        // The lambda shares the captured success variable with the outer checks.
                        success = true;
                    }
                    catch (Exception ex) {
                        Logger.Instance.LogException(ex);
                    }
                });
                thread.Name = "WV ForcefullyDisconnect";
                thread.IsBackground = true;
                thread.Start();
                thread.Join(3000);

                // success is set only by the first helper thread. This check, and the one after
                // the abort attempt, pass when that forced disconnect completes during any of the
                // waits.
                if (!success) {
                    Logger.Instance.LogInfo("Forcefully aborting DCore.");
                    // The abort runs on its own background thread with a 7000 ms join, so a
                    // hanging Abort cannot block the caller indefinitely.
                    Thread thread2 = new Thread(() =>
                    {
                        try {
                            VerifyController.Platform.Abort();
                        }
                        catch (Exception ex) {
                            Logger.Instance.LogException(ex);
                        }
                        
                    });
                    thread2.Name = "WV ForcefullyDisconnect 2";
                    thread2.IsBackground = true;
                    thread2.Start(); //Abort or CoreDestroyObject might hang
                    thread2.Join(7000);

                    if (!success) {
                        Logger.Instance.LogInfo("Aborting disconnection threads.");
                        // Both helper threads are aborted before the connection is closed directly
                        // through the interop class.
                        thread2.Abort();
                        thread.Abort();

                        Logger.Instance.LogInfo("Forcefully killing connection.");
                        try {
                            // Failures of this last step are ignored, so Disconnect returns
                            // whatever the outcome.
                            new Zendelor.WOM.Interop.AccessClass().CloseConnection(connection);
                        }
                        catch (Exception) {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Pass-through status properties that read the controller's current state on each access.
        /// </summary>
        public bool IsDisconnected {
            get { return VerifyController.IsDisconnected; }
        }
        public bool HasNoJob {
            get { return VerifyController.JobController.HasNoJob; }
        }
        public bool IsDisconnecting {
            get { return VerifyController.IsDisconnecting; }
        }

        /// <summary>
        /// Passes the event to the event controller and does not wait for a client reply.
        /// </summary>
        public void FireAndForgetClientEvent(string eventname, Dictionary<string, string> parameters) {
            VerifyController.EventController.FireAndForgetClientEvent(eventname, parameters);
        }
    }
}
