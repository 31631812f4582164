/*
 * Wraps one KeyQuery that searches a single column for a plain search string, configured once at
 * construction with a completion mode, a char mode and a match quality. Every constructor funnels
 * into _Init, and those that leave a setting out use Exact, IgnoreCase and ECompletionMode.No.
 * RowQuery takes the inner KeyQuery through Query() as a row filter; since Query() returns the
 * same object, a later SortByQuality on this wrapper reaches that filter too. Used alone,
 * ResultList and Execute ask the KeyQuery for a list or a generator of matching values.
 */
namespace Zendelor.CAT.Database {
	using Zendelor.CAT;

    // --------------------------------------------------------------------------
    // Contains all user presettings for a _STRING_CONTENT_ORIENTED_ 'Table' search
    // --------------------------------------------------------------------------
    public class StringValueQuery {
        //---------------------------------------------------------------------------
        // 'Global' members
        //---------------------------------------------------------------------------
        private KeyQuery _oKeyQuery;
        
        //---------------------------------------------------------------------------
        // Construction, Destruction
        //---------------------------------------------------------------------------
        void _Init(DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, ECompletionMode iCompletionMode) {
            // Each _Init call starts from a fresh KeyQuery on the given column, then sets the
            // search string and its completion mode.
            _oKeyQuery = new KeyQuery (oColumn);
            _oKeyQuery.SetSearchString (sSearchText);
            _oKeyQuery.SetCompletionMode (iCompletionMode);
            // Char mode and match quality are written to the KeyQuery's match configuration
            // directly, as ints cast from the enums.
            _oKeyQuery._oDbKeyMatchCfg.SetCharMode ((int)iCharMode);
            _oKeyQuery._oDbKeyMatchCfg.SetMatchQuality ((int)iMatchQuality);
        }

        /// <summary>
        /// iMaxCount reaches KeyQuery.GetResult unchanged; the parameterless ResultList sends 0.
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
        public StringValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, ECompletionMode iCompletionMode
        ) {
            // The full constructor passes every setting through; all the others are shorthands for
            // it.
            _Init(oColumn, sSearchText, iMatchQuality, iCharMode, iCompletionMode);
        }

        /// <summary>
        /// Overloads without a char mode use IgnoreCase; those without a match quality use Exact.
        /// </summary>
        public StringValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECompletionMode iCompletionMode
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, ECharMode.IgnoreCase, iCompletionMode);
        }

        public StringValueQuery(
                DataColumn oColumn, string sSearchText, ECharMode iCharMode, ECompletionMode iCompletionMode
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, iCharMode, iCompletionMode);
        }

        public StringValueQuery(
                DataColumn oColumn, string sSearchText, ECompletionMode iCompletionMode
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, iCompletionMode);
        }

        /// <summary>
        /// Overloads without a completion argument pass ECompletionMode.No.
        /// </summary>
        public StringValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, iCharMode, ECompletionMode.No);
        }

        public StringValueQuery(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, ECharMode.IgnoreCase, ECompletionMode.No);
        }

        public StringValueQuery(
                DataColumn oColumn, string sSearchText, ECharMode iCharMode
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, iCharMode, ECompletionMode.No);
        }

        public StringValueQuery(
                DataColumn oColumn, string sSearchText
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, ECompletionMode.No);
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
        /// <summary>
        /// Each call goes to the same KeyQuery, so every generator and list comes from one shared
        /// configuration.
        /// </summary>
        public DataValueGenerator Execute()       { return _GetGenerator ( );  }
    } // End of Class StringValueQuery
} // End of namespace
