/*
 * A Row is a table plus a row index. Reading a column through it asks the dataset for that row's
 * key number and wraps the key in a Value. Name lookup goes through AllColumns, so columns hidden
 * from Table.Columns can be reached too.
 */
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Database
{


    /// <summary>Data.Row
    /// </summary>
    public class Row : IIndexed
    {
        #region Internal
        #region Properties
        internal Table _oTab;
        internal int _iRow;

        #endregion

        #region Construction

        internal Row(Table oTab, int iRow)
        {
            this._oTab = oTab;
            this._iRow = iRow;
        }

        #endregion

        #region Key handling

        /// <summary>
        /// Uses oCol's own column index, so oCol is expected to belong to this row's table.
        /// </summary>
        private Value GetKey(Column oCol)
        {
            int iKey = _oDataSet.GetKey(_iTab, oCol._iCol, _iRow);
            return new Value(oCol, iKey);
        }

        #endregion
        private Value GetKey(string sColumn)
        {
                Column oCol = _oTab.AllColumns[sColumn];
                return GetKey(oCol);
        }
        #endregion

        #region Public interface
        #region Versioning

        public Table Table { get { return _oTab; } }
        public int Index { get { return _iRow; } }
        #endregion

        #region Value handling
        public Value this[string sColumn] { get { return GetKey(sColumn); } }
        public Value this[Column oColumn] { get { return GetKey(oColumn); } }
        #endregion
        #endregion

        #region helper shortcuts
        internal int _iTab { get { return this._oTab._iTab; } }
        internal DataSet _oDataSet { get { return this._oTab._oDataSet; } } 
        #endregion
    }
}
