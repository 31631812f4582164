/*
 * DataSet wraps a native DbBase handle and exposes its tables as Table objects indexed by
 * position. Loading, from a directory or from an external pointer, fills the handle and then
 * rebuilds the table list; unloading detaches all tables before clearing the handle. The internal
 * accessors for columns, rows and keys are addressed by table, column and key or row numbers, and
 * each checks for disposal first. DumpColCfg turns column match Options into a Data configuration
 * tree, which InitKeyMatch hands to a KeyMatchIt.
 */
using BRAROZO.X4D.CAT.Internal;

using System;
using System.Collections.Generic;



namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>DataSet
    /// </summary>
    public partial class DataSet : Hndl
    {
        public void LoadFromDirectory(string sBasePath) { Load(sBasePath); }
        public void InitWithExternalPointer(IntPtr p) { Load(p); }

        /// <summary>Loads a dataset from a directory.
        /// </summary>
        /// <param name="sBasePath"></param>
        void Load(string sBasePath)
        {
            CheckDisposed("Load(string)");
            // The handle is filled first because InitTables reads the table names from _oDbBase;
            // each reload replaces every Table object.
            _oDbBase.Load(sBasePath);
            InitTables();
        }

        /// <summary>
        /// Same sequence as the directory load, but the native data comes from a pointer supplied
        /// by the caller instead of a directory.
        /// </summary>
        internal void Load(IntPtr p)
        {
            CheckDisposed("Load(IntPtr)");
            _oDbBase.SetInternalPtr(p);
            InitTables();
        }

        public string BaseDirectory { get { return GetBaseDir(); } }

        public void Unload() { Reset(); }

        /// <summary>
        /// Does nothing after disposal. Otherwise the tables are detached before the handle is
        /// cleared, so Table objects still held elsewhere no longer refer to this dataset.
        /// </summary>
        void Reset()
        {
            if (Disposed)
                return;
            ResetTables();
            _oDbBase.Clear();
        }

        string GetBaseDir()
        {
            CheckDisposed("GetBaseDir()");
            return _oDbBase.GetBaseDir();
        }

        public int DataVersion { get { return GetDataVersion(); } }

        int GetDataVersion()
        {
            CheckDisposed("GetDataVersion()");
            // checked: a native version that does not fit in an int throws OverflowException
            // instead of wrapping.
            return checked((int)_oDbBase.DataVersion());
        }

        public int SoftwareVersion { get { return GetSoftwareVersion(); } }

        int GetSoftwareVersion()
        {
            CheckDisposed("GetSoftwareVersion()");
            return (int)_oDbBase.SoftwareVersion();
        }

        public DateTime CompileTime { get { return GetCompileTime(); } }

        DateTime GetCompileTime()
        {
            CheckDisposed("GetCompileTime()");
            string sIn = _oDbBase.CompileTime();
            // DateTime.Parse uses the current culture and throws FormatException if the native
            // string cannot be read as a date.
            return DateTime.Parse(sIn);
        }

        public bool TableExists(string sTable) { return Tables.GetIdx(sTable, true) >= 0 ; }

        public TableCollection Tables { get { return GetTables(); } }

        TableCollection GetTables()
        {
            CheckDisposed("GetTables()");
            return new TableCollection(_oTableList);
        }

        public Table this [ string sTable ] { get { return Tables[sTable]; } }

        internal string[] GetColumnNames(int iTab)
        {
            CheckDisposed("GetColumnNames(string)");
            return _oDbBase.Columns(iTab);
        }

        internal DateTime TabSrcTime(int iTab)
        {
            CheckDisposed("GetSrcTime(int)");
            string sIn = _oDbBase.TabSrcTime(iTab);
            return DateTime.Parse(sIn);
        }

        internal DateTime TabCompileTime(int iTab)
        {
            CheckDisposed("GetSrcTime(int)");
            string sIn = _oDbBase.TabCompileTime(iTab);
            return DateTime.Parse(sIn);
        }

        /// <summary>
        /// Row and key counts are narrowed from the native values with checked casts, as
        /// DataVersion is, so an oversized count throws OverflowException.
        /// </summary>
        internal int GetRowCount( int iTab )
        {
            CheckDisposed("GetRowCount(int)");
            return checked((int)_oDbBase.RowCount(iTab));
        }

        internal int GetKeyCount( int iTab, int iCol )
        {
            CheckDisposed("GetKeyCount(int,int)");
            return checked((int)_oDbBase.KeyCount(iTab, iCol));
        }

        internal string GetKeyValue( int iTab, int iCol, int iKey )
        {
            CheckDisposed("GetKeyValue(int,int,int)");
            return _oDbBase.KeyValue(iTab, iCol, iKey);
        }

        /// <summary>
        /// The third argument is a row index here, not a key: Column.RowVal and Row.GetKey pass a
        /// row and get back the key number stored for that row.
        /// </summary>
        internal int GetKey( int iTab, int iCol, int iKey )
        {
            CheckDisposed("GetKey(int,int,int)");
            return checked((int)_oDbBase.Key(iTab, iCol, (long)iKey));
        }

        /// <summary>
        /// Writes its result into oRes instead of returning it.
        /// </summary>
        internal void GetKeyRowBits( RunLenIt oRes, int iTab, int iCol, int iKey )
        {
            CheckDisposed("GetKeyRowBits(int,int,int,RunLenIt)");
            _oDbBase.KeyRowBits(oRes, iTab, iCol, iKey);
        }

        /// <summary>
        /// Returns null as is, and other input trimmed: whitespace-only input becomes empty, and
        /// text starting with "&lt;" is returned as it stands. Anything else is treated as Base64
        /// of UTF-8 text. For example, " &lt;Fmt/&gt; " becomes "&lt;Fmt/&gt;". Invalid Base64
        /// makes Convert.FromBase64String throw FormatException.
        /// </summary>
        internal static string DecodeConfig( string sFmt )
        {
            if (sFmt == null)
                return sFmt;
            sFmt = sFmt.Trim();
            if (sFmt.Length == 0)
                return sFmt;
            if (sFmt.StartsWith("<"))
                return sFmt;
            // base64 encoded
            byte[] v = Convert.FromBase64String(sFmt);
            return new string(System.Text.Encoding.UTF8.GetChars(v));
        }

        /// <summary>
        /// Writes the configuration for matching oCol into oData. The table and column names are
        /// always written, and with null options nothing else is. Sections are opened with
        /// SetToNewSucc and closed with SetToPred, and most options are written only when they are
        /// set or non-zero.
        /// </summary>
        internal static void DumpColCfg(Data oData, Column oCol, Options oOptions)
        {
            // The debug flags are checked before the null return below, which is why oOptions is
            // tested for null here.
            if (oOptions != null && oOptions.DebugCfg)
            {
                oData.CreateChildInt("LogFlags", 113);
                oData.CreateChildInt("LogFlags", 114);
            }

            oData.CreateChildStr("Tab", oCol.Table.Name);
            oData.CreateChildStr("Col", oCol.Name);

            if (oOptions == null)
                return;

            // TxtPar (request parsing)
                oData.SetToNewSucc("TxtPar");
                if (oOptions.IgnoreCase)
                    oData.CreateChildBool("ExpandNoCase", true);
                if (oOptions.HasReplacements)
                {
                    if (oOptions.Replacements.AddStandard)
                        oData.CreateChildInt("ExpandStdClass", 3);
                    foreach (var sSubst in oOptions.Replacements.GetList())
                        oData.CreateChildStr("Replacement", sSubst);
                }
                // _iRexpMode 1 selects Regex and 2 selects Globbing; any other value writes no
                // StringMode.
                if (oOptions._iRexpMode == 1)
                    oData.CreateChildStr("StringMode", "Regex");
                else if (oOptions._iRexpMode == 2)
                    oData.CreateChildStr("StringMode", "Globbing");
                oData.SetToPred();

            // MatchPar (request matching)
                oData.SetToNewSucc("MatchPar");
                // maps

                if (oOptions.ExpandUmlauts)
                    oData.CreateChildBool("ExpandUmlDict", true);
                // Each multi-character replacement entry becomes its own ExpandDict child.
                if (oOptions.MultiCharReplacements != null)
                    foreach (string sEntry in oOptions.MultiCharReplacements)
                        oData.CreateChildStr("ExpandDict", sEntry);

                // Debugging
                if (oOptions.DebugTxt != 0)
                    oData.CreateChildInt("PrtFtxtMode", oOptions.DebugTxt);
                if (oOptions.DebugFlags != 0)
                    oData.CreateChildInt("DebugFlags", (int)oOptions.DebugFlags);

                // Boundaries, MaxDeviation and Region write their own children through their
                // DumpCfg methods.
                if (oOptions.Boundaries != null)
                    oOptions.Boundaries.DumpCfg(oData);
                // Match info is requested only in plain string mode (_iRexpMode 0).
                if (oOptions._iRexpMode == 0)
                    oData.CreateChildBool("GetMatchInfo", true);

                // filter in dictionary
                if (oOptions.MinimalKeyLength > 0)
                    oData.CreateChildInt("MinLenDict", oOptions.MinimalKeyLength);

                // A gap size, fill character or minimum length of zero or less is omitted.
                int iMaxGapSize = oOptions.MaxGapSize;
                if (iMaxGapSize > 0)
                    oData.CreateChildInt("MaxAbsGapSize", iMaxGapSize);

                if (oOptions.PreferDistOverLength)
                    oData.CreateChildBool("CmpByDist", true);

                int iFillChar = oOptions.IgnoreLeadingCharacter;
                if (iFillChar != 0)
                    oData.CreateChildInt("FillChar", iFillChar);
                if (oOptions.IgnoreInputWhitespace)
                    oData.CreateChildInt("SkipSepTxt", 3); // white spaces
                if (oOptions.WithinLine)
                    oData.CreateChildBool("WithinLine", true);
                if (oOptions.WithinPage)
                    oData.CreateChildBool("WithinPage", true);
                // Block matching is expressed as fork characters from the Unicode categories Zs
                // (space separators), Pd (dash punctuation) and Po (other punctuation).
                if (oOptions.EnableBlockMatch)
                    oData.CreateChildStr("ForkChars", @"[\p{Zs}\p{Pd}\p{Po}]");
                if (oOptions.IgnoreDictionaryWhitespace)
                    oData.CreateChildBool("SkipSpaceDict", true); // white spaces
                // Character sets are cast to string and written only when CharSet.IsEmpty reports
                // them non-empty.
                if (!CharSet.IsEmpty(oOptions.IgnoreInputCharacters))
                    oData.CreateChildStr("SkipTxt", (string)oOptions.IgnoreInputCharacters);
                if (!CharSet.IsEmpty(oOptions.IgnoreDictionaryCharacters))
                    oData.CreateChildStr("SkipDict", (string)oOptions.IgnoreDictionaryCharacters);
                if (!CharSet.IsEmpty(oOptions.AdditionalNonWordCharacters))
                    oData.CreateChildStr("WordSep", (string)oOptions.AdditionalNonWordCharacters);
                if (!CharSet.IsEmpty(oOptions.AdditionalWordCharacters))
                    oData.CreateChildStr("WordChars", (string)oOptions.AdditionalWordCharacters);
                if (!CharSet.IsEmpty(oOptions.TrimLeft))
                    oData.CreateChildStr("TrimLeft", (string)oOptions.TrimLeft);
                if (!CharSet.IsEmpty(oOptions.TrimRight))
                    oData.CreateChildStr("TrimRight", (string)oOptions.TrimRight);
                if (!CharSet.IsEmpty(oOptions.DictionaryStopCharacters))
                    oData.CreateChildStr("DictStops", (string)oOptions.DictionaryStopCharacters);
                if (oOptions.MinimalStopLength > 0)
                    oData.CreateChildInt("MinStopLen", oOptions.MinimalStopLength);
                if (oOptions.MinimalMatchLength > 0)
                    oData.CreateChildInt("MinMatchLen", oOptions.MinimalMatchLength);
                // Start and stop arrays are written as one space-separated string through
                // ArrToString.
                if (oOptions.StartArr != null && oOptions.StartArr.Length > 0)
                    oData.CreateChildStr("StartArr", ArrToString(oOptions.StartArr));
                if (oOptions.StopArr != null && oOptions.StopArr.Length > 0)
                    oData.CreateChildStr("StoptArr", ArrToString(oOptions.StopArr));
                // TxtEnd is TextBeg + TextLength: TextBeg 10 and TextLength 5 give TxtBeg 10 and
                // TxtEnd 15. A TextBeg of 0 or less is written back into the caller's Options as
                // 0, so TextBeg -3 with length 5 gives only TxtEnd 5.
                if (oOptions.TextBeg > 0)
                    oData.CreateChildInt("TxtBeg", oOptions.TextBeg);
                else
                    oOptions.TextBeg = 0;
                if (oOptions.TextLength > 0)
                    oData.CreateChildInt("TxtEnd", oOptions.TextBeg + oOptions.TextLength);
                if (oOptions.MaxDeviation != null)
                    oOptions.MaxDeviation.DumpCfg(oData);
                if (oOptions.Region != null)
                    oOptions.Region.DumpCfg(oData);

                oData.SetToPred();

            {
                string sCfg = null;
                // A target config is decoded with DecodeConfig and parsed into a temporary Data
                // whose root is renamed "Fmt". That tree is copied into oData and disposed right
                // after the copy.
                if (!string.IsNullOrEmpty(oOptions.TargetConfig))
                {
                    sCfg = DecodeConfig(oOptions.TargetConfig);
                    using(Data oFmt = new Data(sCfg) )
                    {
                        oFmt.SetRootName("Fmt");
                        oFmt.CopyTo(oData, true);
                    }
                }
                // The filter regex goes into a Rexp section holding its definition plus the regex
                // options converted by Regex.CompOptionsToData.
                if (!string.IsNullOrEmpty(oOptions.FilterRegex))
                {
                    oData.SetToNewSucc("Rexp");
                    oData.CreateChildStr("Def", oOptions.FilterRegex);
                    RegularExpressions.Options oRexpOpts = new RegularExpressions.Options(oOptions.FilterOptions);
                    RegularExpressions.Regex.CompOptionsToData(oRexpOpts, oData);
                    oData.SetToPred();
                }


                // filtering
                if (oOptions.FilterColumns != null)
                    foreach (FilterColumn oFlt in oOptions.FilterColumns)
                    {
                        // Null filter entries are skipped. Every other filter becomes a KeyFilter
                        // section with its column and value, plus NoCase, AsRexp or Excluding only
                        // when set.
                        if (oFlt == null)
                            continue;
                        oData.SetToNewSucc("KeyFilter");
                        oData.CreateChildStr("Col", oFlt.Column);
                        oData.CreateChildStr("Val", oFlt.Entry);
                        if (oFlt.IgnoreCase)
                            oData.CreateChildBool("NoCase", true);
                        if (oFlt.IsRegexp)
                            oData.CreateChildBool("AsRexp", true);
						if (oFlt.Excluding)
							oData.CreateChildBool("Excluding", true);
                        oData.SetToPred();
                    }
                }
        }


        /// <summary>
        /// Joins with single spaces, so {3, 7, 12} gives "3 7 12"; null or empty input gives an
        /// empty string.
        /// </summary>
        static string ArrToString( int[] oArr )
        {
            if (oArr == null || oArr.Length < 1)
                return "";
            string sOut = oArr[0].ToString();
            for (int i = 1 ; i < oArr.Length ; ++i)
                sOut += " " + oArr[i].ToString();
            return sOut;
        }

        /// <summary>
        /// Builds the column configuration into a temporary Data and passes it to
        /// oKeyMatchIt.SetCfg, together with the native handle and the free text's native object.
        /// The Data is disposed when the using block ends, right after SetCfg returns.
        /// </summary>
        internal void InitKeyMatch(KeyMatchIt oKeyMatchIt, Column oCol, FreeText.FreeText oFreeText,
                                   Options oOptions)
        {
            CheckDisposed("InitKeyMatch(Column,KeyMatchIt)");
            using (Data oDataCfg = new Data())
            {
                DumpColCfg(oDataCfg, oCol, oOptions);
                oKeyMatchIt.SetCfg(oDataCfg, oCol._oDataSet._oDbBase, oFreeText._oFtxt);
            }
        }

        #region Member variables

        /// <summary>
        /// Detaches each Table by resetting it with nulls before dropping it, so tables held by
        /// callers stop pointing at this dataset.
        /// </summary>
        private void ResetTables()
        {
            foreach (Table oTab in _oTableList)
                oTab.Reset(null, null, 0);
            _oTableList.Clear();
        }

        /// <summary>
        /// The table index is the position in the native name list, which the native accessors use
        /// as iTab.
        /// </summary>
        private void InitTables()
        {
            ResetTables();
            string[] sTableList = _oDbBase.Tables();
            for (int t = 0; t < sTableList.Length; ++t)
            {
                _oTableList.Add(new Table(this, sTableList[t], t));
            }
        }

        internal int TabDataVersion(int iTab)
        {
            CheckDisposed("GetTabDataVersion(int)");
            return checked((int)_oDbBase.TabDataVersion(iTab));
        }

        internal int TabSoftwareVersion(int iTab)
        {
            CheckDisposed("TabSoftwareVersion(int)");
            return (int)_oDbBase.TabSoftwareVersion(iTab);
        }

        #endregion

        /// <summary>
        /// Created with the DataSet and disposed and set to null only in CleanupUnmanagedObjects.
        /// </summary>
        internal DbBase _oDbBase = new DbBase();

        #region Finalization

        protected override void CleanupUnmanagedObjects()
        {
            _oDbBase.Dispose();
            _oDbBase = null;
        }
        #endregion

        #region Debugging
        /// <summary>
        /// Debug output through Glb.Prt: each match's entry and key index, then one line per
        /// capture with page, line, start+length, deviation and text, plus the capture's box when
        /// bBoxes is set.
        /// </summary>
        internal static void PrtMatches( MatchCollection oMatches, bool bBoxes )
        {
            foreach (Match oMatch in oMatches)
            {
                Glb.Prt(string.Format("{0} ({1}):\n", oMatch.Entry, oMatch.Index));
                foreach (Capture oCapture in oMatch.Captures)
                {
                    Glb.Prt(string.Format("  Page {4}, Line {5}: {0}+{1}({2}): \"{3}\" {6}\n", oCapture.CharIndex, oCapture.Length, oCapture.Deviation, oCapture,
                                        oCapture.PageIndex, oCapture.LineIndex, bBoxes ? oCapture.GetBox().ToString() : ""));
                }
            }
            Glb.Prt(string.Format("{0} matches found\n", oMatches.Count));
        }

        /// <summary>
        /// Row-match variant: prints the row index, then the captures of each capture combination
        /// in the same format.
        /// </summary>
        internal static void PrtMatches( RowMatchCollection oMatches, bool bBoxes )
        {
            foreach (RowMatch oMatch in oMatches)
            {
                Row oRow = oMatch.Row;
                Glb.Prt(string.Format("{0}:\n", oRow.Index));
                foreach (CaptureCombination oComb in oMatch.CaptureCombinations)
                {
                    Glb.Prt(string.Format("  Captures\n"));
                    foreach (Capture oCapture in oComb.Captures)
                    {
                        Glb.Prt(string.Format("    Page {4}, Line {5}: {0}+{1}({2}): \"{3}\" {6}\n",
                                            oCapture.CharIndex, oCapture.Length, oCapture.Deviation, oCapture,
                                            oCapture.PageIndex, oCapture.LineIndex, bBoxes ? oCapture.GetBox().ToString() : ""));
                    }
                }
            }
            Glb.Prt(string.Format("{0} matches found", oMatches.Count));
        }
        #endregion

        /// <summary>
        /// Filled by InitTables and emptied by ResetTables; list positions equal the table indexes.
        /// </summary>
        List<Table> _oTableList = new List<Table>();
    }
}
