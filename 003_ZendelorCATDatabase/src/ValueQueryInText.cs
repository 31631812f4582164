/*
 * Wraps one KeyQuery that searches a single column for free text, given either as a string or as a
 * FreeText object, with word-bound, char-mode and match-quality settings fixed at construction.
 * Both _Init overloads build a fresh KeyQuery and apply the settings in the same order.
 * Constructors that leave a setting out use Exact, IgnoreCase and EWordBounds.RespectBoth, while
 * the FreeText constructor needs all of them. RowQuery takes the inner KeyQuery through Query() as
 * a row filter, so a later SortByQuality on this wrapper reaches that filter too. Used alone,
 * ResultList and Execute ask the KeyQuery for a list or a generator of matching values.
 */
namespace Zendelor.CAT.Database {
	using Zendelor.CAT;

    // --------------------------------------------------------------------------
    // Contains all user presettings for a _STRING_CONTENT_ORIENTED_ 'Table' search
    // --------------------------------------------------------------------------
    public class ValueQueryInText {
        //---------------------------------------------------------------------------
        // 'Global' members
        //---------------------------------------------------------------------------
        private KeyQuery _oKeyQuery;
        
        //---------------------------------------------------------------------------
        // Construction, Destruction
        //---------------------------------------------------------------------------
        void _Init(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, EWordBounds iWordBounds
        ) {
            _oKeyQuery = new KeyQuery (oColumn);
            // The text goes in before the word bounds, and unlike the other wrappers no completion
            // mode is set here.
            _oKeyQuery.SetFreeText (sSearchText);
            _oKeyQuery.SetWordBounds (iWordBounds);
            // Char mode and match quality are written to the match configuration as ints cast from
            // the enums.
            _oKeyQuery._oDbKeyMatchCfg.SetCharMode ((int)iCharMode);
            _oKeyQuery._oDbKeyMatchCfg.SetMatchQuality ((int)iMatchQuality);
        }

		// oFreeText[in] has to be a valid pointer (!= null)
		void _Init(
			DataColumn oColumn, FreeText oFreeText, EMatchQuality iMatchQuality, ECharMode iCharMode, EWordBounds iWordBounds
		)
		{
			_oKeyQuery = new KeyQuery(oColumn);
			// Same steps as the string version, with the FreeText object passed to SetFreeText
			// instead.
			_oKeyQuery.SetFreeText(oFreeText);
			_oKeyQuery.SetWordBounds(iWordBounds);
			_oKeyQuery._oDbKeyMatchCfg.SetCharMode((int)iCharMode);
			_oKeyQuery._oDbKeyMatchCfg.SetMatchQuality((int)iMatchQuality);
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
        public ValueQueryInText(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode, EWordBounds iWordBounds
        ) {
            _Init(oColumn, sSearchText, iMatchQuality, iCharMode, iWordBounds);
        }

        /// <summary>
        /// Overloads without a char mode use IgnoreCase; those without a match quality use Exact.
        /// </summary>
        public ValueQueryInText(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, EWordBounds iWordBounds
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, ECharMode.IgnoreCase, iWordBounds);
        }

        public ValueQueryInText(
                DataColumn oColumn, string sSearchText, ECharMode iCharMode, EWordBounds iWordBounds
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, iCharMode, iWordBounds);
        }

        public ValueQueryInText(
                DataColumn oColumn, string sSearchText, EWordBounds iWordBounds
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, iWordBounds);
        }

        /// <summary>
        /// Overloads without a word-bounds argument use EWordBounds.RespectBoth.
        /// </summary>
        public ValueQueryInText(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality, ECharMode iCharMode
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, iCharMode, EWordBounds.RespectBoth);
        }

        public ValueQueryInText(
                DataColumn oColumn, string sSearchText, EMatchQuality iMatchQuality
        ) {
            _Init (oColumn, sSearchText, iMatchQuality, ECharMode.IgnoreCase, EWordBounds.RespectBoth);
        }

        public ValueQueryInText(
                DataColumn oColumn, string sSearchText, ECharMode iCharMode
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, iCharMode, EWordBounds.RespectBoth);
        }

        public ValueQueryInText(
                DataColumn oColumn, string sSearchText
        ) {
            _Init (oColumn, sSearchText, EMatchQuality.Exact, ECharMode.IgnoreCase, EWordBounds.RespectBoth);
        }

		/// <summary>
		/// This is the only FreeText constructor; it has no shorthand forms, so every setting must
		/// be given.
		/// </summary>
		public ValueQueryInText(
			DataColumn oColumn, FreeText oFreeText, EMatchQuality iMatchQuality, ECharMode iCharMode, EWordBounds iWordBounds
		) {
			_Init(oColumn, oFreeText, iMatchQuality, iCharMode, iWordBounds);
		}

		#region global property setting 
		/// <summary>
		/// Write-only and forwarded to the KeyQuery, so it can be changed after construction, even
		/// after the wrapper has been added to a RowQuery.
		/// </summary>
		public bool SortByQuality { set { _oKeyQuery.SetSortingMode (value); } }
        #endregion

        //---------------------------------------------------------------------------
        // Execute, ResultList, GetGenerator
        //---------------------------------------------------------------------------
        public DataValueList ResultList()         { return _GetResult (0); }
        public DataValueList ResultList(int iMaxCount) { return _GetResult (iMaxCount); }
        public DataValueGenerator Execute()       { return _GetGenerator ( );  }
    } // End of Class ValueQueryInText
} // End of namespace
