using System;
using System.Text.RegularExpressions;
using BRAROZO.X4D.CAT.Internal;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Collections.Concurrent;
using System.Threading;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT;
namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>
    /// This class is part of Lookup results. See <see cref="Lookup.Matches()"/> for general information.<br/><br/>
    /// Once a Row match for a given table and given parameters has been determined, 
    /// this class gives that match a representation that makes it easier to access 
    /// and interpret.
    /// </summary>
    public class RowMatch : IIndexed
    {
        internal Row _oRow = null;
        internal Lookup _oLookup = null;
        internal TabMatch _oTabMatch { get { return _oLookup._oTabMatch; } }
        internal String[] _oColNames = null;
        List<CaptureCombination> _oRowMatchInfo = null;
        /// <summary>
        /// Represents the row that was matched.
        /// </summary>
        public Row Row { get { return _oRow; } }
        /// <summary>
        /// This collection comprises the combinations of captures for the Row. In general, there are multiple combinations, 
        /// because each key of a given match column may be instantiated multiple times. With more than one match column, 
        /// the number of combinations is limited by <see cref="Lookup.MaxCombinations"/>, if that is set.
        /// </summary>
        public ReadOnlyCollection<CaptureCombination> CaptureCombinations { get { return GetCombinations(); } }
        internal RowMatch(Lookup oLookup, int iRow)
        {
            _oLookup = oLookup;
            // The row handle is created from the lookup's table and the raw row index, so the
            // table must still be the one the lookup was configured with.
            _oRow = new Row(oLookup._oTab, iRow);
            // One name slot per match column of the last executed configuration, so the array
            // parallels the column indices used by the match engine.
            _oColNames = new String[_oTabMatch.MatchColCnt()];
            for (int i = 0; i < _oColNames.Length; i++)
            {
                String oName = _oTabMatch.MatchColName(i);
                // A name beginning with a carriage return carries a prefix; only the text after
                // the last carriage return is kept, so "\rA\rName" becomes "Name".
                if (oName != null && oName.StartsWith("\r"))
                {
                    int iPos = oName.LastIndexOf("\r");
                    oName = oName.Substring(iPos + 1);
                }
                _oColNames[i] = oName;
            }
            _oRowMatchInfo = new List<CaptureCombination>();

            // Positioning the shared match state on this row must precede the selection loop,
            // because every CaptureCombination reads the current selection from that shared state.
            _oTabMatch.SetRow(iRow);
            int iCombinationCnt = 0;
            // Each pass records the current selection and advances; the loop ends when the
            // selection becomes invalid or NextSelection reports no further one.
            while (_oTabMatch.SelectionValid())
            {
                if (_oLookup.MaxCombinations > 0)
                {
                    // The combination limit applies only with more than one match column; a single
                    // column keeps all of its combinations even when MaxCombinations is set.
                    if (_oTabMatch.MatchColCnt() > 1)
                    {
                        // The counter is compared before it is incremented, so with
                        // MaxCombinations of 3 exactly three combinations are added and the fourth
                        // pass breaks.
                        if (iCombinationCnt++ >= _oLookup.MaxCombinations)
                        {
                            break;
                        }
                    }
                }
                // The combination is built while the shared state still points at this selection,
                // so it must be created before NextSelection moves on.
                CaptureCombination oCombination = new CaptureCombination(this);
                _oRowMatchInfo.Add(oCombination);
                if (!_oTabMatch.NextSelection())
                {
                    break;
                }
            }
        }
        private ReadOnlyCollection<CaptureCombination> GetCombinations()
        {
            // A new read-only wrapper is returned on each access; it reflects the internal list,
            // which is filled only in the constructor.
            return new ReadOnlyCollection<CaptureCombination>(_oRowMatchInfo);
        }
#region IIndexed
        /// <exclude />
        public int Index { get { return _oRow.Index; } }
#endregion
    }
    /// <summary>
    /// The central class of this CAT API. It searches the keys of a table's match columns in free texts or input strings 
    /// and yields the matching rows. For more specific information on the results, see <see cref="Lookup.Matches()" />.
    /// <em>Always</em> finish configuring the instance <em>before</em> requesting matches, because the configuration is
    /// prepared once and re-used internally.
    /// <br/><br/><b>Column configuration</b>
    /// <br/><br/>Internally, a Lookup instance operates with column indices. Column indices parallel the order in which match columns 
    /// were added by calling <see cref="Lookup.AddMatchColumn(string)" /> and its overloads. API function variants that employ column
    /// indices are the following:<br/> <br/>
    /// <ul><li> <see cref="Lookup.Matches(int[])" /></li>
    /// <li><see cref="Lookup.MatchingRowIndices()" /></li> <li><see cref="Lookup.MatchingRowIndices(int[])" /></li></ul><br/>
    /// Every call to <see cref="Lookup.AddMatchColumn(string)" /> returns an instance of <see cref="LookupColumn" />, which can be used 
    /// to associate the match column with an id. Ids can then select match columns in <see cref="Lookup.Matches(string[])" />.
    /// <br/><br/>
    /// Capture filtering in lookups for tables employs regular expressions. For more explanation, see the pages: <a href="CATRegularCaptureFiltering.htm">Regular capture filtering</a> and <a href="CATCaptureValueCopying.htm">capture value copying</a>.<br/>
    /// </summary>
    public class Lookup : Disposer
    {
        #region IInternal
        internal Table _oTab = null;
        /// <summary>
        /// Derived from the table on every access, so these are valid only while _oTab is set.
        /// </summary>
        internal int _iTab { get { return _oTab._iTab; } }
        internal DataSet _oDataSet { get { return _oTab._oDataSet; } }
        internal List<LookupColumn> _oMatchColumns = null;
        internal List<KeyColumn> _oKeyColumns = null;
        internal List<FreeText.FreeText> _oLocFreeTextList = null;
        internal FreeText.FreeText _oGlbFreeText = null;
        /// <summary>
        /// One match state per lookup; its configuration is set once and reused until a
        /// configuration change clears _bConfigured.
        /// </summary>
        internal TabMatch _oTabMatch = new TabMatch();
        internal bool DebugCfg { get; set; }
        internal bool UseThreads { get; set; }
        /// <summary>
        /// Reset by every configuration method and by disposal, so the next Execute rebuilds the
        /// match configuration.
        /// </summary>
        private bool _bConfigured = false;
        #endregion
        #region API - construction
        /// <summary>
        /// The constructor requires the Table that is to be searched. 
        /// </summary>
        /// <param name="oTable">The table over whose string indices to search</param>
        public Lookup(Table oTable) { Init(oTable, null); }
        /// <summary>
        /// The constructor requires a Table and a FreeText instance.
        /// </summary>
        /// <param name="oTable">The table over whose string indices to search</param>
        /// <param name="oFreeText">The free text used by match columns that are added without a free text of their own</param>
        public Lookup(Table oTable, FreeText.FreeText oFreeText) { Init(oTable, oFreeText); }
        /// <summary>
        /// This method adds a Column to the set of match columns, thereby making the Lookup configuration
        /// more specific. To obtain the set of all match columns, see <see cref="Lookup.MatchColumns"/>.
        /// </summary>
        /// <param name="sColumn">The match column name</param>
        /// <returns>A LookupColumn specification which allows further configuration of this match column.</returns>
        public LookupColumn AddMatchColumn(String sColumn) { return AddMatchCol(sColumn, null, null); }
        /// <summary>
        /// This method adds a Column to the set of match columns, thereby making the Lookup configuration
        /// more specific, and it configures the column's options from the given <see cref="ColumnOptions" />.<br/>
        /// To obtain the set of all match columns, see <see cref="Lookup.MatchColumns"/>.
        /// </summary>
        /// <param name="sColumn">The match column name</param>
        /// <param name="iOptions">Choices among predefined ColumnOptions</param>
        /// <returns>A LookupColumn specification which allows further configuration of this match column.</returns>
        public LookupColumn AddMatchColumn(String sColumn, ColumnOptions iOptions) { 
            // AddMatchCol sets default boundaries and key length first; Init then applies the
            // given options on top of those defaults.
            return AddMatchCol(sColumn, null, null).Init(iOptions); 
        }
        /// <summary>
        /// This method adds a Column to the set of match columns, thereby making the Lookup configuration
        /// more specific, and it lets the column be matched against the given <a href="CATSegFreeText.htm">segmented free text</a> instance.
        /// <br/><em>See also:</em> <seealso cref="AddMatchColumn(string,string)" /><br/>
        /// To obtain the set of all match columns, see <see cref="Lookup.MatchColumns"/>.
        /// </summary>
        /// <param name="sColumn">The match column name</param>
        /// <param name="oFreeText">The free text to match the column's keys against</param>
        /// <returns>A LookupColumn specification which allows further configuration of this match column.</returns>
        public LookupColumn AddMatchColumn(String sColumn, FreeText.FreeText oFreeText) { return AddMatchCol(sColumn, oFreeText, null); }

        /// <summary>
        /// This method adds a Column to the set of match columns, thereby making the Lookup configuration
        /// more specific, and it lets the column be matched against the given <a href="CATSegFreeText.htm">segmented free text</a> instance.
        /// The column's options are configured from the given <see cref="ColumnOptions" />.<br/>
        /// To obtain the set of all match columns, see <see cref="Lookup.MatchColumns"/>.
        /// </summary>
        /// <param name="sColumn">The match column name</param>
        /// <param name="oFreeText">The free text to match the column's keys against</param>
        /// <param name="iOptions">Choices among predefined ColumnOptions</param>
        /// <returns>A LookupColumn specification which allows further configuration of this match column.</returns>
        public LookupColumn AddMatchColumn(String sColumn, FreeText.FreeText oFreeText, ColumnOptions iOptions) { 
            return AddMatchCol(sColumn, oFreeText, null).Init(iOptions); 
        }
        /// <summary>
        /// This method adds a Column to the set of match columns, thereby making the Lookup configuration
        /// more specific. Unlike the overloads <see cref="AddMatchColumn(string)"/> and <see cref="AddMatchColumn(string,FreeText)" />,
        /// this method takes the input as a string, which is matched as a whole.
        /// For more information, see the document page 
        /// <b><a href="CATRegularCaptureFiltering.htm" >Regular Capture Filtering</a></b>. To obtain the set of all match 
        /// columns, see <see cref="Lookup.MatchColumns"/>.
        /// </summary>
        /// <param name="sColumn">The match column name</param>
        /// <param name="sInput">The input string</param>
        /// <returns>A LookupColumn specification which allows further configuration of this match column.</returns>
        public LookupColumn AddMatchColumn(String sColumn, String sInput) { return AddMatchCol(sColumn, null, sInput); }
        /// <summary>
        /// This method adds a Column to the set of match columns, thereby making the Lookup configuration
        /// more specific. Unlike the overloads <see cref="AddMatchColumn(string)"/> and <see cref="AddMatchColumn(string,FreeText)" />,
        /// this method takes the input as a string, which is matched as a whole. The column's options are configured
        /// from the given <see cref="ColumnOptions" />.<br/> 
        /// To obtain the set of all match columns, see <see cref="Lookup.MatchColumns"/>.
        /// </summary>
        /// <param name="sColumn">The match column name</param>
        /// <param name="sInput">The input string</param>
        /// <param name="iOptions">Choices among predefined ColumnOptions</param>
        /// <returns>A LookupColumn specification which allows further configuration of this match column.</returns>
        public LookupColumn AddMatchColumn(String sColumn, String sInput, ColumnOptions iOptions) { 
            return AddMatchCol(sColumn, null, sInput).Init(iOptions); 
        }
        /// <summary>
        /// This method adds a Column to the set of match columns, whose keys are compared to the given pattern.<br/>
        /// For more information on filter match columns, see the document page 
        /// <b><a href="CATRegularCaptureFiltering.htm" >Regular Capture Filtering</a></b>.
        /// </summary>
        /// <param name="sColumn">The column wich is to be subjected to pattern matching</param>
        /// <param name="sPattern">A regular expression pattern to compare to captures</param>
        /// <param name="oOptions">Additional options, such as case insensitivity</param>
        /// <returns>A LookupColumn specification which allows further configuration of this filter match column</returns>
        public LookupColumn AddFilterColumn(String sColumn, String sPattern, RegexOptions oOptions) { return AddMatchCol(sColumn, null, sPattern).Init(oOptions); }
        /// <summary>
        /// This method adds a Column to the set of match columns, whose keys are compared to the given pattern with default options.<br/>
        /// For more information on filter match columns, see the document page 
        /// <b><a href="CATRegularCaptureFiltering.htm" >Regular Capture Filtering</a></b>.
        /// </summary>
        /// <param name="sColumn">The column wich is to be subjected to pattern matching</param>
        /// <param name="sPattern">A regular expression pattern to compare to captures</param>
        /// <returns>A LookupColumn specification which allows further configuration of this filter match column</returns>
        public LookupColumn AddFilterColumn(String sColumn, String sPattern) { return AddFilterColumn(sColumn, sPattern, new RegexOptions()); }
        /// <summary>
        /// Invoking this method adds a Column instance to the enumeration of <a href="CATKeyColumns.htm">key columns</a>, thereby providing reference values by which 
        /// to sort the match results. 
        /// </summary>
        /// <param name="sColumn">The name of a key column</param>
        /// <returns>The column that was made a key column</returns>
        public KeyColumn AddKeyColumn(String sColumn) { return AddKeyCol(sColumn); }
        #endregion
        #region API - matching
        /// <summary>
        /// This API function executes the lookup over all match columns and creates the enumeration of matches.<br/>
        /// <h2>Results of a Lookup</h2><br/>The result consists of one <see cref="RowMatch" /> for every matching Row. 
        /// A row that matches multiple times occurs only once; its capture combinations reflect the distinct matches.
        /// The number of rows can be limited by <see cref="Lookup.MaxMatchingRows"/>.<br/><br/>
        /// If matching exceeds the timeout of 60 seconds, a <see cref="TimeoutException"/> is thrown.<br/><br/><em>See also:</em> <see cref="RowMatch" /><br/>
        /// </summary>
        /// <returns>The Lookup's set of matches</returns>
        public RowMatchCollection Matches() { return this.Match(AllIndices()); }

        /// <summary>
        /// Use this API function to produce a subset of the query results. Instead of using all of the match columns,
        /// an index list restricts the match columns taken into account.<br/> <br/><em>See also:</em> <see cref="RowMatch" />, <see cref="Lookup.Matches()"/> <see cref="Lookup.Matches(string[])"/><br/>
        /// </summary>
        /// <param name="oIdxArr">Match columns to consider</param>
        /// <returns>The Lookup's set of matches restricted to certain column indices</returns>
        public RowMatchCollection Matches(int[] oIdxArr) { return this.Match(oIdxArr); }
        /// <summary>
        /// Use this API function to produce a subset of the query results. Instead of using all of the match columns,
        /// an Id array restricts the match columns taken into account. In order to limit columns, it is necessary 
        /// to assign Ids to the match columns. Unknown Ids are ignored.<br/> <br/><em>See also:</em> <see cref="RowMatch" />, <see cref="Lookup.Matches()"/> <see cref="Lookup.Matches(int[])"/>
        /// </summary>
        /// <param name="oIdArr">Match columns to consider by their Ids</param>
        /// <returns>The Lookup's set of matches restricted to certain ColIds</returns>
        public RowMatchCollection Matches(String[] oIdArr) {
            // Unknown or null ids yield no index, so an array of only unknown ids produces an
            // empty result rather than all columns.
            return this.Match(ColIndices(oIdArr));
        }

        /// <summary>
        /// This API function yields the indices of the rows that match.<br/><br/><em>See also:</em> <seealso cref="Matches()"/>
        /// </summary>
        /// <returns>The Lookup's set of matching Rows</returns>
        public int[] MatchingRowIndices() { return this.GetMatchingRows(AllIndices()); }

        /// <summary>
        /// This API function yields the indices of the rows that match, but the column set is restricted through an index array.<br/><br/><em>See also:</em> <seealso cref="Matches(int[])"/>
        /// </summary>
        /// <returns>The Lookup's set of matching Rows</returns>
        public int[] MatchingRowIndices(int[] oIdxArr) { return this.GetMatchingRows(oIdxArr); }
        #endregion
        #region API - properties
        /// <summary>
        /// Choose the way in which the set of matches is sorted. See <see cref="SortingMode" />.<br/>
        /// Only call this setter <strong><em>before</em></strong> using the matching API: 
        /// <a href="#Matches()">Matches</a>, <a href="#Matches(int[])">Matches(int[])</a>, <a href="#Matches(string[])">
        /// Matches(string[])</a>, <a href="#MatchingRowIndices()">MatchingRowIndices()</a> and <a href="#MatchingRowIndices(int[])">
        /// MatchingRowIndices(int[])</a>.
        /// </summary>
        public SortingMode SortingMode { get; set; }
        /// <summary>
        /// Choose the maximum number of Matched Rows. The default is <c>0</c>, meaning no limit.
        /// The value of this setting does not affect the number of captures or capture combinations in any one match.
        /// This setting should be configured
        /// before calling <a href="#Matches()">Matches()</a>, <a href="#Matches(int[])">Matches(int[])</a>, <a href="#Matches(string[])">
        /// Matches(string[])</a>, <a href="#MatchingRowIndices()">MatchingRowIndices()</a> or <a href="#MatchingRowIndices(int[])">
        /// MatchingRowIndices(int[])</a>.
        /// </summary>
        public int MaxMatchingRows { get; set; }
        /// <summary>
        /// Choose for every single Row match the maximum number of Capture Combinations. The default is <c>0</c>, meaning no limit.
        /// With only one match column, this setting does not limit the combinations of a row.
        /// </summary>
        public int MaxCombinations { get; set; }
        /// <summary>
        /// Choose <see cref="LookupConstraints" /> limiting which captures are valid combinations of captures. 
        /// By default, there are no constraints. <em>This should be configured before 
        /// calling <a href="#Matches()">Matches()</a>, <a href="#Matches(int[])">Matches(int[])</a>, <a href="#Matches(string[])">Matches(string[])</a>, 
        /// <a href="#MatchingRowIndices()">MatchingRowIndices()</a> 
        /// or <a href="#MatchingRowIndices(int[])">MatchingRowIndices(int[])</a>.</em>
        /// </summary>
        public LookupConstraints Constraints { get; set; }
        /// <summary>
        /// This property allows accessing the list of match columns that were created for the Lookup.
        /// </summary>
        public ReadOnlyCollection<LookupColumn> MatchColumns { get { return new ReadOnlyCollection<LookupColumn>(_oMatchColumns); } }
        /// <summary>
        /// If this setting is set to true, the lookup is executed without selecting capture combinations,
        /// which saves the cost of producing them. It should be configured before requesting matches.
        /// </summary> 
        public bool SuppressSelection { get; set; }
        #endregion
#region IInit
        private void Init(Table oTab, FreeText.FreeText oFreeText)
        {
            // A fresh lookup starts unconfigured, so the first matching call builds its
            // configuration.
            _bConfigured = false;
            _oTab = oTab;
            _oMatchColumns = new List<LookupColumn>();
            _oKeyColumns = new List<KeyColumn>();
            _oLocFreeTextList = null;
            _oGlbFreeText = oFreeText;
            this.Constraints = new LookupConstraints();
            // Runs after the list was set to null, so here it only makes the cleared state
            // explicit and disposes nothing.
            ClearFreeTextList();
        }
#endregion
#region internals

        private LookupColumn AddMatchCol(String sColumn, FreeText.FreeText oFreeText, String sInput)
        {
            // Adding a column changes the configuration, so the prepared match state must be
            // rebuilt on the next query.
            _bConfigured = false;
            if (sInput == null)
            {
                // A column matched against free text needs either its own free text or the
                // lookup's global one; with neither the assertion fails.
                if (_oGlbFreeText == null) { Msg.Assert(oFreeText != null, "oFreeText != null", "AddMatchCol"); }
                if (oFreeText == null)
                {
                    oFreeText = _oGlbFreeText;
                }
                else if (GetFreeTextId(oFreeText) == -1)
                {
                    if (_oLocFreeTextList == null) { _oLocFreeTextList = new List<FreeText.FreeText>(); }
                    _oLocFreeTextList.Add(oFreeText);
                }
            }

            // The column indexer throws when the table has no column of that name, before any
            // match column is added.
            Column oCol = _oTab[sColumn];
            // The new column's index equals the current count, which keeps indices parallel to the
            // order of adding.
            int iMCol = _oMatchColumns.Count;
            if (sInput == null)
            {
                _oMatchColumns.Add(new LookupColumn(this, iMCol, oCol, oFreeText));
            }
            else
            {
                FreeText.FreeText ft = null;
                if (oFreeText != null)
                {
                    // With a free text given, the input string goes into a text derived from it
                    // rather than into the given text itself.
                    ft = oFreeText.AddDerived();
                }
                else
                { if (_oLocFreeTextList == null) { _oLocFreeTextList = new List<FreeText.FreeText>(); }
                    ft = new FreeText.FreeText();
                    // UsrFlag marks texts created here, which ClearFreeTextList later disposes;
                    // texts passed in by the caller never get this flag.
                    ft.UsrFlag = true;
                    _oLocFreeTextList.Add(ft);
                }
                ft.InitWithString(sInput);
                _oMatchColumns.Add(new LookupColumn(this, iMCol, oCol, ft));
            }
            LookupColumn column = _oMatchColumns[iMCol];
            if (sInput == null)
            {
                // Free-text columns match whole segments by default; string-input columns match
                // the whole input instead.
                column.Options.Boundaries.WholeSegments = true;
                // A minimal key length of zero keeps keys of any length.
                column.Options.MinimalKeyLength = 0;
            }
            else
            {
                column.Options.Boundaries.WholeInput = true;
                // The raw input is kept because Execute passes it as an inline free text when the
                // column has no free text.
                column._sInput = sInput;
                column.Options.MinimalKeyLength = 0;
            }
            return column;
        }
        private KeyColumn AddKeyCol(String sColumn)
        {
            _bConfigured = false;
            Column oCol = _oTab[sColumn];
            KeyColumn oKeyCol = new KeyColumn(oCol);
            _oKeyColumns.Add(oKeyCol);
            return oKeyCol;
        }
#endregion
#region internal
        private void Execute(int[] oIdxArr)
        {
            // Null means all match columns.
            if (oIdxArr == null) { Execute(AllIndices()); return; }
            // An empty column selection leaves the match state untouched, so callers must not read
            // earlier results as if they were fresh.
            if (oIdxArr.Length == 0) { return; }
            // Also used in the timeout message, so the message always states the configured value.
            int iTimeout = 60;
            if (!_bConfigured)
            {
                // The free-text set and the configuration tree are disposed after SetCfg, so the
                // match state must not depend on them beyond that call.
                using (FtxtSet ftxtSet = new FtxtSet())
                using (Data oCfg = new Data()) // temporary 
                {
                    if (DebugCfg)
                    {
                        oCfg.CreateChildInt("LogFlags", 113);
                        oCfg.CreateChildInt("LogFlags", 114);
                    }
                    // Threaded execution is always requested; without UseThreads it is turned into
                    // pseudo threads.
                    oCfg.CreateChildBool("Threads", true);
                    if (!UseThreads) { oCfg.CreateChildBool("PseudoThreads", true); }
                    oCfg.CreateChildInt("SmallRowCnt", 100);
                    oCfg.CreateChildInt("RowBitBound", 1000);
                    oCfg.CreateChildInt("HugeKeyCnt", 10000);
                    oCfg.CreateChildInt("Timeout", iTimeout);
                    if (this.SuppressSelection) { oCfg.CreateChildBool("NoSelect", true); }
                    if (this.MaxCombinations > 0)
                    {
                        oCfg.CreateChildInt("MaxCombinations", this.MaxCombinations);
                    }
                    // A null or trivial constraint set writes no Selector node at all.
                    if (Constraints != null && !Constraints.IsTrivial)
                    {
                        oCfg.SetToNewSucc("Selector");
                        // DisjointResults is written only without AllCombinations, because keeping
                        // all combinations overrides disjointness.
                        if (Constraints.DisjointResults && !Constraints.AllCombinations)
                        {
                            oCfg.CreateChildBool("DisjointResults", true);
                        }
                        if (Constraints.AllCombinations) { oCfg.CreateChildBool("NoFilter", true); }
                        if (Constraints.CompactResults) { oCfg.CreateChildBool("Optimize", true); }
                        if (!Constraints.TrivialConstraint)
                        {
                            oCfg.SetToNewSucc("Constraint");
                            if (Constraints.VerticalLines > 0) { oCfg.CreateChildInt("VerticalLines", Constraints.VerticalLines); }
                            if (Constraints.FirstIsLineAnchor) { oCfg.CreateChildBool("FirstIsLineAnchor", true); }
                            if (Constraints.WithinPage) { oCfg.CreateChildBool("WithinPage", true); }
                            if (Constraints.WithinLine) { oCfg.CreateChildBool("WithinLine", true); }
                            // Each SetToNewSucc is paired with SetToPred so later children land on
                            // the enclosing node; the Constraint node closes before the Selector
                            // node.
                            oCfg.SetToPred();
                        }
                        oCfg.SetToPred();
                    }
                    oCfg.CreateChildStr("Tab", _oTab.Name);
                    // Modes other than the four listed add no sort flag; quality and deviation
                    // sorting fall back to the key as a second criterion.
                    switch (this.SortingMode)
                    {
                        case SortingMode.ByRowId:
                            oCfg.CreateChildBool("SortByRowId", true);
                            break;
                        case SortingMode.ByQuality:
                            oCfg.CreateChildBool("SortByQual", true);
                            oCfg.CreateChildBool("SortByKey", true);
                            break;
                        case SortingMode.ByDeviation:
                            oCfg.CreateChildBool("SortByDist", true);
                            oCfg.CreateChildBool("SortByKey", true);
                            break;
                        case SortingMode.Alphabetically:
                            oCfg.CreateChildBool("SortByKey", true);
                            break;
                    }
                    if (MaxMatchingRows > 0) { oCfg.CreateChildInt("MaxMatches", this.MaxMatchingRows); }
                    // Counts only columns with inline string input, so their references run
                    // "Str:0", "Str:1" in order, independent of column index.
                    int iFtxtCount = 0;
                    for (int iCfg = 0; iCfg < _oMatchColumns.Count; iCfg++)
                    {
                        LookupColumn oMCol = _oMatchColumns[iCfg];
                        FreeText.FreeText oFtxt = oMCol.FreeText;
                        String sRef = null;
                        StrPair[] oAttr = null;
                        // A column whose FreeText was set to null is passed as an inline text
                        // holding its stored input string.
                        if (oFtxt == null)
                        {
                            sRef = "Str:" + iFtxtCount;
                            iFtxtCount++;
                            oAttr = new StrPair[] { new StrPair("Id", sRef), new StrPair("SrcId", "0") };
                            oCfg.CreateChildStr("FreeText", oMCol._sInput, oAttr);
                        }
                        else
                        {
                            int iFtxtId = GetFreeTextId(oFtxt);
                            // A free text assigned to the column after it was added and never
                            // registered with the lookup has no id and is rejected here.
                            if (iFtxtId < 0) { throw Msg.Exception("invalid FreeText for lookup column " + oMCol.Column.Name); }
                            sRef = "Ftxt:" + iFtxtId;
                            // Several columns sharing one free text add the same "Ftxt:"
                            // reference, keyed by the free text id.
                            ftxtSet.Add(sRef, oFtxt._oFtxt);
                        }
                        oCfg.SetToNewSucc("Col");
                        oCfg.SetAttVal("Ftxt", sRef);
                        // Spaces become underscores and the column index is prefixed, so column
                        // "Unit Price" at index 2 gets the id "2_Unit_Price".
                        oCfg.SetAttVal("Id", iCfg + "_" + oMCol._oCol.Name.Replace(" ", "_"));
                        if (oMCol.Excluding) { oCfg.CreateChildBool("Excluding", true); }
                        DataSet.DumpColCfg(oCfg, oMCol._oCol, oMCol.Options);
                        oCfg.SetToPred(); // pred of custom Col
                    }
                    foreach (KeyColumn oKeyCol in _oKeyColumns)
                    {
                        oCfg.SetToNewSucc("KeyCol");
                        oCfg.CreateChildStr("Col", oKeyCol.Column.Name);
                        if (oKeyCol.IgnoreCase)
                        { oCfg.CreateChildBool("NoCase", true); }
                        if (!CharSet.IsEmpty((CharSet)oKeyCol.IgnoreDictionaryCharacters)) { oCfg.CreateChildStr("SkipDict", oKeyCol.IgnoreDictionaryCharacters); }
                        oCfg.SetToPred();
                    }
                    _oTabMatch.SetCfg(oCfg, _oTab._oDataSet._oDbBase, ftxtSet);
                }
                // Set only after SetCfg returns; an exception earlier leaves the lookup
                // unconfigured, so the next call retries.
                _bConfigured = true;
            }
            {
                int iMatchStatus = _oTabMatch.Execute(oIdxArr);
                // Status 2 signals that matching exceeded the timeout; other statuses pass without
                // an exception.
                if (iMatchStatus == 2)
                {
                    String sMsg = "Matching has exceeded the timeout of " + iTimeout + " seconds";
                    throw new TimeoutException(sMsg);
                }
            }
        }

        private int[] GetMatchingRows(int[] oIdxArr)
        {
            Execute(oIdxArr);
            List<int> oRowList = new List<int>();

            _oTabMatch.FirstRow();
            do
            {
                long iRow = _oTabMatch.CurrRow();
                // A negative row marks the end of the results; a row above Int32.MaxValue cannot
                // become an int index and also stops the walk.
                if ((iRow < 0) || (iRow > Int32.MaxValue))
                {
                    break;
                }
                oRowList.Add((int)iRow);
                // The row limit is also applied here, so the returned array never has more than
                // MaxMatchingRows entries when it is positive.
                if (MaxMatchingRows > 0 && MaxMatchingRows == oRowList.Count) { break; }
            }
            while (_oTabMatch.NextRow());

            return oRowList.ToArray();
        }

        private RowMatchCollection Match(int[] oIdxArr)
        {
            if (oIdxArr == null) { return Match(AllIndices()); }
            // Empty selections return an empty-looking collection without running the match.
            if (oIdxArr.Length == 0) { return new RowMatchCollection(this); }
            this.Execute(oIdxArr);
            return new RowMatchCollection(this);
        }
        private int[] AllIndices()
        {
            int[] oIdxArr = new int[this._oMatchColumns.Count];
            for (int iMCol = 0; iMCol < oIdxArr.Length; iMCol++) { oIdxArr[iMCol] = iMCol; }
            return oIdxArr;
        }
        private int[] ColIndices(String[] oIdArr)
        {
            if (oIdArr == null) { return AllIndices(); }
            List<int> oIdxList = new List<int>();
            foreach (String sId in oIdArr)
            {
                if (sId == null) { continue; }

                for (int iIdx = 0; iIdx < _oMatchColumns.Count; iIdx++)
                {
                    string sLookupColId = _oMatchColumns[iIdx]._sId;
                    if (sLookupColId == null) { continue; }
                    if (sId == sLookupColId)
                    {
                        oIdxList.Add(iIdx);
                        // Only the first match column with an equal id is taken per requested id;
                        // comparison is ordinal and case-sensitive here.
                        break;
                    }
                }
            }
            // Indices follow the order of the given ids, and a repeated id adds its column index
            // twice.
            return oIdxList.ToArray();
        }

        /// <summary>
        /// Id 0 is the global free text, and id n is the nth local one; two instances are the same
        /// text when they share the same page handle.
        /// </summary>
        private int GetFreeTextId(FreeText.FreeText oFreeText)
        {
            FreeText.FreeText.CheckValid(oFreeText);
            if (FreeText.FreeText.Valid(_oGlbFreeText))
            {
                if (oFreeText._oPages.IntPtr == _oGlbFreeText._oPages.IntPtr) { return 0; }
            }
            if (_oLocFreeTextList == null) { return -1; }
            for (int iFT = 0; iFT < _oLocFreeTextList.Count; iFT++)
            {
                if (!FreeText.FreeText.Valid(_oLocFreeTextList[iFT])) { continue; }
                if (oFreeText._oPages.IntPtr != _oLocFreeTextList[iFT]._oPages.IntPtr) { continue; }
                return iFT + 1;
            }
            return -1;
        }
        internal FreeText.FreeText GetFreeTextById(int iId)
        {
            if (_oLocFreeTextList == null) { return _oGlbFreeText; }
            // Ids outside 1..Count, including 0, resolve to the global free text.
            if ((0 < iId) && (iId <= _oLocFreeTextList.Count)) { return _oLocFreeTextList[iId - 1]; }
            return _oGlbFreeText;
        }
        private void ClearFreeTextList()
        {
            if (_oLocFreeTextList == null) { return; }
            foreach (var item in _oLocFreeTextList)
            {
                // Only texts created by this lookup carry UsrFlag, so caller-owned texts are never
                // disposed here.
                if (item != null && item.UsrFlag) { item.Dispose(); }
            }
            _oLocFreeTextList = null;
        }
#endregion
#region Disposer
        protected override void CleanupUnmanagedObjects()
        {
            // Local texts are released before the match state, and the state reference is cleared
            // so later use fails instead of reaching freed memory.
            ClearFreeTextList();
            _bConfigured = false;
            _oTabMatch.Dispose();
            _oTabMatch = null;
        }
#endregion
    }
    /// <summary>
    /// This class refines the "Constraints" clause of the configuration a Lookup.
    /// </summary>
    public class LookupConstraints
    {

        /// <summary>
        /// Configure this property if the results of multiple match columns must be disjoint. 
        /// It has no effect while <see cref="AllCombinations"/> is set.
        /// </summary>
        /// <returns>the state of disjointness of results</returns>
        public bool DisjointResults { get; set; }
        /// <summary>
        /// Set this property to the maximum allowed number of lines between any two captured segments belonging 
        /// to the same match on a row. A value of zero (default) disables the constraint.
        /// </summary>
        /// <returns>the applied maximum number of lines between captures</returns>
        public bool AllCombinationsPlaceholderNotUsed { get { return false; } }
        public int VerticalLines { get; set; }
        /// <summary>
        /// Configure this property to keep all combinations of captures, without filtering them.
        /// </summary>
        /// <returns>whether capture combinations are left unfiltered</returns>
        public bool AllCombinations { get; set; }

        /// <summary>
        /// Configure this property to make the captures of the first match column serve as line anchors
        /// for combining captures.
        /// </summary>
        /// <returns>whether the first match column anchors combinable captures</returns>
        public bool FirstIsLineAnchor { get; set; }
        /// <summary>
        /// Configuration of this property will ensure that all captures of a combined match reference characters in the 
        /// same page of text.
        /// </summary>
        /// <returns>The constraint for text pages</returns>
        public bool WithinPage { get; set; }
        /// <summary>
        /// Configuration of this property will ensure that all captures of a combined match reference characters in the 
        /// same line of text.
        /// </summary>
        /// <returns>The constraint for text lines</returns>
        public bool WithinLine { get; set; }
        /// <summary>
        /// Configure this property to have the results optimized into a compact form.
        /// </summary>
        /// <returns>whether the results are compacted</returns>
        public bool CompactResults { get; set; }
        /// <summary>
        /// True when none of the positional constraints is set; then no Constraint node is written.
        /// </summary>
        internal bool TrivialConstraint
        {
            get
            {
                if (VerticalLines > 0) { return false; }
                if (FirstIsLineAnchor) { return false; }
                if (WithinPage) { return false; }
                if (WithinLine) { return false; }
                return true;
            }
        }
        /// <summary>
        /// True only when neither the selector flags nor any positional constraint is set; then no
        /// Selector node is written.
        /// </summary>
        internal bool IsTrivial
        {
            get
            {
                if (DisjointResults) { return false; }
                if (CompactResults) { return false; }
                if (AllCombinations) { return false; }
                return TrivialConstraint;
            }
        }
    }
    /// <summary>
    /// An instance of this class is obtained when calling one of the methods <see cref="Lookup.AddMatchColumn(string)" />
    /// <see cref="Lookup.AddMatchColumn(string,FreeText)" />, <see cref="Lookup.AddMatchColumn(string,string,ColumnOptions)" />,
    /// <see cref="Lookup.AddMatchColumn(string,FreeText,ColumnOptions)" />, <see cref="Lookup.AddFilterColumn(string,string,RegexOptions)" />
    /// or <see cref="Lookup.AddFilterColumn(string,string)" />. The returned instance allows additional configuration of
    /// an individual match column.
    /// </summary>
    public class LookupColumn
    {
        #region internal
        internal Column _oCol = null;
        internal Lookup _oLookup = null;
        internal int _iIdx = -1;
        internal String _sId = null;
        internal String _sInput = null;
        #endregion
        #region API - properties
        /// <summary>
        /// This property allows retrieving or setting the segmented free text object associated with the Lookup Match
        /// Column. By default, it is the free text given when adding the column, or else the free text 
        /// passed to the Lookup constructor.
        /// </summary>
        /// <returns>The current free-text instance of the lookup match column</returns>
        public FreeText.FreeText FreeText { get; set; }
        /// <summary>
        /// This property configures the match column as excluding.
        /// </summary>
        /// <returns>The <code>Excluding</code> setting of the Lookup column</returns>
        public bool Excluding { get; set; }
        /// <summary>
        /// A Column options instance to be used, if the Column options are to be set individually.
        /// </summary>
        /// <returns>The Column's Options</returns>
        public Options Options { get; set; }

        /// <summary>
        /// This property allows accessing the Column that was added as a Lookup match column.
        /// </summary>
        public Column Column { get { return _oCol; } }

        /// <summary>
        /// This property assigns or reads an id corresponding to the added column. Ids must be unique among the
        /// match columns of a Lookup, regardless of case. They select match columns in <see cref="Lookup.Matches(string[])"/>.
        /// </summary>
        public String Id { get { return _sId; } set { SetId(value); } }
        #endregion
        #region internal
        internal LookupColumn(Lookup oLookup, int iIdx, Column oCol, FreeText.FreeText oFreeText)
        {
            this.Options = new Options();
            this.FreeText = oFreeText;
            _oLookup = oLookup;
            _oCol = oCol;
            _iIdx = iIdx;
            _sId = null;
            _sInput = null;
        }
        internal LookupColumn Init(ColumnOptions iOptions)
        {
            // Options may have been set to null by the caller, so a fresh instance is created
            // before applying the choices.
            if (this.Options == null) { this.Options = new BRAROZO.X4D.CAT.Database.Options(); }
            this.Options.Init(iOptions);
            return this;
        }
        internal LookupColumn Init(RegexOptions oOptions)
        {
            // Replaces the whole options object, discarding the defaults set by AddMatchCol.
            this.Options = new BRAROZO.X4D.CAT.Database.Options(oOptions);
            return this;
        }
        private void SetId(String sId)
        {
            if (sId != null && sId.Length > 0)
            {
                // The id is normalized before comparison and storage, so the stored value may
                // differ from the one assigned.
                Util.Normalize(ref sId);
                Dictionary<String, int> oOthrSet = new Dictionary<String, int>();
                for (int i = 0; i < _oLookup._oMatchColumns.Count; i++)
                {
                    if (i == _iIdx) { continue; }
                    String oOtherId = _oLookup._oMatchColumns[i]._sId;
                    if (oOtherId == null) { continue; }
                    // Dictionary.Add throws on a duplicate key, so two other columns with ids
                    // equal regardless of case already fail here.
                    oOthrSet.Add(oOtherId.ToLower(), 0);
                }
                // Adding the new id to the set of the other ids throws when it equals one of them
                // regardless of case, and the id is then left unchanged.
                oOthrSet.Add(sId.ToLower(), 0);
                _sId = sId;
                return;
            }
            // Null or empty removes the id, so the column can no longer be selected by id.
            _sId = null;
        }
        #endregion
    }
    /// <summary>
    /// The instance represents a key column of the Lookup's Table. Key columns can be added using
    /// <see cref="Lookup.AddKeyColumn(string)"/>.
    /// </summary>
    public class KeyColumn
    {
        #region internal
        internal Column _oCol = null;
        #endregion
        #region API
        /// <summary>
        /// This property yields the column to which the instance refers.
        /// </summary>
        public Column Column { get { return _oCol; } }
        /// <summary>
        /// A sign whether or not keys should be compared case-insensitively.
        /// </summary>
        public bool IgnoreCase { get; set; }
        /// <summary>
        /// This property lists characters that are skipped when matching keys.<br/><br/>
        /// <em>Set the property to the empty string to disable</em>
        /// </summary>
        public String IgnoreDictionaryCharacters { get; set; }
        #endregion
        #region internal
        internal KeyColumn(Column oCol)
        {
            _oCol = oCol;
        }

        #endregion
    }
}
