/*
 * Turns a RowQuery into a running row search and yields each hit as a DataRow of the query's
 * table. The constructor hands the query's settings to one of two row iterators, chosen by whether
 * the table has a client: first the filter configurations, then the sort columns with their modes,
 * then the global unique, quality-sorting and max-match settings. MoveNext, Reset and disposal
 * test that property again, so the table's client must stay the same while the enumerator lives.
 */
namespace Zendelor.CAT.Database {
	using System.Collections;
    using System.Collections.Generic;
	using Zendelor.CAT;
    using Zendelor.CAT.Wrap;

    // --------------------------------------------------------------------------
    // An Enumerator for 'RowQuery' searches
    // --------------------------------------------------------------------------
    sealed internal class RowEnumerator : SealedDisposer, IEnumerator<DataRow> {
        // ---------------------------------------------------------------------
        // 'Global' members
        // ---------------------------------------------------------------------
        DataTable  _oTable;
        DataRow  _oCurrent;
        DbRowMatchIt  _oDbRowMatchIt = null;
        Client.RowMatchIt _oClientRowMatchIt = null;

        // ---------------------------------------------------------------------
        // Construction, Destruction
        // ---------------------------------------------------------------------
        public RowEnumerator(RowQuery oRowQuery) {
            _oTable = oRowQuery._oTable;
            if (_oClient != null) {
                _oClientRowMatchIt = new Zendelor.CAT.Database.Client.RowMatchIt (_oClient);
                // Each filter contributes its KeyQuery's match configuration; the KeyQuery objects
                // themselves stay in the RowQuery.
                foreach (KeyQuery oKeyQuery in oRowQuery._oFilterColumns)
                    _oClientRowMatchIt.AddKeyQuery (oKeyQuery._oDbKeyMatchCfg);
                // The sort list is null until RowQuery gets its first sort column, hence the check
                // before the loop.
                if (oRowQuery._oSortColums != null)
                    foreach (DataColumn oSortColumn in oRowQuery._oSortColums) {
                        // The mode is looked up by the column's Name, while RowQuery stored it
                        // under the name passed to AddSortColumn, so those two strings have to be
                        // the same.
                        ESortingMode iSortingMode = oRowQuery._oSortMode[oSortColumn.Name];
                        _oClientRowMatchIt.AddSortColumn (_oTable.Index, oSortColumn.Index, (int)iSortingMode);
                    }
                _oClientRowMatchIt.SetGlobalSorting (oRowQuery._bUnique, oRowQuery._bSortByQuality, oRowQuery._iMaxMatches);
            }
            else {
                _oDbRowMatchIt = new DbRowMatchIt ( );
                foreach (KeyQuery oKeyQuery in oRowQuery._oFilterColumns)
                    _oDbRowMatchIt.AddKeyQuery (_oDbBase, oKeyQuery._oDbKeyMatchCfg);
                if (oRowQuery._oSortColums != null)
                    foreach (DataColumn oSortColumn in oRowQuery._oSortColums) {
                        ESortingMode iSortingMode = oRowQuery._oSortMode[oSortColumn.Name];
                        _oDbRowMatchIt.AddSortColumn (_oDbBase, _oTable.Index, oSortColumn.Index, (int)iSortingMode);
                    }
                _oDbRowMatchIt.SetGlobalSorting (oRowQuery._bUnique, oRowQuery._bSortByQuality, oRowQuery._iMaxMatches);
                // Only the local iterator gets an explicit Init, and only after all filters, sort
                // columns and global settings are set.
                _oDbRowMatchIt.Init ( );
            }
            _oCurrent = null;
        }

        // ---------------------------------------------------------------------
        // Interface IEnumerator
        // ---------------------------------------------------------------------
        object IEnumerator.Current { get { return (Current); } }
        public DataRow Current { get { return (_oCurrent); } }

        public bool MoveNext() {
            var iIndex = (_oClient != null) ? _oClientRowMatchIt.Next ( ) : _oDbRowMatchIt.Next ( );
            // A negative index from Next marks the end; any other value is a row index in _oTable,
            // wrapped in a new DataRow.
            if (iIndex >= 0) {
                _oCurrent = new DataRow (_oTable, iIndex);
                return(true);
            }
            _oCurrent = null;
            return (false);
        }

        public void Reset() {
            if (_oClient != null)
                _oClientRowMatchIt.Reset ( );
            else
                _oDbRowMatchIt.Reset ( );
            _oCurrent = null;
        }

        protected override void DisposeObjects() {
            // Resets first, so Current is null before the iterator is disposed.
            Reset();
            if (_oClient != null)
                _oClientRowMatchIt.Dispose ( );
            else
                _oDbRowMatchIt.Dispose ( );
        }

		DbBase _oDbBase {
			get {
				return (_oTable.oDbBase);
			}
		}
        private Client _oClient {
            get {
                return (_oTable.oClient);
            }
        }
	} // End of Class RowEnumerator
} // End of Namespace
