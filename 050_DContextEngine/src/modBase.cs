/*
 * Static helpers that look up master-data rows while retrying different counts of leading zeros,
 * compute overlap ratios for rectangles and intervals, find and check named regions, columns and
 * master-data tables, parse numbers leniently and fill field state. Region lookups return null
 * when the name is not in the collection, while the Check methods throw ApplicationException.
 * FullMatchIgnoringLeadingZeros calls CatDB4Context once per zero prefix tried, so its cost grows
 * with the number of zeros stored in a column. Every method that catches an exception rethrows the
 * same one, keeping its stack trace.
 */
using System;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DRecoResult.Interop;
using System.Globalization;
using DContextEngine.Finders;
using ITable = Zendelor.DRID.Interop.ITable;
using IRegion = Zendelor.DRID.Interop.IRegion;


namespace DContextEngine
{
    static class modBase
    {
        public const int smDeactivated = -1;
        public const int smNormal = 0;
        /// <summary>
        /// A sentinel double far outside the range of ordinary values; csStrNotUsable holds its
        /// text form.
        /// </summary>
        public const double NotUsable = -7.2E-72d;
        /// <summary>
        /// ToString() without a culture formats with the current culture, so the decimal separator
        /// in this string depends on the thread culture when the type is initialized.
        /// </summary>
        public static string csStrNotUsable = NotUsable.ToString(); //Could be anything but as well should not cross border - -7.2e-72 looks best
        /// <summary>
        /// Character set of the four arithmetic operators and parentheses.
        /// </summary>
        public const string trenner = "*+-/()";
        /// <summary>
        /// Character set of !, &amp;, | and parentheses.
        /// </summary>
        public const string ltrenner = "!&|()";
        /// <summary>
        /// The C# escapes leave two backslash characters in this set alongside the punctuation.
        /// </summary>
        public const string csSeparatorDateMerge = ".,;:+-*/\\\\=#";



         /*
         * Sucht Inhalt in Spalte in vorhandenen Datensätzen und ignoriert dabei fehlende führende Nullen.
         * Es werden so viele führende Nullen vorangestellt, wie in der Spalte vorkommen können.
         */
        public static int[] FullMatchIgnoringLeadingZeros(string tableName, object columns, object values, int maxCount)
        {
            // Returns ids of rows in tableName whose columns match values, trying zero prefixes on
            // the last value. A scalar value is searched alone; an array is searched by recursing
            // on all but the last pair first, then completing the match for each id found. The
            // result can be an empty array, and callers get the first non-empty hit, not a union
            // over prefixes.
            try
            {
                int[] result = null;
                int i = 0;
                int cnt = 0;
                string preflead = "";

                int[] tmpIntArr = null;

                // A non-array values argument is treated as one column/value pair, and columns is
                // then read through ToString().
                if (!values.GetType().IsArray)
                {
                    //Assume single field for search
                    string vstr = values.ToString().Replace(" ", "");
                    // Spaces are removed and leading zeros stripped, so the prefixes added below
                    // rebuild every zero count from none upward.
                    vstr = Training.DeleteLeadingZeros(vstr);
                    string cstr = columns.ToString();

                    cnt = 0;
                    preflead = "0";
                    // Probe phase: counts how many of the zero strings 0, 00, 000 and so on find
                    // at least one row under encoding 5, asking for one id each; if 0 and 00 hit
                    // but 000 does not, cnt ends at 2.
                    while (ConvertTo.IntArray(DContextEngine.Finders.CatDB4Context.FullMatch(tableName, new object[] { cstr }, new object[] { preflead }, new object[] { 5 }, 1)).GetUpperBound(0) > -1)
                    {
                        cnt = cnt + 1;
                        preflead = preflead + "0";
                    }
                    preflead = "";
                    // Exact-match phase with encoding 3, trying cnt+1 candidates with 0 to cnt
                    // zeros; with cnt=2 and vstr 45 it tries 45, 045, 0045 and stops at the first
                    // that returns ids.
                    for (i = 0; i <= cnt; i++)
                    {
                        tmpIntArr = ConvertTo.IntArray(DContextEngine.Finders.CatDB4Context.FullMatch(tableName, new object[] { cstr }, new object[] { preflead + vstr }, new object[] { 3 }, maxCount));
                        if (tmpIntArr.GetUpperBound(0) > -1)
                            break; //exit for
                        preflead = preflead + "0";
                    }
                    // If no candidate hit, this is the empty array from the last try.
                    result = tmpIntArr;

                }
                else
                {
                    // Both arguments are normalized to string arrays, and columns and values are
                    // paired by index.
                    string[] tmp_values = ConvertTo.StringArray(values);  // WICHTIG!
                    string[] tmp_columns = ConvertTo.StringArray(columns);

                    // A single-element array falls back to the scalar path, which also strips
                    // spaces and leading zeros.
                    if (tmp_values.GetUpperBound(0) == 0)
                    {
                        result = FullMatchIgnoringLeadingZeros(tableName, tmp_columns[0], tmp_values[0], maxCount);
                    }
                    else
                    {
                        //Try all but last with ignore leading zeros (check is on 2nd.. last in the middle)
                        //Then check if there are fields with same wrong content => OCR error => correct

                        string[] subfields = new string[tmp_columns.GetUpperBound(0) - 0];
                        // These hold every pair except the last; for three pairs they get two
                        // entries each.
                        string[] subvalues = new string[tmp_values.GetUpperBound(0) - 0];
                        for (i = 0; i <= tmp_columns.GetUpperBound(0) - 1; i++)
                        {
                            subfields[i] = tmp_columns[i];
                            subvalues[i] = tmp_values[i];
                        }

                        // Recursing on the shorter prefix narrows the candidate ids before the
                        // last column is examined; recursion ends at the single-pair case.
                        int[] idarr = ConvertTo.IntArray(FullMatchIgnoringLeadingZeros(tableName, subfields, subvalues, maxCount));
                        if (idarr.GetUpperBound(0) > -1)
                        {

                            int id;

                            // Arrays are rebuilt at full length; every column uses encoding 3
                            // except the last, which is set to 5 before each id's probe.
                            subfields = new string[tmp_columns.GetUpperBound(0) + 1];
                            subvalues = new string[tmp_values.GetUpperBound(0) + 1];
                            string[] subencodings = new string[tmp_values.GetUpperBound(0) + 1];


                            for (i = 0; i <= tmp_values.GetUpperBound(0); i++)
                            {
                                subvalues[i] = tmp_values[i];
                                subfields[i] = tmp_columns[i];

                                subencodings[i] = "3"; // k3ExactMatch
                            }
                            subencodings[subencodings.GetUpperBound(0)] = "5"; // 5 for k5ToCaseStructureWithMapping

                            foreach (int idx_loopVariable in idarr)
                            {
                                // For each candidate id, the second-to-last value is replaced by
                                // that row's stored value, so the following lookups are tied to
                                // what the table holds for this id rather than to the input text.
                                id = idx_loopVariable;
                                subencodings[subencodings.GetUpperBound(0)] = "5"; // 5 for k5ToCaseStructureWithMapping

                                //Take cstr of our id except the last as before
                                subvalues[subvalues.GetUpperBound(0) - 1] = CatDB4Context.Select(tableName, subfields[subfields.GetUpperBound(0) - 1], id);

                                cnt = 0;
                                preflead = "0";
                                subvalues[subvalues.GetUpperBound(0)] = preflead;
                                // Same zero-count probe as the scalar path, but with all columns
                                // constrained; cnt counts the successful prefixes for this id.
                                while (ConvertTo.IntArray(DContextEngine.Finders.CatDB4Context.FullMatch(tableName, subfields, subvalues, subencodings, 1)).GetUpperBound(0) > -1)
                                {
                                    cnt = cnt + 1;
                                    preflead = preflead + "0";
                                    subvalues[subvalues.GetUpperBound(0)] = preflead;
                                }

                                // but not the original one without leading zeros (k3extractvalue would be better)
                                preflead = "";
                                subencodings[subencodings.GetUpperBound(0)] = "3"; //were overwritten before with k5ToCaseStructureWithMapping
                                // Tries the input's last value with 0 to cnt zeros prepended; the
                                // first non-empty result returns at once, skipping the remaining
                                // ids.
                                for (i = 0; i <= cnt; i++)
                                {
                                    subvalues[subvalues.GetUpperBound(0)] = preflead + tmp_values[subvalues.GetUpperBound(0)];
                                    tmpIntArr = ConvertTo.IntArray(DContextEngine.Finders.CatDB4Context.FullMatch(tableName, subfields, subvalues, subencodings, maxCount));
                                    if (tmpIntArr.GetUpperBound(0) > -1)
                                    {
                                        result = tmpIntArr;
                                        return result;
                                    }
                                    // Keeps the latest empty result, so an empty array is returned
                                    // when no id yields a hit.
                                    result = tmpIntArr;
                                    preflead = preflead + "0";
                                }
                            }
                        }
                        else
                        {
                          // No row matched the leading pairs, so that empty result is returned
                          // without checking the last column.
                          result = idarr;
                        }
                    }
                }
                
                return result;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
          
        }

        

        /// <summary>
        /// Rectangles are given as left, top, right, bottom. Example: (0,0,10,10) against
        /// (5,5,15,25) intersect in (5,5,10,10), area 25, over the second area 200, giving 0.125.
        /// </summary>
        static public double tGetRectPercentageCoverage(int l1, int t1, int r1, int b1, int l2, int t2, int r2, int b2)
        {
            // Ueberlappungsbereich berechnen.
            // Anteil der Ueberlappung an der Flaeche des zweiten Rechtecks

            try
            {
                double rKoeff = 0;
                // These four tests reject rectangles that lie apart or only share an edge, since a
                // positive overlap needs strict ordering on both axes.
                if (l1 >= r2) return rKoeff;
                if (t1 >= b2) return rKoeff;
                if (r1 <= l2) return rKoeff;
                if (b1 <= t2) return rKoeff;

                int l = (int)Math.Max((double)l1, l2);
                int t = (int)Math.Max((double)t1, t2);
                int r = (int)Math.Min((double)r1, r2);
                int b = (int)Math.Min((double)b1, b2);

                double Widthoverlap = (r - l) * (b - t);
                double DialogFeldWidth = (r2 - l2) * (b2 - t2);
                rKoeff = (double)(Widthoverlap / DialogFeldWidth);

                return rKoeff;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>
        /// Returns the share of interval x3..x4 covered by x1..x2; e.g. (0,10,5,25) overlap over
        /// 5..10, giving 5/20 = 0.25. Touching or separate intervals give 0.
        /// </summary>
        static public double GetLinePercentageCoverage(int x1, int x2, int x3, int x4)
        {
            try
            {
                if (x1 >= x4) return 0;
                if (x2 <= x3) return 0;

                int min = (int)Math.Max(x1, x3);
                int max = (int)Math.Min(x2, x4);
                double overlap = max - min;
                double inputW = x4 - x3;

                return overlap / inputW;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>
        /// Returns true when any region named in the comma-separated NameList lies on the same
        /// sheet index and side as the given rectangle and shares a positive area with it. Names
        /// are trimmed, names not in result are skipped, an empty list gives false, and the first
        /// overlap found ends the search.
        /// </summary>
        static public bool CheckIfSegmentIsUsed(int iLeft, int iTop, int iRight, int iBottom, int SheetIndex, ESheetSide SheetSide, RID result, string NameList)
        {
            try
            {
                IField curField;
                string Vergleich;


                if (NameList.Length == 0)
                    return false;

                string[] VektorNamen = NameList.Split(",".ToCharArray());
                foreach (string csName_loopVariable in VektorNamen)
                {
                    Vergleich = csName_loopVariable.Trim();

                    if (result.Regions.get_ItemExists(Vergleich))
                    {
                        // Listed regions are cast to IField to read sheet placement, so each
                        // listed name must refer to a field-type region.
                        curField = (IField)result.Regions.get_Item(Vergleich);

                        if (curField.SheetIndex == SheetIndex)
                        {
                            if (curField.SheetSide == (int)SheetSide)
                            {
                                // Any overlap counts because the ratio is only tested against
                                // zero, so which rectangle forms the denominator does not change
                                // the outcome.
                                if (tGetRectPercentageCoverage(iLeft, iTop, iRight, iBottom, curField.BoundingBox.Left, curField.BoundingBox.Top, curField.BoundingBox.Right, curField.BoundingBox.Bottom) > 0)
                                    return true;
                            }
                        }
                    }
                }

                return false;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>
        /// Returns the row's named region or null; unlike the RID overload it has no separate
        /// empty-name check.
        /// </summary>
        static public IRegion GetOutputRegion(IRow region, string fieldName)
        {
            try
            {
                IRegion mytable = null;
                if (region.Regions.get_ItemExists(fieldName))
                {
                    mytable = region.Regions.get_Item(fieldName);
                }
                return mytable;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>
        /// Null or empty names return null before the collection is asked.
        /// </summary>
        static public IRegion GetOutputRegion(RID region, string fieldName)
        {
            try
            {
                if (string.IsNullOrEmpty(fieldName))
                    return null;
                if (region.Regions.get_ItemExists(fieldName))
                    return region.Regions.get_Item(fieldName);
                return null;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Throws ApplicationException when fieldName is not a region of result; an empty name
        /// passes without a lookup.
        /// </summary>
        static public void CheckIfFieldExists(RID result, string fieldName)
        {
            try
            {
                if (fieldName.Length > 0)
                {
                    if (!result.Regions.get_ItemExists(fieldName))
                    {
                        throw new ApplicationException("CheckIfFieldExists: Region " + fieldName + " does not exist in result");
                    }
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
           
        }

        /// <summary>
        /// Table-column counterpart of CheckIfFieldExists; names starting with ZZZZZ (ordinal
        /// comparison) are accepted without a lookup.
        /// </summary>
        static public void CheckIfColumnExists(ITable Table, string fieldName)
        {
            try
            {
                if (fieldName.Length > 0 && !fieldName.StartsWith("ZZZZZ", StringComparison.Ordinal))
                {
                    if (!Table.Columns.get_ItemExists(fieldName))
                    {
                        throw new ApplicationException("CheckIfColumnExists: Column " + fieldName + " does not exist in table " + Table.Name);
                    }
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>
        /// Checks the master-data table first and then its column; with bAllowEmpty, a missing
        /// table or column returns quietly instead of throwing.
        /// </summary>
        static public void CheckIfDatabaseColumnExists(string tableName, string columnName, bool bAllowEmpty = false)
        {
            try
            {
                IMasterDataTables masterDataTables = Externals.MasterDataTables;
                
                if (!masterDataTables.get_ItemExists(tableName))
                {
                    if (bAllowEmpty)
                        return;
                    throw new ApplicationException("CheckIfDatabaseColumnExists: Table " + tableName + " does not exist");
                }
                if (!masterDataTables.get_Item(tableName).MasterDataColumns.get_ItemExists(columnName))
                {
                    if (bAllowEmpty)
                        return;
                    throw new ApplicationException("CheckIfDatabaseColumnExists: Column " + columnName + " does not exist in table" + tableName);
                }

                return;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }


        // Euro-Format generalized to thousand (.) & decimal sep (,) => double (.)
        static public bool tIsNumeric_Relaxed(string buf)
        {
            // Three attempts with the installed UI culture: the text as given, then with commas
            // turned into dots, then with dots turned into commas; any success gives true and the
            // parsed value is discarded. NumberStyles.Any also admits signs, currency symbols,
            // thousands separators and exponents.
            double amount=0;
            if (Double.TryParse(buf, NumberStyles.Any, CultureInfo.InstalledUICulture, out amount))
                return true;
            else if (Double.TryParse(buf.Replace(",","."), NumberStyles.Any, CultureInfo.InstalledUICulture, out amount))
                return true;
            else if (Double.TryParse(buf.Replace(".", ","), NumberStyles.Any, CultureInfo.InstalledUICulture, out amount))
                return true;
            else return false;
        }
        /// <summary>
        /// Parses expr after turning every comma and dot into the invariant decimal point, so 12,5
        /// becomes 12.5. A text with both separators, such as 1.234,56, becomes 1.234.56, fails to
        /// parse and yields 0; null, empty or unparseable input also yields 0.
        /// </summary>
        static public double tDblVal(string expr)
        {
            try
            {
                string CurDecSep;
                double val = 0;

                CurDecSep = CultureInfo.InvariantCulture.NumberFormat.CurrencyDecimalSeparator;

                if (!string.IsNullOrEmpty(expr))
                {
                    expr = expr.Replace(",", CurDecSep);
                    expr = expr.Replace(".", CurDecSep);
                    if (!Double.TryParse(expr, NumberStyles.Any, CultureInfo.InvariantCulture, out val))
                        val = 0;
                }
                return val;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }


        /**
         * IRegion has no setValue - cast if necessary
         * */
        static private void tRegionSet(ref IField region, ref string value, ref EState state, ref EError errorState, string errorDesc, string conMessage)
        {
            // Writes the text into the field's value, then state, error state, error description
            // and constraint message, in that order; the ref parameters are only read.
            try
            {
                region.Value.Text = value;
                region.State = state;
                region.ErrorState = errorState;
                region.ErrorDescription = errorDesc;
                region.ConstraintMessage = conMessage;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        // IRegion has no setValue - cast if necessary
        static private void tRegionStateSet(ref IRegion region, ref EState state, ref EError errorState, string errorDesc, string conMessage)
        {
            // Same as tRegionSet without the value text, so it accepts any IRegion.
            try
            {
                region.State = state;
                region.ErrorState = errorState;
                region.ErrorDescription = errorDesc;
                region.ConstraintMessage = conMessage;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        static private double Exp10(ref double x)
        {
            try
            {
                // Computes 10 to the power x as exp(x times ln 10); x=2 gives 100 up to
                // floating-point rounding.
                return Math.Exp(x * Math.Log(10));
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>
        /// Returns null for a null or empty name or one not in result.Regions, otherwise the region
        /// itself.
        /// </summary>
        static public IRegion tResult_GetRegion(RID result, string region_name)
        {
            try
            {
                if (string.IsNullOrEmpty(region_name))
                    return null;
                if (result.Regions.get_ItemExists(region_name))
                    return result.Regions.get_Item(region_name);
                return null;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

        /// <summary>
        /// Casts the found region to IField, so a region of another kind throws
        /// InvalidCastException from the cast.
        /// </summary>
        static public IField tResult_GetField(RID result, string region_name)
        {
            try
            {
                if (string.IsNullOrEmpty(region_name))
                    return null;
                if (result.Regions.get_ItemExists(region_name))
                    return (IField)result.Regions.get_Item(region_name);
                return null;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Row counterpart of the RID overload, with the same null and cast behaviour.
        /// </summary>
        static public IField tResult_GetField(IRow row, string region_name)
        {
            try
            {
                if (string.IsNullOrEmpty(region_name))
                    return null;
                if (row.Regions.get_ItemExists(region_name))
                    return (IField)row.Regions.get_Item(region_name);
                return null;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }

        static public string ttGetCurrentUser()
        {
            
            try
            {
                string ret = Environment.UserDomainName + "\\" + Environment.UserName + " On " + Environment.MachineName;
                if (ret.Length > 30)
                    ret = ret.Substring(0, 30);
                return ret;
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
            
        }

    }
}
