/*
 * Builds and caches a per-page line structure from the recognizer's free text. GetPage takes the
 * page's fields from Reco, swaps in the reject character and NFKC-normalizes them. In enhanced or
 * segment-merge mode it then merges and splits neighbouring fields with MergeFieldsAndSplit and
 * MergeAmountFields. Finally it sorts the fields into lines by bottom edge and fills in each
 * line's bounds, the gaps between lines and each field's position. Results live in gPreProcPages
 * under a key built from mode, init state, sheet and recognizer name, and Reset drops them when
 * the WOM id changes. The other members pass straight through to Reco.
 */
using System;
using System.Runtime.InteropServices;

using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;

namespace DContextEngine
{
    internal class CEnhancedText
    {
        //******************************************************************
        // Attributes
        //******************************************************************
                
        private CDictionary<string, CPage> gPreProcPages;

        /// <summary>
        /// The recognizer wrapper that supplies fields, page sizes and SegmentMergeWidth. Most
        /// members use it without a null check, so it must be set.
        /// </summary>
        private CRecoText Reco;
        
        /// <summary>
        /// WOM id that the cached pages belong to. It starts as fixed text, so the first Reset with
        /// any other id clears the cache.
        /// </summary>
        private string gPreProcPagesWOMId;
        
        /// <summary>
        /// Set by GetPage from the global enhance mode and read by MergeFieldsAndSplit while the
        /// same GetPage call runs, so the merge helpers depend on GetPage having set it first.
        /// </summary>
        private bool SegmentedText;

        //******************************************************************
        // Construktor & Destruktor
        //******************************************************************
        internal CEnhancedText(CRecoText RecoText)
        {
            gPreProcPagesWOMId = "This is no WOM-ID";
            gPreProcPages = new CDictionary<string, CPage>();

            Reco = RecoText;
        }

        /// <summary>
        /// Returns null when no recognizer was passed in; otherwise it returns the recognizer's
        /// free text.
        /// </summary>
        internal Finders.CFreeText FreeText
        {
            get
            {
                if (Reco == null)
                    return null;
                else
                    return Reco.FreeText;
            }
        }

        internal void Clear()
        {
            gPreProcPages.Clear();
        }

        /// <summary>
        /// Clears the cache only when the id changes, so repeated Resets for the same document keep
        /// pages already built. The recognizer is reset in either case.
        /// </summary>
        internal void Reset(string womID, SuperDoc SuperDoc, RID Result)
        {
            if (gPreProcPagesWOMId != womID)
                Clear();
            gPreProcPagesWOMId = womID;
            Reco.Reset(womID, SuperDoc, Result);
        }
        /// <summary>
        /// Resets only the recognizer and leaves the cached pages and the stored WOM id as they
        /// are.
        /// </summary>
        internal void Reset(string womID)
        {
            Reco.Reset(womID);
        }
        internal void Connect()
        {
            if (Reco != null)
                Reco.Connect();
        }

        /// <summary>
        /// Upper bound on the allowed gap between two fields; MergeFields and MergeAmountFields use
        /// it to cap their distance threshold.
        /// </summary>
        public int SegmentMergeWidth
        {
            get { return Reco.SegmentMergeWidth; }
            set { Reco.SegmentMergeWidth = value; }
        }

        /// <summary>
        /// Returns f1 itself (the same reference) whenever it does not merge, and callers detect
        /// "no merge" by reference equality. f1.value must be non-empty because its last character
        /// is read. Punctuation followed by a letter, good words and currencies are never glued to
        /// a neighbour.
        /// </summary>
        internal field MergeFields(field f1, field f2)
        {
            if (f2 == null)
                return f1;
            else
                if (f2.value.Length == 0)
                    return f1;
                else
                    if ((f1.value[f1.value.Length - 1] == '.') & Matching.Alpha(f2.value[0]))
                        return f1;
                    else
                        if ((f1.value[f1.value.Length - 1] == ':') & Matching.Alpha(f2.value[0]))
                            return f1;
                        else
                            if (RegBase.IsGoodWord(f1.value) || RegBase.IsGoodWord(f2.value))
                                return f1;
                            else
                                if (Matching.Currency(f1.value) || Matching.Currency(f2.value))
                                    return f1;
                                else
                                {
                                    field f3;
                                    double distance;
                                    double averagelength;
                                    // The threshold is the combined width divided by the combined
                                    // character count, times 1.5, capped at SegmentMergeWidth.
                                    // Example: widths 40 and 20 with 4 and 2 characters give
                                    // 60/6*1.5 = 15; with SegmentMergeWidth 12 the cap is 12. A
                                    // gap of 8 then merges.
                                    distance = Math.Abs(f1.Right - f1.Left) + Math.Abs(f2.Right - f2.Left);
                                    averagelength = f1.value.Length + f2.value.Length;
                                    //The average Size of one char can not be smaller than its height; if it is more than 1.5 times of the height, it is wide
                                    //also it can not be wider than SegmentMergeWidth
                                    distance = Math.Min(distance / averagelength * 1.5, Reco.SegmentMergeWidth);
                                    // The gap is measured as an absolute value, so overlapping
                                    // fields count as close.
                                    if (Math.Abs(f1.Right - f2.Left) >= distance)
                                        return f1;
                                    else
                                    {
                                        // The merged field keeps f1's left edge and other cloned
                                        // properties, spans to f2's right edge, covers both
                                        // vertical extents and joins the texts without a space.
                                        f3 = f1.Clone();
                                        f3.Right = f2.Right;
                                        f3.Top = Math.Min(f3.Top, f2.Top);
                                        f3.Bottom = Math.Max(f3.Bottom, f2.Bottom);
                                        f3.value = f1.value + f2.value;
                                        return f3;
                                    }
                                }
        }

        /// <summary>
        /// Returns how many following fields were absorbed into f1: 0 for none, 1 for f2, and up to
        /// 3 through recursion over f3 and f4. f1 is replaced only on success, so on 0 the caller's
        /// field is untouched.
        /// </summary>
        private int MergeAmountFields(ref field f1, field f2, field f3, field f4)
        {
            try
            {
                int retVal = 0;
                if (f2 == null)
                    return retVal;
                // A field that is already an amount is never extended.
                if (Matching.Amount(f1.value))
                    return retVal;

                string strToEval;
              
                double distance;
                double averagelength;

                field f5;
                // Same gap test as MergeFields but with a factor of 2.5, so amount pieces may lie
                // further apart before they are refused.
                distance = Math.Abs(f1.Right - f1.Left) + Math.Abs(f2.Right - f2.Left);
                averagelength = f1.value.Length + f2.value.Length;
                //The average Size of one char can not be smaller than its height; if it is more than 2.5 times of the height, it is wide
                //also it can not be wider than SegmentMergeWidth
                distance = Math.Min(distance / averagelength * 2.5, Reco.SegmentMergeWidth);
                if (Math.Abs(f1.Right - f2.Left) >= distance)
                    return retVal;

                //Do not merge fields if 2nd is currency
                if (Matching.Currency(f2.value))
                    return retVal;

                //Try first 2 fields
                strToEval = Trim.Amount(f1.value + f2.value, true);
                // Guards the case where trimming the joined text gives nothing.
                if (strToEval.Length == 0)
                    return retVal;

                //check if we found it
                if (Matching.Amount(strToEval))
                {
                    // f1+f2 alone already forms an amount, so the joined field replaces f1 and one
                    // absorbed field is reported.
                    f5 = f1.Clone();
                    f5.Right = f2.Right;
                    f5.Top = Math.Min(f5.Top, f2.Top);
                    f5.Bottom = Math.Max(f5.Bottom, f2.Bottom);
                    f5.value = strToEval;

                    modDebug.log_debug2("MergeAmountFields", "merge '" + f1.value + "'+'" + f2.value + "'='" + strToEval + "'");

                    f1 = f5;
                    retVal = 1;
                }
                else
                {
                    //Try the 3 values
                    int trycount;
                    // If the pair is not an amount yet, the pair is carried as a new first field
                    // and the next one or two fields are tried. Example: when f1+f2 fails but
                    // f1+f2+f3 passes, the inner call returns 1 and this call returns 2.
                    if ((f4 != null))
                    {
                        f5 = f1.Clone();
                        f5.Right = f2.Right;
                        f5.Top = Math.Min(f5.Top, f2.Top);
                        f5.Bottom = Math.Max(f5.Bottom, f2.Bottom);
                        f5.value = strToEval;
                        // The recursive call measures its gap from the pair's combined bounds to
                        // f3, and its own return count is raised by one for f2.
                        trycount = MergeAmountFields(ref f5, f3, f4, null);
                        if (trycount != 0)
                        {
                            f1 = f5;
                            retVal = trycount + 1;
                        }
                    }
                    else
                        if ((f3 != null))
                        {
                            f5 = f1.Clone();
                            f5.Right = f2.Right;
                            f5.Top = Math.Min(f5.Top, f2.Top);
                            f5.Bottom = Math.Max(f5.Bottom, f2.Bottom);
                            f5.value = strToEval;
                            trycount = MergeAmountFields(ref f5, f3, null, null);
                            if (trycount != 0)
                            {
                                f1 = f5;
                                retVal = trycount + 1;
                            }
                        }
                }
                return retVal;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Return value tells GetPage how many slots were used. 0 means keep f1 as it is; 1 means
        /// f1 alone was split and the remainder comes back in f2; 2 or more means that many fields
        /// were merged. The returned f2 is the leftover that the caller writes into the slot of the
        /// last field used.
        /// </summary>
        private int MergeFieldsAndSplit(ref field f1, ref field f2, field f3, field f4)
        {
            try
            {
                field f5 = MergeFields(f1, f2);
                field newf1, newf2;
                int retval, splitposition;
                // Reference equality with f1 shows that MergeFields refused to merge, so a split
                // in that case used only one field.
                int retnomerge = 2;
                if (f5 == f1)
                    retnomerge = 1;

                // An empty result consumes nothing.
                if (f5.value.Length == 0)
                    return 0;

                //Split the fields if a space is inside
                if ((splitposition = f5.SplitPosition()) > 0)
                    if (splitposition < f5.value.Length)
                    {
                        string tmpLogString;
                        tmpLogString = "merge '" + f1.value + "'+'" + f2.value + "'='" + f5.value;
                        // The merged (or unmerged) text is cut at its split position into two new
                        // fields.
                        f5.Split(splitposition, out newf1, out newf2);

                        // A split that reproduces either original piece gains nothing, so the
                        // fields are left alone.
                        if (f1.value == newf1.value || f2.value == newf2.value)
                            return 0;

                        // Both ref fields are overwritten. When nothing was merged, f2 now holds
                        // f1's second half and the original f2 stays in its own slot.
                        f1 = newf1.Clone();
                        f2 = newf2.Clone();

                        tmpLogString = tmpLogString + "' and split into '" + f1.value + "'+'" + f2.value + "'";
                        modDebug.log_debug2("MergeFieldsAndSplit", tmpLogString);
                        return retnomerge;
                    }

                //no split; but it's a normal field; no leading 2 other fields
                if (f5 == f1)
                {
                    // The caller's f2 is nulled here, which is why GetPage's amount merge reads
                    // the next field from Fields rather than from f2.
                    f2 = null;
                    return 0;
                }

                //It's a regular split, maybe 2 together?
                retval = MergeFieldsAndSplit(ref f5, ref f3, f4, null);
                if (retval != 0)
                {
                    f1 = f5;
                    f2 = f3;
                    return retval + 1;
                }

                //SKILED_LEARNING: Do not merge fields with spaces even when they're close to each other on SegmentedText
                if (this.SegmentedText)
                    if (f5.SplitPosition() == -1)
                        return 0;
                
                // Reached after a merge that no further merge extends. In segment-merge mode a
                // merged value whose SplitPosition is -1 has already returned 0 above. Handing
                // back f3 as f2 lets GetPage recognise it and null the slot of the merged second
                // field.
                f1 = f5;
                f2 = f3;
                return 2;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Caches an empty page for a sheet without lines, so later calls with the same key return
        /// it without logging again.
        /// </summary>
        private CPage CreateEmptyPage(string PageKey, int SheetIndex)
        {
            modDebug.log_debug2("AsPrepareLines", "Warning: FreeText on sheet " + SheetIndex + " contains no lines");

            CPage thisPage;
            VarArray<Line> Lines = new VarArray<Line>();
            thisPage = new CPage();
            thisPage.Index = SheetIndex;
            thisPage.Lines = Lines;
            thisPage.AverageLineHeight = 0;
            thisPage.MaxHeight = 0;
            thisPage.MaxWidth = 0;
           
            gPreProcPages.Add(PageKey, thisPage);
            return thisPage;
        }
        
        /// <summary>
        /// Returns the cached page for the current mode, sheet and recognizer, or builds it. When
        /// building, the steps run in order: read and clean fields, merge or split them if
        /// enhanced, sort them, group them into lines, then compute bounds, line gaps and field
        /// indexes. Line grouping depends on the sort having run first.
        /// </summary>
        internal CPage GetPage(int SheetIndex)
        {
            CPage thisPage;
            CompFields CF;
            Line l = null;
            string lineValues;
            int averageHeight;

            try
            {
                field f1 , f2;
                field f3 = null, f4 = null;

                bool EnhancedText = false;
                SegmentedText = false;
                bool RegularText = false;

                EnhancedText = ContextGlobals.gTextEnhanceMode == ContextGlobals.EenTextEnhanceMode.emBoth;
                SegmentedText = ContextGlobals.gTextEnhanceMode == ContextGlobals.EenTextEnhanceMode.gfSegmentMerge;
                RegularText = ContextGlobals.gTextEnhanceMode == ContextGlobals.EenTextEnhanceMode.gfRegularText;

                // Key example: initialized context, segment-merge mode, sheet 2, recognizer name
                // "R" gives "SP_2_R". An uninitialized context in regular mode gives "UNIP_2_R".
                string PageKey = "P_";
                if (!Context.m_bInit)
                    PageKey = "NI" + PageKey;
                if (EnhancedText)
                    PageKey = "E" + PageKey;
                if (SegmentedText)
                    PageKey = "S" + PageKey;
                if (RegularText)
                    PageKey = "U" + PageKey;
                // Both full enhancement and segment merge run the merge pass, while SegmentedText
                // stays true only in segment-merge mode.
                EnhancedText = EnhancedText || SegmentedText;
                PageKey = PageKey + SheetIndex;
                // The recognizer alias is used when the name is null or empty.
                string nameToken = Reco.FreeText.CurrentRecoName;
                if (string.IsNullOrEmpty(nameToken))
                    nameToken = Reco.FreeText.CurrentRecoAlias;
                PageKey = PageKey + "_" + nameToken;

                if (gPreProcPages.ContainsKey(PageKey))
                {
                    return gPreProcPages[PageKey];
                }
                else
                {
                    Logger.Log("Preparing Context Freetext using PageKey " + PageKey);

                    // An empty page is cached straight away under this key.
                    if (Reco.FreeText.Pages[SheetIndex].Lines.Count == 0)
                        return CreateEmptyPage(PageKey, SheetIndex);

                    //0. Read lines from FreeText and add fields
                    int averageLineHeight = 0;
                    VarArray<Line> AllLines = new VarArray<Line>();
                    modDebug.log_debug2("AsPrepareLines", "Preprocessing FreeText of page " + SheetIndex);
                    // The average line height comes out of the same call and later drives the sort
                    // tolerance and line grouping.
                    VarArray<field> Fields = Reco.GetRecoFields(SheetIndex, out averageLineHeight);

                    //replace characters that sql cannot process
                    for (int i = 0; i < Fields.Count; i++)
                    {
                        // This runs in every mode, before any merging, so the merge helpers and
                        // matchers only ever see the reject character.
                        var field = Fields[i];
                        field.value = field.value.Replace("\u0001", RegBase.gRejectChar);
                        field.value = field.value.Replace("\uFFFF", RegBase.gRejectChar);
                        //normalize only after \0 is replaced, otherwise the replacement will fail
                        //we would have to replace the normalized character!
                        field.value = field.value.Normalize(System.Text.NormalizationForm.FormKC);
                        Fields[i] = field;
                    }

                    if (Fields.Count > 0)
                    {
                        //first close strech pairs of fields to have a fix set for comparison

                        if ((EnhancedText))
                        {
                            {

                                // The last field is copied three times with zero width and empty
                                // text, so Fields[f_left + 3] exists for every real index up to
                                // createFields. MergeFields never merges with these because their
                                // text is empty.
                                int createFields;
                                createFields = Fields.Count - 1;

                                f1 = (Fields[createFields]).Clone();
                                f1.Left = f1.Right;
                                f1.value = "";

                                Fields.Add(f1);
                                Fields.Add(f1.Clone());
                                Fields.Add(f1.Clone());

                                int f_left;
                                f_left = 0;

                                VarArray<field> newFields = new VarArray<field>();

                                // f_left walks only over the original fields. Merged fields go
                                // into newFields, and slots already used are nulled so they are
                                // skipped.
                                while (f_left <= createFields)
                                {
                                    f1 = Fields[f_left];
                                    f2 = Fields[f_left + 1];
                                    f3 = Fields[f_left + 2];
                                    f4 = Fields[f_left + 3];

                                    if (f1 == null)
                                    {
                                        f_left = f_left + 1;
                                        continue;
                                    }

                                    if (f1.value.Trim().Trim('\u0001').Length == 0 || f1.Height >= 1000)
                                    {
                                        f_left = f_left + 1;
                                        continue;
                                    }

                                    int MergeCount = MergeFieldsAndSplit(ref f1, ref f2, f3, f4);
                                    // A merge whose result cannot be split by regular expression
                                    // and that matches none of the good-word, currency, amount,
                                    // date, numeric, quantity, percent or unit checks is undone
                                    // below.
                                    if (MergeCount > 1)
                                    {
                                        //Merged 2 fields, but value is not good, so don't merge anything

                                        int SplitPos = f1.SplitPositionByRegExp();

                                        //Do not split good words or currencies
                                        if ((SplitPos < 0))
                                            if (!RegBase.IsGoodWord(f1.value))
                                                if (!Matching.Currency(f1.value))
                                                    if (!Matching.Amount(f1.value))
                                                        if (!Matching.Date(f1.value))
                                                            if (!Matching.Numeric(f1.value))
                                                                if (!Matching.Quantity(f1.value))
                                                                    if ((!Matching.PercentRate(f1.value)))
                                                                        if ((!Matching.QuantityUnit(f1.value)))
                                                                        {
                                                                            // Undone merges reload the original fields from
                                                                            // their slots, so processing continues in the
                                                                            // no-merge branch below.
                                                                            MergeCount = 0;
                                                                            f1 = Fields[f_left];
                                                                            f2 = Fields[f_left + 1];
                                                                        }
                                    }


                                    // Example with MergeCount 2: the slot of the old f2 is set to
                                    // null and f_left moves onto it, so the next pass skips it.
                                    // With MergeCount 1 the split remainder replaces the current
                                    // slot and is processed next.
                                    if (MergeCount > 0)
                                    {
                                        newFields.Add(f1);
                                        if (f2 == f3)
                                            f2 = null;
                                        if (f2 == f4)
                                            f2 = null;
                                        Fields[f_left + MergeCount - 1] = f2;
                                        f_left = f_left + MergeCount - 1;
                                    }
                                    else
                                    {
                                        int SplitPos;
                                        // Fields with neither an amount nor a quantity inside are
                                        // dropped.
                                        string amountStr = Trim.Amount(f1.value, false);
                                        string qtString = Trim.Quantity(f1.value, false, true);

                                        if (amountStr.Length == 0 && qtString.Length == 0)
                                        {
                                            f_left = f_left + 1;
                                            continue;
                                        }

                                        if (Matching.Amount(amountStr))
                                        {
                                            //Trim left&right from letters and '
                                            if (f1.value == amountStr)
                                            {
                                                newFields.Add(f1);
                                                f_left = f_left + 1;
                                                continue;
                                            }
                                            else
                                            {
                                                // If the amount text is not found literally, the
                                                // value is retried after mapping look-alike letters
                                                // to digits. If it is still not found, the field
                                                // simply takes the amount text.
                                                int amountPos = f1.value.IndexOf(amountStr);
                                                if (amountPos < 0)
                                                {
                                                    f1.value = Trim.Characters(f1.value);
                                                    amountPos = f1.value.IndexOf(amountStr);
                                                }
                                                if (amountPos < 0)
                                                {
                                                    f1.value = amountStr;
                                                    newFields.Add(f1);
                                                    f_left = f_left + 1;
                                                    continue;
                                                }
                                                else
                                                {
                                                    field pFNew;
                                                    // The first split's left part is overwritten by the
                                                    // second split. Only the amount is added, and the
                                                    // text after it goes back into the current slot,
                                                    // with f_left unchanged, for the next pass.
                                                    f1.Split(amountPos, out f1, out pFNew);
                                                    amountPos = amountStr.Length;
                                                    pFNew.Split(amountPos, out f1, out pFNew);

                                                    newFields.Add(f1);
                                                    Fields[f_left] = pFNew;
                                                }

                                            }
                                        }
                                        else
                                            if (Matching.Quantity(qtString))
                                            {
                                                // A recognised quantity replaces the field text with
                                                // its trimmed form.
                                                f1.value = qtString;
                                                newFields.Add(f1);
                                                f_left = f_left + 1;
                                                continue;
                                            }
                                            else
                                                if ((SplitPos = f1.SplitPosition()) > 0)
                                                {
                                                    //Split value
                                                    f1.Split(SplitPos, out f1, out f2);
                                                    if(f1.value.Length>0)
                                                        newFields.Add(f1);
                                                    
                                                    if (f2.value.Length > 0)
                                                        newFields.Add(f2);

                                                    f_left = f_left + 1;
                                                    continue;
                                                }
                                                else
                                                {
                                                    // The next field is read from Fields, not f2.
                                                    // Absorbed fields are skipped by advancing past them
                                                    // plus the current one.
                                                    int mergeAmountCount = MergeAmountFields(ref f1, Fields[f_left + 1], f3, f4);
                                                    if (mergeAmountCount != 0)
                                                    {
                                                        newFields.Add(f1);
                                                        f_left = f_left + mergeAmountCount;
                                                        //+2 because we have 1 field and an offset
                                                        f_left++;
                                                    }
                                                    else
                                                    {
                                                        newFields.Add(f1);
                                                        f_left = f_left + 1;
                                                    }
                                                }
                                    }
                                }

                                modDebug.DumpFields(newFields, 1);

                                Fields = newFields;
                            }
                        }


                        //1. Sort fields
                        ISortClass<field> p;
                        p = new BubbleSort<field>();
                        CF = new CompFields();
                        // Math.Round uses banker's rounding. Example: average line height 25 gives
                        // 12.5, rounded to 12, and a line distance of 4 for the comparer.
                        averageHeight = (int)Math.Round((double)averageLineHeight / 2);
                        CF.Linedist = averageHeight / 3;
                        p.CompFunc = CF;
                        p.Sort(Fields, 0, Fields.Count - 1);

                        //Add fields to AllLines
                        int i;
                        // Ids follow the sorted order and are assigned before fields are grouped
                        // into lines.
                        for (i = 0; i <= Fields.Count - 1; i++)
                        {
                            Fields[i].Id = i;
                        }
                        // Every line is sorted by left border.
                        ISortClass<field> fLSort = new BubbleSort<field>();
                        fLSort.CompFunc = new CompFieldsLeft();

                        //Sort every single line by each field's left border
                        int T1 = 0, T2 = 0;
                        // T1 holds the bottom of a line's first field and T2 the bottom of its
                        // last added field. Example with average line height 30 (half 15): bottoms
                        // 100, 110 and 122 share a line. A bottom of 135 starts a new one, because
                        // it is 35 from 100 even though only 13 from 122.
                        for (int j = 0; j < Fields.Count; j++)
                        {
                            field f = Fields[j];
                            //drop spaces. they are not allowed any more
                            if (f.value.Trim().Length > 0)
                            {
                                //in some cases 2 lines are so close to each other
                                //that even a small deviation yields 2 lines int the same band
                                //we'll forgive a small difference in the vertiucal axis
                                //or small deviations in height
                                //forgive differences in bottom
                                //allow more deviations in the bottom for big lable fonts
                                if (!((Math.Abs(T2 - f.Bottom) <= averageHeight) && (Math.Abs(T1 - f.Bottom) <= averageLineHeight)) || (l == null))
                                {
                                    // A finished line is put in left-to-right order before a new
                                    // one is started.
                                    if (l != null)
                                        fLSort.Sort(l.fields, 0, l.fields.Count - 1);
                                    T1 = f.Bottom;
                                    T2 = f.Bottom;
                                    l = new Line();
                                    l.fields.Add(Fields[j]);
                                    AllLines.Add(l);
                                }
                                else
                                {
                                    T2 = f.Bottom;
                                    l.fields.Add(f);
                                }
                            }
                        }
                        // sort the remaining line, if any
                        if (l != null)
                        {
                            fLSort.Sort(l.fields, 0, l.fields.Count - 1);
                        }

                        modDebug.DumpLines(AllLines, averageHeight);

                        for (i = 0; i <= AllLines.Count - 1; i++)
                        {
                            l = AllLines[i];

                            // The 9999 and -1 start values are always replaced because every line
                            // holds at least one field. DistLower of the first line and DistUpper
                            // of the last keep 9999.
                            l.Bottom = -1;
                            l.Top = 9999;
                            l.Left = 9999;
                            l.Right = -1;

                            l.DistLower = 9999;
                            l.DistUpper = 9999;
                            //Get min/max values of lines and sort fields by lines
                            int j;
                            for (j = 0; j <= l.fields.Count - 1; j++)
                            {
                                field f = l.fields[j];
                                f.SheetIndex = SheetIndex;

                                l.Top = Math.Min(l.Top, f.Top);
                                l.Bottom = Math.Max(l.Bottom, f.Bottom);
                                l.Left = Math.Min(l.Left, f.Left);
                                l.Right = Math.Max(l.Right, f.Right);
                            }
                        }

                        ISortClass<Line> LS;
                        // Line gaps are computed only after the lines themselves are sorted.
                        LS = new BubbleSort<Line>();
                        LS.CompFunc = new CompLines();
                        LS.Sort(AllLines, 0, AllLines.Count - 1);

                        // DistLower of a line and DistUpper of the line before it are the same
                        // gap: the distance from the earlier line's bottom to this line's top.
                        for (i = 1; i <= AllLines.Count - 1; i++)
                        {
                            AllLines[i].DistLower = Math.Abs(AllLines[i - 1].Bottom - AllLines[i].Top);
                            AllLines[i - 1].DistUpper = AllLines[i].DistLower;
                            modDebug.DumpLine(AllLines[i]);
                        }

                        for (i = 0; i <= AllLines.Count - 1; i++)
                        {
                            l = AllLines[i];
                            lineValues = "Line buffer: ";
                            //Set Index for each field in line
                            int j;
                            for (j = 0; j <= (l.fields).Count - 1; j++)
                            {
                                field f = l.fields[j];
                                f.lIndex = i;
                                f.posL = j;

                                // lIndex and posL record each field's line and its place in that
                                // line in final order; the custom search quality starts at zero.
                                f.CustomSearchQuality = 0;

                                lineValues = lineValues + " (" + j.ToString() + ") '" + f.value + "', ";
                            }
                            l.dbuf = lineValues;
                        }
                    }
                    
                    // This also runs when no fields were found, giving a page with no lines but
                    // real sheet dimensions. The page is cached before it is returned.
                    thisPage = new CPage();
                    thisPage.Index = SheetIndex;
                    thisPage.Lines = AllLines;
                    thisPage.AverageLineHeight = averageLineHeight;
                    thisPage.MaxHeight = Reco.FreeText.Pages[SheetIndex].Height;
                    thisPage.MaxWidth = Reco.FreeText.Pages[SheetIndex].Width;

                    gPreProcPages.Add(PageKey, thisPage);
                    return thisPage;
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        internal void InitSegmentMergeWidth(int SheetIndex)
        {
            Reco.InitSegmentMergeWidth(SheetIndex);
        }
        
        internal int PageCount
        {
            get
            { return Reco.PageCount; }
        }
    }    
}
