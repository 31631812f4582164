/*
 * A Value names one dictionary key of a column by its key number. Its text is fetched from the
 * dataset on every ToString or string conversion, and Rows builds a RowCollection from the value
 * itself.
 */
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>Data.Value
    /// </summary>
    public class Value : IIndexed
    {
        #region Internal
        #region Properties
        internal Column _oCol;
        internal int _iKey;
        #endregion

		#region Construction

        internal Value(Column oCol, int iKey)
        {
            _oCol = oCol;
            _iKey = iKey;
        }
		#endregion

        #region Attribute handling

        /// <summary>
        /// No disposal check here; the dataset accessor GetKeyValue performs it.
        /// </summary>
        string GetValue()
        {
            return _oDataSet.GetKeyValue(_iTab, _iCol, _iKey);
        }
        #endregion

        #region Row handling

        RowCollection GetRows()
        {
            _oDataSet.CheckDisposed("Entry.GetRows()");
            return new RowCollection(this);
        } 
        #endregion
        #endregion

        #region Public interface

        #region Versioning

        public Table Table { get { return _oCol._oTab; } }
        public Column Column { get { return _oCol; } }
        #endregion

        #region Keys
        /// <summary>
        /// Index is the key number within the column, the same number that Row and Column lookups
        /// produce for a row.
        /// </summary>
        public int Index { get { return _iKey; } }
        public override string ToString() { return GetValue(); }

        public static implicit operator string(Value o) { return o.ToString(); }
        #endregion

        #region Row handling

        public RowCollection Rows { get { return GetRows(); } }
		#endregion
        #endregion

        #region helper shortcuts
        internal int _iCol { get { return this._oCol._iCol; } }
        internal int _iTab { get { return this._oCol._oTab._iTab; } }
        internal DataSet _oDataSet { get { return this._oCol._oDataSet; } } 
        #endregion
    }
}
