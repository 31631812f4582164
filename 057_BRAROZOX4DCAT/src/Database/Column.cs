/*
 * A Column is a lightweight handle made of a table, a normalized name and an index into the native
 * dataset. Values are addressed by key numbers that the DataSet resolves on demand. Row lookups
 * map a row index to the column's key for that row. The Matches and Completions overloads all lead
 * into a MatchCollection with an Options object, after checking that the dataset is not disposed.
 */
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;

using System;
using System.Collections.Generic;


namespace BRAROZO.X4D.CAT.Database
{

    /// <summary>Data.Column
    /// </summary>
    public class Column
    {
        #region Internal
        #region Properties
        internal Table _oTab;
        internal string _sCol;
        internal int _iCol;

        #endregion

        #region Construction

        internal Column(Table oTab, string sCol, int iCol)
        {
            Reset(oTab, sCol, iCol);
        }

        /// <summary>
        /// Table.ResetColums also calls this with nulls to detach the column from its table; the
        /// name passes through Util.Normalize before it is stored.
        /// </summary>
        internal void Reset(Table oTab, string sCol, int iCol)
        {
            _oTab = oTab;
			_sCol = Util.Normalize(ref sCol);
			
            _iCol = iCol;
        }
        #endregion

        #region Key handling

        /// <summary>
        /// The collection receives GetKey as its factory, together with the key count from the
        /// dataset.
        /// </summary>
        ValueCollection GetKeys()
        {
            _oDataSet.CheckDisposed("Column.GetKeys()");

            return new ValueCollection(GetKey, _oDataSet.GetKeyCount(_iTab, _iCol));
        }

        internal Value GetKey(int iKey)
        {
            return new Value(this, iKey);
        }

        /// <summary>
        /// Rows store key numbers, not text: the dataset maps (table, column, row) to a key, and
        /// the Value built from it reads its string only when asked.
        /// </summary>
        internal Value RowVal(int iRow)
        {
            int iKey = _oDataSet.GetKey(_iTab, _iCol, iRow);
            return new Value(this, iKey);
        }

        #endregion

        #region Dictionary matching
        MatchCollection Match( FreeText.FreeText oFreeText, Options oOptions )
        {
            _oDataSet.CheckDisposed("Column.Match(FreeText, MatchOptions)");

            return new MatchCollection(oFreeText, this, oOptions);
        }

        MatchCollection Match(string sInput, Options oOptions)
        {
            _oDataSet.CheckDisposed("Column.Match(string, Options)");

            return new MatchCollection(sInput, this, oOptions);
        }

        /// <summary>
        /// Completions differ from Match only in the boundaries: Start is set to WithInput and Stop
        /// to Completion on the object returned by Options.Copy, not on oOptions itself.
        /// </summary>
        MatchCollection GetCompletions(string sInput, Options oOptions)
        {
            _oDataSet.CheckDisposed("Column.GetCompletions(string, Options)");

            Options oCompOpts = Options.Copy(oOptions);
            oCompOpts.Boundaries.Start = Boundary.WithInput;
            oCompOpts.Boundaries.Stop = Boundary.Completion;
            return new MatchCollection(sInput, this, oCompOpts);
        }

        /// <summary>
        /// Overloads without options use a default Options; the ColumnOptions overloads wrap the
        /// flags in a new Options.
        /// </summary>
        public MatchCollection Matches(FreeText.FreeText oFreeText) { return Match(oFreeText, new Options()); }
        public MatchCollection Matches(string sInput) { return Match(sInput, new Options()); }

        public MatchCollection Matches(FreeText.FreeText oFreeText, ColumnOptions iOptions) { return Match(oFreeText, new Options(iOptions)); }
        public MatchCollection Matches(string sInput, ColumnOptions iOptions) { return Match(sInput, new Options(iOptions)); }

        public MatchCollection Matches(FreeText.FreeText oFreeText, Options oOptions) { return Match(oFreeText, oOptions); }
        public MatchCollection Matches(string sInput, Options oOptions) { return Match(sInput, oOptions); }
        public MatchCollection Completions(string sInput, Options oOptions) { return GetCompletions(sInput, oOptions); }
        public MatchCollection Completions(string sInput, ColumnOptions iOptions) { return GetCompletions(sInput, new Options(iOptions)); }
        public MatchCollection Completions(string sInput) { return GetCompletions(sInput, new Options()); }
        #endregion
        #endregion

        #region Public interface
        #region Versioning

        public Table Table { get { return _oTab; } }
        public string Name { get { return _sCol; } }

        #endregion

        #region Keys
        public ValueCollection Values { get { return GetKeys(); } }
        #endregion

        #region Value handling
        /// <summary>Retrieves the additive column value in a given row.
        /// </summary>
        /// <param name="iRow">Row in question.</param>
        /// <returns>Value in row #.</returns>
        public Value this[int iRow] { get { return RowVal(iRow); } }

        /// <summary>Retrieves the additive column value in a given row.
        /// </summary>
        /// <param name="oRow">Row in question.</param>
        /// <returns>Value in row row.</returns>
        public Value this[Row oRow] { get { return RowVal(oRow.Index); } } 
        #endregion
        #endregion

        #region helper shortcuts
        internal int _iTab { get { return this._oTab._iTab; } }
        internal DataSet _oDataSet { get { return this._oTab._oDataSet; } } 
        #endregion
    }
}
