/*
 * Builds two lazy read-only lists by handing ReadOnlyList.Init five delegates: item factory,
 * start, can-iterate, next and stop. RowCollection walks the run-length coded row set of one key
 * and expands each run into single row indices. ValueCollection matches a pattern against a
 * column's keys through a KeyMatchIt that reads a private free text built from the pattern. In
 * both, start calls stop first, so enumeration can restart, and Next returns -1 once nothing is
 * left.
 */
using System;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.FreeText;

namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>
    /// This class type denotes an enumerable type that yields the rows for a given key. The rows are not
    /// inspected one by one; instead, the run length coded row set of the key is iterated.
    /// </summary>
    public class RowCollection : ReadOnlyList<Row>
    {
        private Value _oVal = null;
        private RunLenIt _oRunLenIt = null;
        private long _iRow = -1;
        internal RowCollection(GetItemDelegate<Row> f, int i) : base(f, i) { }
        internal RowCollection(Value oValue)
        {
            _oVal = oValue;

            this.Init(
                    (int iIdx) => { return GetItem(iIdx); }
                ,
                    () => { StartIteration(); }
                ,
                    () => { return CanIterate(); }
                ,
                    () => { return Next(); }
                ,
                    () => { StopIteration(); }
                );
        }
        private void StartIteration()
        {
            // Disposes any earlier iterator and resets _iRow to -1, so the first Next returns the
            // start of the first run.
            StopIteration();
            _oRunLenIt = new RunLenIt();
            // Fills the iterator with the row bits that the data set holds for this table, column
            // and key.
            _oVal._oDataSet.GetKeyRowBits(_oRunLenIt, _oVal._iTab, _oVal._iCol, _oVal._iKey);
        }
        private void StopIteration()
        {
            if (_oRunLenIt != null){_oRunLenIt.Dispose();}
            _oRunLenIt = null;
            _iRow = -1;
        }
        private bool CanIterate()
        {
            return (_oRunLenIt != null && !_oRunLenIt.Disposed); 
        }
        private long Next()
        {
            if (!CanIterate() || !_oRunLenIt.Valid()) { return -1; }

            // The first call after start, or any call while _iRow is below the run, jumps straight
            // to the run's first row.
            if (_iRow < _oRunLenIt.Beg()) { _iRow = _oRunLenIt.Beg(); return _iRow; }

            // Runs are half-open [Beg, End). For runs [3,5) and [8,9), the calls yield 3, then 4;
            // 5 reaches End, so the next run gives 8; 9 reaches End and no run is left, so -1.
            if (++_iRow >= _oRunLenIt.End())
            {
                _oRunLenIt.Next();
                if (!_oRunLenIt.Valid()) { return -1; }
                _iRow = _oRunLenIt.Beg();
            }
            return _iRow;
        }
        private Row GetItem(int iRow) { return new Row(_oVal.Table, iRow); }
    }
    /// <summary>
    /// An instance of this class denotes a collection of the keys of a column that correspond to a given pattern.
    /// The keys are yielded via an enumerator.
    /// </summary>
    public class ValueCollection : ReadOnlyList<Value>
    {
        private String _sPattern = null;
        private Options _oOptions = null;
        private Column _oCol = null;
        private KeyMatchIt _oKeyMatchIt = null;
        private FreeText.FreeText _oLocFreeText = null;
        internal ValueCollection(GetItemDelegate<Value> f, int i) : base(f, i) { }
        internal ValueCollection(String sPattern, RegexOptions oOptions, Column oCol)
        {
            _sPattern = sPattern;
            _oOptions = new Options(oOptions);
            _oCol = oCol;

            this.Init(
                    (int iIdx) => { return GetItem(iIdx); }
                ,
                    () => { StartIteration(); }
                ,
                    () => { return CanIterate(); }
                ,
                    () => { return Next(); }
                ,
                    () => { StopIteration(); }
                );
        }
        private void StartIteration()
        {
            StopIteration();

            this._oKeyMatchIt =  new KeyMatchIt();
            // A new free text is made from the pattern on every start, and StopIteration disposes
            // it along with the matcher.
            this._oLocFreeText = new FreeText.FreeText();
            _oLocFreeText.InitWithString(_sPattern);

            this._oDataSet.InitKeyMatch(_oKeyMatchIt, _oCol, _oLocFreeText, _oOptions); 
        }
        private void StopIteration()
        {
            if(this._oKeyMatchIt != null) {this._oKeyMatchIt.Dispose();}
            if(this._oLocFreeText != null) {this._oLocFreeText.Dispose();}
            this._oKeyMatchIt = null;
            this._oLocFreeText = null;
        }

        private bool CanIterate() { return (_oKeyMatchIt != null && !_oKeyMatchIt.Disposed); }
        private long Next()
        {
            // Next returns -1 after stop or once the matcher finds no further key.
            if (!CanIterate() || !_oKeyMatchIt.Next()) { return -1; }
            return _oKeyMatchIt.LastKey();
        }
        /// <summary>
        /// The index is taken as a key of _oCol, not a row.
        /// </summary>
        private Value GetItem(int iKey) { return new Value(_oCol, iKey); }

        internal DataSet _oDataSet { get { return _oCol._oDataSet; } }
    }
}
