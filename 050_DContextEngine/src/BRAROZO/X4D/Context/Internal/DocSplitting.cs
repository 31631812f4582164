/*
 * Decides, page by page, whether a scanned page starts a new document.
 * CombineSearchesToSplitDecision is the entry point. It refreshes settings from the CID
 * configuration through Initialize and reads the page's text fingerprint. It then looks for a
 * document number, a separator barcode and a first-page phrase, and compares numbers and
 * fingerprints with those gathered since the last split. Static fields carry this history from
 * call to call, so pages must arrive in sequence, and each split resets the history through True
 * so the current page opens the next document.
 */
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using BRAROZO.X4D.CAT.FreeText;
using DContextEngine.Finders;

namespace BRAROZO.X4D.Context.Internal
{
    public static class DocSplitting
    {
        //Static Fields
        static HashSet<string> DocIds = null;
        /// <summary>
        /// Document numbers of the document being built: the union of every page's numbers since
        /// the last split, restarted from the splitting page's numbers.
        /// </summary>
        static HashSet<string> LastDocIds = null;
        internal static string LastDocSplitIdStr = null;

        /// <summary>
        /// Fingerprints of every page in the current document; the current page is scored against
        /// the best of them.
        /// </summary>
        static List<object> LastFingerprint = null;

        /// <summary>
        /// Set when a separator barcode is seen, so the following page is also treated as a split,
        /// even if nothing else on it calls for one.
        /// </summary>
        static bool LastPageWasSeparator = false;

        /// <summary>
        /// Minimum fingerprint score that keeps a page without a document number in the current
        /// document; overridden by configuration and by the SplitLimit client parameter.
        /// </summary>
        static double SplitLimit = 9.9;

        /// <summary>
        /// Characters removed from both strings before Compare, e.g. "-" makes "AB-12" equal
        /// "AB12".
        /// </summary>
        static string _IgnoreChars = "";
        public static string IgnoreChars
        {
            get { return _IgnoreChars; }
            set 
            { if (value == null) _IgnoreChars = ""; else _IgnoreChars = value; }
        }

        static string _DocSplitId = "DocSplitId";
        public static string DocSplitId
        {
            get { return _DocSplitId; }
            set { _DocSplitId = value; }
        }

        /// <summary>
        /// Absolute Levenshtein limit for CompareFuzzy; at 0 only identical strings pass.
        /// </summary>
        static int _MaxDeviation = 0;
        public static int MaxDeviation
        {
            get { return _MaxDeviation; }
            set { _MaxDeviation = value; }
        }


        /// <summary>
        /// Relative limit for CompareFuzzy: distance divided by the longer length, which must also
        /// not exceed this value.
        /// </summary>
        static double _MaxRelDeviation = 0.0;
        public static double MaxRelDeviation
        {
            get { return _MaxRelDeviation; }
            set { _MaxRelDeviation = value; }
        }

        static bool _CaseSensitive = false;
        public static bool CaseSensitive
        {
            get { return _CaseSensitive; }
            set { _CaseSensitive = value; }
        }

        /// <summary>
        /// Cached client name and version, used by Initialize to skip reloading settings when
        /// neither changed.
        /// </summary>
        static string LastCIDName = null;
        static string LastCIDVersion = null;
        static object Fingerprint = null;



        /// <summary>
        /// Runs the "CtxIntDocNumber" key-value search and keeps the hit nearest the top of the
        /// page. The winning value becomes the only entry in DocIds. Returns null with DocIds empty
        /// when nothing is found.
        /// </summary>
        public static IRecoItem FindDocId(Controller App, SuperDoc PageSD)
        {
            IRecoItem DecidingItem = null;
            List<IRecoItem> DecidingItems = new List<IRecoItem>();

            SearchField.Init(App);

            //Page's text recognition is available. Try to find the DocumentID
            List<IKeyValueItem> Found = SearchField.ExecuteKeyValueSearch ("CtxIntDocNumber", PageSD);
            if (LastDocIds == null) LastDocIds = new HashSet<string>();
            DocIds = new HashSet<string>();
            if (Found == null)
                return null;
            else if (Found.Count == 0)
                return null;
            else
            {
                DecidingItem = Found[0].value;
                DecidingItems.Clear();

                //At the first match, 
                int FirstRow = int.MaxValue;
                int FirstLine = int.MaxValue;
                // A hit replaces the current best when its key Row is smaller, or when the Row is
                // equal and its value Line is not larger; later ties therefore win.
                for (int i = 0; i < Found.Count; i++)
                {
                    var Item = Found[i];
                    if (Item.key.Row > FirstRow)
                        continue;
                    if (Item.key.Row == FirstRow && Item.value.Line > FirstLine)
                        continue;
                    DocIds.Clear();
                    DocIds.Add(Item.value.Value);
                    DecidingItems.Add(Item.value);
                    DecidingItem = Found[i].value;
                    
                    // Records the key's text and bounding box (left;top;right;bottom) on the
                    // chosen value item.
                    DecidingItem.Users.Add(Found[i].key.Value + ";" + Found[i].key.Left.ToString() + ";" + Found[i].key.Top.ToString() + ";" + Found[i].key.Right.ToString() + ";" + Found[i].key.Bottom.ToString());

                    FirstRow = Item.key.Row;
                    FirstLine = Item.value.Line;
                }
                return DecidingItem;
            }
        }

        static SplitCompareMethods _CompareMethod = new SplitCompareMethods();
        public static SplitCompareMethods CompareMethod
        {
            get { return _CompareMethod; }
        }

        /// <summary>
        /// Uppercases both words first when bNoCase is set, so "ab" and "AB" give 0.
        /// </summary>
        internal static int LevenshteinValue(string word1, string word2, bool bNoCase)
        {
            if (bNoCase)
                return LevenshteinValue(word1.ToUpper(), word2.ToUpper());
            else
                return LevenshteinValue(word1, word2);
        }
        /// <summary>
        /// Computes the Levenshtein distance with a single row list: v0[j] holds the previous row's
        /// value for column j+1, and upper is the cell just computed in the current row. Each
        /// cell's write to v0 is delayed one column, so the diagonal value v0[j-1] is still the old
        /// row's when it is read. Example: "AB" vs "AC" gives 1. Null is treated as empty, and one
        /// empty word yields the other's length.
        /// </summary>
        internal static int LevenshteinValue(string word1, string word2)
        {
            try
            {
                if (word1 == null)
                    word1 = "";
                if (word2 == null)
                    word2 = "";

                if (word1.Length == 0)
                    return word2.Length;

                if (word2.Length == 0)
                    return word1.Length;

                List<int> v0 = new List<int>(word2.Length);

                for (int i = 1; i <= word2.Length; i++)
                    v0.Add(i);
                int upper_left, upper;
                upper_left = 0;
                upper = 0;
                for (int i = 1; i <= word1.Length; i++)
                {
                    for (int j = 0; j < word2.Length; j++)
                    {
                        // Left neighbour in the current row; column 0 of row i is i itself.
                        int deletion_cost = (j == 0 ? i : upper) + 1;
                        int insertion_cost = v0[j] + 1;

                        int substituion_cost = (j == 0 ? i - 1 : v0[j - 1]) + (word1[i - 1] == word2[j] ? 0 : 1);
                        upper_left = upper;
                        upper = Math.Min(Math.Min(deletion_cost, insertion_cost), substituion_cost);
                        if (j > 0)
                            v0[j - 1] = upper_left;
                        if (j == word2.Length - 1)
                            v0[j] = upper;
                    }

                }
                // After the last row, upper holds the bottom-right cell, which is the distance.
                return upper;
            }

            
            catch (Exception ex){
                string Msg = ex.StackTrace;
                throw;
            }
        }



        /// <summary>
        /// Equal strings always pass. Otherwise both limits must hold: "AB123" vs "AB124" has
        /// distance 1 and ratio 1/5 = 0.2, so it passes with MaxDeviation 1 and MaxRelDeviation
        /// 0.25.
        /// </summary>
        public static bool CompareFuzzy(string First, string Second)
        {
            int DiffLevenshtein = LevenshteinValue(First, Second);
            if (DiffLevenshtein == 0)
                return true;
            int max = Math.Max(First.Length, Second.Length);
            if (max == 0) return false;
            double dMax = max;
            double dDiff = DiffLevenshtein / dMax;

            if (DiffLevenshtein <= _MaxDeviation && dDiff <= MaxRelDeviation)
                return true;
            return false;
        }

        /// <summary>
        /// Normalises both strings (uppercase unless case-sensitive, ignore characters stripped).
        /// It then tries the enabled methods in a fixed order and returns true on the first that
        /// succeeds. StartFirst means First begins with Second, StartSecond the reverse.
        /// </summary>
        private static bool Compare(string First, string Second)
        {
            string fi = First;
            string se = Second;
            if (!_CaseSensitive)
            {
                fi = fi.ToUpper();
                se = se.ToUpper();
            }
            foreach (char c in _IgnoreChars)
            {
                fi = fi.Replace(c.ToString(), "");
                se = se.Replace(c.ToString(), "");
            }


            if (CompareMethod.Equal)
                if (fi == se)
                    return true;
            if (CompareMethod.Fuzzy)
                if (CompareFuzzy(fi, se))
                    return true;
            if (CompareMethod.StartFirst)
                if (fi.StartsWith(se))
                    return true;
            if (CompareMethod.StartSecond)
                if (se.StartsWith(fi))
                    return true;
            // Substring is the last check, so its result is returned directly.
            if (CompareMethod.Substring)
                return fi.Contains(se) || se.Contains(fi);
            return false;
        }

        

        /// <summary>
        /// Returns true when the page's numbers agree with the document's. Both sets being null
        /// counts as a match, and so does an empty page set, because a page without a number gives
        /// no reason to split. Exact intersection is checked first. After that, each stored number
        /// of at least 3 characters is tried against each page number with Compare.
        /// </summary>
        private static bool HasCommonString(HashSet<string> Target, HashSet<string> LastTarget)
        {
            if (Target == null && LastTarget == null) return true;

            if (Target == null) return false;
            if (LastTarget == null) return false;
            if (Target.Count == 0) return true;

            IEnumerable<string> Inter;
            Inter = LastTarget.Intersect<string>(Target);
            if (Inter.Count() > 0)
                return true;

            foreach (string Last in LastTarget)
            {
                if (string.IsNullOrEmpty(Last))
                    continue;
                if (Last.Length < 3)
                    continue;
                    
                foreach (string Current in Target)
                    if (Compare(Current, Last))
                        return true;
            }
            return false;
        }

        /// <summary>
        /// Scores the fingerprint against each stored one as Matched*50/LF2Len + Matched*50/LF1Len.
        /// For example, 40 matches with lengths 80 and 50 give 25 + 40 = 65, and full matches on
        /// both sides give 100. A zero LF1Len scores 0. A zero LF2Len scores 0 and stops the loop.
        /// Scores are returned highest first.
        /// </summary>
        private static List<double> MatchInArray(object Fingerprint, List<object> LastFingerprints)
        {
            List<double> Results = new List<double>();
            double FPLength = 0;
            int LF2Len = 0;

            foreach (var LF in LastFingerprints)
            {
                int LF1Len = 0;
                int Matched = BRAROZO.X4D.CAT.FreeText.FreeText.FingerprintMatch((byte[])Fingerprint, (byte[])LF, out LF1Len, out LF2Len);
                FPLength = LF2Len;
                
                if (FPLength == 0)
                {
                    Results.Add(0.0);
                    break;
                }
                if (LF1Len == 0)
                {
                    Results.Add(0.0);
                }
                else
                {
                    double dMatched = FPLength;
                    double dLF1Len = LF1Len;

                    dMatched = Matched * 50.0 / dMatched;
                    dLF1Len = Matched * 50.0 / dLF1Len;

                    Results.Add(dMatched + dLF1Len);
                }
            }
            if (Results.Count < 2)
                return Results;
            Results.Sort();
            Results.Reverse();
            return Results;
        }

        /// <summary>
        /// Best score over all stored fingerprints, or 0 when the list is empty. With an empty list
        /// the first page scores 0, which is below any positive SplitLimit.
        /// </summary>
        private static double MatchFingerPrint(object Fingerprint, List<object> LastFingerprints)
        {
            List<double> Results = MatchInArray(Fingerprint, LastFingerprints);
            if (Results.Count == 0) return 0.0;

            return Results[0];

        }




        /// <summary>
        /// Marks the page as the start of a new document. It records the page id, makes the page's
        /// numbers the document's numbers and restarts the fingerprint list with this page alone.
        /// Always returns true, so callers can return its result.
        /// </summary>
        internal static bool True(SuperDoc PageSD)
        {
            
            LastDocSplitIdStr = PageSD.Id;
            LastDocIds = DocIds;
            LastFingerprint = new List<object>();
            LastFingerprint.Add(Fingerprint);
            return true;
        }

        public static IRecoItem SeparatorPage(Controller App, SuperDoc PageSD)
        {
            // Uses only the first separator barcode found on the page.
            List<IRecoItem> Result = FieldFinder.FindSF2Field(PageSD, 0, "CtxIntSeparatorBarCode");
            if (Result == null) return null;
            if (Result.Count == 0) return null;
            return Result[0];
        }
        /// <summary>
        /// Returns the "CtxIntPage1Phrase" hit nearest the top. A hit replaces the current best
        /// only when neither its Line nor its Index exceeds the best's; otherwise Found[0] stays.
        /// </summary>
        public static IRecoItem StartPhrase(Controller App, SuperDoc PageSD)
        {
            List<IRecoItem> Found = SearchField.ExecuteSF2Search("CtxIntPage1Phrase", PageSD);
            if (Found == null)
                return null;
            else if (Found.Count == 0)
                return null;
            else
            {
                int fromIndex = int.MaxValue;
                int fromLine = int.MaxValue;
                IRecoItem Ret = Found[0];

                for (int i = 0; i < Found.Count; i++)
                {
                    var Tmp = Found[i];
                    if (Tmp.Line > fromLine)
                        continue;
                    if (Tmp.Index > fromIndex)
                        continue;
                    Ret = Tmp;
                    fromIndex = Tmp.Index;
                    fromLine = Tmp.Line;
                }
                return Ret;
           }
        }



        /// <summary>
        /// Loads separation settings from the "ConText" custom node of the CID base configuration.
        /// The work is skipped when the client name and version string match the cached ones.
        /// Numeric values are parsed with the invariant culture, and Parse throws on malformed
        /// text.
        /// </summary>
        private static void Initialize(Controller App)
        {
            Zendelor.DCID.Interop.CID cid = App.Config.CID;
            string NewVersion = cid.Control.CurrentVersion.Major.ToString() + "." + cid.Control.CurrentVersion.Minor.ToString() + "." + cid.Control.CurrentVersion.Revision.ToString();
            if (cid.Control.Client == LastCIDName)
                if (NewVersion == LastCIDVersion)
                    return;
            LastCIDName = cid.Control.Client;
            LastCIDVersion = cid.Control.CIDVersion;

            Zendelor.LibDGraph2.Interop.DGraph G = cid.BaseConfiguration.get_CustomNode("ConText");
            Zendelor.LibDGraph2.Interop.DNode N = G.Root;
            Zendelor.LibDGraph2.Interop.DNode N2;
            N2 = N.GetDescendant("Config/Separation/SplitLimit");
            if (N2 != null)
                SplitLimit = Double.Parse(N2.Value.ToString(), CultureInfo.InvariantCulture);


            N2 = N.GetDescendant("Config/Separation/MaxDeviation");
            if (N2 != null)
                _MaxDeviation = Int32.Parse(N2.Value.ToString(), CultureInfo.InvariantCulture);

            N2 = N.GetDescendant("Config/Separation/MaxRelDeviation");
            if (N2 != null)
                _MaxRelDeviation = Double.Parse(N2.Value.ToString(), CultureInfo.InvariantCulture);


            N2 = N.GetDescendant("Config/Separation/CompareMethod");
            // Resets the comparison to exact equality only, so methods missing from the
            // configuration are off.
            CompareMethod.Equal = true;
            CompareMethod.Fuzzy = false;
            CompareMethod.StartFirst = false;
            CompareMethod.StartSecond = false;
            CompareMethod.Substring = false;
            if (N2 != null)
            {
                DNode Eqal = N2.GetDescendant("CheckEqual");
                DNode Fuzz = N2.GetDescendant("CheckFuzzy");
                DNode First = N2.GetDescendant("CheckFirst");
                DNode Second = N2.GetDescendant("CheckSecond");
                DNode Subst = N2.GetDescendant("CheckSubstring");
                DNode CaseS = N2.GetDescendant("CaseSens");

                if (Eqal != null) CompareMethod.Equal = Eqal.GetValueBool();
                if (Fuzz != null) CompareMethod.Fuzzy = Fuzz.GetValueBool();
                if (First != null) CompareMethod.StartFirst = First.GetValueBool();
                if (Second != null) CompareMethod.StartSecond = Second.GetValueBool();
                if (Subst != null) CompareMethod.Substring = Subst.GetValueBool();
                if (CaseS != null) CaseSensitive = CaseS.GetValueBool();
            }

            N2 = N.GetDescendant("Config/Separation/IgnoreChars");
            if (N2 != null)
                if (N2.Value != null)
                    IgnoreChars = N2.Value.ToString();

            // Read after the CompareMethod/CaseSens node, so this value wins when both are
            // present.
            N2 = N.GetDescendant("Config/Separation/CaseSensitive");
            if (N2 != null)
                if (N2.Value != null)
                    _CaseSensitive = Boolean.Parse(N2.Value.ToString());
        }



        /// <summary>
        /// Collects the recognition results for one page into Items and returns whether the page
        /// starts a new document. Items is cleared first, and a null Items is replaced by a local
        /// dictionary the caller never sees. Recognised items are stored under "DocNumber",
        /// "SeparatorBarCode", "Page1Phrase" and "Fingerprint". The caller must therefore pass its
        /// own dictionary to read them.
        /// </summary>
        internal static bool CombineSearchesToSplitDecision(Controller App, SuperDoc PageSD, Dictionary<string, IRecoItem> Items)
        {
            // A separator on the previous page forces a split here; the flag is cleared until this
            // page sets it again.
            bool IsSplitting = LastPageWasSeparator;
            LastPageWasSeparator = false;
            Initialize(App);
            try
            {
                if (LastFingerprint == null)
                    LastFingerprint = new List<object>();
                if (Items == null)
                    Items = new Dictionary<string, IRecoItem>();
                Items.Clear();

                //Fingerprint recognition is always done. Save fingerprint in local array
                object UP2 = PageSD.get_UserProperty("FFreeText");
                BRAROZO.X4D.CAT.FreeText.FreeText FF = new BRAROZO.X4D.CAT.FreeText.FreeText();
                // The page must carry the "FFreeText" user property; only the first page's
                // fingerprint in it is used.
                FF.ReadFromBuffer((byte[])UP2);
                Fingerprint = FF.Pages[0].Fingerprint;

                IRecoItem DocID = FindDocId(App, PageSD);
                if (DocID != null)
                    Items.Add("DocNumber", DocID);

                IRecoItem Separator = SeparatorPage(App,PageSD);
                if (Separator != null)
                {
                    // A separator page carries no document number into the current document's
                    // comparison, so HasCommonString sees an empty set and returns true.
                    DocIds.Clear();
                    Items.Add("SeparatorBarCode", Separator);
                    IsSplitting = true;
                    LastPageWasSeparator = true;
                }
                IRecoItem Phrase = StartPhrase(App, PageSD);
                if (Phrase != null)
                {
                    Items.Add("Page1Phrase", Phrase);
                    IsSplitting = true;
                }
                // A number that matches none of the document's numbers starts a new document.
                bool Contains = HasCommonString(DocIds, LastDocIds);
                if (!Contains)
                    IsSplitting = true;
                // Numbers accumulate across pages, so any earlier number can later match; True
                // replaces this union when the page splits.
                LastDocIds = new HashSet<string>(LastDocIds.Union(DocIds));

                //Fingerprint tool is always on. Compare with last page



                object cp = App.Config.GetClientParameter(App.Config.ClientId, "SplitLimit");
                if (cp != null)
                {
                    string str = cp.ToString();
                    if (!string.IsNullOrEmpty(str))
                        if (!Double.TryParse(str, NumberStyles.Float, CultureInfo.InvariantCulture, out SplitLimit))
                            SplitLimit = 5.0;
                }

                double FPMatch = MatchFingerPrint(Fingerprint, LastFingerprint);
                

                string FPMatchVal = FPMatch.ToString(CultureInfo.InvariantCulture);
                IRecoItem Rec = new RecoItemClass(FPMatchVal, FPMatchVal, FPMatchVal, PageSD.Index);
                Items.Add("Fingerprint", Rec);
                // The fingerprint decides only when the page has no document number; a score under
                // SplitLimit, e.g. 4.2 against 9.9, splits.
                if (DocIds.Count == 0)
                    if (FPMatch < SplitLimit)
                        IsSplitting = true;
                
                //Free the internal fields of FreeText
                FF.Dispose();

                if (IsSplitting)
                    return True(PageSD);
                // The page stays in the current document, and its fingerprint joins those later
                // pages are compared with.
                LastFingerprint.Add(Fingerprint);
                return false;
            }
            catch (System.Exception ex)
            {
                // Exceptions are rethrown unchanged.
                string Msg = ex.Message;
                throw;
            }
        }
    }


}
