/*
 * Collects the settings for a row search over one table: per-column filter queries, optional sort
 * columns with a sorting mode each, and global flags for unique results, quality sorting and a
 * match limit. Each AddFilterColumn call builds a StringValueQuery, RegexpValueQuery or
 * ValueQueryInText for the named column and appends its inner KeyQuery to the filter list.
 * RowEnumerator reads the internal fields directly. ResultList and Execute hand this query object
 * itself, not a copy of its settings, to DataRowList or DataRowGenerator.
 */
namespace Zendelor.CAT.Database {
    using System.Collections.Generic;
	using Zendelor.CAT;

    // --------------------------------------------------------------------------
    // Contains all user presettings for a _DATABASE_ORIENTED_ 'row' search
    // --------------------------------------------------------------------------
    public class RowQuery {
        //---------------------------------------------------------------------------
        // 'Global' members
        //---------------------------------------------------------------------------
        internal DataTable _oTable;
        /// <summary>
        /// Holds one KeyQuery per filter, in the order added. Each is the very object the returned
        /// wrapper holds, so setting SortByQuality on that wrapper later changes the filter stored
        /// here.
        /// </summary>
        internal List<KeyQuery> _oFilterColumns;
        /// <summary>
        /// Null until the first sort column is added; the list keeps the sort order, while
        /// _oSortMode maps each column name to its sorting mode.
        /// </summary>
        internal List<DataColumn> _oSortColums;
        internal Dictionary<string, ESortingMode> _oSortMode;
        /// <summary>
        /// Filled through MaxNumberOfMatches, which widens its int; it stays 0 unless set and is
        /// passed on as is, together with the two flags below.
        /// </summary>
        internal long _iMaxMatches = 0;
        internal bool _bSortByQuality = false;
        internal bool _bUnique = false;

        //---------------------------------------------------------------------------
        // (Re)Construction, SetTable
        //---------------------------------------------------------------------------
        void _SetTable(DataTable oTable) {
            _oTable = oTable;
            // The filter list starts empty rather than null, so a query without filters can still
            // be enumerated; the sort collections are left for _AddSortColumn to create.
            _oFilterColumns = new List<KeyQuery>( );
        }

        //---------------------------------------------------------------------------
        // Methods
        //---------------------------------------------------------------------------
        StringValueQuery _AddFilterColumnByString(
            string sColumnName, string sSearchText, EMatchQuality uMatchQuality, ECharMode uCharMode, ECompletionMode uCompletionMode
        ) {
            // Every filter and sort helper finds its column by name through the table's Columns
            // indexer.
            DataColumn oColumn = _oTable.Columns[sColumnName];
            StringValueQuery oStringValueQuery = new StringValueQuery(oColumn, sSearchText, uMatchQuality, uCharMode, uCompletionMode);
            // Appends the wrapper's KeyQuery itself, not a copy, and returns the wrapper so the
            // caller can still adjust it.
            _oFilterColumns.Add (oStringValueQuery.Query ());
            return (oStringValueQuery);
        }

        void _AddFilterColumnByStringArr(
            string sColumnName, string[] oSearchTextArr, EMatchQuality uMatchQuality, ECharMode uCharMode
        ) {
          DataColumn oColumn = _oTable.Columns[sColumnName];
          // Adds one independent filter per search string, each with completion before and behind.
          // An empty array adds none, and no wrappers are returned for adjusting them afterwards.
          foreach (string _SearchText in oSearchTextArr) {
             var oStringValueQuery = new StringValueQuery(oColumn, _SearchText, uMatchQuality, uCharMode, ECompletionMode.Before | ECompletionMode.Behind);
             _oFilterColumns.Add (oStringValueQuery.Query ());
          }
        }

        RegexpValueQuery _AddFilterColumnByRegexp(
            string sColumnName, string sRegexp, EMatchQuality uMatchQuality, ECharMode uCharMode, bool bShellLike
        ) {
            // Pattern filters go through RegexpValueQuery, which sets completion to No; bShellLike
            // picks globbing over a regular expression.
            DataColumn oColumn = _oTable.Columns[sColumnName];
            RegexpValueQuery oRegexpValueQuery = new RegexpValueQuery (oColumn, sRegexp, uMatchQuality, uCharMode, bShellLike);
            _oFilterColumns.Add (oRegexpValueQuery.Query ());
            return (oRegexpValueQuery);
        }

        ValueQueryInText _AddFilterColumnByText(
            string sColumnName, string sSearchText, EMatchQuality uMatchQuality, ECharMode uCharMode, EWordBounds uWordBounds
        ) {
            // Free-text filters go through ValueQueryInText, which sets the word bounds as given.
            DataColumn oColumn = _oTable.Columns[sColumnName];
            ValueQueryInText oValueQueryInText = new ValueQueryInText(oColumn, sSearchText, uMatchQuality, uCharMode, uWordBounds);
            _oFilterColumns.Add(oValueQueryInText.Query());
            return(oValueQueryInText);
        }

		ValueQueryInText _AddFilterColumnByText(
            string sColumnName, FreeText oFreeText, EMatchQuality uMatchQuality, ECharMode uCharMode, EWordBounds uWordBounds
		) {
			// Same steps as the string overload, but the search input is a FreeText object handed
			// on to ValueQueryInText.
			DataColumn oColumn = _oTable.Columns[sColumnName];
			ValueQueryInText oValueQueryInText = new ValueQueryInText(oColumn, oFreeText, uMatchQuality, uCharMode, uWordBounds);
			_oFilterColumns.Add(oValueQueryInText.Query());
			return(oValueQueryInText);
		}

        void _AddSortColumn(string sColumnName, ESortingMode uSortingMode) {
            DataColumn oColumn = _oTable.Columns[sColumnName];
            // Both sort collections are created together on first use, so they are either both
            // null or both present.
            if (_oSortMode == null) {
                _oSortMode = new Dictionary<string, ESortingMode>( );
                _oSortColums = new List<DataColumn>( );
            }
            // Dictionary.Add throws ArgumentException for a name already added. It runs before the
            // list is touched, so a failed call leaves both collections as they were.
            _oSortMode.Add(sColumnName, uSortingMode);
            _oSortColums.Add(oColumn);
        }

        DataRowList _GetResult() {
            // Passes this query object itself rather than a copy of its filters and settings.
            return new DataRowList (this);
        }

        DataRowGenerator _GetGenerator() {
            return new DataRowGenerator (this);
        }

        //---------------------------------------------------------------------------
        // (Re)Construction
        //---------------------------------------------------------------------------
        public RowQuery(DataTable oTable) {
            // A query is tied to one table for its whole life; nothing sets _oTable again later.
            _SetTable (oTable);
        }

        //---------------------------------------------------------------------------
        // 'Global' propertiy setting
        //---------------------------------------------------------------------------
        public bool SortByQuality { set { _bSortByQuality = value; } }
        /// <summary>
        /// Takes values up to int.MaxValue only, though the field is a long.
        /// </summary>
        public int MaxNumberOfMatches { set { _iMaxMatches = value; } }
        /// <summary>
        /// Passed on to the row iterator's global sorting, together with SortByQuality and the
        /// match limit.
        /// </summary>
        public bool UniqueResults { set { _bUnique = value; } }

        //---------------------------------------------------------------------------
        // Column Queries
        //---------------------------------------------------------------------------
        public StringValueQuery AddFilterColumnByString(
            string sColumnName, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, ECompletionMode iCompletionMode
        ) {
            // The AddFilterColumnByString overloads fill left-out settings with Exact match
            // quality, IgnoreCase and ECompletionMode.No.
            return _AddFilterColumnByString (sColumnName, sSearchText, iMatchQuality, iCharMode, iCompletionMode);
        }

        public StringValueQuery AddFilterColumnByString(
                string sColumnName, string sSearchText, EMatchQuality iMatchQuality, ECompletionMode iCompletionMode
        ) {
            return _AddFilterColumnByString (sColumnName, sSearchText, iMatchQuality, ECharMode.IgnoreCase, iCompletionMode);
        }

        public StringValueQuery AddFilterColumnByString(
                string sColumnName, string sSearchText, ECharMode iCharMode, ECompletionMode iCompletionMode
        ) {
            return _AddFilterColumnByString (sColumnName, sSearchText, EMatchQuality.Exact, iCharMode, iCompletionMode);
        }

        public StringValueQuery AddFilterColumnByString(
                string sColumnName, string sSearchText, ECompletionMode iCompletionMode
        ) {
            return _AddFilterColumnByString (sColumnName, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, iCompletionMode);
        }

        public StringValueQuery AddFilterColumnByString(
                string sColumnName, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode
        ) {
            // Without a completion argument, ECompletionMode.No is used, unlike the array
            // overloads, which always use Before | Behind.
            return _AddFilterColumnByString (sColumnName, sSearchText, iMatchQuality, iCharMode, ECompletionMode.No);
        }

        public StringValueQuery AddFilterColumnByString(
                string sColumnName, string sSearchText, EMatchQuality iMatchQuality
        ) {
            return _AddFilterColumnByString (sColumnName, sSearchText, iMatchQuality, ECharMode.IgnoreCase, ECompletionMode.No);
        }

        public StringValueQuery AddFilterColumnByString(
                string sColumnName, string sSearchText, ECharMode iCharMode
        ) {
            return _AddFilterColumnByString (sColumnName, sSearchText, EMatchQuality.Exact, iCharMode, ECompletionMode.No);
        }

        public StringValueQuery AddFilterColumnByString(
                string sColumnName, string sSearchText
        ) {
            return _AddFilterColumnByString (sColumnName, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, ECompletionMode.No);
        }

        public void AddFilterColumnByStringArr(
                string sColumnName, string[] oSearchTextArr, EMatchQuality iMatchQuality, ECharMode iCharMode
        ) {
            // The array overloads default to Exact and IgnoreCase; completion is fixed inside the
            // helper.
            _AddFilterColumnByStringArr (sColumnName, oSearchTextArr, iMatchQuality, iCharMode);
        }

        public void AddFilterColumnByStringArr(
                string sColumnName, string[] oSearchTextArr, EMatchQuality iMatchQuality
        ) {
            _AddFilterColumnByStringArr (sColumnName, oSearchTextArr, iMatchQuality, ECharMode.IgnoreCase);
        }

        public void AddFilterColumnByStringArr(
                string sColumnName, string[] oSearchTextArr, ECharMode iCharMode
        ) {
            _AddFilterColumnByStringArr (sColumnName, oSearchTextArr, EMatchQuality.Exact, iCharMode);
        }

        public void AddFilterColumnByStringArr(
                string sColumnName, string[] oSearchTextArr
        ) {
            _AddFilterColumnByStringArr (sColumnName, oSearchTextArr, EMatchQuality.Exact, ECharMode.IgnoreCase);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp, EMatchQuality iMatchQuality, ECharMode iCharMode, bool bShellLike
        ) {
            // The regexp overloads default to Exact, IgnoreCase and bShellLike false, so the text
            // is set as a regular expression unless bShellLike is passed as true.
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, iMatchQuality, iCharMode, bShellLike);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp, EMatchQuality iMatchQuality, ECharMode iCharMode
        ) {
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, iMatchQuality, iCharMode, false);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp, EMatchQuality iMatchQuality, bool bShellLike
        ) {
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, iMatchQuality, ECharMode.IgnoreCase, bShellLike);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp, EMatchQuality iMatchQuality
        ) {
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, iMatchQuality, ECharMode.IgnoreCase, false);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp, ECharMode iCharMode, bool bShellLike
        ) {
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, EMatchQuality.Exact, iCharMode, bShellLike);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp, ECharMode iCharMode
        ) {
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, EMatchQuality.Exact, iCharMode, false);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp, bool bShellLike
        ) {
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, EMatchQuality.Exact, ECharMode.IgnoreCase, bShellLike);
        }

        public RegexpValueQuery AddFilterColumnByRegexp(
                string sColumnName, string sRegexp
        ) {
            return _AddFilterColumnByRegexp (sColumnName, sRegexp, EMatchQuality.Exact, ECharMode.IgnoreCase, false);
        }

        public ValueQueryInText AddFilterColumnByText(
                string sColumnName, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, EWordBounds iWordBounds
        ) {
            // Text filters take every setting explicitly; the string and FreeText versions differ
            // only in the search input.
            return (_AddFilterColumnByText(sColumnName, sSearchText, iMatchQuality, iCharMode, iWordBounds));
        }

		public ValueQueryInText AddFilterColumnByText(
			string sColumnName, FreeText oFreeText, EMatchQuality iMatchQuality, ECharMode iCharMode, EWordBounds iWordBounds
		) {
			return (_AddFilterColumnByText(sColumnName, oFreeText, iMatchQuality, iCharMode, iWordBounds));
		}

        //---------------------------------------------------------------------------
        // Sort
        //---------------------------------------------------------------------------
        public void AddSortColumn(string sColumnName, ESortingMode iSortingMode) {
            // Sort columns keep the order of these calls; the first one added is the first handed
            // to the row iterator.
            _AddSortColumn (sColumnName, iSortingMode);
        }

        public void AddSortColumn(string sColumnName) {
            // Without a mode, the column sorts with ESortingMode.AsKey.
            _AddSortColumn (sColumnName, ESortingMode.AsKey);
        }

        public void AddSortColumns(string[] oColumnNameArr) {
            // Names are added in array order; a repeated name throws partway, leaving the names
            // before it already added.
            foreach (string sColumnName in oColumnNameArr)
                _AddSortColumn (sColumnName, ESortingMode.AsKey);
        }

        //---------------------------------------------------------------------------
        // Execute, ResultList, GetGenerator
        //---------------------------------------------------------------------------
        public DataRowList ResultList() {
            return _GetResult();
        }

        public DataRowGenerator Execute() {
            // Returns a generator instead of a list; both receive this same query object.
            return _GetGenerator();
        }
    } // End of Class RowQuery
} // End of namespace
