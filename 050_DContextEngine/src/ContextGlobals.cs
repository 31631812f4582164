/*
 * Process-wide configuration and helpers for the context engine: tolerances, default country and
 * currency, database and search-field mappings, and the scan date are held in static fields that
 * callers set before extraction. CreateArtificialResultForPage builds a document-level RID from a
 * page result by copying fields and the position table into it, and CopyFieldsToPageResult writes
 * filled fields and that table back, so the two are used around document-level processing. Further
 * helpers resolve the classifier for a document definition from its ConText custom node, look up a
 * creditor's country through CatDB4Context, and compute Levenshtein distance. The catch blocks
 * only read the stack trace and rethrow with `throw;`, keeping the original stack.
 */
using System;
using System.Web;
using System.Resources;
using System.Collections.Generic;

using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DFingerprint.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;

using DContextEngine.Finders;

using ERegionType = Zendelor.DRID.Interop.ERegionType;
using ITable = Zendelor.DRID.Interop.ITable;
using IRegion = Zendelor.DRID.Interop.IRegion;

namespace DContextEngine
{
    static partial class ContextGlobals
    {
        #region Internal Variables
        // constants relevant for some functions
        public const string csDummySearchFieldRegExp = "### DummyRegExp ###";
        public const string csDummyTableFieldHeader = "ZZZZZ";

        // global variables to be set by member functions
        public static int gTextEnhanceMode = 1;
        public static double gArithmeticTolerance;
        public static string gDefaultCountryCode;
        public static string gDefaultCurrency;
        public static CDatabaseMapping gDatabaseMapping;

        public static int gPosPriceOutputMode;
        internal static CDictionary<string, CSearchField> gcSearchFields;
        internal static CDictionary<string, CSearchField> gcTableSearchFields;
        internal static CDictionary<string, CAddressMatching> gAddressMatching;
        public static bool gSuperTableInResult;
        public static string gUserPropScanDate;
        public static DateTime g_ScanDate;
        public static bool UseDefaultTablearitmetics = true;

        public static bool gEnablePUTen;
        public static string gPreProcPageWOMId;

        public static string gClassifierPrefix;
        internal static CDictionary<string, string> gCreditorFilterColumns;

        public static int gPosQuantityUnitSearchDirection;

        #endregion Internal Variables

        #region Internal Functions
        /// <summary>
        /// Copies value and content via AssignFields (target first), then the sheet reference and
        /// Tag, which Assign is not relied on to carry; both named regions must exist and be
        /// fields, or the cast fails.
        /// </summary>
        public static void CopyField(RID ResultIn, string FNameIn, RID ResultOut, string FNameOut) {
            try {
                IField RIn; IField ROut;

                RIn = (IField)ResultIn.Regions.get_Item(FNameIn);
                ROut = (IField)ResultOut.Regions.get_Item(FNameOut);

                AssignFields(ROut, RIn);
                ROut.SetSheetRef(RIn.SheetIndex, (ESheetSide)RIn.SheetSide);
                ROut.Tag = RIn.Tag;
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        public static void CopyField(IRow ResultIn, string FNameIn, IRow ResultOut, string FNameOut) {
            try {
                IField RIn; IField ROut;

                RIn = (IField)ResultIn.Regions.get_Item(FNameIn);
                ROut = (IField)ResultOut.Regions.get_Item(FNameOut);

                AssignFields(ROut, RIn);
                ROut.SetSheetRef(RIn.SheetIndex, (ESheetSide)RIn.SheetSide);
                ROut.Tag = RIn.Tag;
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Same as the row overload of CopyField but leaves Tag untouched; the name parameters are
        /// passed by ref without being changed.
        /// </summary>
        public static void CopyTableField(IRow RowIn, ref string FNameIn, IRow RowOut, ref string FNameOut) {
            try {
                IField RIn;
                IField ROut;

                RIn = (IField)RowIn.Regions.get_Item(FNameIn);
                ROut = (IField)RowOut.Regions.get_Item(FNameOut);

                AssignFields(ROut, RIn);
                ROut.SetSheetRef(RIn.SheetIndex, (ESheetSide)RIn.SheetSide);
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Sets g_ScanDate from the root SuperDoc, trying three sources in order and falling back
        /// to today's date. It reads gUserPropScanDate.Length without a null check, so that field
        /// must be set before the call.
        /// </summary>
        public static void InitializeScanDate(SuperDoc superdoc) {
            g_ScanDate = DateTime.Now.Date;

            if (superdoc == null)
                return;

            // Walks up to the top-level SuperDoc, because the scan-date properties are read only
            // from the root.
            SuperDoc sd = superdoc;
            while (sd.Parent != null) {
                sd = sd.Parent;
            }

            modDebug.log_debug3("InitializeScanDate", "Try to get ScanDate from UserProperty '" + gUserPropScanDate + "'");

            // If the configured property is read without an exception, the method returns here
            // even when CheckRegionBuiltins rejects the date, so today's date is kept and the
            // later sources are not tried. Only an exception falls through to them.
            if (gUserPropScanDate.Length > 0) {
                try {
                    string date;

                    date = sd.get_UserProperty(gUserPropScanDate).ToString();
                    date = Externals.FormatField(Zendelor.DCID.Interop.ERegionType.eDate, date, EFormatFieldFlag.efffNoFlag, null);
                    if (Externals.CheckRegionBuiltins(Zendelor.DCID.Interop.ERegionType.eDate, date) < 0)
                        g_ScanDate = Convert.ToDateTime(Externals.VariantFromDate(date)).Date;
                    return;
                } catch (Exception exc) {
                    modDebug.log_debug3("InitializeScanDate", "Try to get ScanDate from UserProperty failed with exception:" + exc.Message);
                }
            }

            try {
                int vSize;
                byte[] cb;
                DGraph g;
                DNode n;


                // Second source: a binary user property is loaded into a DGraph and its "ScanDate"
                // node is parsed with invariant culture; any failure here is silently ignored.
                vSize = sd.get_UserPropertySize("UnregisteredProperties");
                if (vSize > 0) {
                    cb = (byte[])sd.get_UserProperty("UnregisteredProperties");
                    g = new DGraph();
                    g.LoadFromBuffer(ref cb);
                    n = g.GetDescendant("ScanDate");
                    if (n != null) {
                        g_ScanDate = (System.DateTime)System.Convert.ToDateTime(n.Value, System.Globalization.CultureInfo.InvariantCulture);
                        return;
                    }
                }
            } catch { }

            // Last source: "BirthDate" is cast directly to DateTime, and unlike the earlier
            // sources, any failure is turned into an ApplicationException.
            try {
                if (sd.get_UserProperty("BirthDate") != null)
                    g_ScanDate = ((DateTime)sd.get_UserProperty("BirthDate")).Date;
            } catch {
                throw new ApplicationException("Batch property BirthDate can't be read");
            }
        }

        /// <summary>
        /// Returns the LevenshteinValue of both strings
        /// </summary>
        ///-----------------
        ///
        /// This FUNCTION returns the Levenshteinvalue of 2 word.
        /// a ＝　kelvin，　b ＝　kelvine　・・・=>　Function return 1;
        /// 
        /// 
        /// </summary>
        /// <param name="word1"></param>
        /// <param name="word2"></param>
        /// <param name="bNoCase"></param>
        /// <returns></returns>
        internal static int LevenshteinValue(string word1, string word2, bool bNoCase) {
            // Case-insensitive mode uppercases both words before comparing, so "Kelvin" and
            // "KELVIN" give 0.
            if (bNoCase) {
                return LevenshteinValue(word1.ToUpper(), word2.ToUpper());
            } else {
                return LevenshteinValue(word1, word2);
            }
        }

        /// <summary>
        /// Edit distance (insertions, deletions, substitutions at cost 1) using a single row of
        /// length word2.Length rather than a full matrix. Null inputs count as empty, and an empty
        /// word gives the other word's length.
        /// </summary>
        internal static int LevenshteinValue(string word1, string word2) {
            try {
                if (word1 == null)
                    word1 = "";
                if (word2 == null)
                    word2 = "";

                if (word1.Length == 0)
                    return word2.Length;
                if (word2.Length == 0)
                    return word1.Length;

                // row[j] holds the distance between the first i-1 characters of word1 and the
                // first j+1 characters of word2; it starts as 1..m for the empty prefix of word1.
                List<int> row = new List<int>(word2.Length);
                for (int i = 1; i <= word2.Length; i++)
                    row.Add(i);

                int value = 0, diaValue = 0;

                for (int i = 1; i <= word1.Length; i++) {
                    for (int j = 0; j < word2.Length; j++) {
                        // val1 comes from the cell to the left (value, or i for column 0), val2
                        // from the cell above (row[j]), and val3 from the diagonal plus 1 when the
                        // characters differ.
                        int val1 = (j == 0 ? i : value) + 1;
                        int val2 = row[j] + 1;
                        int val3 = (j == 0 ? i - 1 : row[j - 1]) + (word1[i - 1] == word2[j] ? 0 : 1);
                        diaValue = value;
                        value = Math.Min(Math.Min(val1, val2), val3);
                        // Writing row[j-1] is delayed by one step because val3 for column j still
                        // needs the old row[j-1]; the last column is written right away since no
                        // later step reads it.
                        if (j > 0)
                            row[j - 1] = diaValue;
                        if (j == word2.Length - 1)
                            row[j] = value;
                    }
                }
                // After the loops, value is the bottom-right cell. Tracing "ab" against "b":
                // row=[1]; i=1 gives min(2,2,1)=1 and stores row[0]=1; i=2 gives min(3,2,1+0)=1,
                // so the result is 1.
                return value;
            } catch (Exception e) {
                string t = e.StackTrace; throw;
            }
        }

        /// <summary>
        /// Emulates the function of the DCore function of same name. Attention:
        /// The optional parameter flType is currently not neccessary and so is omitted.
        /// </summary>
        /// <param name="f1"></param>
        /// <param name="f2"></param>
        public static void AssignFields(IField f1, IField f2) {
            // The target is the first argument: f1 receives the content of f2.
            try {
                f1.Assign(f2);
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Emulates the function of the DCore function of same name. Attention:
        /// The optional parameter flType is currently not neccessary and so is omitted.
        /// </summary>
        /// <param name="f1"></param>
        /// <param name="f2"></param>
        public static void AssignFieldsEx(IField f1, IField f2) {
            try {
                // Same argument order as AssignFields, but uses AssignEx.
                f1.AssignEx(f2);
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        public static void AssignValues(IValue v1, IValue v2) {
            try {
                // v1 receives v2.
                v1.Assign(v2);
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        public static void LayoutAssign(ITable t1, ITable t2) {
            try {
                // t1 takes the layout of t2; rows are not copied here.
                t1.AssignLayout(t2);
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Builds a fresh document result for the document definition that contains this page and
        /// fills it from the page result. It returns null, after logging, when no definition
        /// contains a page of that name.
        /// </summary>
        public static RID CreateArtificialResultForPage(RID PageResult) {
            RID ret;
            Zendelor.DCID.Interop.IDocument doc;
            RID Result = null;

            try {
                ret = null;
                doc = null;

                // Emulate a mini result of the current document page
                foreach (Zendelor.DCID.Interop.IDocument temp_doc in Externals.CIDDocuments) {
                    // Unlike GetDocDefNameForPageSuperDoc, the first matching definition is used.
                    if (temp_doc.Pages.get_ItemExists(PageResult.Name)) {
                        doc = temp_doc;
                        break;
                    }
                }

                if (doc == null) {
                    modDebug.log_error("CreateArtificialResultForPage", "Error: Found no document definition for page " + PageResult.Name + "!");
                    return ret;
                }

                modDebug.log_debug("CreateArtificialResultForPage", "Using document definition " + doc.Name + " for page " + PageResult.Name);
                Result = new RID();
                Externals.CreateDocResult(Result, doc.Name);
                Externals.BuildDocumentResult(Result);

                // Sheet 0 is indexed next, so one sheet is created if the built result has none.
                if (Result.Sheets.Count == 0)
                    Result.Sheets.Create(-1);

                Result.Sheets[0].Front = PageResult;

                // copy field and table from page to Result
                foreach (IRegion PageRegion in PageResult.Regions) {
                    // Page fields are copied only when the document result defines a field of the
                    // same name; others are dropped. Only the table named by
                    // gFieldMapping.TableOfPositionData is handled, so gFieldMapping must be set
                    // whenever a page has table regions.
                    if ((PageRegion.RegionType == ERegionType.eField)) {
                        if (Result.Regions.get_ItemExists(PageRegion.Name))
                            CopyField(PageResult, PageRegion.Name, Result, PageRegion.Name);
                    } else if (PageRegion.RegionType == ERegionType.eTable && PageRegion.Name == ContextBase.gFieldMapping.TableOfPositionData) {
                        ITable T1 = (ITable)PageRegion;

                        if (T1.Rows.Count > 0) {
                            if (Result.Regions.get_ItemExists(PageRegion.Name)) {
                                ITable frontTable = (ITable)Result.Regions.get_Item(PageRegion.Name);

                                foreach (IRow PageRow in ((ITable)PageResult.Regions.get_Item(PageRegion.Name)).Rows) {
                                    bool FieldAvailable = false;

                                    // A row is appended for each page row before its cells are
                                    // copied; only cells that exist in the new row's layout are
                                    // copied, and the row also takes the bounding box and sheet
                                    // reference.
                                    IRow row = frontTable.Rows.Create(-1);
                                    foreach (IRegion RowRegion in PageRow.Regions) {
                                        if (row.Regions.get_ItemExists(RowRegion.Name)) {
                                            CopyField(PageRow, RowRegion.Name, row, RowRegion.Name);
                                            FieldAvailable = true;
                                        }
                                    }
                                    row.BoundingBox.Assign(PageRow.BoundingBox);
                                    row.SetSheetRef(PageRow.SheetIndex, (ESheetSide)PageRow.SheetSide);

                                    // A row that received no cell is removed again, so page rows
                                    // whose columns share no names with the document table leave
                                    // no empty row behind.
                                    if (!FieldAvailable) {
                                        frontTable.Rows.Remove(row.Index);
                                    }
                                }
                            }
                        }
                    }
                }
                ret = Result;

                return ret;
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Reverse of CreateArtificialResultForPage: writes document-level fields and the position
        /// table back into the page result.
        /// </summary>
        public static void CopyFieldsToPageResult(RID Result, RID PageResult) {
            try {
                IRow Row;
                ITable Table;

                foreach (IRegion FrontRegion in Result.Regions) {
                    // copy all filled fields from result to PageResult
                    if ((FrontRegion.RegionType == ERegionType.eField)) {
                        // Only fields with text or at least one alternative are copied; empty
                        // fields leave the page's existing value unchanged. Missing page fields
                        // are created first so that CopyField can find them.
                        if (((IField)FrontRegion).Value.Text != "" || ((IField)FrontRegion).Alternatives.Count > 0) {
                            if (!(PageResult.Regions.get_ItemExists(FrontRegion.Name))) {
                                PageResult.Regions.Create(FrontRegion.Name, ERegionType.eField);
                            }

                            CopyField(Result, FrontRegion.Name, PageResult, FrontRegion.Name);
                        }
                    } else if (FrontRegion.RegionType == ERegionType.eTable && FrontRegion.Name == ContextBase.gFieldMapping.TableOfPositionData) {
                        // The position table is replaced as a whole, not merged: the page table is
                        // removed, recreated with the source layout, and refilled row by row. If
                        // the source table has no rows, the page table is left as it is.
                        if (((ITable)FrontRegion).Rows.Count > 0) {
                            if (PageResult.Regions.get_ItemExists(FrontRegion.Name)) {
                                PageResult.Regions.Remove(FrontRegion.Name);
                            }

                            Table = (ITable)PageResult.Regions.Create((FrontRegion.Name), (FrontRegion.RegionType));
                            LayoutAssign(Table, (ITable)FrontRegion);

                            foreach (IRow frontRow in ((ITable)Result.Regions.get_Item(FrontRegion.Name)).Rows) {
                                Row = Table.Rows.Create(-1);

                                foreach (IRegion frontRowRegion in frontRow.Regions) {
                                    CopyField(frontRow, frontRowRegion.Name, Row, frontRowRegion.Name);
                                }
                                // Coordinates are set one by one here, while
                                // CreateArtificialResultForPage uses BoundingBox.Assign.
                                Row.BoundingBox.SetCoordinates(frontRow.BoundingBox.Left, frontRow.BoundingBox.Top, frontRow.BoundingBox.Right, frontRow.BoundingBox.Bottom);
                                Row.SetSheetRef(frontRow.SheetIndex, (ESheetSide)frontRow.SheetSide);
                            }
                        }
                    }
                }
            } catch (Exception e) {
                string exceptionTest = e.StackTrace;
                throw;
            }
        }

        #region classifier_functions
        /// <summary>
        /// Any exception from the lookup, such as a missing ConText node, is logged and reported as
        /// false.
        /// </summary>
        public static bool ExistsClassifierForDocument(string sName) {
            try {
                return !string.IsNullOrEmpty(GetClassifierNameForDocument(sName));
            } catch (Exception e) {
                modDebug.log_error("ExistsClassifierForDocument", e.Message);
                return false;
            }
        }

        public static string GetClassifierIdForDocument(string sName) {
            // Maps the resolved classifier name to an ID through
            // Externals.GetClassifierFromPrefix.
            return Externals.GetClassifierFromPrefix(GetClassifierNameForDocument(sName));
        }

        public static string GetClassifierNameForDocument(string sName) {
            // ----- Usage:
            // This method can be used to get the classifier name of a given DocDef.
            // Either the longest classifier matching the prefix set in gClassifierPrefix, or
            // simply the first classifier from a given list is returned.
            // ----- Arguments:
            // sName            Name of the DocDef
            if (sName == "GeneratorRID") // for running in online Mode (scanning layers)
                return gClassifierPrefix;
            else {
                // For any name other than "GeneratorRID", the definition is fetched directly, and
                // a missing ConText custom node is an error.
                Zendelor.DCID.Interop.IDocument doc = Externals.CIDDocuments.get_Item(sName);
                if (doc.get_CustomNode("ConText") == null)
                    throw new ApplicationException("No settings for ConText freetext extraction found for document " + sName);

                string Name = "";
                foreach (DNode OpRoot in doc.get_CustomNode("ConText").GetDescendants("/ConText")) {

                    DNode cls = OpRoot.GetDescendant("Name");
                    string clsName = cls.GetValueString();

                    bool test = false;
                    // With no prefix, every classifier passes, so the longest name overall is
                    // kept.
                    if (String.IsNullOrEmpty(gClassifierPrefix)) {
                        test = true;
                        modDebug.log_debug("GetClassifierForDucument", "Warning: No Classifier property not set, using the first available classifier instead!");
                    } else {
                        int length = gClassifierPrefix.Length;

                        length = Math.Min(clsName.Length, length);
                        // Compares only the shorter of the two lengths, case-insensitively. With
                        // prefix "INV", "IN" matches on 2 characters and "INVOICE_DE" on 3; the
                        // longer name, "INVOICE_DE", is kept.
                        test = clsName.Substring(0, length).ToUpper() == gClassifierPrefix.Substring(0, length).ToUpper();
                    }
                    if (test) {
                        if (Name.Length < clsName.Length)
                            Name = clsName;
                    }
                }
                // If no name matched (or all matches were empty), the first ConText entry's name
                // is returned; no entries at all is an error.
                if (Name.Length > 0)
                    return Name;
                else {
                    DNodeCollection OpRoots = doc.get_CustomNode("ConText").GetDescendants("/ConText");
                    if (OpRoots.Count == 0)
                        throw new ApplicationException("No setting for ConText freetext extraction (" + gClassifierPrefix + "*) found for document " + sName);

                    DNode OpRoot = (DNode)OpRoots[0];
                    if (OpRoot == null)
                        throw new ApplicationException("No setting for ConText freetext extraction (" + gClassifierPrefix + "*) found for document " + sName);

                    modDebug.log_debug("GetClassifierForDucument", "Warning: No Classifier property not set properly, using the first available classifier instead!");
                    DNode cls = OpRoot.GetDescendant("Name");
                    return cls.GetValueString();
                }
            }
        }
        #endregion classifier functions

        /// <summary>
        /// Returns the country code of the creditor whose ID is in the result's creditor field, or
        /// gDefaultCountryCode if the field is missing or empty or no creditor row matches.
        /// </summary>
        internal static string GetCountry(RID result) {
            IField f;
            if (ContextBase.gFieldMapping != null)
                f = (IField)modBase.GetOutputRegion(result, ContextBase.gFieldMapping.CreditorId);
            else
                f = (IField)modBase.GetOutputRegion(result, "CreditorId");
            if (f == null) return gDefaultCountryCode;
            string sClientId = f.Value.Text;
            if (sClientId.Length == 0) return gDefaultCountryCode;

            // Three parallel arrays: column names, values, and the constant 3 for each column. The
            // creditor ID column comes first; each gCreditorFilterColumns entry then adds its key
            // as a column and the text of the result field named by its value. For example, one
            // filter gives [ColumnId, key], [id, text], [3, 3].
            object[] eqn1 = new object[] { gDatabaseMapping.CreditorData.ColumnId };
            object[] eqn2 = new object[] { sClientId };
            object[] eqn3 = new object[] { 3 };

            foreach (string s in gCreditorFilterColumns.Keys) {
                Array.Resize(ref eqn1, eqn1.Length + 1); eqn1[eqn1.Length - 1] = s;
                Array.Resize(ref eqn2, eqn2.Length + 1);
                if (!result.Regions.get_ItemExists(gCreditorFilterColumns[s]))
                    throw new ApplicationException("Creditor filter field " + gCreditorFilterColumns[s] + " does not exist!");
                IField fs = (IField)result.Regions.get_Item(gCreditorFilterColumns[s]);
                eqn2[eqn2.Length - 1] = fs.Value.Text;
                Array.Resize(ref eqn3, eqn3.Length + 1); eqn3[eqn3.Length - 1] = 3;
            }

            // Only the first matching creditor row is used for the country code; 100 is passed as
            // the last argument of FullMatch.
            int[] creditorIndexes = ConvertTo.IntArray(CatDB4Context.FullMatch(gDatabaseMapping.CreditorData.Name, eqn1, eqn2, eqn3, 100));
            if (creditorIndexes.Length > 0)
                return CatDB4Context.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, creditorIndexes[0]);
            else {
                modDebug.log_error("GetClientMwst", "Empty country code for creditor " + sClientId + " use default " + gDefaultCountryCode);
                return gDefaultCountryCode;
            }
        }

        /// <summary>
        /// Same field lookup as GetCountry; returns the creditor ID text, or null when the field is
        /// missing or empty.
        /// </summary>
        internal static string GetCreditor(RID result) {
            IField f;
            if (ContextBase.gFieldMapping != null)
                f = (IField)modBase.GetOutputRegion(result, ContextBase.gFieldMapping.CreditorId);
            else
                f = (IField)modBase.GetOutputRegion(result, "CreditorId");
            if (f == null) return null;
            string sClientId = f.Value.Text;
            if (sClientId.Length == 0) return null;
            return sClientId;
        }

        /// <summary>
        /// Counts ASCII digits anywhere in the string, e.g. "12-3a" gives 3; Value must not be
        /// null.
        /// </summary>
        internal static int CountDigits(string Value) {
            int iRetCount = 0;
            for (int i = 0; i < Value.Length; i++) {
                string tChar = Value.Substring(i, 1);
                if ("0123456789".Contains(tChar)) iRetCount++;
            }
            return iRetCount;
        }
        #endregion Internal Functions
    }
}
