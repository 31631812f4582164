/*
 * Wraps one KeyQuery that searches a single column by pattern, set up once at construction either
 * as a regular expression or, when bShellLike is true, through SetGlobbing. Every constructor
 * funnels into _Init; left-out settings default to Exact match quality, IgnoreCase and bShellLike
 * false, and completion is always set to No. RowQuery takes the inner KeyQuery through Query() as
 * a row filter and gets the same object, so a later SortByQuality on this wrapper reaches that
 * filter too. Used alone, ResultList and Execute ask the KeyQuery for a list or a generator of
 * matching values.
 */
namespace Zendelor.CAT.Database {
	using Zendelor.CAT;

    // --------------------------------------------------------------------------
    // Contains all user presettings for a _STRING_CONTENT_ORIENTED_ 'Table' search
    // --------------------------------------------------------------------------
    public class RegexpValueQuery {
        //---------------------------------------------------------------------------
        // 'Global' members
        //---------------------------------------------------------------------------
        private KeyQuery _oKeyQuery;
        
        //---------------------------------------------------------------------------
        // Construction, Destruction
        //---------------------------------------------------------------------------
        void _Init(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, bool bShellLike
        ) {
            // Each _Init call starts from a fresh KeyQuery on the given column.
            _oKeyQuery = new KeyQuery (oColumn);
            // The same text is set either as a glob pattern or as a regular expression, depending
            // on this flag, never both.
            if (bShellLike)
                _oKeyQuery.SetGlobbing (sSearchText);
            else
                _oKeyQuery.SetRegexp (sSearchText);
            // Completion mode is fixed to No for pattern searches, unlike StringValueQuery, which
            // takes it from the caller.
            _oKeyQuery.SetCompletionMode (ECompletionMode.No);
            // Char mode and match quality go straight to the KeyQuery's match configuration, as
            // ints cast from the enums.
            _oKeyQuery._oDbKeyMatchCfg.SetCharMode ((int)iCharMode);
            _oKeyQuery._oDbKeyMatchCfg.SetMatchQuality ((int)iMatchQuality);
        }

        /// <summary>
        /// iMaxCount reaches KeyQuery.GetResult unchanged; the parameterless ResultList passes 0.
        /// </summary>
        DataValueList _GetResult(int iMaxCount) {
            return _oKeyQuery.GetResult (iMaxCount);
        }

        /// <summary>
        /// Returns a generator over the same KeyQuery instead of a finished list.
        /// </summary>
        DataValueGenerator _GetGenerator() {
            return _oKeyQuery.GetGenerator ( );
        }

        //---------------------------------------------------------------------------
        // Inlined methods
        //---------------------------------------------------------------------------
        internal KeyQuery Query() { return _oKeyQuery; }

        //---------------------------------------------------------------------------
        // (Re)Construction
        //---------------------------------------------------------------------------
        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, iCharMode, false);
        }

        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality
        ) {
            // Overloads without a char mode use IgnoreCase; those without a match quality use
            // Exact.
            _Init (oColumn, sSearchText, iMatchQuality, ECharMode.IgnoreCase, false);
        }

        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText, ECharMode iCharMode
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, iCharMode, false);
        }

        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, false);
        }

        /// <summary>
        /// Only the overloads with a bool argument can turn on shell-like matching; the rest pass
        /// false.
        /// </summary>
        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, bool bShellLike
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, iCharMode, bShellLike);
        }

        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, bool bShellLike
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, ECharMode.IgnoreCase, bShellLike);
        }

        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText, ECharMode iCharMode, bool bShellLike
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, iCharMode, bShellLike);
        }

        public RegexpValueQuery(
                DataColumn oColumn, string sSearchText, bool bShellLike
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, bShellLike);
        }

        //---------------------------------------------------------------------------
        // 'Global' propertiy setting
        //---------------------------------------------------------------------------
        public bool SortByQuality { set { _oKeyQuery.SetSortingMode (value); } }

        //---------------------------------------------------------------------------
        // Execute, ResultList, GetGenerator
        //---------------------------------------------------------------------------
        public DataValueList ResultList()         { return _GetResult (0); }
        public DataValueList ResultList(int iMaxCount) { return _GetResult (iMaxCount); }
        public DataValueGenerator Execute()       { return _GetGenerator ( );  }
    } // End of Class RegexpValueQuery
} // End of namespace
