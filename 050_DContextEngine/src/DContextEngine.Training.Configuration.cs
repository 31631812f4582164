/*
 * Records and reloads field trainings keyed by a document anchor value. Training writes a field's
 * text pattern, its position normalized to 300 dpi, a search window and a fingerprint reference
 * into the user table CustomSearch, and keeps page fingerprints in CustomSearchFingerprints. Reset
 * must run first: it sets the anchor field name, probes which tables, columns and page properties
 * exist, and fills the shared static flags and fingerprint matcher that the other paths read.
 * TrainField stores trainings, while the IsFieldTrained and Delete methods query or remove rows by
 * client id, anchor and field. Reloading ranks each field's trainings against page fingerprints,
 * scales the stored boxes back to the page resolution and searches candidates inside them.
 */
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.Context.Internal;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Zendelor.DFingerprint.Interop;
using SuperDoc = Zendelor.DCore.Interop.SuperDoc;
using System.Drawing;
using IRegion = Zendelor.DRID.Interop.IRegion;
using ITable = Zendelor.DRID.Interop.ITable;


namespace DContextEngine
{
    /// <summary>
    /// Container for all training related functions and settings
    /// </summary>
    public static class Training
    {

        #region Event handlers

        /// <summary>
        /// Raised by FireTrainingIdEvent with a null sender. A handler that marks its arguments as
        /// changed supplies the training id that GetTrainingId returns on the VSTA-controlled path,
        /// instead of the anchor field text.
        /// </summary>
        public static event GetTrainingIdEventHandler GetTrainingIdEvent;

        /// <summary>
        /// Returns true only when a handler is subscribed, a superdoc is given and the handler
        /// marked the arguments as changed. TrainingId is then copied from the arguments. In every
        /// other case TrainingId stays null and false is returned.
        /// </summary>
        internal static bool FireTrainingIdEvent(SuperDoc superdoc, RID Result, out string TrainingId)
        {
            try
            {
                // Assigned before any test so that the out parameter is set on every return path,
                // including the path with no subscriber.
                TrainingId = null;

                if (GetTrainingIdEvent != null)
                    if (superdoc != null)
                    {
                        GetTrainingIdArgs e = new GetTrainingIdArgs(superdoc, Result);
                        // Handlers run synchronously on the calling thread. An exception thrown by
                        // a handler reaches the catch below, which rethrows it with a bare throw
                        // so its stack trace is kept.
                        GetTrainingIdEvent(null, e);
                        if (e.m_Changed)
                        {
                            TrainingId = e.TrainingId;
                            return true;
                        }
                    }

                // Default return value
                return false;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        #endregion

        #region Application API

        /// <summary>
        /// Id of the anchor field
        /// </summary>
        public static string Anchor
        {
            get { return _Anchor; }
            // Only this assembly can set the anchor. Public callers change it through Reset or the
            // three-argument ReloadTrainings overload, which both write the backing field
            // directly.
            internal set { _Anchor = value; }
        }

        /// <summary>
        /// Reset the training settings and check which training user tables are available
        /// </summary>
        /// <param name="Anchor">The field Name that have to be used as context anchor for training and searching</param>
        public static void Reset(string Anchor)
        {
            String csFunctionName = "Training.Reset";

            // The anchor is stored even when it is empty or names no region. The checks below only
            // log a warning, so nothing in Reset rejects an unusable anchor.
            _Anchor = Anchor;

            // Every capability flag starts out false and is switched on only by the probes below,
            // so a repeated Reset never keeps capabilities found by an earlier call. The training
            // id delegate is replaced with a fresh instance that has no function bound.
            gTrainingUserTableActive = false;
            gTrainingFingerprintActive = false;
            gTrainingIDFunc = new CExtLateFunc();
            // Mode 1 is restored on every Reset. According to the FingerprintMode notes, it
            // creates trainings based on fingerprint matching, which differs from the
            // initializer's value of 0.
            gFingerprintTrainingMode = 1;

            if (String.IsNullOrEmpty(Anchor))
                modDebug.log_debug(csFunctionName, "Warning: Training not possible, the Anchor may not be empty");
            else if (!Externals.CIDRegionExists(Anchor))
                modDebug.log_debug(csFunctionName, "Warning: Training not possible, the Anchor region " + Anchor + " does not exist");

            // A null list means user tables are switched off on the server. Both flags then stay
            // false, IsActive reports false, and every public entry point returns early.
            string[] tables = Externals.WomDB.GetUserParameterTableList();

            if (tables == null)
                modDebug.log_debug(csFunctionName, "Warning: User tables are not activated, no training data can be stored on the server!");
            else
            {
                // check if user table "CustomSearch" in user table box
                foreach (String usertable in tables)
                {
                    // Uses exact, case-sensitive name comparison. Both tables are searched for in
                    // a single pass over the list.
                    if (usertable == "CustomSearch") gTrainingUserTableActive = true;
                    if (usertable == "CustomSearchFingerprints") gTrainingFingerprintActive = true;
                }

                // Fingerprints are stored through CustomSearch rows, so a missing CustomSearch
                // also switches fingerprint support off, even when the fingerprint table itself
                // exists.
                if (!gTrainingUserTableActive)
                {
                    modDebug.log_debug(csFunctionName, "Warning: User table CustomSearch is not active, no training data can be stored on the server!");
                    gTrainingFingerprintActive = false;
                }

                if (!gTrainingFingerprintActive)
                    modDebug.log_debug(csFunctionName, "Warning: User table CustomSearchFingerprints is not active, no fingerprints can be used for training!");
                else
                {
                    // Fingerprint support also needs a FINGERPRINT_ID column in CustomSearch. Each
                    // layout entry is an object array whose first element is compared as the
                    // column name.
                    object[] layout = Externals.WomDB.GetUserParameterTableLayout("CustomSearch");

                    // Reset to false so that only a column actually found in the layout turns
                    // fingerprinting back on.
                    gTrainingFingerprintActive = false;
                    foreach (object[] values in layout)
                    {
                        if (values[0].ToString() == "FINGERPRINT_ID")
                        {
                            gTrainingFingerprintActive = true;
                            break;
                        }
                    }

                    if (!gTrainingFingerprintActive)
                        modDebug.log_debug(csFunctionName, "Warning: User table CustomSearch contains no column FINGERPRINT_ID, no fingerprints can be used for training!");
                }

                if (gTrainingFingerprintActive)
                {
                    // Checks the page level (level 0) of the document model, because training and
                    // matching read the FFingerprint property from page superdocs.
                    if (Externals.DocPropertyExists(0, "FFingerprint") == false)
                    {
                        modDebug.log_debug(csFunctionName, "Warning: Page property FFingerprint is not active in document model, no fingerprints can be used for training!");
                        gTrainingFingerprintActive = false;
                    }
                }
            }

            try
            {
                // The matcher is created whatever the flags say, and SortTrainings and
                // MatchFingerPrint use it. If creation throws, fingerprinting is switched off and
                // gFingerprint keeps the value it had before.
                gFingerprint = Externals.CreateFingerPrintMatch();
            }
            catch
            {
                modDebug.log_debug(csFunctionName, "Warning: Error initializing Zendelor.DFingerprint.Interop. component, no fingerprints can be used for training!");
                gTrainingFingerprintActive = false;
            }
            // Cleanup runs last, after all flags are settled, because CleanTrainingTablesNow
            // returns at once unless both training and fingerprint support are active.
            CleanTrainingTables();
        }


        /// <summary>
        /// When true, which is the default, the single-region and table reloads clear a target
        /// field before they write reloaded values into it.
        /// </summary>
        public static Boolean ClearTrainedFieldsOnReload
        {
            get
            {
                return (_ClearTrainedFieldsOnReload);
            }
            set
            {
                _ClearTrainedFieldsOnReload = value;
            }
        }

        #endregion

        #region Helper methods

        /// <summary>
        /// Clean the training tables
        /// </summary>
        private static bool CleanTrainingTables()
        {
            // Cleanup runs only outside API mode and only in a component whose role contains
            // ANALYZE. ToUpper makes that role test case-insensitive.
            if (Externals.APIMode)
                return false;
            if (!Externals.ComponentRole.ToUpper().Contains("ANALYZE"))
                return false;

            // Check if the time till the next cleaning is reached
            String cleaningTime = Externals.WomDB.GetGlobalParameterStr("TrainingCleaningTime");
            // With no stored time the cleanup runs at once. No next time is written in this case,
            // so every following Reset also cleans until a time exists.
            if (String.IsNullOrEmpty(cleaningTime))
                return CleanTrainingTablesNow();

            DateTime nextCleaningTime = DateTime.Now;
            // An unparsable value also triggers an immediate cleanup without rewriting the
            // parameter. The format written below parses back with the invariant culture.
            if (!DateTime.TryParse(cleaningTime, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out nextCleaningTime))
                return CleanTrainingTablesNow();
            // Before the scheduled time nothing is cleaned and false is returned.
            if (DateTime.Now < nextCleaningTime)
                return false;

            // Set next cleaning time
            while (DateTime.Now > nextCleaningTime)
                nextCleaningTime = nextCleaningTime.AddDays(1);
            // The loop above moves the schedule forward in whole days until it lies in the future,
            // and the time of day is kept. For example, a time stored for yesterday at 03:00,
            // checked today at 10:00, becomes tomorrow at 03:00.
            cleaningTime = nextCleaningTime.ToString("yyyy-MM-dd HH:mm");
            // The next time is written before cleaning starts, so an exception inside the cleanup,
            // which that method turns into false, does not make the next Reset clean again at
            // once.
            Externals.WomDB.SetGlobalParameter("TrainingCleaningTime", cleaningTime);

            return CleanTrainingTablesNow();
        }

        /// <summary>
        /// Clean the training tables now
        /// </summary>
        private static bool CleanTrainingTablesNow()
        {
            try
            {
                // Repeats the role checks and also needs both training and fingerprint support,
                // because every pass below reads FINGERPRINT_ID.
                if (Externals.APIMode || !Externals.ComponentRole.ToUpperInvariant().Contains("ANALYZE") || !IsActive || !UsesFingerprints)
                    return false;

                // Get all user parameters and remove documents with doubled fingerprints
                object[] values;
                // Pass one scans every CustomSearch row, with no client filter, for duplicate
                // entries.
                int[] rowids = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", null, null, null));

                HashSet<string> uniqueEntries = new HashSet<string>();
                List<int> deleteEntries = new List<int>();
                if (rowids != null)
                {
                    foreach (var rowid in rowids)
                    {
                        var id_anchor = (string)Externals.WomDB.GetUserParameter("CustomSearch", rowid, "CRED_ID");
                        var id_field = (string)Externals.WomDB.GetUserParameter("CustomSearch", rowid, "FIELD");
                        // The direct int cast needs FINGERPRINT_ID to come back as a boxed int.
                        // Any other type throws, and the outer catch then makes the whole method
                        // return false.
                        var id_fingerprint = (int)Externals.WomDB.GetUserParameter("CustomSearch", rowid, "FINGERPRINT_ID");

                        // The key joins anchor, field and fingerprint id. For example, anchor A12,
                        // field Total and fingerprint 3 give "A12|Total|3". The first row seen
                        // with a key is kept, and each later row with the same key is marked for
                        // deletion.
                        string key = id_anchor + "|" + id_field + "|" + id_fingerprint;
                        if (uniqueEntries.Contains(key))
                            deleteEntries.Add(rowid);
                        else
                            uniqueEntries.Add(key);
                    }
                }

                // Rows are deleted only after the scan has finished, so the list being enumerated
                // does not change under it.
                for (int i = 0; i < deleteEntries.Count; i++)
                {
                    var rowid = deleteEntries[i];
                    // The key columns are read again from the row because only row ids were
                    // collected in the first pass.
                    var id_field = (string)Externals.WomDB.GetUserParameter("CustomSearch", rowid, "FIELD");
                    var id_FINGERPRINT = (int)Externals.WomDB.GetUserParameter("CustomSearch", rowid, "FINGERPRINT_ID");
                    var id_anchor = (string)Externals.WomDB.GetUserParameter("CustomSearch", rowid, "CRED_ID");

                    // The query matches every row with that key, including the first occurrence,
                    // so only the marked row itself is deleted from the matches.
                    values = new object[] { new object[] { "CRED_ID", "=", id_anchor }, new object[] { "FIELD", "=", id_field }, new object[] { "FINGERPRINT_ID", "=", id_FINGERPRINT } };
                    int[] removerows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", values, null, null));
                    if (removerows != null)
                    {
                        foreach (var delrowid in removerows)
                            if (delrowid == rowid)
                                Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", delrowid);
                    }
                }

                // Get a list of all fingerprint ids from CustomSearchFingerprints
                CDictionary<int, int> availFingerprintIdsUserRow = new CDictionary<int, int>();
                // Maps the Id column of each single-region training to the FINGERPRINT_ID it
                // refers to. The map above it is filled from the fingerprint table and maps each
                // fingerprint Id to its row id.
                CDictionary<int, int> availFingerprintIdsNoUserRow = new CDictionary<int, int>();

                // Pass two collects every fingerprint row, keyed by its Id column.
                int[] idrows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearchFingerprints", null, null, null));

                if (idrows != null)
                {
                    foreach (var rowid in idrows)
                        availFingerprintIdsUserRow.Add(GetIdValueFromFingerprintTable(rowid), rowid);
                }

                // Only single-region trainings (MODE 1) refer to fingerprint rows. Table trainings
                // (MODE -1) store a different value in FINGERPRINT_ID and are left out here.
                values = new object[] { new object[] { "MODE", "=", 1 } };
                rowids = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", values, null, null));

                if (rowids != null)
                {
                    // Keyed by the training's own Id column. The value is the referenced
                    // fingerprint Id.
                    foreach (var rowid in rowids)
                        availFingerprintIdsNoUserRow.Add(GetIdValueFromDBTable(rowid, "CustomSearch"), (int)Externals.WomDB.GetUserParameter("CustomSearch", rowid, "FINGERPRINT_ID"));
                }

                // Delete all rows from CustomSearch not containing an valid id
                foreach (int id in availFingerprintIdsNoUserRow.Keys)
                    if (!availFingerprintIdsUserRow.ContainsKey(availFingerprintIdsNoUserRow[id]))
                    {
                        // A reference of 0 is the default fingerprint index when none was
                        // resolved, so such trainings are kept. The row to delete is found again
                        // through its Id column, and GetDBRowIdFromUserId throws unless exactly
                        // one row matches, which ends the whole cleanup with false.
                        if (availFingerprintIdsNoUserRow[id] != 0)
                            Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", GetDBRowIdFromUserId(id, "Customsearch"));
                    }

                // Pass three removes each still-referenced fingerprint from the map. Only
                // fingerprint rows that no MODE 1 training points to are left.
                foreach (int id in availFingerprintIdsNoUserRow.Keys)
                    if (availFingerprintIdsUserRow.ContainsKey(availFingerprintIdsNoUserRow[id]) && availFingerprintIdsNoUserRow[id] != 0)
                        availFingerprintIdsUserRow.Remove(availFingerprintIdsNoUserRow[id]);

                // Delete all fingerprints that have no usage in training
                foreach (int id in availFingerprintIdsUserRow.Keys)
                {
                    // A leftover fingerprint row is deleted only when no CustomSearch row of any
                    // mode has its client id and anchor. The fingerprint's row id is looked up
                    // again through its Id for every use.
                    values = new object[] { new object[] { "CLIENT_ID", "=", Externals.WomDB.GetUserParameter("CustomSearchFingerprints", GetFingerprintRowIdFromUserId(id), "CLIENT_ID") }, new object[] { "CRED_ID", "=", Externals.WomDB.GetUserParameter("CustomSearchFingerprints", GetFingerprintRowIdFromUserId(id), "CRED_ID") } };
                    int[] FoundRows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", values, null, null));
                    if (FoundRows == null)
                        Externals.WomDB.DeleteUserParameterTableRow("CustomSearchFingerprints", GetFingerprintRowIdFromUserId(id));
                }
                // True means all passes ran to the end. Any exception returns false, and rows
                // deleted before it stay deleted.
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Check, if the training so far is active
        /// </summary>
        internal static bool IsActive
        {
            get { return (gTrainingUserTableActive); }
        }

        /// <summary>
        /// Check, if training is active and SD2 fingerprints are supported
        /// </summary>
        internal static bool UsesFingerprints
        {
            get { return (gTrainingFingerprintActive); }
        }

        /// <summary>
        /// Returns the same flag as IsActive. The public entry points use this method for their
        /// early return when training is switched off.
        /// </summary>
        internal static bool CheckActive()
        {
            return (gTrainingUserTableActive);
        }

        /// <summary>
        /// Defines, if leading zeros should be accepted for training anchors
        /// </summary>
        internal static bool AcceptLeadingZeros
        {
            // When false, which is the default, anchors pass through DeleteLeadingZeros, so
            // "00123" and "123" select the same trainings.
            get { return _AnchorAcceptsLeadingZeros; }
            set { _AnchorAcceptsLeadingZeros = value; }
        }

        /// <summary>
        /// Strips only leading '0' characters. Null and empty input both give an empty string. For
        /// example, "00120" becomes "120", and "000" becomes an empty string.
        /// </summary>
        public static String DeleteLeadingZeros(String value)
        {
            try
            {
                if (String.IsNullOrEmpty(value))
                    return "";

                int Index = 0;
                while (Index < value.Length)
                {
                    if (value[Index] != '0')
                        break;
                    Index++;
                }

                // Index equals the length when every character was '0', and Substring then returns
                // an empty string.
                return value.Substring(Index);
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Sorts the trainings according to the document fingerprint
        /// </summary>
        /// <param name="Unsorted">Field ids sorted according to the sheet fingerprint</param>
        /// <param name="DocFingerprint">Fingerprint object of the sheet to analyzed</param>
        /// <param name="LowLimit">The least percentage match accepted a a valid training</param>
        /// <returns>An array of valid training results sorted by match confidence</returns>
        private static int[] SortTrainings(int[] Unsorted, object DocFingerprint, double LowLimit)
        {

            // Each element of Unsorted is a CustomSearch row id. The parallel arrays below use the
            // same index positions.
            int nCount = Unsorted.Count();
            object[] fingerprinte = new object[nCount];
            int[] fingerprintIds = new int[nCount];

            double[] confidences = new double[nCount];

            Dictionary<int, double> DicFingerprints = new Dictionary<int, double>();


            for (int i = 0; i < fingerprintIds.Count(); i++)
            {
                // Reads the fingerprint reference stored in the training row.
                fingerprintIds[i] = Externals.WomDB.GetUserParameterInt("CustomSearch", Unsorted[i], "FINGERPRINT_ID");

                // The fingerprint row is found by this client and its Id column, not by row id.
                object[] finding = new object[]{
                        new object[] {"CLIENT_ID", "=", Externals.ClientId},
                        new object[] {"Id", "=", fingerprintIds[i]}
                    };
                int[] ids = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearchFingerprints", finding, null, null));

                // A training whose fingerprint row is missing is left out of the result entirely,
                // rather than ranked last.
                if (ids == null || ids.Count() == 0)
                    continue;

                fingerprinte[i] = Externals.WomDB.GetUserParameter("CustomSearchFingerprints", ids[0], "FINGERPRINT");

                // Each stored fingerprint is matched on its own against the page fingerprint, so
                // results[0] holds the score for that single candidate.
                var results = (object[])gFingerprint.MatchInArrayExpert(DocFingerprint, new object[] { fingerprinte[i] });

                confidences[i] = ((FingerprintMatchResult)results[0]).MatchConfidence;

                // Dictionary.Add throws if the same row id appears twice in Unsorted.
                DicFingerprints.Add(Unsorted[i], confidences[i]);

            }


            // Orders by confidence, highest first. OrderByDescending is stable, so equal
            // confidences keep the order in which the dictionary lists its keys.
            var dicSortedDictionary = DicFingerprints.Keys.OrderByDescending(k => DicFingerprints[k]);

            List<int> SortedTrainingList = new List<int>();
            foreach (var key in dicSortedDictionary.ToArray())
            {
                var confidence = DicFingerprints[key];

                // Filtering happens after sorting. For example, confidences 95, 40 and 70 with a
                // LowLimit of 60 give the rows scored 95 and 70, in that order. A LowLimit of 0
                // keeps every ranked row.
                if (confidence >= LowLimit)
                    SortedTrainingList.Add(key);
            }
            return SortedTrainingList.ToArray();
        }

        /// <summary>
        /// Returns an array index from the fast matcher, or, on the expert path, the FingerprintID
        /// of the best result above a threshold. It returns -1 when nothing qualifies.
        /// </summary>
        private static int MatchFingerPrint(object fingerprint, object[] fpArr, bool strictmatch)
        {
            try
            {
                int FoundIndex = -1;

                // In non-strict mode any hit from the plain array match is returned directly.
                int matchIndex = gFingerprint.MatchInArray(fingerprint, fpArr);

                if ((matchIndex >= 0) && !strictmatch)
                {
                    FoundIndex = matchIndex;
                    return (FoundIndex);
                }

                // Strict mode, or a non-strict miss, falls through to the expert match, which
                // scores every stored fingerprint.
                object[] results = (object[])gFingerprint.MatchInArrayExpert(fingerprint, fpArr);

                // The non-short-circuit | evaluates both operands. The threshold pass runs in
                // strict mode every time, and otherwise only when the input fingerprint reports
                // fewer than 20 text lines. If neither holds, the -1 from the fast match is
                // returned.
                if ((((FingerprintMatchResult)results[0]).InputTextLineCount < 20) | strictmatch)
                {
                    double minConfidence;

                    // Strict mode accepts confidences from 60, non-strict mode from 80.
                    if (strictmatch)
                        minConfidence = 60;
                    else
                        minConfidence = 80;


                    matchIndex = -1;
                    for (int i = 0; i <= results.GetUpperBound(0); i++)
                    {
                        var res = (FingerprintMatchResult)results[i];
                        if (res.MatchConfidence >= minConfidence)
                        {
                            matchIndex = ((FingerprintMatchResult)results[i]).FingerprintID;
                            // Raising the bar to each accepted confidence makes the loop keep the
                            // best result. For example, strict-mode scores 70, 85 and 80 end with
                            // the result scored 85. Because the test is >=, a later equal score
                            // replaces an earlier one.
                            minConfidence = res.MatchConfidence;
                        }
                    }
                }

                // The only caller tests this value against -1, so the array index from the fast
                // path and the FingerprintID from the expert path are treated alike.
                FoundIndex = matchIndex;
                return FoundIndex;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Gets the superdoc of the document currently processed
        /// </summary>
        /// <returns>The document level superdoc or null</returns>
        internal static SuperDoc GetSuperDoc()
        {
            // The superdoc stored by ResetSuperDoc or FindTrainedSingleField takes priority. The
            // verify core's current superdoc is used only while verification is active.
            SuperDoc superdoc = _DocSuperDoc;
            if (superdoc == null)
                if (Externals.VerifyCore.VerifyActive)
                    superdoc = Externals.VerifyCore.CurrentSuperDoc;

            if (superdoc == null)
            {
                modDebug.log_error("GetSuperDoc", "Superdoc does not exist! Function aborted");
                return null;
            }

            // Level 1 is a document and level 0 a page. A page is mapped to its parent, so callers
            // get the document level, and any other level yields null without a log entry.
            if (superdoc.Level == 1)
                return superdoc;
            if (superdoc.Level == 0)
                return superdoc.Parent;
            return null;
        }

        /// <summary>
        /// Gets the superdoc of a page of the document currently processed
        /// </summary>
        /// <param name="PageIndex">Index of the page</param>
        /// <returns>The page superdoc or null</returns>
        private static SuperDoc GetSuperDoc(int PageIndex)
        {
            string csFunctionName = "Training.GetSuperDoc";
            SuperDoc superdoc = GetSuperDoc();

            if (superdoc == null)
                return null;

            // A page-level superdoc is returned as it is, whatever PageIndex asks for.
            if (superdoc.Level == 0)
                return superdoc;

            if (superdoc.Level > 1)
            {
                modDebug.log_error(csFunctionName, "Superdoc " + superdoc.Id + " has invalid level " + superdoc.Level + "! Function aborted");
                return null;
            }

            // PageIndex is zero-based. For example, three pages accept indexes 0 to 2, while 3
            // logs an error and returns null.
            if (superdoc.Children.Count > PageIndex)
                return superdoc.Children[PageIndex];

            modDebug.log_error(csFunctionName, "Superdoc " + superdoc.Id + " doesnt have enough sheets! Function aborted");
            return null;
        }

        /// <summary>
        /// Gets all user table trainings of a field for the given anchor
        /// </summary>
        /// <param name="TrainingAnchor">Id of the record</param>
        /// <param name="Fieldname">Field to find the trainings</param>
        /// <returns>An array of training user table ids</returns>
        private static int[] GetTrainings(string TrainingAnchor, string Fieldname)
        {
            object[] FindWhat = null;

            // A null or empty anchor gives an empty array. A query without matches gives whatever
            // ConvertTo.IntArray returns for an empty list, so callers test for both null and zero
            // length.
            if (string.IsNullOrEmpty(TrainingAnchor))
                return new int[0];

            // Matches client id, anchor and field across all modes and fingerprints.
            FindWhat = new object[]{
                new object[]{"CLIENT_ID", "=", Externals.ClientId},
                new object[]{"CRED_ID", "=", TrainingAnchor},
                new object[]{"FIELD", "=", Fieldname}
            };

            return ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", FindWhat, null, null));
        }

        /// <summary>
        /// Gets the names of all fields trained for the anchor of the result
        /// </summary>
        /// <param name="SD">Superdoc of the document</param>
        /// <param name="Result">Result of the document</param>
        /// <returns>The names of the trained fields</returns>
        public static string[] GetTrainedFields(SuperDoc SD, RID Result)
        {
            // The anchor comes from GetTrainingId, so the training id event, the late-bound
            // function and leading-zero handling all apply here.
            string anchor = GetTrainingId(SD, Result);

            if (string.IsNullOrEmpty(anchor))
                return new string[0];

            object[] FindWhat = new object[]{
                new object[]{"CLIENT_ID", "=", Externals.ClientId},
                new object[]{"CRED_ID", "=", anchor}
            };

            int[] rows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", FindWhat, null, null));
            // The set lists a field trained on several fingerprints only once. The result order is
            // the set's enumeration order.
            HashSet<string> fields = new HashSet<string>();

            if (rows != null)
            {
                for (int j = 0; j < rows.Count(); j++)
                    fields.Add(Externals.WomDB.GetUserParameterStr("CustomSearch", rows[j], "FIELD"));
            }

            return fields.ToArray();
        }

        /// <summary>
        /// Reads an integer parameter of a training
        /// </summary>
        /// <param name="TrainedID">Row id of the training</param>
        /// <param name="Parameter">Column name</param>
        /// <returns>The value or -1 if it is missing or invalid</returns>
        private static int GetIntTrainingParameter(int TrainedID, string Parameter)
        {
            // The value is read as a string and parsed, so null, empty and non-numeric content all
            // map to -1. For example, "120" gives 120 and "abc" gives -1. A stored -1 cannot be
            // told apart from a missing value.
            string value = Externals.WomDB.GetUserParameterStr("CustomSearch", TrainedID, Parameter);
            int result = -1;

            if (value == null)
                return -1;
            if (value.Length == 0)
                return -1;
            if (!int.TryParse(value, out result))
                return -1;
            return result;
        }

        /// <summary>
        /// Writes the training anchor to the anchor field, if the page fingerprint matches a stored fingerprint of the anchor
        /// </summary>
        /// <param name="TrainingAnchor">The anchor to confirm</param>
        /// <param name="Result">The result of the page</param>
        /// <param name="RSuperDoc">The page superdoc</param>
        internal static void ConfirmTrainingAnchorByFingerPrint(string TrainingAnchor, RID Result, SuperDoc RSuperDoc)
        {
            try
            {
                // A null page or inactive training returns quietly. Active training without
                // fingerprint tables is treated as a caller error and throws.
                if (RSuperDoc == null)
                    return;
                if (!CheckActive())
                    return;
                if (!gTrainingFingerprintActive)
                    throw new ApplicationException("Fingerprint training user tables are not activated!");

                // Only page superdocs carry the FFingerprint property that is read below.
                if (RSuperDoc.Level != 0)
                {
                    modDebug.log_error("FindTrainingAnchorFingerPrint", "Only allowed in PageMode. Superdoc " + RSuperDoc.Id + " has invalid level " + RSuperDoc.Level + "! Search aborted");
                    return;
                }

                SuperDoc page = RSuperDoc;
                object DocFingerprint = page.get_UserProperty("FFingerprint");
                if (DocFingerprint == null)
                {
                    modDebug.log_debug2("FindTrainingAnchorFingerPrint", "Warning: Sheet has no fingerprint!");
                    return;
                }

                // Collects every stored fingerprint of this client and anchor, one per fingerprint
                // row.
                int ClientId = Externals.ClientId;
                object[] FindWhat = new object[]{
                    new object[]{"CLIENT_ID", "=", ClientId},
                    new object[]{"CRED_ID", "=", TrainingAnchor}
                };

                int[] rows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearchFingerprints", FindWhat, null, null));
                if (rows == null)
                    return;

                object[] fingerprints = new object[0];
                for (int i = 0; i < rows.Count(); i++)
                {
                    int row = rows[i];
                    // Only positive row ids are used, and the array grows by one slot for each.
                    if (row > 0)
                    {
                        Array.Resize(ref fingerprints, fingerprints.Count() + 1);
                        fingerprints[fingerprints.GetUpperBound(0)] = Externals.WomDB.GetUserParameter("CustomSearchFingerprints", row, "FINGERPRINT");
                    }
                }

                if (fingerprints.Count() == 0)
                    return;

                // Modes 0 and 1 use the lenient match and every other mode the strict one.
                // MatchFingerPrint holds the thresholds.
                bool strictMatch = gFingerprintTrainingMode != 0 && gFingerprintTrainingMode != 1;
                int matchIndex = MatchFingerPrint(DocFingerprint, fingerprints, strictMatch);

                // On a match the anchor value is written into the field mapped as creditor id, not
                // into the Anchor field by name. Without a match the result is left unchanged.
                if (matchIndex > -1)
                    ((IField)Result.Regions[ContextBase.gFieldMapping.CreditorId]).Value.Text = TrainingAnchor;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Gets the resolution of the processed page image
        /// </summary>
        /// <param name="superdoc">Page superdoc</param>
        /// <returns>The resolution in X and Y direction, 300 dpi if no image is available</returns>
        private static PointF GetPageResolution(SuperDoc superdoc)
        {
            // 300 by 300 dpi is the fallback when the page has no processed image property.
            PointF resolution = new PointF(300f, 300f);
            object image = superdoc.get_UserProperty("FProcImage");

            if (image != null)
            {
                // The property is cast to a byte array and decoded as a bitmap only to read its
                // horizontal and vertical DPI. A value of another type throws
                // InvalidCastException.
                byte[] buffer = (byte[])image;
                MemoryStream stream = new MemoryStream(buffer);
                Bitmap bitmap = new Bitmap(stream);
                resolution.X = bitmap.HorizontalResolution;
                resolution.Y = bitmap.VerticalResolution;
            }

            return resolution;
        }

        /// <summary>
        /// Determine the anchor value, that should specify the regular expression context
        /// </summary>
        /// <param name="superdoc">Superdoc of the document with support of the current rid</param>
        /// <param name="Result">The root result, that have to be inspected</param>
        /// <returns>A document specific anchor to find fitting regular expressions</returns>
        internal static string GetTrainingId(SuperDoc CurrentSuperDoc, RID Result)
        {
            // The anchor field is looked up first because both fallback paths read its text.
            IField fld = modBase.tResult_GetField(Result, Anchor);

            // Without a superdoc neither the event nor the late-bound function is consulted, and
            // the anchor field text is used directly.
            if (CurrentSuperDoc != null)
            {
                // Under VSTA control a handler may supply the id through the event. Otherwise the
                // anchor field text is returned from this branch.
                if (ContextBase.gVSTAControlled)
                {
                    string TrainingId;
                    if (FireTrainingIdEvent(CurrentSuperDoc, Result, out TrainingId)) return TrainingId;
                    if (fld == null) return null;
                    return AcceptLeadingZeros ? fld.Value.Text : DeleteLeadingZeros(fld.Value.Text);
                }
                else
                {
                    // Outside VSTA control a bound late function replaces the field lookup
                    // completely, and its result gets no leading-zero handling.
                    if (gTrainingIDFunc.ExtFunc != null)
                        return gTrainingIDFunc.GetTrainingId(CurrentSuperDoc, Result);
                }
            }
            if (fld == null) return null;
            if (fld.Value == null) return null;
            // For example, with AcceptLeadingZeros false, anchor text "000457" gives "457", and
            // "000" gives an empty string, which GetTrainings treats as untrained.
            return AcceptLeadingZeros ? fld.Value.Text : DeleteLeadingZeros(fld.Value.Text);
        }

        /// <summary>
        ///   Get the next possible row Id for fingerprint and training indexes
        /// </summary>
        /// <param name="NextFingerprintIndex">The UserTable id of the next possible fingerprint</param>
        /// <param name="NextTrainingIndex">The UserTable id of the next possible field training</param>
        /// <param name="TrainingExp">The regular expression of the next possible training</param>
        private static void GetTrainingIndexes(SuperDoc SheetSuperDoc, int[] ExistingTrainings, out int NextFingerprintIndex, out int NextTrainingIndex, out string TrainingExp)
        {
            // These defaults mean a new row will be stored (-1), with fingerprint index 0 and no
            // expression to extend. They are kept when no trainings exist.
            NextFingerprintIndex = 0;
            NextTrainingIndex = -1;
            TrainingExp = "";

            if (ExistingTrainings == null)
                return;

            // Without fingerprints the first existing training row is reused, and its expression
            // becomes the base that DetectRegularExpression extends.
            if (!UsesFingerprints)
            {
                NextTrainingIndex = ExistingTrainings[0];
                TrainingExp = Externals.WomDB.GetUserParameterStr("CustomSearch", NextTrainingIndex, "REGEXP");
                return;
            }

            object DocFingerprint = SheetSuperDoc.get_UserProperty("FFingerprint");

            if (DocFingerprint == null)
                throw new ApplicationException("Sheet has no fingerprint information, training not possible!");

            // An existing training is reused only if its fingerprint matches the sheet with a
            // confidence of at least 99, or 60 in mode 0.
            double minConfidence = 99;

            if (gFingerprintTrainingMode == 0)
                minConfidence = 60;

            var Sorted = SortTrainings(ExistingTrainings, DocFingerprint, minConfidence);


            // training not found
            if (Sorted.Count() == 0)
            {
                // No training is similar enough, so the caller adds a new row.
                NextTrainingIndex = -1;
                TrainingExp = "";
            }
            else
            {
                // The best match wins. Its row, expression and fingerprint reference are reused,
                // so the training is updated in place.
                NextTrainingIndex = Sorted[0];
                TrainingExp = Externals.WomDB.GetUserParameterStr("CustomSearch", NextTrainingIndex, "REGEXP");
                NextFingerprintIndex = (int)Externals.WomDB.GetUserParameter("CustomSearch", NextTrainingIndex, "FINGERPRINT_ID");
            }
        }

        /// <summary>
        /// Writes a training to the User Table
        /// </summary>
        /// <param name="Field2Train">Trained Field</param>
        /// <param name="RelativeField">Relative Field</param>
        /// <param name="Alignment">Text alignment of the field</param>
        /// <param name="TrainingRegExp">Training regular expression</param>
        /// <param name="Resolution">Page resolution of the field data in X and Y direction</param>
        /// <param name="TrainingAnchor">Specified anchor</param>
        /// <param name="IsDefaultTableSearchField">Indicates whether it is a table col which requires the whole area from where a search should be made.</param>
        /// <param name="NextTrainingIndex">The UserTable id of the next possible field training</param>
        /// <param name="NextFingerprintIndex">The UserTable id of the next possible fingerprint</param>
        private static void StoreTraining(IField Field2Train, string RelativeField, Alignments Alignment, string TrainingRegExp, PointF Resolution, string TrainingAnchor, bool IsDefaultTableSearchField, int NextTrainingIndex, int NextFingerprintIndex)
        {
            // Pixel coordinates are normalized to 300 dpi. For example, a left edge at 600 on a
            // 200 dpi page is stored as 600 / 200 * 300 = 900. FindFieldSpecialGeometric scales
            // the value back by the page resolution.
            int Left = Convert.ToInt32(Field2Train.BoundingBox.Left / Resolution.X * 300);
            int Top = Convert.ToInt32(Field2Train.BoundingBox.Top / Resolution.Y * 300);
            int Right = Convert.ToInt32(Field2Train.BoundingBox.Right / Resolution.X * 300);
            int Bottom = Convert.ToInt32(Field2Train.BoundingBox.Bottom / Resolution.Y * 300);

            // The default search window widens the trained box by 100 normalized units on each
            // side. Only left and top are clamped at 0.
            int s_left = Math.Max(Left - 100, 0);
            int s_top = Math.Max(Top - 100, 0);
            int s_right = Right + 100;
            int s_bottom = Bottom + 100;

            string RelativeFieldType = "";

            // Single-region trainings are stored with MODE 1, and table columns switch to -1
            // below. The pair is one column entry of the row definition.
            object[] values = new object[] { "MODE", 1 };

            object[] training = null;

            // RowIndex -1 means the field is not a table cell.
            if (Field2Train.RowIndex != -1)
            {
                // The cell's parent carries the table region's name, and its grandparent is the
                // result.
                var Result = (RID)Field2Train.Parent.Parent;
                values = new object[] { "MODE", -1 };

                if (!IsDefaultTableSearchField)
                {
                    var Row = ((ITable)Result.Regions[Field2Train.Parent.Name]).Rows[Field2Train.RowIndex];

                    // The relative field is looked up in the same row as the trained cell.
                    var _rel = modBase.tResult_GetField(Row, RelativeField);

                    if (_rel == null)
                        throw new ApplicationException("No region " + RelativeField + " found. Training not possible");

                    RelativeFieldType = RelativeField;

                    if (_rel.Value.BoundingBox.IsEmpty)
                        throw new ApplicationException("Region " + RelativeField + " has empty geometric information. Training not possible");

                    // For table cells the vertical window edges become offsets from the relative
                    // field's top and bottom. For example, a cell top at 1010 and a relative top
                    // at 1000 on a 300 dpi page give S_TOP 10.
                    s_top = Convert.ToInt32((Field2Train.BoundingBox.Top - _rel.Value.BoundingBox.Top) / Resolution.Y * 300);
                    s_bottom = Convert.ToInt32((Field2Train.BoundingBox.Bottom - _rel.Value.BoundingBox.Bottom) / Resolution.Y * 300);

                    // Horizontal offsets are measured from the relative field's left edge, centre
                    // or right edge, and the matching letter is appended to the stored REL_FIELD,
                    // such as "Qty|L". Undefined is stored as right-aligned.
                    switch (Alignment)
                    {
                        case Alignments.Left:
                            s_left = Convert.ToInt32((Field2Train.BoundingBox.Left - _rel.Value.BoundingBox.Left) / Resolution.X * 300);
                            s_right = Convert.ToInt32((Field2Train.BoundingBox.Right - _rel.Value.BoundingBox.Left) / Resolution.X * 300);
                            RelativeFieldType = RelativeField = RelativeField + "|L";
                            break;
                        case Alignments.Centered:
                            // The centre is the left edge plus half the width. For example, a
                            // relative box from 1000 to 1200 has its centre at 1100, so a cell
                            // starting at 1080 gives S_LEFT -20 at 300 dpi.
                            s_left = Convert.ToInt32((Field2Train.BoundingBox.Left - (_rel.Value.BoundingBox.Left + (_rel.Value.BoundingBox.Width()) / 2)) / Resolution.X * 300);
                            s_right = Convert.ToInt32((Field2Train.BoundingBox.Right - (_rel.Value.BoundingBox.Left + (_rel.Value.BoundingBox.Width()) / 2)) / Resolution.X * 300);
                            RelativeFieldType = RelativeField = RelativeField + "|C";
                            break;
                        case Alignments.Undefined:
                        case Alignments.Right:
                            s_left = Convert.ToInt32((Field2Train.BoundingBox.Left - _rel.Value.BoundingBox.Right) / Resolution.X * 300);
                            s_right = Convert.ToInt32((Field2Train.BoundingBox.Right - _rel.Value.BoundingBox.Right) / Resolution.X * 300);
                            RelativeFieldType = RelativeField = RelativeField + "|R";
                            break;
                    }
                }
                else
                {
                    // The default table search field stores an all-zero window and an empty
                    // REL_FIELD.
                    s_left = 0;
                    s_top = 0;
                    s_right = 0;
                    s_bottom = 0;
                }
            }

            // Columns are written as name/value pairs. BuildReloadFieldList filters on TIMESTAMP,
            // and the reload reads the T_ and S_ boxes, REGEXP, NOCASE and REL_FIELD.
            training = new object[]{
                new object[] {"CLIENT_ID", Externals.ClientId},
                new object[]{"CRED_ID",TrainingAnchor},
                new object[]{"FIELD", Field2Train.Name},
                values,
                new object[]{"REGEXP",TrainingRegExp},
                new object[]{"NOCASE", 1},
                new object[]{"T_LEFT",Left},
                new object[]{"T_TOP", Top},
                new object[]{"T_RIGHT",Right},
                new object[]{"T_BOTTOM",Bottom},
                new object[]{"S_LEFT",s_left},
                new object[]{"S_TOP", s_top},
                new object[]{"S_RIGHT",s_right},
                new object[]{"S_BOTTOM",s_bottom},
                new object[]{"LAST_USER",modBase.ttGetCurrentUser()},
                new object[]{"TIMESTAMP",System.DateTime.Now},
                new object[]{"REL_FIELD", RelativeFieldType}
            };

            // Grows the array by one slot so that FINGERPRINT_ID is always the last pair.
            System.Array.Resize(ref training, training.GetUpperBound(0) + 2);
            training[training.GetUpperBound(0)] = new object[] { "FINGERPRINT_ID", NextFingerprintIndex };

            // -1 adds a new row. Any other value overwrites all the listed columns of that
            // existing row.
            if (NextTrainingIndex == -1)
                Externals.WomDB.AddUserParameterTableRow("CustomSearch", training);
            else
                Externals.WomDB.SetUserParameters("CustomSearch", NextTrainingIndex, training);
        }

        /// <summary>
        /// Gets all known user tables trainings for the given record id
        /// </summary>
        /// <param name="FieldName">Field to find the training</param>
        /// <param name="TrainingAnchor">Id of the record</param>
        /// <param name="RelativeField">Name of the relative field</param>
        /// <param name="Alignment">Alignment type</param>
        /// <returns>An array of training user table ids</returns>
        private static int[] GetExistingTrainings(string FieldName, string TrainingAnchor, string RelativeField, Alignments Alignment)
        {
            object[] FindWhat;

            int ClientId = Externals.ClientId;

            FindWhat = new object[] {
                new object[]{"CLIENT_ID", "=",ClientId},
                new object[]{"CRED_ID","=",TrainingAnchor},
                new object[]{"FIELD", "=",FieldName}
            };

            // A relative field limits the search to rows with the same REL_FIELD, suffixed with
            // the alignment letter. For example, "Qty" with Centered becomes "Qty|C". A field that
            // is its own relative field, the default table search field, adds no filter.
            if (!string.IsNullOrEmpty(RelativeField))
                if (FieldName != RelativeField)
                {
                    switch (Alignment)
                    {
                        case Alignments.Left:
                            RelativeField = RelativeField + "|L";
                            break;

                        case Alignments.Centered:
                            RelativeField = RelativeField + "|C";
                            break;

                        case Alignments.Right:
                            RelativeField = RelativeField + "|R";
                            break;
                    }

                    int arrSize = FindWhat.Count();
                    Array.Resize(ref FindWhat, arrSize + 1);
                    FindWhat[arrSize] = new object[] { "REL_FIELD", "=", RelativeField };
                }

            return (ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", FindWhat, null, null)));
        }

        /// <summary>
        /// Stores the superdoc of the document that is edited
        /// </summary>
        public static void ResetSuperDoc(SuperDoc DocSuperDoc)
        {
            // Stores the superdoc that GetSuperDoc and the IsFieldTrained overloads read.
            // FindTrainedSingleField overwrites it during a reload.
            _DocSuperDoc = DocSuperDoc;
        }

        /// <summary>
        /// Gets the stored superdoc of the edited document
        /// </summary>
        /// <returns>The stored superdoc</returns>
        internal static SuperDoc DocSuperDoc
        {
            get { return _DocSuperDoc; }
        }

        /// <summary>
        /// Get the UserTable row id corresponding to a user id
        /// </summary>
        /// <param name="Id">The user table id</param>
        /// <remarks>Does not consider the user client id!</remarks>
        /// <returns>The user table id - for fingerprints only</returns>
        private static int GetDBRowIdFromUserId(int Id, string TableName)
        {
            try
            {
                int rowid = -1;

                // The Id column is searched without a client filter.
                object[] FindWhat = new object[] { new object[] { "Id", "=", Id } };
                int[] res2 = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList(TableName, FindWhat, null, null));
                if (res2 != null)
                    if (res2.GetUpperBound(0) == 0)
                        rowid = res2[0];

                // Exactly one match is needed, which means an upper bound of 0. None or several
                // matches throw.
                if (rowid == -1)
                    throw new ApplicationException("Context.GetDBRowIdFromUserId: Inconsistent UserTables");

                return rowid;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }
        /// <summary>
        /// Get the value corresponding to the RowId in the fingerprint table
        /// </summary>
        /// <param name="RowId">Row id in the fingerprint table</param>
        /// <see cref="GetIdValueFromDBTable(Int32, String)"/>
        /// <returns>The value at the RowId corresponding to the 'Id' column specified</returns>
        private static int GetIdValueFromFingerprintTable(int RowId)
        {
            return GetIdValueFromDBTable(RowId, "CustomSearchFingerprints");
        }

        /// <summary>
        /// Get the value corresponding to the RowId in the spcified table
        /// </summary>
        /// <param name="DBRowId">Row id in the database table</param>
        /// <param name="TableName">Table name of the database table</param>
        /// <see cref="GetIdValueFromFingerprintTable(Int32)"/>
        /// <returns>The value at the RowId corresponding to the 'Id' column specified</returns>
        private static int GetIdValueFromDBTable(int DBRowId, string TableName)
        {
            try
            {
                // The direct cast needs the Id column to come back as a boxed int.
                return (int)Externals.WomDB.GetUserParameter(TableName, DBRowId, "Id");
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Get the fingerprint UserTable row id corresponding to a user fingerprintindex
        /// </summary>
        /// <param name="fingerprintIndex">The user table id</param>
        /// <remarks>Does not consider the user client id!</remarks>
        /// <returns>The user table id - for fingerprints only</returns>
        private static int GetFingerprintRowIdFromUserId(int fingerprintIndex)
        {
            return GetDBRowIdFromUserId(fingerprintIndex, "CustomSearchFingerprints");
        }

        /// <summary>
        /// Training mode /// 0: Always create training / 1: Create training based on fingerprint matching / 2: No fingerprint matching
        /// </summary>
        internal static int FingerprintMode
        {
            set { gFingerprintTrainingMode = value; }
            get { return gFingerprintTrainingMode; }
        }

        #endregion

        #region Exposed methods

        #region Server training

        /// <summary>
        /// Writes a training of the current verify field to the User Table
        /// </summary>
        /// <param name="bregexp">Specifies if the regexp format should be passed back or not</param>
        /// <param name="RelativeField">Relative field (required for table cols)</param>
        /// <param name="Alignment">Text alignment</param>
        /// <returns>The regexp used for the training, in a format specified by the bregexp flag</returns>
        public static string TrainField(bool bregexp, string RelativeField, Alignments Alignment)
        {
            // Entry point for the verify interface, which trains the field and page currently
            // shown.
            IField field = Externals.VerifyCore.CurrentVerifyField;
            SuperDoc superdoc = Externals.VerifyCore.CurrentVerifyPageSuperDoc;
            return TrainField(field, bregexp, RelativeField, superdoc, Alignment);
        }

        /// <summary>
        /// Writes a training of the current verify field to the User Table
        /// </summary>
        /// <param name="bregexp">Specifies if the regexp format should be passed back or not</param>
        /// <param name="RelativeField">Relative field (required for table cols)</param>
        /// <returns>The regexp used for the training, in a format specified by the bregexp flag</returns>
        public static string TrainField(bool bregexp, string RelativeField)
        {
            IField field = Externals.VerifyCore.CurrentVerifyField;
            SuperDoc superdoc = Externals.VerifyCore.CurrentVerifyPageSuperDoc;
            // Without an explicit alignment, table columns are trained as right-aligned.
            return TrainField(field, bregexp, RelativeField, superdoc, Alignments.Right);
        }

        /// <summary>
        /// Writes a training to the User Table
        /// </summary>
        /// <param name="Field2Train">Trained Field</param>
        /// <param name="bregexp">Specifies if the regexp format should be passed back or not</param>
        /// <param name="RelativeField">Relative field (required for table cols)</param>
        /// <param name="SheetSuperDoc">Page superdoc</param>
        /// <param name="Alignment">Text alignment</param>
        /// <returns>The regexp used for the training, in a format specified by the bregexp flag</returns>
        public static string TrainField(IField Field2Train, bool bregexp, string RelativeField, SuperDoc SheetSuperDoc, Alignments Alignment)
        {
            try
            {
                Externals.LogMessage("TrainField");
                // The licence is checked before anything else. Inactive training returns null,
                // while a null field returns an empty string, so callers can tell the two cases
                // apart.
                Externals.CheckForValidLicense();

                if (!CheckActive()) return null;
                SuperDoc ParentSuperDoc;

                // An explicit page superdoc wins over the current verify page.
                ParentSuperDoc = SheetSuperDoc == null ? Externals.VerifyCore.CurrentVerifyPageSuperDoc : SheetSuperDoc;

                if (Field2Train == null) return "";
                // Empty text, a missing bounding box and the anchor field itself are rejected,
                // because a training needs a pattern, a position and an anchor that is not the
                // trained field.
                if (Field2Train.Value.Text.Length == 0)
                    throw new ApplicationException("Can't train empty fields");
                if (Field2Train.Value.BoundingBox.IsEmpty)
                    throw new ApplicationException("Can't train field without bounding box");
                if (Field2Train.Name == Anchor)
                    throw new ApplicationException("Can't train Anchor field");

                // A field directly under the result is a single region, and every other field is
                // treated as a table column.
                if (Field2Train.Parent.RegionType == Zendelor.DRID.Interop.ERegionType.ERT_RID)
                    return TrainSingleField(Field2Train, bregexp, ParentSuperDoc);
                else
                    return TrainTableField(Field2Train, bregexp, RelativeField, ParentSuperDoc, Alignment);
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Writes a single field training to the User Table
        /// </summary>
        /// <param name="Field2Train">Trained Field</param>
        /// <param name="bregexp">Specifies if the regexp format should be passed back or not</param>
        /// <param name="SheetSuperDoc">Page superdoc</param>
        /// <returns>The regexp used for the training, in a format specified by the bregexp flag</returns>
        private static string TrainSingleField(IField Field2Train, bool bregexp, SuperDoc SheetSuperDoc)
        {
            string StrangeExp = "";

            try
            {
                Externals.LogMessage("TrainSingleField");
                // A single region's parent is the result. A null parent returns the empty pattern
                // "[]" and stores nothing.
                var Result = (RID)Field2Train.Parent;

                if (Result == null)
                    return "[]";

                // StoreTraining later uses this resolution to normalize the field box to 300 dpi.
                PointF resolution = GetPageResolution(SheetSuperDoc);

                // The local Anchor hides the static property, so Training.Anchor is written out
                // wherever the field name is meant.
                IField Anchor = modBase.tResult_GetField(Result, Training.Anchor);

                if (Anchor == null)
                    throw new ApplicationException("No anchor region '" + Training.Anchor + "' found. Training not possible");
                if (Anchor.Value.Text.Length == 0)
                    throw new ApplicationException("Anchor id region '" + Training.Anchor + "' is empty. Training not possible");

                string TrainingAnchor = GetTrainingId(SheetSuperDoc, Result);
                // Existing rows for this anchor and field, with no relative-field filter.
                int[] existingTrainings = GetExistingTrainings(Field2Train.Name, TrainingAnchor, "", Alignments.Undefined);

                int NextTrainingIndex = -1;
                int NextFingerprintIndex = 0;
                // Chooses the row to update and the expression to extend. With fingerprints, the
                // choice depends on how well the sheet's fingerprint matches.
                GetTrainingIndexes(SheetSuperDoc, existingTrainings, out NextFingerprintIndex, out NextTrainingIndex, out StrangeExp);

                // Improved RegExp-generator
                IRegionTemplate RegionTemplate;
                bool BuildRE;
                // The old expression of the reused row is passed in and may gain an alternative
                // for the current text.
                StrangeExp = DetectRegularExpression(Field2Train, bregexp, StrangeExp, out RegionTemplate, out BuildRE);

                // A fingerprint reference is resolved only when a new row will be created, or when
                // the reused row has no reference (0).
                if ((UsesFingerprints) && (NextTrainingIndex == -1 || NextFingerprintIndex == 0))
                {

                    if (SheetSuperDoc != null)
                    {// Fingerprinting stuff
                        // Check sheet ... needed from page analyzing engine
                        object docFingeiPrint = SheetSuperDoc.get_UserProperty("FFingerprint");
                        if (docFingeiPrint == null)
                            throw new ApplicationException("Sheet has no fingerprint information, training not possible!");
                        int CID = Externals.ClientId;
                        // Searches all single-region trainings of this anchor, for any field, for
                        // one whose fingerprint matches the sheet. Fields trained on the same
                        // layout can then share one fingerprint row.
                        object[] Values = new object[]
                    {
                        new object[]{"CLIENT_ID", "=", CID},
                        new object[]{"CRED_ID", "=", TrainingAnchor},
                        new object[]{"MODE", "=", 1}
                    };

                        existingTrainings = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", Values, null, null));

                        int[] Sorted = new int[0];

                        if (existingTrainings != null)
                            if (existingTrainings.Count() > 0)
                            {

                                // Uses the same thresholds as GetTrainingIndexes: 99, or 60 in
                                // mode 0.
                                double minConfidence = 99;

                                if (gFingerprintTrainingMode == 0)
                                    minConfidence = 60;

                                Sorted = SortTrainings(existingTrainings, docFingeiPrint, minConfidence);
                            }

                        int last_matching_id = -1;
                        if (Sorted.Count() > 0)
                            last_matching_id = Sorted[0];

                        // A matching training lends its FINGERPRINT_ID. GetIntTrainingParameter
                        // gives -1 if that value is missing or not numeric.
                        if (last_matching_id > -1)
                            NextFingerprintIndex = GetIntTrainingParameter(last_matching_id, "FINGERPRINT_ID");
                        else
                        {
                            // Store the fingerprint of the sheet
                            object[] fprow = new object[]{
                            new object[]{"CLIENT_ID", CID},
                            new object[]{"CRED_ID", TrainingAnchor},
                            new object[]{"FINGERPRINT", docFingeiPrint}
                        };

                            // Otherwise the sheet fingerprint is stored as a new row. Its Id
                            // column, read back through the returned row id, becomes the
                            // reference.
                            NextFingerprintIndex = GetIdValueFromFingerprintTable(Externals.WomDB.AddUserParameterTableRow("CustomSearchFingerprints", fprow));

                        }
                        // End Fingerprinting stuff
                    }
                    else
                    {
                        // Without a page superdoc no fingerprint is available, and -1 is stored as
                        // the reference. Only fields outside tables log this.
                        if (Field2Train.RowIndex == -1)
                            modDebug.log_debug("TrainSingleField", "Error: Can't get fingerprint from superdoc! Training is stored without fingerprint");
                        NextFingerprintIndex = -1;
                    }
                }

                // Single regions store no relative field and are never default table search
                // fields.
                StoreTraining(Field2Train, "", Alignments.Undefined, StrangeExp, resolution, TrainingAnchor, false, NextTrainingIndex, NextFingerprintIndex);

                // The returned text depends on bregexp and the region type, as FormatRegExp4Output
                // decides.
                return FormatRegExp4Output(bregexp, StrangeExp, RegionTemplate, BuildRE);
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Writes a table field training to the User Table
        /// </summary>
        /// <param name="Field2Train">Trained Field</param>
        /// <param name="bregexp">Specifies if the regexp format should be passed back or not</param>
        /// <param name="RelativeField">Relative field (required for table cols)</param>
        /// <param name="SheetSuperDoc">Page superdoc</param>
        /// <param name="Alignment">Text alignment</param>
        /// <returns>The regexp used for the training, in a format specified by the bregexp flag</returns>
        private static string TrainTableField(IField Field2Train, bool bregexp, string RelativeField, SuperDoc SheetSuperDoc, Alignments Alignment)
        {
            // The table cell's grandparent is the result, and its parent carries the table name.
            var Result = (RID)Field2Train.Parent.Parent;
            string TableName = Field2Train.Parent.Name;

            string[] strTmp = null;

            try
            {
                strTmp = Externals.CIDTableColumns(TableName).ToArray();

                int index = -1;

                PointF Resolution = GetPageResolution(SheetSuperDoc);

                // A missing result returns the empty pattern "[]" without storing anything.
                if (Result == null)
                    return "[]";

                IField AnchorField = modBase.tResult_GetField(Result, Anchor);
                if (AnchorField == null)
                    throw new ApplicationException("No anchor region '" + Anchor + "' found. Training not possible");
                if (AnchorField.Value.Text.Length == 0)
                    throw new ApplicationException("Anchor id region '" + Anchor + "' is empty. Training not possible");

                string TrainingAnchor = GetTrainingId(SheetSuperDoc, Result);
                int[] existingTrainings = GetExistingTrainings(Field2Train.Name, TrainingAnchor, RelativeField, Alignment);

                // A column trained relative to itself is the default table search field. Its
                // training also governs the dependent columns handled below.
                bool IsDefaultTableSearchField = Field2Train.Name == RelativeField;

                index = -1;
                string TrainingExp = "[]";
                int dbFingerprintUserTableId = 0;

                // Table trainings ignore fingerprints when they pick a row: the first existing row
                // for anchor, field and relative field is reused.
                if (existingTrainings != null)
                {
                    index = existingTrainings[0];

                    TrainingExp = Externals.WomDB.GetUserParameterStr("CustomSearch", index, "REGEXP");
                    dbFingerprintUserTableId = (int)Externals.WomDB.GetUserParameterInt("CustomSearch", index, "FINGERPRINT_ID");
                }

                // Improved RegExp-generator
                IRegionTemplate RegionTemplate = Externals.CIDRegionTemplate(Field2Train.Name);

                bool BuildRE;
                var RegExpStr = DetectRegularExpression(Field2Train, bregexp, TrainingExp, out RegionTemplate, out BuildRE);


                // For table rows FINGERPRINT_ID holds the hash code of the page superdoc's Id, not
                // a fingerprint row Id. Dependent columns are later compared against this value.
                int FingeprintDatabaseUserTableId = SheetSuperDoc.Id.GetHashCode();

                // Stored before the dependent columns are handled, so the row, new or updated,
                // holds this training when they are processed.
                StoreTraining(Field2Train, RelativeField, Alignment, RegExpStr, Resolution, TrainingAnchor, IsDefaultTableSearchField, index, FingeprintDatabaseUserTableId);

                // Only the default table search field updates the trainings of the dependent columns
                if (!IsDefaultTableSearchField)
                    return FormatRegExp4Output(bregexp, RegExpStr, RegionTemplate, BuildRE);


                #region Delete all the cols other than this

                // With an existing default training, dependent columns are kept or removed. Those
                // stored with the same page hash are shifted, and all others are deleted.
                if (index > -1)
                {

                    // Dependent columns are table trainings (MODE -1) of this anchor whose
                    // REL_FIELD equals this field's name.
                    object[] Values = new object[]
                    {
                        new object[]{"CLIENT_ID", "=", Externals.ClientId},
                        new object[]{"CRED_ID", "=", TrainingAnchor},
                        new object[]{"REL_FIELD", "=", Field2Train.Name},
                        new object[]{"MODE", "=", -1}
                    };

                    int[] res = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", Values, null, null));

                    if (res != null)
                    {
                        // Shift the search boundaries of the dependent columns by the movement of the trained box
                        int Training_T_LEFT = Externals.WomDB.GetUserParameterInt("CustomSearch", index, "T_LEFT"),
                            Training_T_TOP = Externals.WomDB.GetUserParameterInt("CustomSearch", index, "T_TOP"),
                            Training_T_RIGHT = Externals.WomDB.GetUserParameterInt("CustomSearch", index, "T_RIGHT"),
                            Training_T_BOTTOM = Externals.WomDB.GetUserParameterInt("CustomSearch", index, "T_BOTTOM");

                        // Each delta is the current box in normalized units minus the T_ value
                        // read from the training row.
                        int TLeftD = Convert.ToInt32(Field2Train.BoundingBox.Left / Resolution.X * 300) - Training_T_LEFT,
                            TTopD = Convert.ToInt32(Field2Train.BoundingBox.Top / Resolution.Y * 300) - Training_T_TOP,
                            TRightD = Convert.ToInt32(Field2Train.BoundingBox.Right / Resolution.X * 300) - Training_T_RIGHT,
                            TBottomD = Convert.ToInt32(Field2Train.BoundingBox.Bottom / Resolution.Y * 300) - Training_T_BOTTOM;

                        int Training_S_LEFT, Training_S_TOP, Training_S_RIGHT, Training_S_BOTTOM;

                        for (int k = 0; k < res.Count(); k++)
                        {
                            int Backup = res[k];

                            // Rows stored with the same page hash have their search window moved
                            // by the deltas. Rows from another page are deleted.
                            if (FingeprintDatabaseUserTableId == (int)Externals.WomDB.GetUserParameterInt("CustomSearch", Backup, "FINGERPRINT_ID"))
                            {
                                Training_S_LEFT = Externals.WomDB.GetUserParameterInt("CustomSearch", Backup, "S_LEFT") + TLeftD;
                                Training_S_TOP = Externals.WomDB.GetUserParameterInt("CustomSearch", Backup, "S_TOP") + TTopD;
                                Training_S_RIGHT = Externals.WomDB.GetUserParameterInt("CustomSearch", Backup, "S_RIGHT") + TRightD;
                                Training_S_BOTTOM = Externals.WomDB.GetUserParameterInt("CustomSearch", Backup, "S_BOTTOM") + TBottomD;

                                // Only the window, user and timestamp change. The trained box and
                                // expression of the dependent row stay as they were.
                                object[] actualization = new object[]
                                {
                                    new object[]{"S_LEFT",Training_S_LEFT.ToString()},
                                    new object[]{"S_TOP",Training_S_TOP.ToString()},
                                    new object[]{"S_RIGHT",Training_S_RIGHT.ToString()},
                                    new object[]{"S_BOTTOM",Training_S_BOTTOM.ToString()},
                                    new object[]{"LAST_USER",modBase.ttGetCurrentUser()},
                                    new object[]{"TIMESTAMP",System.DateTime.Now}
                                };
                                Externals.WomDB.SetUserParameters("CustomSearch", Backup, actualization);
                            }
                            else
                                Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", Backup);
                        }
                    }

                    // Returns after the update, so the delete-all branch below runs only when no
                    // default training existed before.
                    return FormatRegExp4Output(bregexp, RegExpStr, RegionTemplate, BuildRE);
                }


                // No previous training: delete the trainings of the dependent columns
                object[] values = new object[]
                {
                    new object[]{"CLIENT_ID", "=", Externals.ClientId},                            
                    new object[]{"CRED_ID", "=",TrainingAnchor},                            
                    new object[]{"REL_FIELD", "=", Field2Train.Name},                            
                    new object[]{"MODE", "=", -1}                            
                };

                // Without a previous default training, every dependent column training of this
                // anchor is removed.
                int[] Ri = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", values, null, null));

                if (Ri != null)
                {
                    for (int k = 0; k <= Ri.Count() - 1; k++)
                    {
                        int bk = Ri[k];
                        Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", bk);
                    }
                }

                return FormatRegExp4Output(bregexp, RegExpStr, RegionTemplate, BuildRE);

                #endregion

            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Format the regular expression output depedning on the bregexp flag
        /// </summary>
        /// <param name="bregexp">Indicates wether the regexp should be formated or not</param>
        /// <param name="RegExpStr">The regexp string</param>
        /// <param name="RegionTemplate">The definition of the region with the regexp trained</param>
        /// <param name="BuildRegExp">Indicates wether a regexp was built or not</param>
        /// <returns>Formated regexp string</returns>
        private static string FormatRegExp4Output(bool bregexp, string RegExpStr, IRegionTemplate RegionTemplate, bool BuildRegExp)
        {
            // Without bregexp the caller always gets "[]".
            if (bregexp == false)
                return "[]";

            // Amount, quantity and date regions report a type name instead of an expression.
            switch (RegionTemplate.RegionType)
            {
                case Zendelor.DCID.Interop.ERegionType.ERT_Amount:
                case Zendelor.DCID.Interop.ERegionType.ERT_QUAN:
                    return "Amount";

                case Zendelor.DCID.Interop.ERegionType.ERT_Date:
                    return "Date";

                case Zendelor.DCID.Interop.ERegionType.ERT_FreeText:
                    // Free text returns the formatted expression only when one was built.
                    // Otherwise it returns a fixed label.
                    if (!BuildRegExp)
                        return "Custom defined line";
                    else
                        return ConvertTo.FormatedRegExStr(RegExpStr);

                case Zendelor.DCID.Interop.ERegionType.ERT_Sheet:
                case Zendelor.DCID.Interop.ERegionType.ERT_Page:
                // Page, sheet and all other region types give "[]".
                default:
                    return "[]";
            }
        }

        /// <summary>
        /// Returns the regexp trained
        /// </summary>
        /// <param name="Field2Train"></param>
        /// <param name="bregexp"></param>
        /// <param name="OldRegExpStr"></param>
        /// <param name="RegionTemplate"></param>
        /// <param name="BuildRegExp"></param>
        private static string DetectRegularExpression(IField Field2Train, bool bregexp, string OldRegExpStr, out IRegionTemplate RegionTemplate, out bool BuildRegExp)
        {

            // The result starts empty with BuildRegExp false, and only free-text regions can set
            // the flag.
            RegionTemplate = Externals.CIDRegionTemplate(Field2Train.Name);
            BuildRegExp = false;
            string StrangeExp = "";

            switch (RegionTemplate.RegionType)
            {
                // Typed regions store no trained expression, because their finders recognise
                // values by type.
                case Zendelor.DCID.Interop.ERegionType.ERT_Amount:
                case Zendelor.DCID.Interop.ERegionType.ERT_Date:
                case Zendelor.DCID.Interop.ERegionType.ERT_QUAN:
                    StrangeExp = "";
                    break;

                case Zendelor.DCID.Interop.ERegionType.ERT_FreeText:
                    // A free-text template whose name CIDRegionExists does not find gets a
                    // generated expression.
                    if (!Externals.CIDRegionExists(RegionTemplate.Name))
                    {
                        BuildRegExp = true;
                    }
                    else
                    {
                        List<Conjunctions> conjunctions = new List<Conjunctions>();
                        List<String> relpos = new List<String>();

                        string reg_exp, oldExpression;

                        // A CAT configuration with conjunctions leaves the expression empty.
                        // Without conjunctions an expression is built.
                        if (Finders.DBValues.GetCATConfig(RegionTemplate.Name, out reg_exp, out oldExpression, conjunctions, relpos))
                        {
                            if (conjunctions.Count == 0)
                                BuildRegExp = true;
                            else
                                StrangeExp = "";
                        }
                        else
                        {
                            bool noCase, noFuzzy;
                            // Otherwise a configured regular expression prevents building, and its
                            // text is not stored in the training. Only a missing one leads to
                            // building.
                            StrangeExp = Finders.SingleRegionFinder.GetRegExpConfig(RegionTemplate.Name, out noCase, out noFuzzy);
                            BuildRegExp = string.IsNullOrEmpty(StrangeExp);
                            if (!BuildRegExp)
                                StrangeExp = "";
                        }
                    }
                    break;

                case Zendelor.DCID.Interop.ERegionType.ERT_Page:
                case Zendelor.DCID.Interop.ERegionType.ERT_Sheet:
                default:
                    break;
            }

            // Expressions are generated only when the caller asked for the regexp format, so
            // otherwise the existing expression is kept.
            if (BuildRegExp && !bregexp)
                StrangeExp = OldRegExpStr ?? "";
            // Building needs bregexp. After this line BuildRegExp is the flag that
            // FormatRegExp4Output receives.
            BuildRegExp &= bregexp;
            if (BuildRegExp)
            {
                // Turns the current field text into one expression alternative.
                string ThisExp = ConvertTo.RegExStr(Field2Train.Value.Text);

                if (OldRegExpStr == null)
                    OldRegExpStr = "";

                // A plain substring test: an alternative already present, or contained in a longer
                // one, is not added again.
                if (!(OldRegExpStr.Contains(ThisExp)))
                {
                    // Alternatives are joined with '|', and the empty pattern "[]" is dropped. For
                    // example, an old "R1" and a new "R2" give "R1|R2", while an old "[]" and a
                    // new "R2" give just "R2".
                    if (OldRegExpStr.Length > 0)
                        if (OldRegExpStr != "[]")
                            StrangeExp = OldRegExpStr + "|";

                    if (StrangeExp == null)
                        StrangeExp = "";

                    StrangeExp = StrangeExp + ThisExp;
                }
                else
                {
                    StrangeExp = OldRegExpStr;
                }
            }
            return StrangeExp;
        }

        #endregion

        #region Client training

        /// <summary>
        /// Checks if the field seems to be trained (weak mode)
        /// </summary>
        /// <param name="field">Targetfield</param>
        /// <param name="strict1">Use a minimum fingerprint match in fingerprint mode 1</param>
        /// <param name="SheetSuperDoc">Page superdoc</param>
        /// <returns>The formatted trained expression, or an empty string if the field is not trained</returns>
        public static string IsFieldTrained(IField field, bool strict1, SuperDoc SheetSuperDoc)
        {
            try
            {
                string result = "";
                Externals.LogMessage("IsFieldTrained");
                Externals.CheckForValidLicense();


                // Inactive training gives null, which is distinct from the empty string returned
                // for untrained fields.
                if (!CheckActive()) return (null);

                if (field == null)
                    throw new ApplicationException("Context requires a valid field parameter");

                RID Result;
                // Table cells sit two levels below the result, and single regions one level.
                if (field.Parent.RegionType != Zendelor.DRID.Interop.ERegionType.ERT_RID)
                    Result = (RID)field.Parent.Parent;
                else
                    Result = (RID)field.Parent;

                if (Result == null)
                    throw new ApplicationException("Field is not part of a RID");

                // The verify page serves as the fallback superdoc.
                if (SheetSuperDoc == null)
                    if (Externals.VerifyCore.VerifyActive)
                        SheetSuperDoc = Externals.VerifyCore.CurrentVerifyPageSuperDoc;

                if (SheetSuperDoc == null)
                    throw new ApplicationException("No SuperDoc specified for page");

                // A document-level superdoc is replaced by its first page, walking down through
                // Children[0] until level 0 is reached.
                while (SheetSuperDoc.Level > 0)
                    SheetSuperDoc = SheetSuperDoc.Children[0];

                // Table cells are looked up without a superdoc, so GetTrainingId uses the anchor
                // field text and no fingerprint ranking happens.
                if (field.RowIndex != -1)
                    SheetSuperDoc = null;

                string anchor = GetTrainingId(SheetSuperDoc, Result);

                var values = GetTrainings(anchor, field.Name);
                if (values == null)
                    return ("");
                if (values.Count() == 0)
                    return ("");

                // The mode of the first row decides whether fingerprint ranking applies.
                int mode = Externals.WomDB.GetUserParameterInt("CustomSearch", values[0], "MODE");


                bool FFingerprint = UsesFingerprints;

                object DocFingerprint = null;

                if (SheetSuperDoc != null)
                    DocFingerprint = SheetSuperDoc.get_UserProperty("FFingerprint");

                if (DocFingerprint == null)
                {
                    modDebug.log_debug2("IsFieldTrained", "Warning: Sheet has no fingerprint!");
                    FFingerprint = false;
                }

                int FoundIndex;

                // Without ranking, the first training row is used.
                FoundIndex = values[0];

                if ((mode == 1) && (UsesFingerprints))
                {
                    if (SheetSuperDoc != null)
                    {
                        // The minimum is 0 in mode 0, 80 in mode 1 only when strict1 is set, and
                        // 80 in every other mode.
                        double MinPercent = 0;

                        switch (FingerprintMode)
                        {
                            case 0:
                                break;
                            case 1:
                                if (strict1)
                                    MinPercent = 80;
                                break;
                            default:
                                MinPercent = 80;
                                break;
                        }



                        // Ranking replaces the list. If no row survives, the field counts as
                        // untrained (-1) and an empty string is returned.
                        values = SortTrainings(values, DocFingerprint, MinPercent);

                        if (values.Count() > 0)
                            FoundIndex = values[0];
                        else
                            FoundIndex = -1;
                    }
                }

                if (FoundIndex != -1)
                {
                    string strangeexp = Externals.WomDB.GetUserParameterStr("CustomSearch", FoundIndex, "REGEXP");
                    IRegionTemplate RegionTemplate = Externals.CIDRegionTemplate(field.Name);
                    // Always formatted as if bregexp were true. BuildRegExp here means the stored
                    // expression is not empty.
                    strangeexp = FormatRegExp4Output(true, strangeexp, RegionTemplate, (strangeexp.Length > 0));


                    result = strangeexp;
                }
                return result;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }


        /// <summary>
        /// Checks if the field seems to be trained (weak mode)
        /// </summary>
        /// <param name="FieldName">Targetfield</param>
        /// <param name="TrainingAnchor">Full context</param>
        /// <returns>Returns if the field is trained or not</returns>
        public static bool IsFieldTrained(string FieldName, string TrainingAnchor, bool Strict = false)
        {
            try
            {
                if (!CheckActive())
                    return false;

                // The anchor is normalized the same way GetTrainingId normalizes field text.
                TrainingAnchor = AcceptLeadingZeros ? TrainingAnchor : DeleteLeadingZeros(TrainingAnchor);

                // An empty field name is a caller error, while an empty anchor just means not
                // trained.
                if (FieldName.Length == 0)
                    throw new ApplicationException("GetFieldTrainingRowId: Field name is empty. Can't check training!");

                if (TrainingAnchor.Length == 0)
                    return false;

                // The first check uses the given anchor. The final query repeats it with the
                // anchor derived from the current result.
                if (FieldMayBeTrained(FieldName, TrainingAnchor) == false)
                    return false;

                int ClientId = Externals.ClientId;

                RID Result = null;
                if (_DocSuperDoc != null)
                    if (_DocSuperDoc.ClassData != null)
                    {
                        // A stored page superdoc is replaced by its document superdoc, and the
                        // replacement stays in _DocSuperDoc after this call.
                        if (_DocSuperDoc.Level == 0)
                            _DocSuperDoc = _DocSuperDoc.Parent;
                        // ClassData of the document superdoc is cast to the document object to
                        // reach its result.
                        Zendelor.DCore.Interop.Document Doc = (Zendelor.DCore.Interop.Document)_DocSuperDoc.ClassData;
                        if (Doc != null)
                            Result = Doc.Result;
                    }

                if (Result == null)
                    if (Externals.VerifyCore.VerifyActive)
                        Result = Externals.VerifyCore.CurrentVerifyDocResult;

                // Without any result, the earlier anchor check is taken as enough and true is
                // returned.
                if (Result == null)
                    return true;

                // The anchor is computed again from the result, so the given TrainingAnchor only
                // serves the first check.
                string Dummy = GetTrainingId(GetSuperDoc(), Result);

                object[] FindWhat = new object[]{
                    new object[]  {"CLIENT_ID", "=",ClientId},
                    new object[]  {"CRED_ID","=",Dummy},
                    new object[]  {"FIELD", "=",FieldName}
                };

                int[] res = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", FindWhat, null, null));
                if (res == null)
                    return false;
                return true;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Checks if the field seems to be trained (weak mode)
        /// </summary>
        /// <param name="FieldName">Targetfield</param>
        /// <param name="TrainingAnchor">Full context</param>
        /// <returns>Returns if the table field is trained or not</returns>
        public static bool IsTableFieldTrained(string FieldName, string TrainingAnchor)
        {
            try
            {
                if (!CheckActive())
                    return false;

                // Normalizes the anchor exactly as IsFieldTrained does.
                TrainingAnchor = AcceptLeadingZeros ? TrainingAnchor : DeleteLeadingZeros(TrainingAnchor);

                if (FieldName.Length == 0)
                    throw new ApplicationException("GetFieldTrainingRowId: Field name is empty. Can't check training!");

                if (TrainingAnchor.Length == 0)
                    return false;

                if (FieldMayBeTrained(FieldName, TrainingAnchor) == false)
                    return false;

                int ClientId = Externals.ClientId;

                RID Result = null;

                if (_DocSuperDoc != null)
                    if (_DocSuperDoc.ClassData != null)
                    {
                        if (_DocSuperDoc.Level == 0)
                            _DocSuperDoc = _DocSuperDoc.Parent;

                        Zendelor.DCore.Interop.Document Doc = (Zendelor.DCore.Interop.Document)_DocSuperDoc.ClassData;

                        if (Doc != null)
                            Result = Doc.Result;
                    }

                if (Result == null)
                    if (Externals.VerifyCore.VerifyActive)
                        Result = Externals.VerifyCore.CurrentVerifyDocResult;

                // As in IsFieldTrained, a missing result returns true once the first check has
                // passed.
                if (Result == null)
                    return true;

                string Dummy = GetTrainingId(GetSuperDoc(), Result);

                // Differs from IsFieldTrained only by also needing MODE -1, which means a
                // table-column training.
                object[] FindWhat = new object[]{
                    new object[]  {"CLIENT_ID", "=",ClientId},
                    new object[]  {"CRED_ID","=",Dummy},
                    new object[]  {"FIELD", "=",FieldName} ,
                    new object[]  {"MODE", "=", -1}
                };


                int[] res = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", FindWhat, null, null));
                if (res == null)
                    return false;
                return true;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Checks if the field seems to be trained (weak mode)
        /// </summary>
        /// <param name="FieldName">Targetfield</param>
        /// <param name="SheetSuperDoc">Page superdoc</param>
        /// <param name="Result">Result of the document</param>
        /// <returns>Returns if the field is trained or not</returns>
        internal static bool FieldMayBeTrained(string FieldName, SuperDoc SheetSuperDoc, RID Result)
        {
            // Derives the anchor from the superdoc and result, then checks for rows.
            string TrainingAnchor = GetTrainingId(SheetSuperDoc, Result);
            return FieldMayBeTrained(FieldName, TrainingAnchor);
        }
        /// <summary>
        /// Indicates wether trainings exist for the field and anchor
        /// </summary>
        /// <param name="FieldName">Targetfield</param>
        /// <param name="TrainingAnchor">Full context</param>
        /// <returns>Returns if the field is trained or not</returns>
        internal static bool FieldMayBeTrained(string FieldName, string TrainingAnchor)
        {
            // True when at least one row exists for client, anchor and field, whatever its
            // fingerprint or mode.
            var values = GetTrainings(TrainingAnchor, FieldName);
            if (values == null)
                return (false);
            if (values.Count() == 0)
                return (false);

            return true;
        }

        /// <summary>
        /// Deletes all known user table trainings and fingerprints of the anchor of an RID field
        /// </summary>
        /// <param name="field">Field to delete known trainings</param>
        public static void DeleteFieldTrainings(IField field)
        {
            try
            {
                Externals.LogMessage("DeleteFieldTraining");
                Externals.CheckForValidLicense();


                if (!CheckActive()) return;


                if (field == null)
                    throw new ApplicationException("Context requires a valid field parameter");

                RID Result;
                if (field.Parent.RegionType != Zendelor.DRID.Interop.ERegionType.ERT_RID)
                    Result = (RID)field.Parent.Parent;
                else
                    Result = (RID)field.Parent;

                if (Result == null)
                    throw new ApplicationException("Field is not part of a RID");

                // Uses the document superdoc. The field only serves to find the result.
                SuperDoc SheetSuperDoc = GetSuperDoc();

                string TrainingAnchor = GetTrainingId(SheetSuperDoc, Result);

                var values = new object[]{
                    new object[]  {"CLIENT_ID", "=",Externals.ClientId},
                    new object[]  {"CRED_ID","=",TrainingAnchor}
                };

                // Deletes every CustomSearch row of this client and anchor, not only the rows of
                // this field.
                int[] rows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", values, null, null));
                // Without training rows, the fingerprint rows are kept as well.
                if (rows == null)
                    return;

                foreach (int row in rows)
                    Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", row);

                values = new object[]{
                    new object[]  {"CLIENT_ID", "=",Externals.ClientId},
                    new object[]  {"CRED_ID","=",TrainingAnchor}
                };

                // Then removes every fingerprint row of the anchor.
                int[] FProws = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearchFingerprints", values, null, null));
                if (FProws != null)
                    foreach (int row in FProws)
                        Externals.WomDB.DeleteUserParameterTableRow("CustomSearchFingerprints", row);
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Tries to delete the matching user table training of an RID field
        /// </summary>
        /// <param name="field">Field to delete known trainings</param>
        /// <param name="SheetSuperDoc">Page superdoc</param>
        public static void DeleteFieldTraining(IField field, SuperDoc SheetSuperDoc)
        {
            try
            {

                Externals.LogMessage("DeleteFieldTraining");
                Externals.CheckForValidLicense();

                if (!CheckActive()) return;
                if (field == null)
                    throw new ApplicationException("Context requires a valid field parameter");

                RID Result;
                if (field.Parent.RegionType != Zendelor.DRID.Interop.ERegionType.ERT_RID)
                    Result = (RID)field.Parent.Parent;
                else
                    Result = (RID)field.Parent;

                if (Result == null)
                    throw new ApplicationException("Field is not part of a RID");

                if (SheetSuperDoc == null)
                    if (Externals.VerifyCore.VerifyActive)
                        SheetSuperDoc = Externals.VerifyCore.CurrentVerifyPageSuperDoc;

                // Table cells bypass the superdoc, so only the branch without fingerprints below
                // applies to them.
                if (field.RowIndex != -1)
                    SheetSuperDoc = null;

                string TrainingAnchor = GetTrainingId(SheetSuperDoc, Result);
                object DocFingerPrint = null;

                if (SheetSuperDoc != null)
                    DocFingerPrint = SheetSuperDoc.get_UserProperty("FFingerprint");

                var values = GetTrainings(TrainingAnchor, field.Name);

                if (values == null)
                    return;

                // With a page superdoc, trainings without a fingerprint reference (0) are removed
                // first.
                if ((UsesFingerprints) && (SheetSuperDoc != null))
                {
                    for (int k = 0; k < values.Count(); k++)
                    {
                        int Backup = values[k];
                        int FingerIndex = (int)Externals.WomDB.GetUserParameter("CustomSearch", Backup, "FINGERPRINT_ID");
                        if (FingerIndex == 0)
                            Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", Backup);
                    }
                }

                // The list is read again because rows may have been deleted above.
                values = GetTrainings(TrainingAnchor, field.Name);

                if (values == null)
                    return;

                // With a page fingerprint, the best-ranked training is deleted. MinPercent is 0 in
                // every mode, so any training with a stored fingerprint can be chosen.
                if ((UsesFingerprints) && (DocFingerPrint != null))
                {


                    double MinPercent = 00;

                    if (FingerprintMode == 0)
                        MinPercent = 0;


                    values = SortTrainings(values, DocFingerPrint, MinPercent);


                    if (values.Length != 0)
                    {
                        // Only one row is removed: the one ranked first.
                        int DeleteIndex = values[0];

                        Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", DeleteIndex);
                    }



                    // If the anchor has no trainings left at all, its fingerprint rows are removed
                    // too. Otherwise they stay.
                    object[] FindWhat = new object[]{
                        new object[]  {"CLIENT_ID", "=", Externals.ClientId},
                        new object[]  {"CRED_ID","=",TrainingAnchor}
                    };
                    values = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", FindWhat, null, null));
                    if (values != null)
                        return;

                    values = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearchFingerprints", FindWhat, null, null));

                    if (values == null)
                        return;

                    // Deletes from the last fingerprint row id back to the first.
                    for (int k = values.GetUpperBound(0); k >= values.GetLowerBound(0); k += -1)
                    {
                        int Backup = values[k];
                        Externals.WomDB.DeleteUserParameterTableRow("CustomSearchFingerprints", Backup);
                    }


                }
                else
                {
                    // Without fingerprint information, every training of this field is deleted.
                    foreach (int row in values)
                        Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", row);
                    return;
                }


            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Tries to delete all known user tables trainings for an RID field
        /// </summary>
        /// <param name="field">Field to delete known trainings</param>
        public static void DeleteAllTrainingsOfField(IField field)
        {
            try
            {
                Externals.LogCaller();

                Externals.CheckForValidLicense();

                if (!CheckActive()) return;

                if (field == null)
                    throw new ApplicationException("Context requires a valid field parameter");

                RID Result;
                if (field.Parent.RegionType != Zendelor.DRID.Interop.ERegionType.ERT_RID)
                    Result = (RID)field.Parent.Parent;
                else
                    Result = (RID)field.Parent;

                if (Result == null)
                    throw new ApplicationException("Field is not part of a RID");

                SuperDoc document;
                // A document superdoc known to the host is preferred over the stored one. Only
                // this field's rows are deleted, and fingerprint rows stay.
                document = Externals.GetAnyDocSuperDoc();
                if (document == null)
                    document = _DocSuperDoc;

                string TrainingAnchor = GetTrainingId(document, Result);

                int[] values = GetTrainings(TrainingAnchor, field.Name);
                if (values == null)
                    return;

                foreach (int row in values)
                    Externals.WomDB.DeleteUserParameterTableRow("CustomSearch", row);
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Reloads the trained values of a single-region field
        /// </summary>
        /// <param name="DocSuperDoc">Document superdoc</param>
        /// <param name="FreeText">Datastructure consisting words and lines</param>
        /// <param name="FieldName">Name of target field</param>
        /// <param name="Result">RID of result structure</param>
        /// <returns>Number of candidates written to the field</returns>
        internal static int ReloadTrainedSingleField(SuperDoc DocSuperDoc, DContextEngine.Finders.CFreeText FreeText, string FieldName, RID Result)
        {
            List<DContextEngine.Finders.IRecoItem> RecoList = new List<DContextEngine.Finders.IRecoItem>();

            int UsedIndex;
            // Collects candidates from all pages. UsedIndex is the training row used for the last
            // search attempt.
            FindTrainedSingleField(DocSuperDoc, Result, FreeText, FieldName, RecoList, out UsedIndex);

            IField field = (IField)Result.Regions[FieldName];
            // The field is cleared before any candidate check, so with the flag set an empty
            // candidate list leaves it empty.
            if (_ClearTrainedFieldsOnReload)
                field.Clear();

            if (RecoList.Count == 0)
                return 0;

            // Keep only the candidates with the best match quality
            double bestQuality = 0;
            // Only candidates with the highest MatchQuality survive. For example, qualities 1, 0.8
            // and 1 keep the first and third candidates.
            for (int pos = 0; pos < RecoList.Count; pos++)
                bestQuality = Math.Max(bestQuality, RecoList[pos].MatchQuality);
            for (int pos = RecoList.Count - 1; pos >= 0; pos--)
                if (RecoList[pos].MatchQuality < bestQuality)
                    RecoList.RemoveAt(pos);

            if (RecoList.Count > 0)
            {
                // Keep only the candidates on the pages that match the trained fingerprint best
                Fingerprints pageFingerprints = new FingerprintsClass();
                // Builds one fingerprint per page in page order, so a match result's FingerprintID
                // serves as a page index below.
                for (int pageIndex = 0; pageIndex < DocSuperDoc.Children.Count; pageIndex++)
                {
                    SuperDoc page = DocSuperDoc.Children[pageIndex];
                    Fingerprint pageFingerprint = pageFingerprints.CreateAtEnd();
                    pageFingerprint.CreateFromBuffer(page.get_UserProperty("FFingerprint"));
                }

                // Loads the stored fingerprint of the training row that was used, by its Id
                // column.
                int fingerprintId = Externals.WomDB.GetUserParameterInt("CustomSearch", UsedIndex, "FINGERPRINT_ID");
                object[] FindWhat = new object[]{
                    new object[] {"CLIENT_ID", "=", Externals.ClientId},
                    new object[] {"Id", "=", fingerprintId}
                };
                int[] rows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearchFingerprints", FindWhat, null, null));
                // If that fingerprint row is missing, the candidates are dropped and 0 is
                // returned, even though the field may already have been cleared.
                if (rows == null || rows.Count() == 0)
                    return 0;

                byte[] trainedBuffer = (byte[])Externals.WomDB.GetUserParameter("CustomSearchFingerprints", rows[0], "FINGERPRINT");
                Fingerprint trainedFingerprint = new FingerprintClass();
                trainedFingerprint.CreateFromBuffer(trainedBuffer);

                FingerprintMatch matcher = Externals.CreateFingerPrintMatch();
                matcher.SetFingerprintCollection(pageFingerprints);
                // Matches the trained fingerprint against all page fingerprints.
                // MatchedTextLineCount per page measures how well each page fits.
                FingerprintMatchResults matchResults = matcher.MatchFingerprint(trainedFingerprint);

                // Indexed by page. Its size equals the number of match results, so every
                // FingerprintID must stay below it.
                double[] matchedLines = new double[matchResults.Count];
                for (int i = 0; i < matchResults.Count; i++)
                {
                    FingerprintMatchResult matchResult = matchResults[i];
                    matchedLines[matchResult.FingerprintID] = matchResult.MatchedTextLineCount;
                }

                double bestLines = 0;
                // Candidates on pages with fewer matched lines than the best page are dropped. For
                // example, pages with 12 and 30 matched lines keep only the candidates on the page
                // with 30.
                for (int pos = RecoList.Count - 1; pos >= 0; pos--)
                    bestLines = Math.Max(bestLines, matchedLines[RecoList[pos].Page]);

                for (int pos = RecoList.Count - 1; pos >= 0; pos--)
                    if (matchedLines[RecoList[pos].Page] < bestLines)
                        RecoList.RemoveAt(pos);
            }

            // A single survivor is written into the field, while several become alternatives.
            if (RecoList.Count == 1)
            {
                DContextEngine.Finders.IRecoItem reco = RecoList[0];
                field.Value.Text = reco.Value;
                field.BoundingBox.SetCoordinates(reco.Left, reco.Top, reco.Right, reco.Bottom);
                field.SetSheetRef(reco.Page, ESheetSide.SS_Both);

                // A quality below 1 appends the reject character and sets a fingerprint error. The
                // state is verified in both cases.
                if (reco.MatchQuality < 1)
                {
                    field.State = EState.ES_Verified;
                    field.ErrorState = EError.EE_Fingerprint;
                    field.Value.Text = reco.Value + Externals.RejectChar;
                }
                else
                {
                    field.State = EState.ES_Verified;
                    field.ErrorState = EError.EE_NoError;
                }

                return 1;
            }

            for (int pos = 0; pos <= RecoList.Count - 1; pos++)
            {
                // Create(-1) appends an alternative. The field's own value is not set when several
                // candidates remain.
                IValue newVal = field.Alternatives.Create(-1);
                DContextEngine.Finders.IRecoItem candidate = RecoList[pos];
                newVal.Text = candidate.Value;
                newVal.BoundingBox.SetCoordinates(candidate.Left, candidate.Top, candidate.Right, candidate.Bottom);
                newVal.SetSheetRef(candidate.Page, ESheetSide.SS_Both);
            }

            return RecoList.Count;
        }

        /// <summary>
        /// Reloads the trained values of a field, if trainings exist for it
        /// </summary>
        /// <param name="DocSuperDoc">Document superdoc</param>
        /// <param name="FreeText">Datastructure consisting words and lines</param>
        /// <param name="IsTableField">Indicates whether the field is a table column</param>
        /// <param name="FieldName">Name of target field</param>
        /// <param name="Result">RID of result structure</param>
        /// <returns>Number of values found</returns>
        private static int ReloadTrainedField(SuperDoc DocSuperDoc, DContextEngine.Finders.CFreeText FreeText, bool IsTableField, string FieldName, RID Result)
        {
            // Only document-level superdocs with at least one page are accepted.
            if (DocSuperDoc.Level != 1)
                throw new ApplicationException("The document Id " + DocSuperDoc.Id + " does not belong to a document!");
            if (DocSuperDoc.Children.Count == 0)
                throw new ApplicationException("The document Id " + DocSuperDoc.Id + " contains no pages!");

            // The first page is used to derive the anchor. Fields without rows for it return 0 and
            // leave the result untouched.
            if (!FieldMayBeTrained(FieldName, DocSuperDoc.Children[0], Result))
                return 0;

            if (IsTableField)
                return ReloadTrainedTableField(DocSuperDoc, FreeText, FieldName, Result);
            return ReloadTrainedSingleField(DocSuperDoc, FreeText, FieldName, Result);
        }

        /// <summary>
        /// Reloads the trained values of a table field
        /// </summary>
        /// <param name="SuperDoc">Document superdoc</param>
        /// <param name="FreeText">Datastructure consisting words and lines</param>
        /// <param name="FieldName">Name of target field</param>
        /// <param name="Result">RID of result structure</param>
        /// <returns>Number of values found</returns>
        internal static int ReloadTrainedTableField(SuperDoc SuperDoc, DContextEngine.Finders.CFreeText FreeText, string FieldName, RID Result)
        {
            int count = 0;

            // Searches each page separately and sums the per-page results.
            for (int PageIndex = 0; PageIndex < SuperDoc.Children.Count; ++PageIndex)
            {
                count += FindTrainedTableField(FieldName, SuperDoc, FreeText, PageIndex, Result);
            }

            return (count);
        }

        /// <summary>
        /// Tries to reload all values of trained fields and displays them
        /// </summary>
        /// <param name="DocSuperDoc">Document superdoc</param>
        /// <param name="Result">result file</param>
        internal static void ReloadTrainings(SuperDoc DocSuperDoc, RID Result)
        {
            try
            {
                int countSuccess = 0;
                var changedTables = new List<ITable>();
                // One free-text structure is built for the whole document with the classifier
                // prefix and shared by every field reload.
                DContextEngine.Finders.CFreeText ft = new Finders.CFreeText(Externals.FreeText.FromSD(DocSuperDoc, ContextGlobals.gClassifierPrefix));

                // Only table and free-text regions are reloaded, and each table column is reloaded
                // as a table field.
                foreach (IRegion region in Result.Regions)
                {
                    switch (region.RegionType)
                    {
                        case Zendelor.DRID.Interop.ERegionType.ERT_Table:
                            int countThisTableSuccess = 0;
                            

                            foreach (IColumn column in ((ITable)region).Columns)
                            {
                                countThisTableSuccess += ReloadTrainedField(DocSuperDoc, ft, true, column.Name, Result);
                            }

                            countSuccess += countThisTableSuccess;
                            // Tables with at least one filled cell get their row boxes recomputed
                            // after all regions are done.
                            if (countThisTableSuccess > 0)
                                changedTables.Add((ITable)region);
                            break;

                        case Zendelor.DRID.Interop.ERegionType.ERT_FreeText:
                            countSuccess += ReloadTrainedField(DocSuperDoc, ft, false, region.Name, Result);
                            break;
                    }
                }

                foreach (ITable table in changedTables)
                    DContextEngine.Finders.TableFinder.SetRowBoundingBoxes(table);

                // Refreshes the verify display once, at the end.
                Externals.VerifyCore.UpdateAll();

            }
            catch (Exception ex)
            {
                String csStackTrace = ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Builds the list of trained fields that should be reloaded
        /// </summary>
        /// <param name="SD">Document superdoc</param>
        /// <param name="Result">RID of result structure</param>
        /// <param name="ReloadMode">Defines which trainings are considered</param>
        /// <returns>The field names with a flag that indicates table fields</returns>
        public static Dictionary<string, bool> BuildReloadFieldList(SuperDoc SD, RID Result, Context.ETrainingReloadMode ReloadMode)
        {

            // The start time is overwritten for each mode below, and stays at the current time for
            // a mode with no case.
            DateTime TimeStart = DateTime.MinValue;

            TimeStart = DateTime.Now;

            SuperDoc RootSD = SD;

            try
            {
                CDictionary<String, bool> FieldList = new CDictionary<string, bool>();

                // A null superdoc gives an empty list.
                if (RootSD == null)
                    return FieldList;

                string anchor = GetTrainingId(SD, Result);

                FieldList.Clear();

                switch (ReloadMode)
                {
                    case Context.ETrainingReloadMode.All:
                        // All: no time filter is applied.
                        TimeStart = DateTime.MinValue;
                        break;

                    case Context.ETrainingReloadMode.Today:
                        // Today: both sides are compared by date, truncated to midnight.
                        TimeStart = DateTime.Now.Date;
                        break;

                    case Context.ETrainingReloadMode.SinceLastVerify:
                        try
                        {
                            // Walks up from the given superdoc to the first level whose document
                            // model defines VerifyDate, then reads the value from that superdoc.
                            // Running out of parents falls back to the batch creation time.
                            bool HasVerifyDate = Externals.DocPropertyExists(RootSD.Level, "VerifyDate");
                            while (HasVerifyDate == false)
                            {
                                RootSD = RootSD.Parent;
                                if (RootSD == null)
                                {
                                    break;
                                }
                                HasVerifyDate = Externals.DocPropertyExists(RootSD.Level, "VerifyDate");
                            }

                            if (HasVerifyDate)
                                TimeStart = (DateTime)RootSD.get_UserProperty("VerifyDate");
                            else
                                goto case Context.ETrainingReloadMode.SinceBatchCreation;
                        }
                        catch
                        {
                            modDebug.log_debug("BuildReloadFieldList", "Batch property VerifyDate can't be read");
                            // An exception while reading also falls back to the batch creation
                            // time.
                            goto case Context.ETrainingReloadMode.SinceBatchCreation;
                        }
                        break;
                    case Context.ETrainingReloadMode.SinceBatchCreation:
                        // Reads BirthDate from the given superdoc. If it is missing, the current
                        // time is used, so stamps from before now are filtered out.
                        if (SD.get_UserProperty("BirthDate") != null)
                            TimeStart = (DateTime)SD.get_UserProperty("BirthDate");
                        else
                        {
                            modDebug.log_debug("BuildReloadFieldList", "Batch property BirthDate can't be read");
                            TimeStart = DateTime.Now;
                        }
                        break;
                }


                var values = new object[]
                {
                    new object[] { "CLIENT_ID", "=", Externals.ClientId },
                    new object[] { "CRED_ID", "=", anchor }
                };

                int[] rows = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", values, null, null));


                if (rows != null)
                {
                    for (int k = 0; k <= rows.GetUpperBound(0); k++)
                    {
                        // TIMESTAMP is written by StoreTraining and by the dependent-column
                        // update, and must come back as a boxed DateTime.
                        DateTime TimeEnd = (DateTime)Externals.WomDB.GetUserParameter("CustomSearch", rows[k], "TIMESTAMP");

                        if (ReloadMode == Context.ETrainingReloadMode.Today)
                            TimeEnd = TimeEnd.Date;

                        // For example, in SinceLastVerify with a verify time of 10:00, a training
                        // stamped 10:05 qualifies and one stamped 09:55 does not. Equal stamps
                        // qualify only in Today mode.
                        if ((ReloadMode == Context.ETrainingReloadMode.All) || ((ReloadMode == Context.ETrainingReloadMode.Today) && (TimeEnd == TimeStart)) || (TimeEnd > TimeStart))
                        {
                            String strField = (String)Externals.WomDB.GetUserParameterStr("CustomSearch", rows[k], "FIELD");
                            // MODE -1 marks a table column. The first qualifying row of a field
                            // decides its flag.
                            bool isTable = ((int)Externals.WomDB.GetUserParameterInt("CustomSearch", rows[k], "MODE") == -1) ? true : false;
                            if (FieldList.ContainsKey(strField) == false)
                                FieldList.Add(strField, isTable);
                        }
                    }
                }

                return FieldList;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }



        /// <summary>
        /// Checks if there are fields to reload
        /// </summary>
        /// <param name="SuperDoc">result superdoc, that is processed in verify user interface</param>
        /// <param name="result">RID of result structure</param>
        /// <remarks>see <seealso cref="DContextEngine.Training.ReloadTrainings(SuperDoc, RID)"/>
        /// </remarks>
        /// <returns>A string with the reloadable fields, seperated by semicolon</returns>
        public static string CheckIfReloadFieldsAvailableExt(SuperDoc SuperDoc, RID result, Context.ETrainingReloadMode ReloadMode)
        {

            try
            {
                string availableFields, result2 = "";

                Externals.CheckForValidLicense();

                if (!CheckActive()) return null;

                if (SuperDoc == null)
                    throw new ApplicationException("Context requires a valid superdoc parameter");

                // Only the document level is accepted.
                if (SuperDoc.Level != 1)
                    throw new ApplicationException("Function can only be performed on document level!");


                if (result == null)
                    throw new ApplicationException("Context requires a valid result parameter");

                Dictionary<string, bool> FieldList = BuildReloadFieldList(SuperDoc, result, ReloadMode);

                if (FieldList.Count != 0)
                {
                    availableFields = "";

                    // Field names are joined by ';' in dictionary order, for example "Total;Date".
                    foreach (string key in FieldList.Keys)
                    {
                        if (availableFields.Length > 0)
                        {
                            availableFields = availableFields + ";";
                        }

                        availableFields = availableFields + key;
                    }

                    result2 = availableFields;
                }

                // An empty string is returned when no field qualifies.
                FieldList.Clear();
                return result2;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Reloads the corresponding field with the last matching regexp
        /// </summary>
        /// <param name="DocSuperDoc"> Superdoc to search and analyze</param>
        /// <param name="Result">The result page to write</param>
        /// <param name="TrainingAnchor">The anchor of the page to check the regexp- record</param>
        /// <param name="ReloadMode">Reload mode (allsince batch since revision</param>
        /// <returns>The fields reloaded in a semicolon separated string</returns>
        public static string ReloadTrainings(SuperDoc DocSuperDoc, RID Result, string TrainingAnchor, Context.ETrainingReloadMode ReloadMode)
        {
            try
            {

                Externals.CheckForValidLicense();

                if (!CheckActive()) return null;

                if (DocSuperDoc == null)
                    throw new ApplicationException("Context requires a valid superdoc parameter");

                if (DocSuperDoc.Level != 1)
                    throw new ApplicationException("Function can only be performed on document level!");


                if (Result == null)
                    throw new ApplicationException("Context requires a valid result parameter");

                // The debug level is saved and restored after the reload on the normal return
                // path.
                int backupDebug = modDebug.gDebug;
                // Sets up the shared context for this result and document before any finder runs.
                ContextEnvironment.Init(Result, DocSuperDoc);

                string availableFields, result = "";

                Dictionary<string, bool> FieldList = BuildReloadFieldList(DocSuperDoc, Result, ReloadMode);

                if (FieldList.Count != 0)
                {

                    // Date expressions are rebuilt before the field reloads run the date finder.
                    RegBase.ReInitializeDateRE();

                    availableFields = "";

                    Finders.CFreeText FreeText = new Finders.CFreeText(Externals.FreeText.FromSD(DocSuperDoc, ContextGlobals.gClassifierPrefix));


                    foreach (string key in FieldList.Keys)
                    {
                        // The flag from BuildReloadFieldList selects the table or single-region
                        // reload. Every listed field name is reported, whether or not a value was
                        // found.
                        ReloadTrainedField(DocSuperDoc, FreeText, FieldList[key], key, Result);

                        if (availableFields.Length > 0)
                        {
                            availableFields = availableFields + ";";
                        }
                        availableFields = availableFields + key;
                    }
                    result = availableFields;



                    FieldList.Clear();
                }

                modDebug.gDebug = backupDebug;
                return result;
            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Reloads the corresponding field with the last matching regexp
        /// </summary>
        /// <param name="DocSuperDoc"> Superdoc to search and analyze</param>
        /// <param name="Result">The result page to write</param>
        /// <param name="TrainingAnchor">The anchor of the page to check the regexp- record</param>
        public static void ReloadTrainings(SuperDoc DocSuperDoc, RID Result, string TrainingAnchor)
        {
            // Overwrites the shared anchor field name before reloading, and the change stays in
            // place for later calls.
            _Anchor = TrainingAnchor;
            ReloadTrainings(DocSuperDoc, Result);
        }

        /// <summary>
        /// Finds the candidates of a trained single region on all pages of the document
        /// </summary>
        /// <param name="FreeText">Structured OCR text file</param>
        /// <returns>Number of candidates</returns>
        private static int FindTrainedSingleField(SuperDoc DocSuperDoc, RID Result, Finders.CFreeText FreeText, string FieldName, List<DContextEngine.Finders.IRecoItem> Candidates, out int UsedTrainingRecord)
        {
            // Sets the shared superdoc, which GetSuperDoc and later calls read afterwards.
            _DocSuperDoc = DocSuperDoc;
            if (_DocSuperDoc != null)
                if (_DocSuperDoc.ClassData != null)
                    if (Result == null)
                    {
                        // When no result is given, it is taken from the document object behind the
                        // superdoc.
                        Zendelor.DCore.Interop.Document doc = (Zendelor.DCore.Interop.Document)_DocSuperDoc.ClassData;
                        Result = doc.Result;
                    }
            string anchor = GetTrainingId(DocSuperDoc, Result);
            int[] trainings = GetTrainings(anchor, FieldName);
            UsedTrainingRecord = -1;
            if (trainings == null) return -1;

            int trainingsCount = trainings.Count();

            if (trainingsCount == 0) return -1;

            int index = 0;
            DateTime latestmodification = DateTime.MinValue;

            // Picks the row with the latest LastModified value. When two rows have the same value,
            // the earlier one is kept.
            for (int j = 0; j < trainingsCount; j++)
            {
                DateTime lasttimestamp = (DateTime)Externals.WomDB.GetUserParameter("CustomSearch", trainings[j], "LastModified");

                if (lasttimestamp <= latestmodification)
                    continue;

                latestmodification = lasttimestamp;
                index = trainings[j];
            }

            int mode = Externals.WomDB.GetUserParameterInt("CustomSearch", index, "MODE");

            // The most recent training decides the mode. A table-column training stops the
            // single-region reload with an exception.
            if (mode == -1)
                throw new InvalidOperationException("Training - The region " + FieldName + " was trained as a table column and cannot be reloaded as a single region!");

            double NormFactor = 0;

            // Mode 2 ranks with a lower limit of 0.6. Other modes accept every ranked training.
            if (gFingerprintTrainingMode == 2)
                NormFactor = 0.6;


            for (int j = 0; j < _DocSuperDoc.Children.Count; ++j)
            {
                try
                {
                    object DocFingerPrint = null;

                    SuperDoc page = _DocSuperDoc.Children[j];

                    // Pages removed during analysis and pages without a fingerprint are skipped.
                    if (page.State == EDocState.EDS_RemovedInAnalysis)
                        continue;

                    DocFingerPrint = page.get_UserProperty("FFingerprint");

                    if (DocFingerPrint == null)
                    {
                        modDebug.log_debug2("Training", "Warning: Sheet has no fingerprint!");
                        continue;
                    }

                    // Replaces trainings with the ranked list for this page, and that list is
                    // ranked again on the next page.
                    trainings = SortTrainings(trainings, DocFingerPrint, NormFactor);

                    for (int i = 0; i < trainings.Count(); i++)
                    {
                        // Trainings are tried best first until one yields candidates on this page.
                        // Candidates build up across pages in the caller's list.
                        int foundCandidates = FindFieldSpecialGeometric(FreeText, j, Candidates, _DocSuperDoc, null, FieldName, trainings[i]);
                        // The last training tried is recorded, even if it found nothing.
                        UsedTrainingRecord = trainings[i];

                        if (foundCandidates > 0)
                            break;
                    }
                }
                catch (Exception ex)
                {
                    String csStackTrace = ex.Message;
                    throw;
                }
            }

            // Returns the total candidate count.
            return Candidates.Count;
        }
        ///<summary>
        ///  Try to reload the trained field
        ///  </summary>
        /// <param name="FieldName">Name of the Field to</param>
        /// <param name="SuperDoc"> Superdoc to search and analyze</param>
        /// <param name="FreeText">Structured OCR text file</param>
        /// <param name="PageIndex">Index of the page</param>
        /// <param name="Result">Result of the region</param>
        internal static int FindTrainedTableField(string FieldName, SuperDoc SuperDoc, Finders.CFreeText FreeText, int PageIndex, RID Result)
        {
            string csFunctionName = "FindTrainedField";
            // The page superdoc is resolved through the shared state, not from the SuperDoc
            // parameter.
            var page = GetSuperDoc(PageIndex);

            string anchor = GetTrainingId(page, Result);
            int[] trainings = GetTrainings(anchor, FieldName);
            if (trainings == null) return -1;

            int trainingCount = trainings.Count();

            if (trainingCount == 0) return -1;

            int index = 0;

            // With several trainings, the one with the latest LastModified wins. Here index is a
            // position in the array, not a row id.
            if (trainingCount > 1)
            {
                DateTime latestmodification = DateTime.MinValue;

                for (int j = 0; j < trainingCount; j++)
                {
                    DateTime lasttimestamp = (DateTime)Externals.WomDB.GetUserParameter("CustomSearch", trainings[j], "LastModified");

                    if (lasttimestamp <= latestmodification)
                        continue;

                    latestmodification = lasttimestamp;
                    index = j;
                }
            }

            int mode = Externals.WomDB.GetUserParameterInt("CustomSearch", trainings[index], "MODE");
            List<DContextEngine.Finders.IRecoItem> candidates = new List<Finders.IRecoItem>();

            switch (mode)
            {
                // Table-column trainings are searched by geometry without fingerprint ranking.
                case -1:
                    return FindFieldSpecialGeometric(FreeText, PageIndex, candidates, SuperDoc, Result, FieldName, trainings[index]);


                case 1:
                // Single-region trainings need the page fingerprint and are ranked first. The
                // array position chosen by timestamp is then applied to the ranked list.
                case 2:


                    if (page == null)
                        return -1;



                    object DocFingerPrint = page.get_UserProperty("FFingerprint");

                    if (DocFingerPrint == null)
                    {
                        modDebug.log_debug2(csFunctionName, "Warning: Sheet has no fingerprint!");
                        return -1;
                    }

                    double NormFactor = 0;

                    if (gFingerprintTrainingMode == 2)
                        NormFactor = 0.6;

                    trainings = SortTrainings(trainings, DocFingerPrint, NormFactor);

                    int Result1 = FindFieldSpecialGeometric(FreeText, PageIndex, candidates, SuperDoc, Result, FieldName, trainings[index]);
                    // Only a result of exactly 1 counts as success.
                    if (Result1 == 1)
                        return 1;
                    else return 0;


            }

            // Any other mode returns -1.
            return -1;
        }

        /// <summary>
        /// Retrieves the word line
        /// </summary>
        /// <param name="WordIndex">Word to analyze</param>
        /// <param name="Reco">Recognition to consider</param>
        /// <param name="Dft">Recognition result pages</param>
        /// <returns>The number of the line</returns>
        private static int GetWordLine(int WordIndex, int Reco, Zendelor.DRecoResult.Interop.Pages Dft)
        {

            // Works on page 0 of the given pages object.
            int PageNo = 0;
            var WordBox = Dft.GetWordBox(PageNo, Reco, WordIndex);

            // Lines that overlap the word's vertical span are candidates, and a single line is
            // returned directly.
            var Lines = Dft.GetLinesInRange(PageNo, Reco, WordBox.GetTop(), WordBox.GetBottom());
            if (Lines == null)
                return (-1);

            if (Lines.Count() == 0)
                return (-1);

            if (Lines.Count() == 1)
                return ((int)Lines[0]);

            Rectangle WrdBounds = new Rectangle(WordBox.GetLeft(), WordBox.GetTop(), WordBox.GetWidth(), WordBox.GetHeight());

            // Take the line with the largest vertical overlap
            int wrdLineIndex = -1;
            long bestIntersect = 0;
            foreach (int line in Lines)
            {
                var lineBox = Dft.GetLineBox(PageNo, Reco, line);

                Rectangle BRect = new Rectangle(WrdBounds.Left, lineBox.GetTop(), WrdBounds.Width, lineBox.GetHeight());
                Rectangle IntRect = Rectangle.Intersect(BRect, WrdBounds);
                if (IntRect.Height > bestIntersect)
                {
                    bestIntersect = IntRect.Height;
                    wrdLineIndex = line;
                }
            }

            return wrdLineIndex;
        }

        private static Finders.RecoItems GetCandidatesFromFreeText(string TargetFieldName, int PageNum, Finders.CFreeText Ft, System.Drawing.Rectangle SearchBox)
        {


            // The free text is serialized and read back into a recognition-result pages object, so
            // its word queries can be used.
            byte[] FTToMemory = Ft.FreeText.WriteToBuffer();
            var CATPage = new Zendelor.DRecoResult.Interop.PagesClass();
            CATPage.ReadBinaryBuffer(ref FTToMemory);
            int Reco = 0;

            // The classifier for the field's prefix selects which recognition of the page is
            // searched. The last recognition with that name wins, and recognition 0 is used if
            // none matches.
            String PagePreFix = BRAROZO.X4D.Context.Internal.SearchField.GetClassifierPrefix(TargetFieldName);
            string classifier = Externals.GetClassifierFromPrefix(PagePreFix);


            for (int reco = 0; reco < CATPage.GetRecoCount(PageNum); reco++)
            {
                if (CATPage.GetRecoName(PageNum, reco) != classifier)
                    continue;

                Reco = reco;
            }
            var wordList = CATPage.GetWordsInBox(PageNum, Reco, SearchBox.Left, SearchBox.Top, SearchBox.Right, SearchBox.Bottom);

            int wordCount = 0;

            if (wordList != null)
                wordCount = wordList.Count();

            // If nothing is found there, each recognition is tried in order, and the first one
            // with words in the box is used.
            if (wordCount == 0)
            {
                for (Reco = 0; Reco < CATPage.GetRecoCount(PageNum); Reco++)
                {
                    wordList = CATPage.GetWordsInBox(PageNum, Reco, SearchBox.Left, SearchBox.Top, SearchBox.Right, SearchBox.Bottom);

                    if (wordList != null)
                        wordCount = wordList.Count();

                    if (wordCount == 0)
                        continue;

                    break;
                }
            }


            Finders.RecoItems queriedCandidates = new Finders.RecoItems(Ft);
            if (wordCount == 0)
                return queriedCandidates;

            // Words are grouped by line in the order returned, and each line becomes one candidate
            // with the union of its word boxes.
            int wordLine = GetWordLine((int)wordList[0], Reco, CATPage);

            string Value = "";
            // The minimum edges start high and the maximum edges at 0, so the first word sets the
            // box.
            int Left = 1000000, Top = 1000000, Right = 0, Bottom = 0;
            Rectangle rect = new Rectangle();

            Finders.IRecoItem TRecoItem = null;

            foreach (int word in wordList)
            {

                int CurrentLine = GetWordLine(word, Reco, CATPage);
                if (CurrentLine != wordLine)
                {// Add Line to candidatelist
                    if (Value.Length > 0)
                    {
                        rect = new System.Drawing.Rectangle(Left, Top, (Right - Left), (Bottom - Top));
                        TRecoItem = new Finders.RecoItemClass(Value, Value, Value, PageNum, 0, 0, true, true, rect);
                        queriedCandidates.Add(TRecoItem);
                    }

                    // Start new Word for new line
                    wordLine = CurrentLine;
                    Value = "";
                    Left = 1000000; Top = 1000000; Right = 0; Bottom = 0;
                }

                // Word texts are joined without a separator.
                Value = Value + CATPage.GetWordText(PageNum, Reco, word, 0);
                var lineBox = CATPage.GetWordBox(PageNum, Reco, word);
                Left = Math.Min(Left, lineBox.GetLeft());
                Top = Math.Min(Top, lineBox.GetTop());
                Right = Math.Max(Right, lineBox.GetRight());
                Bottom = Math.Max(Bottom, lineBox.GetBottom());
            }
            // add last line
            rect = new System.Drawing.Rectangle(Left, Top, (Right - Left), (Bottom - Top));
            // The final line is added after the loop, because the loop only flushes a line when
            // the line changes.
            TRecoItem = new Finders.RecoItemClass(Value, Value, Value, PageNum, 0, 0, true, true, rect);
            queriedCandidates.Add(TRecoItem);


            // Renumbers the candidates' lines for this page.
            queriedCandidates.AdjustLineNumbers(PageNum);
            return queriedCandidates;


        }
        /// <summary>
        /// Query for regexp match
        /// </summary>
        /// <param name="TargetFieldName">Field to train on</param>
        /// <param name="PageNum">Page number</param>
        /// <param name="SuperDoc">Superdoc to search</param>
        /// <param name="Ft">Structured OCR text file</param>
        /// <param name="SearchExp">Check expression</param>
        private static Finders.RecoItems GetCandidates(string TargetFieldName, int PageNum, SuperDoc SuperDoc, Finders.CFreeText Ft, string SearchExp)
        {
            Finders.RecoItems queriedCandidates = null;
            IRegionTemplate TRegion = Externals.CIDRegionTemplate(TargetFieldName);

            // Fields configured for search use the field finder, either by key/value or by SF2
            // finding.
            if (BRAROZO.X4D.Context.Internal.SearchField.IsSearched(TRegion))
            {
                SuperDoc PageSuperDoc = GetSuperDoc(PageNum);
                if (BRAROZO.X4D.Context.Internal.SearchField.IsSearchedByKeyValue(TRegion))
                {
                    queriedCandidates = Finders.FieldFinder.ExecuteValueSearchWithoutKey(TargetFieldName, SuperDoc);

                }
                else queriedCandidates = Finders.FieldFinder.FindSF2Field(SuperDoc, PageNum, TargetFieldName);

            }
            else
                switch (TRegion.RegionType)
                {
                    // Typed regions search the whole page with their type finder: amounts with
                    // currencies, quantities with units, and dates with month names.
                    case Zendelor.DCID.Interop.ERegionType.ERT_Amount:
                        queriedCandidates = new Finders.Amounts(Ft, PageNum, 0, RegBase.Currencies, Finders.Amounts.NumberKind.RealAmounts, false, true);
                        break;

                    case Zendelor.DCID.Interop.ERegionType.ERT_QUAN:
                        queriedCandidates = new Finders.Amounts(Ft, PageNum, 0, RegBase.QuantityUnits, Finders.Amounts.NumberKind.Other, false, true);
                        break;

                    case Zendelor.DCID.Interop.ERegionType.ERT_Date:
                        queriedCandidates = new Finders.Dates(Ft, PageNum, 0, null, RegBase.MonthMapping);
                        break;

                    case Zendelor.DCID.Interop.ERegionType.ERT_FreeText:
                        // A trained expression searches the free text with it. Case and fuzzy
                        // flags come from the region's configuration, or are both true when none
                        // exists.
                        if (SearchExp.Length > 0)
                        {
                            Finders.SingleRegionFinder FSR = new Finders.SingleRegionFinder(null, Ft, false);
                            bool Nocase, FuzzySearch;
                            if (Finders.SingleRegionFinder.GetRegExpConfig(TargetFieldName, out Nocase, out FuzzySearch) == null)
                            {
                                Nocase = true;
                                FuzzySearch = true;
                            }

                            queriedCandidates = FSR.FindRegionWithRegExp(TargetFieldName, SearchExp, Nocase, FuzzySearch, BRAROZO.X4D.Context.Internal.SearchField.GetClassifierPrefix(TargetFieldName));
                        }
                        else
                        {
                            Finders.SingleRegionFinder FSR = new Finders.SingleRegionFinder(null, Ft, false);
                            // Without an expression, the region's own configured finder runs.
                            queriedCandidates = FSR.FindRegion(TargetFieldName);
                        }
                        break;
                }

            // Region types without a case return null, which the callers treat as no finder
            // result.
            return queriedCandidates;
        }

        /// <summary>
        /// Query for regexp match and extract candidates by geometric information
        /// </summary>
        /// <param name="TargetFieldName">Field to train on</param>
        /// <param name="Candidates">List with candidates</param>
        /// <param name="TrainedBox">The bounding box that was trained</param>
        /// <param name="SearchBox">The search box where a match is looked for</param>
        /// <param name="SearchExp">Check expression</param>
        /// <param name="NoCase">Case insensitive</param>
        /// <returns>The number of candidates found</returns>
        private static int FindSingleRegionByGeometry(string TargetFieldName, List<Finders.IRecoItem> Candidates, SuperDoc SuperDoc, Finders.CFreeText Ft, int PageNum, Rectangle TrainedBox, Rectangle SearchBox, int FrameWidth, string SearchExp, bool NoCase)
        {
            // A missing region, an empty trained box or any -1 edge ends the search with the
            // logged value.
            if (!Externals.CIDRegionExists(TargetFieldName))
                return modDebug.log_debug("Target field " + TargetFieldName + " does not exist.", 0);
            if (TrainedBox.IsEmpty)
                return modDebug.log_debug("Trained bounding box is empty!", 0);
            if (TrainedBox.Top == -1 || TrainedBox.Bottom == -1 || TrainedBox.Left == -1 || TrainedBox.Right == -1)
                return modDebug.log_debug("The trained bounding box of geometric search is invalid!", 0);

            #region Initialize bounding box for search if it is invalid

            // A window with any -1 edge is replaced by the trained box grown by FrameWidth on
            // every side.
            if (SearchBox.Top == -1 || SearchBox.Bottom == -1 || SearchBox.Left == -1 || SearchBox.Right == -1)
            {
                modDebug.log_debug("No search bounding box for geometric search is invalid, using default of 3 times line height");
                var NextTop = TrainedBox.Top - FrameWidth;
                var NextBottom = TrainedBox.Bottom + FrameWidth;

                var bb_left = TrainedBox.Left - FrameWidth;
                var bb_right = TrainedBox.Right + FrameWidth;

                SearchBox = new Rectangle(bb_left, NextTop, bb_right - bb_left, NextBottom - NextTop);
            }
            #endregion

            modDebug.log_debug("Start geometric search, mode=1, trained box=(" + TrainedBox.Left + "," + TrainedBox.Top + "," + TrainedBox.Right + "," + TrainedBox.Bottom + "), search bbox=(" + SearchBox.Left + "," + SearchBox.Top + "," + SearchBox.Right + "," + SearchBox.Bottom + "), regexp='" + SearchExp + "', NoCase=" + NoCase.ToString());

            // Read all texts for this bounding box
            var QueriedCandidates = GetCandidates(TargetFieldName, PageNum, SuperDoc, Ft, SearchExp);

            // When no finder applies, text is read directly from the page words: first in a box
            // derived from the window, then in the window itself.
            if (QueriedCandidates == null)
            {
                // HTol is the window height minus 200. The derived box removes 100 on each side
                // and then grows by HTol. For example, a height of 300 gives HTol 100 and a box
                // equal to the window, while 250 gives HTol 50 and a box 50 smaller on each side.
                int HTol = SearchBox.Height - 200;

                Rectangle HSearchBox = new Rectangle(SearchBox.Left + 100 - HTol, SearchBox.Top + 100 - HTol, SearchBox.Width - 200 + 2 * HTol, SearchBox.Height - 200 + 2 * HTol);
                QueriedCandidates = GetCandidatesFromFreeText(TargetFieldName, PageNum, Ft, HSearchBox);

                if (QueriedCandidates.Count == 0)
                    QueriedCandidates = GetCandidatesFromFreeText(TargetFieldName, PageNum, Ft, SearchBox);

                if (!string.IsNullOrEmpty(SearchExp))
                    if (SearchExp != "[]")
                    {
                        foreach (Finders.IRecoItemWithExtras ResultCandidate in QueriedCandidates)
                        {
                            // Quality comes from the expression distance: 1 for an exact match, 0
                            // when the distance is more than half the length, and len/(len+dist)
                            // otherwise. For example, a 10-character value at distance 2 scores
                            // 10/12, about 0.83.
                            double len = ResultCandidate.Value.Length;
                            double DistFactor = RegBase.GetMatchDistByRE(SearchExp, true, ResultCandidate.Value);
                            double MQuality = 1;
                            if (DistFactor > 0)
                            {
                                if (len == 0)
                                    MQuality = 0;
                                else if (DistFactor * 2 > len)
                                    MQuality = 0;
                                else MQuality = len / (len + DistFactor);
                            }
                            ResultCandidate.MatchQuality = MQuality;
                        }
                    }

            }
            if (QueriedCandidates.Count == 0)
                return 0;

            // Validate all candidates
            Finders.RecoItems tmp3 = new Finders.RecoItems(Ft);
            foreach (Finders.IRecoItemWithExtras ResultCandidate in QueriedCandidates)
            {
                // Page-level superdocs get the page number assigned. Document-level superdocs drop
                // candidates from other pages.
                if (SuperDoc.Level == 0)
                    ResultCandidate.SetPageNo(PageNum);
                if (SuperDoc.Level == 1)
                    if (ResultCandidate.Page != PageNum)
                        continue;

                // A candidate is kept only when its box lies fully inside the window and its
                // quality is above 0.
                if (SearchBox.Contains(ResultCandidate.BoundingBox))
                    if (ResultCandidate.MatchQuality > 0)
                        tmp3.Add(ResultCandidate);
            }

            QueriedCandidates = tmp3;

            // Add the candidates passed by the caller
            QueriedCandidates.AddRange(Candidates);


            // Prefer candidates overlapping the trained box
            if (QueriedCandidates.Count > 1)
            {
                // Candidates inside the trained box, or containing it, are always kept and stop
                // the area comparison by pushing maxIntersect to its maximum. Otherwise only
                // candidates with the largest overlap area remain.
                Finders.RecoItems tmp = new Finders.RecoItems(Ft);
                Finders.IRecoItem primus = null;
                long maxIntersect = 0;
                foreach (Finders.IRecoItem ResultCandidate in QueriedCandidates)
                {
                    if (TrainedBox.Contains(ResultCandidate.BoundingBox))
                    {
                        tmp.Add(ResultCandidate);
                        maxIntersect = long.MaxValue;
                        continue;
                    }
                    if (ResultCandidate.BoundingBox.Contains(TrainedBox))
                    {
                        tmp.Add(ResultCandidate);
                        maxIntersect = long.MaxValue;
                        continue;
                    }


                    Rectangle bbr_inter = Rectangle.Intersect(TrainedBox, ResultCandidate.BoundingBox);
                    if (bbr_inter.IsEmpty)
                        continue;
                    long thisIntersect = bbr_inter.Width * bbr_inter.Height;
                    if (thisIntersect < maxIntersect)
                        continue;
                    // A larger overlap clears the kept set, while equal overlaps are kept side by
                    // side.
                    if (thisIntersect > maxIntersect)
                        tmp.Clear();
                    tmp.Add(ResultCandidate);
                    maxIntersect = thisIntersect;
                    primus = ResultCandidate;
                }
                if (tmp.Count == 0)
                    if (primus != null)
                        tmp.Add(primus);

                // With several candidates and none touching the trained box, the list ends up
                // empty.
                QueriedCandidates = tmp;
            }

            // The caller's list is replaced by the filtered set, which includes its earlier items
            // only if they passed the overlap step.
            Candidates.Clear();
            Candidates.AddRange(QueriedCandidates);

            return QueriedCandidates.Count;
        }

        /// <summary>
        /// Caluclates the avarage height of the lines on the page
        /// </summary>
        /// <returns>The average line height</returns>
        private static int AverageLineHeight(Finders.CFreeText Ft, int PageNum)
        {
            // Mean line box height on the page, rounded to an int. It is 0 for a page whose lines
            // add up to zero height.
            double Height = 0;
            int LineCount = Ft.Pages[PageNum].Lines.Count;

            for (int _Line = 0; _Line < LineCount; _Line++)
            {
                var Line = Ft.Pages[PageNum].Lines[_Line];
                Height = Height + Line.BoundingBox.Height;
            }
            if (Height == 0)
                return 0;

            Height = Height / LineCount;
            return Convert.ToInt32(Height);
        }

        /// <summary>
        /// Query geometricly by window offsets and given boundingboxes (window, targetfield, relative)
        /// </summary>
        /// <param name="TargetField">Field to train on</param>
        /// <param name="RelativeField">The reference field to get coordinates from</param>
        /// <param name="Candidates">List with candidates</param>
        private static int FindTableRegionByGeometry(IField TargetField, IField RelativeField, Alignments Alignment, Rectangle TrainedBox, Rectangle SearchBox, string CheckExp, int NextTop, int FrameWidth, List<Finders.IRecoItem> Candidates, Finders.CFreeText Ft)
        {
            // constrain ...
            int left = 0, top = 0, right = 0, bottom = 0;

            // Without a relative field, the window is the trained box's column over the full page
            // height.
            if (RelativeField == null)
            {
                left = TrainedBox.Left;
                right = TrainedBox.Right;
                top = 0;
                bottom = 10000000;
            }
            else
            {
                Rectangle RelativeBox = new Rectangle();

                if (RelativeField != null)
                    RelativeBox = ConvertTo.Rectangle(RelativeField.BoundingBox);

                // Stored offsets are added to the relative box: top and bottom to its edges, left
                // and right to the alignment's reference x. For example, a relative right edge at
                // 1500 with offsets -200 and 50 gives a window from 1300 to 1550.
                top = RelativeBox.Top + SearchBox.Top;
                bottom = RelativeBox.Bottom + SearchBox.Bottom;

                int ref_x = 0;
                switch (Alignment)
                {
                    case Alignments.Left:
                        ref_x = RelativeBox.Left;
                        break;
                    case Alignments.Centered:
                        ref_x = RelativeBox.Left + (RelativeBox.Width / 2);
                        break;
                    case Alignments.Undefined:
                    case Alignments.Right:
                        ref_x = RelativeBox.Right;
                        break;
                }

                left = ref_x + SearchBox.Left;
                right = ref_x + SearchBox.Right;
            }

            Rectangle SearchRect = new Rectangle(left, top, right - left, bottom - top);

            Finders.IRecoItem BestCandidate = null;
            int TargetSheet = TargetField.SheetIndex;

            // The first finder candidate on the relative field's page that intersects the window
            // is written into the cell.
            foreach (Finders.IRecoItem candidate in Candidates)
            {
                if (RelativeField == null)
                    continue;

                if (candidate.Page != RelativeField.SheetIndex)
                    continue;

                var TmpRect = Rectangle.Intersect(SearchRect, candidate.BoundingBox);
                if (TmpRect.IsEmpty)
                    continue;

                BestCandidate = candidate;
                TargetField.Value.Text = BestCandidate.Value;
                TargetField.BoundingBox.SetCoordinates(BestCandidate.BoundingBox.Left, BestCandidate.BoundingBox.Top, BestCandidate.BoundingBox.Right, BestCandidate.BoundingBox.Bottom);
                if (RelativeField == null)
                    TargetField.SheetIndex = TargetSheet;
                else
                    TargetField.SheetIndex = RelativeField.SheetIndex;
                return 1;
            }

            // If no candidate matched, the cell is cleared and filled from the page text inside
            // the window.
            TargetField.Clear();
            // Only search on the relative field region

            int SheetIndex = RelativeField.SheetIndex;
            if (SheetIndex < 0)
                return 0;

            if (Ft.Pages.Count <= SheetIndex)
                return 0;

            var Pg = Ft.Pages[SheetIndex];
            string txtOnly = "";

            // The window is cut at the top of the next row so text from that row is not taken.
            if (SearchRect.Bottom > NextTop)
                SearchRect = new Rectangle(SearchRect.Left, SearchRect.Top, SearchRect.Width, NextTop - SearchRect.Top);

            Rectangle txtRect = new Rectangle();
            // Segments inside the window are joined with spaces and their boxes combined into one.
            foreach (var partText in Pg.GetSegments(SearchRect))
            {
                txtOnly = txtOnly + partText.Value + " ";
                if (txtRect.IsEmpty)
                    txtRect = (Rectangle)partText.BoundingBox;
                txtRect = Rectangle.Union(txtRect, (Rectangle)partText.BoundingBox);
            }
            txtOnly = txtOnly.Trim();
            // When an expression exists, text more than half its length away from it leaves the
            // cell cleared and returns 0.
            if (CheckExp.Length > 0)
                if (txtOnly.Length > 0)
                {
                    double DistFactor = RegBase.GetMatchDistByRE(CheckExp, true, txtOnly);
                    if (DistFactor * 2 > txtOnly.Length)
                        return 0;
                }

            // Otherwise the text, even when empty, is written with the combined box.
            TargetField.Value.Text = txtOnly;
            TargetField.BoundingBox.SetCoordinates(txtRect.Left, txtRect.Top, txtRect.Right, txtRect.Bottom);
            TargetField.SheetIndex = SheetIndex;


            return 1;
        }

        /// <summary>
        /// Query geometricly by window offsets and given boundingboxes (window, targetfield, relative)
        /// </summary>
        /// <param name="TargetFieldName">Field to train on </param>
        /// <param name="RelativeFieldName">Relative field with alignment suffix</param>
        /// <param name="Ft">Datastructure of Document</param>
        /// <param name="PageIndex">Index of page from 0 to X</param>
        private static int FindTableRegionByGeometry(string TargetFieldName, string RelativeFieldName, SuperDoc SuperDoc, RID Result, Finders.CFreeText Ft, int PageIndex, Rectangle TrainedBox, Rectangle SearchBox, int FrameWidth, string SearchExp, bool NoCase)
        {
            //  Get row that contains the relative field
            ITable TargetTable = null;

            // Without a relative field name nothing is searched.
            if (string.IsNullOrEmpty(RelativeFieldName))
                return 0;

            // The last table that contains the target column is used.
            foreach (IRegion region in Result.Regions)
            {
                if (region.RegionType != Zendelor.DRID.Interop.ERegionType.ERT_Table)
                    continue;

                ITable table = (ITable)region;

                if (!table.Columns.get_ItemExists(TargetFieldName))
                    continue;

                TargetTable = table;
            }

            if (TargetTable == null)
                throw new ApplicationException("No Table with column " + TargetFieldName + " exists in RID, cannot reload training!");

            // Read all texts for this bounding box
            List<Finders.IRecoItem> QueriedCandidates = GetCandidates(TargetFieldName, PageIndex, SuperDoc, Ft, SearchExp);

            // A null finder result becomes an empty list, so the per-row search falls back to page
            // text.
            if (QueriedCandidates == null)
                QueriedCandidates = new List<Finders.IRecoItem>();

            // Constrain queried candidates according to trained box
            int TargetRowIndex = 0;

            // REL_FIELD holds the column name with an optional alignment suffix. No suffix, or a
            // letter other than L or C, means right. For example, "Qty|C" gives column Qty,
            // centred.
            Alignments Alignment = Alignments.Right;
            if (!string.IsNullOrEmpty(RelativeFieldName))
            {
                var colName = RelativeFieldName.Split('|');
                if (colName.Count() == 1)
                    Alignment = Alignments.Right;
                else
                {
                    switch (colName[1])
                    {
                        case "L":
                            Alignment = Alignments.Left;
                            break;

                        case "C":
                            Alignment = Alignments.Centered;
                            break;
                    }
                }
                RelativeFieldName = colName[0];
            }


            for (int rowIdx = 0; rowIdx < TargetTable.Rows.Count; rowIdx++)
            {
                IField relField = null;
                if (!string.IsNullOrEmpty(RelativeFieldName))
                    relField = (IField)TargetTable.Rows[rowIdx].Regions[RelativeFieldName];

                // Only rows whose relative cell is on the searched page are processed.
                if (relField.SheetIndex != PageIndex)
                    continue;

                IField targetField = (IField)TargetTable.Rows[rowIdx].Regions[TargetFieldName];

                // With the reload flag set, the target cell is cleared before the search.
                if (_ClearTrainedFieldsOnReload)
                    targetField.Clear();

                // The lower limit is the page height, or the next row's top when that row is on
                // the same sheet.
                int NextTop = int.MaxValue;
                if (Ft.Pages.Count == 1)
                    NextTop = Ft.Pages[0].Height;
                else
                    NextTop = Ft.Pages[PageIndex].Height;
                if (rowIdx < TargetTable.Rows.Count - 1)
                {
                    var NextRow = TargetTable.Rows[rowIdx + 1];
                    if (NextRow.SheetIndex == relField.SheetIndex)
                        NextTop = NextRow.BoundingBox.Top;
                }

                int foundCount = FindTableRegionByGeometry(targetField, relField, Alignment, TrainedBox, SearchBox, SearchExp, NextTop, FrameWidth, QueriedCandidates, Ft);

                // Counts the rows filled on this page.
                TargetRowIndex += foundCount;
                continue;
            }
            return (TargetRowIndex);
        }

        /// <summary>
        /// Query geometricly by the stored training boxes
        /// </summary>
        /// <param name="Ft">Datastructure of Document</param>
        /// <param name="PageIndex">Pagenumber</param>
        /// <param name="Candidates">Candidates List</param>
        /// <param name="SuperDoc">Superdoc to search</param>
        /// <param name="Result">Result of the document</param>
        /// <param name="TargetFieldName">Field to search</param>
        /// <param name="TrainedID">Row id of the training in CustomSearch</param>
        /// <returns>Number of candidates</returns>
        private static int FindFieldSpecialGeometric(Finders.CFreeText Ft, int PageIndex, List<Finders.IRecoItem> Candidates, SuperDoc SuperDoc, RID Result, string TargetFieldName, int TrainedID)
        {
            try
            {

                // A first page without lines ends the search.
                if (Ft.Pages[0].Lines.Count == 0)
                    return 0;

                string anchor = Externals.WomDB.GetUserParameterStr("CustomSearch", TrainedID, "CRED_ID");


                // MODE is parsed from its string form. Only 1 (single region) and -1 (table
                // column) are valid.
                int mode = Convert.ToInt32(Externals.WomDB.GetUserParameterStr("CustomSearch", TrainedID, "MODE"));

                if ((mode != 1) && (mode != -1))
                {
                    modDebug.log_debug("AxFindFieldSpecialGeometric", "Invalid geometric search entry " + TargetFieldName + " for documents of " + anchor + " in UserTable CustomSearch!");
                    return 0;
                }

                // The first page's resolution scales every stored value back from 300 dpi. For
                // example, a stored 900 on a 200 dpi page becomes 600 pixels.
                PointF resolution = new PointF((float)Ft.Pages[0].ResolutionX, (float)Ft.Pages[0].ResolutionY);


                int tleft = (Convert.ToInt32(((int)GetIntTrainingParameter(TrainedID, "T_LEFT") / 300d) * resolution.X));
                int ttop = (Convert.ToInt32(((int)GetIntTrainingParameter(TrainedID, "T_TOP") / 300d) * resolution.Y));
                int tright = (Convert.ToInt32(((int)GetIntTrainingParameter(TrainedID, "T_RIGHT") / 300d) * resolution.X));
                int tbottom = (Convert.ToInt32(((int)GetIntTrainingParameter(TrainedID, "T_BOTTOM") / 300d) * resolution.Y));
                Rectangle TrainedBox = new Rectangle(tleft, ttop, tright - tleft, tbottom - ttop);

                // Search edges are scaled the same way. For table trainings they are offsets, not
                // absolute coordinates.
                int stop = Convert.ToInt32(GetIntTrainingParameter(TrainedID, "S_TOP") / 300d * resolution.Y);
                int sbottom = Convert.ToInt32(GetIntTrainingParameter(TrainedID, "S_BOTTOM") / 300d * resolution.Y);
                int sleft = Convert.ToInt32(GetIntTrainingParameter(TrainedID, "S_LEFT") / 300d * resolution.X);
                int sright = Convert.ToInt32(GetIntTrainingParameter(TrainedID, "S_RIGHT") / 300d * resolution.X);

                Rectangle SearchBox = new Rectangle((int)sleft, stop, (int)sright - (int)sleft, (int)sbottom - (int)stop);

                string SearchExp = Externals.WomDB.GetUserParameterStr("CustomSearch", TrainedID, "REGEXP");
                // NOCASE counts as true only for the text "1".
                bool NoCase = Externals.WomDB.GetUserParameterStr("CustomSearch", TrainedID, "NOCASE") == "1";
                string RelativeField = Externals.WomDB.GetUserParameterStr("CustomSearch", TrainedID, "REL_FIELD");

                var xSearchExp = SearchExp.Length > 0;

                // Remove a leading empty alternative from the stored expression
                if (SearchExp.StartsWith("[]|"))
                    SearchExp = SearchExp.Substring(3);

                // The fallback frame is three average line heights of the first page. For example,
                // 30-pixel lines give 90 pixels.
                int AvgLineHeight = AverageLineHeight(Ft, 0);
                int FrameWidth = 3 * AvgLineHeight;

                if (mode == 1)
                    return FindSingleRegionByGeometry(TargetFieldName, Candidates, SuperDoc, Ft, PageIndex, TrainedBox, SearchBox, FrameWidth, SearchExp, NoCase);

                if (mode == -1)
                    return FindTableRegionByGeometry(TargetFieldName, RelativeField, SuperDoc, Result, Ft, PageIndex, TrainedBox, SearchBox, FrameWidth, SearchExp, NoCase);

                throw new ApplicationException("Invalid geometric search entry " + TargetFieldName + " for documents of  " + anchor);

            }
            catch (Exception ex)
            {
                String csStackTrace = ex.StackTrace;
                throw;
            }
        }

        #endregion

        #endregion

        #region Class attributes

        /// <summary>
        /// Defaults to true, so reloaded fields are cleared before being filled.
        /// </summary>
        static bool _ClearTrainedFieldsOnReload = true;

        /// <summary>
        /// Is training supported by the current DB server
        /// </summary>
        static bool gTrainingUserTableActive = false;

        /// <summary>
        /// Is fingerprint training and matching supported by the current DB server
        /// </summary>
        static bool gTrainingFingerprintActive = false;

        /// <summary>
        /// Id of the anchor field
        /// </summary>
        static String _Anchor = "";

        /// <summary>
        /// Stores the editing sheet superdoc
        /// </summary>
        static SuperDoc _DocSuperDoc = null;

        /// <summary>
        /// Should leading zeros be ignored when comparing anchors
        /// </summary>
        static bool _AnchorAcceptsLeadingZeros = false;


        /// <summary>
        /// Function delegation for late binding of training id function
        /// </summary>
        internal static CExtLateFunc gTrainingIDFunc;

        #endregion

        /// <summary>
        /// Property to store fingerprint training mode
        /// /// 0: Always create training / 1: Create training based on fingerprint matching / 2: No fingerprint matching
        /// </summary>
        static int gFingerprintTrainingMode = 0;

        /// <summary>
        /// Fingerprint matching interface
        /// </summary>
        static FingerprintMatch gFingerprint;
    }
}
