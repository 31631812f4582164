/*
 * A Table is a handle made of a dataset, a normalized name and an index, and Reset rebuilds two
 * column lists from the dataset's column names. Every column goes into the all-columns list.
 * Columns whose names do not start with a carriage return also go into the public list. Columns
 * shows only the public list, while the string indexer and Row lookups see both.
 */
using BRAROZO.X4D.CAT.Internal;

using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>Data.Table
    /// </summary>
    public class Table
    {

        #region Internal
        #region Properties
        internal DataSet _oDataSet;
        internal int _iTab;
        internal string _sTab;

        #endregion

        #region construction
        internal Table(DataSet oDataSet, string sTab, int iTab)
        {
            Reset(oDataSet, sTab, iTab);
        }

        /// <summary>
        /// The detaching Reset(null, null, 0) called from DataSet skips InitColumns, because
        /// columns are rebuilt only when both the dataset and the normalized name are non-null.
        /// </summary>
        internal void Reset(DataSet oDataSet, string sTab, int iTab)
        {
            _oDataSet = oDataSet;
			
			_sTab = Util.Normalize(ref sTab);
			
            _iTab = iTab;
            if (_oDataSet != null && _sTab != null)
                InitColumns();
        }

        #endregion

        #region Column handling

        /// <summary>
        /// Detaches each column with nulls before clearing both lists.
        /// </summary>
        void ResetColums()
        {
            foreach (Column oCol in _oPublicColumns)
                oCol.Reset(null, null, 0);
            _oPublicColumns.Clear();

            foreach (Column oCol in _oAllColumns)
                oCol.Reset(null, null, 0);
            _oAllColumns.Clear();
        }

        void InitColumns()
        {
            ResetColums();
			
			// Get internal/computed columns
			string[] sColumnList = _oDataSet.GetColumnNames(_iTab);

            // The column index is the position in the native name list. A null name is stored as
            // an empty string, which counts as public. The public and all-columns lists receive
            // separate Column objects with the same index.
            for (int c = 0; c < sColumnList.Length; ++c)
            {
                string sColName = sColumnList[c];
                if (sColName == null)
                    sColName = "";

                _oAllColumns.Add(new Column(this, sColName, c ));
                if(!sColName.StartsWith("\r"))
                    _oPublicColumns.Add(new Column(this, sColName, c) );
            }
        }
        #endregion
        #endregion

        #region Public interface
        #region Versioning
        public DataSet DataSet { get { return _oDataSet; } }
        public string Name { get { return _sTab; } }
        public DateTime LastModified { get { return DataSet.TabSrcTime(_iTab); } }
        public DateTime CompileTime { get { return DataSet.TabCompileTime(_iTab); } }
        public int DataVersion { get { return DataSet.TabDataVersion(_iTab); } }
        public int SoftwareVersion { get { return DataSet.TabSoftwareVersion(_iTab); } }

        #endregion

        #region Row handling
        public RowCollection Rows { get { return GetRows(); } }
        /// <summary>
        /// The row count comes from the dataset on each access, and the collection is handed GetRow
        /// to create a Row for an index.
        /// </summary>
        RowCollection GetRows()
        {
            _oDataSet.CheckDisposed("Table.GetRows()");
            return new RowCollection(GetRow, _oDataSet.GetRowCount(_iTab));
        }

        Row GetRow(int iRow)
        {
            return new Row(this, iRow);
        }
        #endregion

        #region Column handling

        public bool ColumnExists(string sColumn) { return Columns.GetIdx(sColumn, true) >= 0; }

        public ColumnCollection Columns { get { return GetColumns(); } }

        List<Column> _oPublicColumns = new List<Column>();
        List<Column> _oAllColumns = new List<Column>();
        
        ColumnCollection GetColumns()
        {
            _oDataSet.CheckDisposed("Table.GetColumns()");

            return new ColumnCollection(this, _oPublicColumns);
        }

        /// <summary>
        /// Includes hidden columns; used by the string indexer and by Row name lookup.
        /// </summary>
        internal ColumnCollection AllColumns
        { 
            get{
				_oDataSet.CheckDisposed("Table.GetColumns()");
				return new ColumnCollection(this, _oAllColumns );
			}
		}
        
        public Column this[string sColumn] { get { return AllColumns[sColumn]; } }

        #endregion
        #endregion
    }
}
