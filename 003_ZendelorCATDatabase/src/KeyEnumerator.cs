/*
 * Walks the key matches of one KeyQuery on one column and wraps each hit as a DataValue. Whether
 * the column has a client picks one of two match iterators, built in the constructor from the
 * query's match configuration. MoveNext, Reset and disposal test the same property again, so the
 * column's client must stay the same while the enumerator lives. Each DataValue carries the match
 * index, its match info and a reference to the iterator that produced it.
 */
namespace Zendelor.CAT.Database {
	using System.Collections;
    using System.Collections.Generic;
	using Zendelor.CAT;
    using Zendelor.CAT.Wrap;

    // --------------------------------------------------------------------------
    // An Enumerator for 'key' and 'row' search
    // Upward compatible to 'DataValueList' and 'DataRowList'
    // --------------------------------------------------------------------------
    sealed internal class KeyEnumerator : SealedDisposer, IEnumerator<DataValue> {
        // ---------------------------------------------------------------------
        // 'Global' members
        // ---------------------------------------------------------------------
        DataColumn  _oColumn;
        DataValue  _oCurrent;
        DbKeyMatchIt  _oDbKeyMatchIt = null;
        Client.KeyMatchIt _oClientKeyMatchIt = null;

        // ---------------------------------------------------------------------
        // Construction, Destruction
        // ---------------------------------------------------------------------
        public KeyEnumerator(KeyQuery oKeyQuery) {
            _oColumn = oKeyQuery._oColumn;
            // Only one iterator field gets set; the other stays null for the enumerator's whole
            // life.
            if (_oClient != null)
                _oClientKeyMatchIt = new Zendelor.CAT.Database.Client.KeyMatchIt (_oClient, oKeyQuery._oDbKeyMatchCfg);
            else
                _oDbKeyMatchIt = new DbKeyMatchIt (_oDbBase, oKeyQuery._oDbKeyMatchCfg);
            // Current is null until the first successful MoveNext.
            _oCurrent = null;
        }

        // ---------------------------------------------------------------------
        // Interface IEnumerator
        // ---------------------------------------------------------------------
        object IEnumerator.Current { get { return (Current); } }
        public DataValue Current { get { return (_oCurrent); } }

        public bool MoveNext() {
            if (_oClient != null) {
                if (_oClientKeyMatchIt.Next()) {
                    long iIndex = _oClientKeyMatchIt.LastKey();
                    // Only the client path reads the value text here; the local path below passes
                    // null as the value.
                    string sValue = _oClientKeyMatchIt.LastVal();
                    MatchInfo[] oMatchInfoArr = _oClientKeyMatchIt.LastMatchInfo ( );
                    _oCurrent = new DataValue (_oColumn, iIndex, sValue, oMatchInfoArr);
                    // The DataValue keeps the iterator that produced it, so that one iterator is
                    // shared by every value handed out.
                    _oCurrent._oClientKeyMatchIt = _oClientKeyMatchIt;
                    return(true);
                }
                // After the last hit, Current reads null rather than the last value.
                _oCurrent = null;
                return (false);
            }
            else {
                if (_oDbKeyMatchIt.Next()) {
                    long iIndex = _oDbKeyMatchIt.LastKey();
                    MatchInfo[] oMatchInfoArr = _oDbKeyMatchIt.LastMatchInfo ( );
                    _oCurrent = new DataValue (_oColumn, iIndex, null, oMatchInfoArr);
                    _oCurrent._oDbKeyMatchIt = _oDbKeyMatchIt;
                    return(true);
                }
                _oCurrent = null;
                return (false);
            }
        }

        public void Reset() {
            if (_oClient != null)
                _oClientKeyMatchIt.Reset ( );
            else
                _oDbKeyMatchIt.Reset ( );
            _oCurrent = null;
        }

        protected override void DisposeObjects() {
            Reset();
            if (_oClient != null)
                _oClientKeyMatchIt.Dispose ( );
            else
                _oDbKeyMatchIt.Dispose ( );
        }

		/// <summary>
		/// Both lookups go through the column on each access, so they follow the column's current
		/// DbBase and client.
		/// </summary>
		DbBase _oDbBase {
			get {
				return (_oColumn.oDbBase);
			}
		}
        private Client _oClient {
            get {
                return (_oColumn.oClient);
            }
        }
	} // End of Class KeyEnumerator
} // End of Namespace
