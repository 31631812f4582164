/*
 * Steps through a known count of values by index and fetches each one through the supplied
 * delegate only when MoveNext reaches it. The position starts at -1, so the first MoveNext asks
 * for index 0. Reset and disposal both return to that start and clear Current.
 */
namespace Zendelor.CAT.Database {
	using System.Collections;
    using System.Collections.Generic;
	using Zendelor.CAT;

    // --------------------------------------------------------------------------
    // An Enumerator for 'key' and 'row' search
    // Upward compatible to 'DataValueList' and 'DataRowList'
    // --------------------------------------------------------------------------
    sealed internal class DataEnumerator<TValue> : SealedDisposer, IEnumerator<TValue> {
        // ---------------------------------------------------------------------
        // 'Global' members
        // ---------------------------------------------------------------------
        private long _iCount;
        private long _iCurrent;
        private TValue _oCurrent;
        private GetValDelegate<TValue> _oGetValDelegate;

        // ---------------------------------------------------------------------
        // Construction, Destruction
        // ---------------------------------------------------------------------
        public DataEnumerator(GetValDelegate<TValue> oGetValDelegate, long iCount) {
            _oGetValDelegate = oGetValDelegate;
            _iCount = iCount;
            Reset ( );
        }

        // ---------------------------------------------------------------------
        // Interface IEnumerator
        // ---------------------------------------------------------------------
        object IEnumerator.Current { get { return (Current); } }
        public TValue Current { get { return (_oCurrent); } }

        public bool MoveNext() {
            // Example with count 2: positions 0 and 1 call the delegate and return true, and
            // position 2 returns false; a count of 0 returns false on the first call.
            if (++_iCurrent < _iCount) {
                _oCurrent = _oGetValDelegate(_iCurrent);
                return (true);
            }
            // Pins the position at count so repeated calls past the end keep returning false
            // without climbing further, and Current falls back to the default value.
            _iCurrent = _iCount;
            _oCurrent = default(TValue);
            return (false);
        }

        public void Reset() {
            _iCurrent = -1;
            _oCurrent = default(TValue);
        }

        protected override void DisposeObjects() {
            Reset();
        }
    } // End of Class DataEnumerator<TValue>
} // End of Namespace
