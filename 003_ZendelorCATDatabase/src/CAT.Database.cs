using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Net;
using Zendelor.CAT.Wrap;
namespace Zendelor.CAT.Database { 
	/// <summary>
	/// Case-insensitive ordering, so table and column lookups by name ignore case.
	/// </summary>
	public class StrCmpI : IComparer<string> {		
		public int Compare(String s1, String s2) { 
			return String.Compare(s1, s2, true/*ignoreCase*/); 
		}
	}
}

namespace Zendelor.CAT.Database {
	public sealed partial class DataSet: SealedDisposer {
		internal Zendelor.CAT.Wrap.DbBase _oDbBase;
		internal Client _oClient;
		private DataTableCollection _oDataTableCollection;
		/// <summary>
		/// This constructor should not be called manually.
		/// </summary>
		/// <param name="oDbBase"></param>
		/// <param name="oClient"></param>
		internal DataSet(Zendelor.CAT.Wrap.DbBase oDbBase, Client oClient) {
			_oDbBase = oDbBase;
			_oClient = oClient;
		}
		/// <summary>
		/// Disposes any previous backend first so Load can be called repeatedly; a null or empty
		/// path leaves the set empty with both backends null.
		/// </summary>
		private void _Load(string sPath) {
			DeleteObjects();
			_oDbBase = null;
			_oClient = null;
			// After this return the old table collection is still referenced, so Tables still
			// gives tables bound to a disposed backend.
			if ((sPath == null) || (sPath == "")) return;
			_oDbBase = new Zendelor.CAT.Wrap.DbBase();
			_oDbBase.Load(sPath);
			// Tables are built after the load because the collection reads the table names from
			// the backend it is given.
			_oDataTableCollection = new DataTableCollection(this);
		}

		/// <summary>
		/// _oClient is replaced without being cleared first; the client checks in every getter give
		/// it precedence over _oDbBase.
		/// </summary>
		private void _Connect(IPEndPoint oIPEndPoint) {
			DeleteObjects();
			_oDbBase = null;

			_oClient = new Client(oIPEndPoint);
			_oDataTableCollection = new DataTableCollection(this);
		}
		/// <summary>
		/// Every accessor prefers the client when one is set and otherwise requires a loaded dump;
		/// with neither, it throws NullReferenceException.
		/// </summary>
		private long _GetDataVersion() {
			if (_oClient != null) return _oClient.DataVersion();
			return _oDbBase.DataVersion();
		}
		private String _GetSoftwareVersion() {
			int iVersion = _oClient != null ? _oClient.SoftwareVersion() : _oDbBase.SoftwareVersion();
			// The backend reports only the last part, so 7 becomes "2.0.7".
			return "2.0." + iVersion;
		}
		private DateTime _GetCompileTime() {
			string s = _oClient != null ? _oClient.CompileTime(): _oDbBase.CompileTime();
			// The backend returns the time as text; DateTime.Parse uses the current culture and
			// throws FormatException on text it cannot read.
			return DateTime.Parse(s);
		}
		private DataTableCollection _GetTables() {
			return _oDataTableCollection;
		}
		/// <summary>
		/// Caching only applies to a local dump; on a server connection these calls do nothing.
		/// </summary>
		private void _CacheAllColumns() {
			if (_oDbBase != null) _oDbBase.CacheAllTables();
		}
		private void _CacheAllColumns(string sMaxMem) {
			if (_oDbBase == null) return;
			_oDbBase.SetCacheSize(sMaxMem);
			_oDbBase.CacheAllTables();
		}
        /// <summary>
        /// Translates each column to its table and column index pair, so every column must come
        /// from this DataSet.
        /// </summary>
        private void _CacheColumns(DataColumn[] oColumns) {
            if (_oDbBase == null) return;
            Int32[] iIdx_Tabs = new Int32[oColumns.Length];
            Int32[] iIdx_Cols = new Int32[oColumns.Length];
            for (int i = 0; i < oColumns.Length; i++) {
                iIdx_Tabs[i] = oColumns[i].Table.Index;
                iIdx_Cols[i] = oColumns[i].Index;
            }
            _oDbBase.CacheColumns(iIdx_Tabs, iIdx_Cols);
        }
        private void _Reset() {
            DeleteObjects();
			_oDbBase = null;
			_oClient = null;
		}

		/// <summary>
		/// Disposes both backends but leaves the fields set; callers null them afterwards so later
		/// calls do not reuse disposed objects.
		/// </summary>
		protected override void DeleteObjects() {
			if (_oDbBase != null) _oDbBase.Dispose();
			if (_oClient != null) _oClient.Dispose();
		}
	}
	public sealed partial class DataSet {
		/// <summary>
		/// Creates a DataSet from a dump directory
		/// </summary>
		/// <param name="sDumpDir"></param>
		public DataSet(String sDumpDir) {
			_Load(sDumpDir);
		}
		/// <summary>
		/// Creates an attachment to a database server
		/// </summary>
		/// <param name="oIPEndPoint"></param>
		public DataSet(IPEndPoint oIPEndPoint) {
			_Connect(oIPEndPoint);
		}
		/// <summary>
		/// Creates an attachment to a database server
		/// </summary>
		/// <param name="oIPAddress"></param>
		/// <param name="iPort"></param>
		public DataSet(IPAddress oIPAddress, int iPort) {
			_Connect(new IPEndPoint(oIPAddress, iPort));
		}
		/// <summary>
		/// Loads a dump directory
		/// </summary>
		/// <param name="sDumpDir"></param>
		public void Load(string sDumpDir) {
			_Load(sDumpDir);
		}
		/// <summary>
		/// Attaches to a database server
		/// </summary>
		/// <param name="oIPEndPoint"></param>
		public void Connect(IPEndPoint oIPEndPoint) {
			_Connect(oIPEndPoint);
		}
		/// <summary>
		/// Attaches to a database server
		/// </summary>
		/// <param name="oIPAddress"></param>
		/// <param name="iPort"></param>
		public void Connect(IPAddress oIPAddress, int iPort) {
			_Connect(new IPEndPoint(oIPAddress, iPort));
		}
		/// <summary>
		/// Closes the current source
		/// </summary>
		public void Unload() {
			_Reset();
		}
		/// <summary>
		/// Returns the version of the database
		/// Each change to the database results in a new data version
		/// </summary>
		public long DataVersion {
			get { return _GetDataVersion(); }
		}
		/// <summary>
		/// Returns the version of the database. It typically has the form x.x.x.x
		/// New versions of the database are typically compatible with the dumps generated 
		/// with the version number. (Only exception: Database fixes between erroneous DB release 
		/// and DB release intended for general use.) 
		/// </summary>
		public String SoftwareVersion {
			get { return _GetSoftwareVersion(); }
		}
		/// <summary>
		/// Returns true if the dump has been compiled with that feature
		/// </summary>
		/// <param name="eFeature"></param>
		/// <returns></returns>
		public bool FeatureEnabled(EFeature eFeature) {
			return false;
		}
		/// <summary>
		/// The engine's database object of a loaded dump; throws when none is loaded.
		/// </summary>
		public IntPtr InternalPointer {
			get { return _oDbBase.InternalPointer; }
		}

		/// <summary>
		/// Returns the the time at which the dump has been compiled
		/// </summary>
		public DateTime CompileTime {
			get { return _GetCompileTime(); }
		}
		/// <summary>
		/// A collection of all database tables
		/// </summary>
		public DataTableCollection Tables {
			get { return _GetTables(); }
		}
		/// <summary>
		/// Retrieves a DataTable object from a database
		/// </summary>
		/// <param name="sTable"></param>
		/// <returns></returns>
		public DataTable Table(String sTable) {
			return this.Tables[sTable];
		}
		/// <summary>
		/// Retrieves a DataColumn object from a database
		/// </summary>
		/// <param name="sTable"></param>
		/// <param name="sColumn"></param>
		/// <returns></returns>
		public DataColumn Column(String sTable, String sColumn) {
			return this.Tables[sTable].Columns[sColumn];
		}
		/// <summary>
		/// Loads all keys and creates all indices needed.
		/// </summary>
		public void CacheAllColumns() {
			_CacheAllColumns();
		}
		/// <summary>
		/// Loads all keys and creates all indices needed.
		/// </summary>
		public void CacheAllColumns(String sMaxMem) {
			_CacheAllColumns(sMaxMem);
		}

        /// <summary>
        /// Loads all keys and creates all indices needed.
        /// </summary>
        public void CacheColumns(DataColumn[] oColumns) {
            _CacheColumns(oColumns);
        }
    }
}

namespace Zendelor.CAT.Database {
	/// <summary>
	/// Provides access to a table.
	/// </summary>
	public partial class DataTable {
		/// <summary>
		/// Only instantiated by DataSet.
		/// </summary>
		/// <param name="oDataSet"></param>
		/// <param name="iTab"></param>
		/// <param name="sTab"></param>
		internal DataTable(DataSet oDataSet, int iTab, String sTab) {
			_oDataSet = oDataSet;
			_sName = sTab;
			_iTab = iTab;
			_oDataColumnCollection = new DataColumnCollection(this);
		}
		/// <summary>
		/// The index of the DataTable in the database structure.
		/// </summary>
		internal int Index {
			get { return _iTab; }
		}
	}
	public partial class DataTable {
		private DataSet _oDataSet;
		private int _iTab;
		private String _sName;
		private DataColumnCollection _oDataColumnCollection;
		private DataSet _GetDataSet() {
			return _oDataSet;
		}

		private String _GetSoftwareVersion() {
			int iVersion = oClient != null ? oClient.TabSoftwareVersion(_iTab) : oDbBase.TabSoftwareVersion(_iTab);
			return "2.0." + iVersion;
		}
		private long _GetDataVersion() {
			if (oClient != null) return oClient.TabDataVersion(_iTab);
			return oDbBase.TabDataVersion(_iTab);
		}
		private String _GetName() {
			return _sName;
		}
		private DateTime _GetCompileTime() {
			String s = oClient != null ? oClient.TabCompileTime(_iTab) : oDbBase.TabCompileTime(_iTab);
			return DateTime.Parse(s);
		}
		private DateTime _GetSrcTime() {
			String s = oClient != null ? oClient.TabSrcTime(_iTab) : oDbBase.TabSrcTime(_iTab);
			return DateTime.Parse(s);
		}
		private DataColumnCollection _GetColumns() {
			return _oDataColumnCollection;
		}
		/// <summary>
		/// Returns a fresh whole-table list on each call, which asks the backend for the row count
		/// each time.
		/// </summary>
		private DataRowList _GetRows() {
			return new DataRowList(this);
		}
		internal Zendelor.CAT.Wrap.DbBase oDbBase {
			get { return _oDataSet._oDbBase;}
		}
		internal Client oClient {
			get { return _oDataSet._oClient; }
		}
	}
	public partial class DataTable {
		/// <summary>
		/// Return the database encapsulating the current DataTable.
		/// </summary>
		public DataSet DataSet {
			get { return _GetDataSet(); }
		}

		/// <summary>
		/// Returns the name of the current DataTable.
		/// </summary>
		public String Name {
			get { return _GetName(); }
		}


		/// <summary>
		/// Returns the time when the current table has been created in the source data.
		/// </summary>
		public DateTime LastModified {
			get { return _GetSrcTime(); }
		}
		/// <summary>
		/// Returns the version of the databse. Each change to a table results it the assignment
		/// of a new data version
		/// </summary>
		public long DataVersion {
			get { return _GetDataVersion(); }
		}
		/// <summary>
		/// Returns the version of the database. It typically has the form x.x.x.x
		/// New versions of the database are typically compatible with the dumps generated 
		/// with the version number. (Only exception: Database fixes between erroneous DB release 
		/// and DB release intended for general use.) 
		/// </summary>
		public String SoftwareVersion {
			get { return _GetSoftwareVersion(); }
		}

		/// <summary>
		/// Returns the the time at which the dump has been compiled
		/// </summary>
		public DateTime CompileTime {
			get { return _GetCompileTime(); }
		}

		public DataColumnCollection Columns {
			get { return _GetColumns(); }
		}
		/// <summary>
		/// Returns the DataColumn object with the name sColumn
		/// </summary>
		/// <param name="sColumn"></param>
		/// <returns></returns>
		public DataColumn Column(String sColumn) {
			return this.Columns[sColumn];
		}

		public DataRowList Rows {
			get { return _GetRows(); }
		}
	}
}
namespace Zendelor.CAT.Database {
	/// <summary>
	/// Provides access to a row.
	/// </summary>
	public partial class DataRow {
		/// <summary>
		/// Only instantiated by DataRowList.
		/// </summary>
		/// <param name="oTable"></param>
		/// <param name="iRow"></param>
		internal DataRow(DataTable oTable, long iRow) {
			_oTable = oTable;
			_iRow = iRow;
		}
		internal long Index {
			get { return _iRow; }
		}
	}
	public partial class DataRow {
		private DataTable _oTable;
		private long _iRow;
		private DataTable _GetTable() {
			return _oTable;
		}
		/// <summary>
		/// Throws CatException when the column name is not in the table.
		/// </summary>
		private DataValue _GetKey(String sColumnName) {
			DataColumn oColumn = _oTable.Columns[sColumnName];
			return oColumn._Select(_iRow);
		}
		internal Zendelor.CAT.Wrap.DbBase oDbBase {
			get { return _oTable.oDbBase; }
		}
		internal Client oClient {
			get { return _oTable.oClient; }
		}
	}
	public partial class DataRow {
		/// <summary>
		/// Returns the DataTable to which this DataRow belongs.
		/// </summary>
		public DataTable Table {
			get { return _GetTable(); }
		}
/// <summary>
		/// Use this function like an indexed property:
		/// 
		/// DataValue o1   = oRow["cat_search"];
		/// 
		/// </summary>
		/// <param name="sColumn"></param>
		/// <returns></returns>
		public DataValue this[String sColumn] {
			get { return _GetKey(sColumn); }
		}

		/// <summary>
		/// The index of this row object in its parent table.
		/// </summary>
		public int Id {
			// Same checked narrowing as DataValue.Id, so very large row indexes throw rather than
			// return a wrong id.
			get { return checked((Int32)_iRow); }
		}
	}

}
namespace Zendelor.CAT.Database { 
	/// <summary>
	/// An indexable collection of the tables that make up the data portion of a DataSet.
	/// </summary>
	public partial class DataTableCollection : ICollection<DataTable> {
		private List<DataTable> _oList;
		private SortedDictionary<String, int> _oDictionary;		
		/// <summary>
		/// Should not be accessed manually. Index valued only work within their current DataSet.
		/// </summary>
		/// <param name="oDataSet"></param>
		internal DataTableCollection(DataSet oDataSet) {
			// Names are keyed case-insensitively, so two tables whose names differ only in case
			// make Add throw ArgumentException.
			_oDictionary = new SortedDictionary<String, int>(new StrCmpI());
			_oList = new List<DataTable>();
			string[] asTables = oDataSet._oClient != null ? oDataSet._oClient.Tables() : oDataSet._oDbBase.Tables();
			for (int i = 0; i < asTables.Length; i++) {
				DataTable o = new DataTable(oDataSet, i, asTables[i]);
				// The dictionary maps names to positions in _oList, which also fixes the table
				// index sent to the backend.
				_oDictionary.Add(o.Name, i);
				_oList.Add(o);
			}
		}
		public IEnumerator<DataTable> GetEnumerator() {
			return _oList.GetEnumerator(); 
		}

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}
		/// <summary>
		/// A missing name raises KeyNotFoundException, which is wrapped in CatException; use Exists
		/// to test without throwing.
		/// </summary>
		private DataTable _GetItem(String sItem) {
			try {
				return _oList[_oDictionary[sItem]];
			} catch (Exception e) {
				throw new CatException("Could not find table " + sItem + "\n", e);
			}
		}
		private bool _ItemExists(String sItem) {
			return _oDictionary.ContainsKey(sItem);
		}

		private int _GetItemCount() {
			return this._oDictionary.Count;
		}
	}

	public partial class DataTableCollection: ICollection<DataTable> {
		public bool IsReadOnly {
			get { return true; }
		}
		public bool Contains(DataTable oTable) {
			return _ItemExists(oTable.Name);
		}
		public void CopyTo(DataTable[] oTables, int iIdx) {
			_oList.CopyTo(oTables, iIdx);
		}
		public void Add(DataTable oTable) {
			throw new ReadOnlyException("DataTableCollection.Add");
		}
		public void Clear() {
			throw new ReadOnlyException("DataTableCollection.Clear");
		}
		public bool Remove(DataTable oTable) {
			throw new ReadOnlyException("DataTableCollection.Remove");
		}
	}
	public partial class DataTableCollection: ICollection<DataTable> {
		/// <summary>
		/// Returns the datatable with the name 'sTableName'
		/// </summary>
		/// <remarks>Should preferrably be accessed via the function Table of the class DataSet</remarks>
		/// <param name="sTableName"></param>
		/// <returns></returns>
		public DataTable this[String sTableName] {
			get { return _GetItem(sTableName) ; }
		}
		/// <summary>
		/// True if a table with the name sTableName exists
		/// </summary>
		/// <param name="sTableName"></param>
		/// <returns></returns>
		public bool Exists(String sTableName) {
			return _ItemExists(sTableName);
		}
		/// <summary>
		/// The number of tables in the databse
		/// </summary>
		public int Count {
			get { return this._GetItemCount(); }
		}
	}
}

namespace Zendelor.CAT.Database { 
	public partial class DataColumnCollection : ICollection<DataColumn>  {
		private List<DataColumn> _oList;
		private SortedDictionary<String, int> _oDictionary;
		/// <summary>
		/// Internal only
		/// </summary>
		/// <param name="oTable"></param>
		internal DataColumnCollection(DataTable oTable) {
			// Column names come from the active backend; as with tables, names differing only in
			// case throw on Add.
			string[] asColumns = oTable.oClient != null ? oTable.oClient.Columns(oTable.Index) : oTable.oDbBase.Columns(oTable.Index);
			_oDictionary = new SortedDictionary<String, int>(new StrCmpI());
			_oList = new List<DataColumn>();
			for (int i = 0; i < asColumns.Length; i++) {
				DataColumn o = new DataColumn(oTable, i, asColumns[i]);
				_oDictionary.Add(o.Name, i);
				_oList.Add(o);
			}
		}
		private DataColumn _GetItem(String sItem) {
			try {
				return _oList[_oDictionary[sItem]];
			} catch (Exception e) {
				throw new CatException("Could not find column " + sItem + "\n", e);
			}
		}
		private bool _ItemExists(String sItem) {
			return _oDictionary.ContainsKey(sItem);
		}
		private int _GetItemCount() {
			return this._oDictionary.Count;
		}
	}
	public partial class DataColumnCollection : ICollection<DataColumn>  {
		public IEnumerator<DataColumn> GetEnumerator() {
			return _oList.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}
	}
	public partial class DataColumnCollection {
		public bool IsReadOnly {
			get { return true; }
		}
		public bool Contains(DataColumn oColumn) {
			return _ItemExists(oColumn.Name);
		}
		public void CopyTo(DataColumn[] oColumns, int iIdx) {
			_oList.CopyTo(oColumns, iIdx);
		}
		public void Add(DataColumn oColumn) {
			throw new ReadOnlyException("DataColumnCollection.Add");
		}
		public void Clear() {
			throw new ReadOnlyException("DataColumnCollection.Clear");
		}
		public bool Remove(DataColumn oTable) {
			throw new ReadOnlyException("DataColumnCollection.Remove");
		}
	}
	public partial class DataColumnCollection {
		/// <summary>
		/// Returns a DataColumn object
		/// </summary>
		/// <remarks>Should preferrably be accessed via the function Column of the class DataTable</remarks>
		/// <param name="sColumn"></param>
		/// <returns></returns>
		public DataColumn this[String sColumn] {
			get { return _GetItem(sColumn) ; }
		}
		/// <summary>
		/// Returns true if the table has a column with the name sColumn.
		/// </summary>
		/// <param name="sColumn"></param>
		/// <returns></returns>
		public bool Exists(String sColumn) {
			return _ItemExists(sColumn);
		}
		/// <summary>
		/// Returns the number of columns in the DataTable collection
		/// </summary>
		public int Count {
			get { return this._GetItemCount(); }
		}
	}
}

namespace Zendelor.CAT.Database { 
	/// <summary>
	/// Provides access to the rows of a table.
	/// </summary>
	public partial class DataRowGenerator : IEnumerable<DataRow> {
		private RowQuery _oRowQuery;
		internal DataRowGenerator(RowQuery oRowQuery) {
			_oRowQuery = oRowQuery;
		}
		public IEnumerator<DataRow> GetEnumerator() {
			return new RowEnumerator(_oRowQuery);
		}

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}
	}
}

namespace Zendelor.CAT.Database {
	/// <summary>
	/// Provides access to the rows of a table, allows you to select certain rows, 
	/// sort the dataset by specific columns and access the rows by index.
	/// </summary>
	public partial class DataRowList {
		/// <summary>
		/// Should only be constructed from within a DataTable.
		/// </summary>
		/// <param name="oTable"></param>
		internal DataRowList(DataTable oTable) {
			_oTable = oTable;
			_iCount = oClient != null ? oClient.RowCount(_oTable.Index) : oDbBase.RowCount(_oTable.Index);
			_oItems = null;
		} 
		/// <summary>
		/// Runs the whole query eagerly and stores only row indexes; each DataRow is built later on
		/// access, so the backend must stay loaded or connected while the list is used.
		/// </summary>
		internal DataRowList(RowQuery oRowQuery) {
			_oTable = oRowQuery._oTable;
			_oItems = new List<long>();
			// Create a DbRowMatchIt
			if (oClient != null) {
				using(Client.RowMatchIt oCats = new Client.RowMatchIt(oClient)) {
					foreach (KeyQuery oKQ in oRowQuery._oFilterColumns) {
						oCats.AddKeyQuery(oKQ._oDbKeyMatchCfg);
					}
					// Sort columns are optional; every sort column must also have an entry in
					// _oSortMode under its name, or the lookup throws.
					if (oRowQuery._oSortColums != null) {
						foreach (DataColumn oColumn in oRowQuery._oSortColums) {
							ESortingMode e = oRowQuery._oSortMode[oColumn.Name];
							oCats.AddSortColumn(_oTable.Index, oColumn.Index, (int)e);
						}
					}
					oCats.SetGlobalSorting(oRowQuery._bUnique, oRowQuery._bSortByQuality, oRowQuery._iMaxMatches);
					long iIdx;
					// Next returns a negative value once the matches are exhausted, so zero is a
					// valid row index and must be kept.
					while ((iIdx = oCats.Next()) >= 0) {
						_oItems.Add(iIdx);
					}
				}
			} else {
				using(Zendelor.CAT.Wrap.DbRowMatchIt oRowMatchIt = new Zendelor.CAT.Wrap.DbRowMatchIt()) {
					foreach (KeyQuery oKQ in oRowQuery._oFilterColumns) {
						oRowMatchIt.AddKeyQuery(oDbBase, oKQ._oDbKeyMatchCfg);
					}
					if (oRowQuery._oSortColums != null) {
						foreach (DataColumn oColumn in oRowQuery._oSortColums) {
							ESortingMode e = oRowQuery._oSortMode[oColumn.Name];
							oRowMatchIt.AddSortColumn(oDbBase, _oTable.Index, oColumn.Index, (int)e);
						}
					}
					// Global sorting must be set before Init, and Init must run before the first
					// Next on the local iterator; the client iterator is driven by Next alone.
					oRowMatchIt.SetGlobalSorting(oRowQuery._bUnique, oRowQuery._bSortByQuality, oRowQuery._iMaxMatches);
					oRowMatchIt.Init();
					long iIdx;
					while ((iIdx = oRowMatchIt.Next()) >= 0) {
						_oItems.Add(iIdx);
					}
				}
			}
			_iCount = _oItems.Count;
		}
	}
	public partial class DataRowList {
		private DataTable _oTable;
		/// <summary>
		/// Items in the list.
		/// </summary>
		private List<long> _oItems;
		/// <summary>
		/// Number of items in the list. Equal to _oItems.Count.
		/// </summary>
		private long _iCount;
	}
	public partial class DataRowList: IList<DataRow> {
		public int Count {
			// The long count is cast without checking, so a table with more than Int32.MaxValue
			// rows reports a wrong, possibly negative, Count.
			get { return (Int32)_GetItemCount(); }
		}
		public bool IsReadOnly {
			get { return true; }
		}
		public bool Contains(DataRow oRow) {
			if (_oItems == null) return oRow.Index >= 0 && oRow.Index < _iCount;
			return _oItems.Contains(oRow.Index);
		}
		public int IndexOf(DataRow oDataRow) {
			if (_oItems == null) return (oDataRow.Index >= 0 && oDataRow.Index < _iCount) ? (Int32)oDataRow.Index : -1;
			return _oItems.IndexOf(oDataRow.Index);
		}
		public void CopyTo(DataRow[] oRows, int iIdx) {
			for (int i = 0; i < Count; i++) oRows[iIdx + i] = _GetItem(i);
		}
		public void Add(DataRow oRow) {
			throw new ReadOnlyException("DataRowList.Add");
		}
		public void Clear() {
			throw new ReadOnlyException("DataRowList.Clear");
		}
		public void Insert(int i, DataRow oDataRow) {
			throw new ReadOnlyException("DataRowList.Insert");
		}
		public bool Remove(DataRow oTable) {
			throw new ReadOnlyException("DataRowList.Remove");
		}
		public void RemoveAt(int i) {
			throw new ReadOnlyException("DataRowList.RemoveAt");
		}

		public DataRow this[int i] {
			get { return _GetItem(i); }
			set { throw new ReadOnlyException("DataRowList[int] set"); }
		}
		/// <summary>
		/// For a whole-table list the row position is the row index itself; for a query result it
		/// maps through the collected row indexes, so a position of 2 returns the third matching
		/// row, not row 2.
		/// </summary>
		private long _GetItemIndex(long iItem) {
            if (_oItems != null)
                return _oItems[(Int32)iItem];
            return iItem;
		}
		/// <summary>
		/// A whole-table list keeps _oItems null and reports the backend row count, so rows are
		/// never materialised just to count them.
		/// </summary>
		private long _GetItemCount() {
            if (_oItems != null)
                return _oItems.Count;
            return _iCount;
		}

		private DataRow _GetItem(long iItem) {
			iItem = _GetItemIndex(iItem);
			return new DataRow(_oTable, iItem);
		}


		#region Rows
		#region IEnumerable<DataRow> Members
		internal Zendelor.CAT.Wrap.DbBase oDbBase {
			get { return _oTable.oDbBase; }
		}
		internal Client oClient {
			get { return _oTable.oClient; }
		}
		public IEnumerator<DataRow> GetEnumerator() {
			return new DataEnumerator<DataRow>(_GetItem, _GetItemCount());
		}
		#endregion

		#region IEnumerable Members

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}
		#endregion
		#endregion
	}	
}

namespace Zendelor.CAT.Database {
	/// <summary>
	/// Provides access to a collection of keys.
	/// </summary>
	public partial class DataColumn {
		internal DataColumn(DataTable oTable, int iCol, String sCol) {
			_oTable = oTable;
			_sName = sCol;
			_iCol = iCol;
		}
		internal int Index {
			get { return _iCol; }
		}
	}
	public partial class DataColumn {
		private DataTable _oTable;
		private String _sName;
		private int _iCol;
		private DataTable _GetTable() {
			return _oTable;
		}
		private String _GetName() {
			return _sName;
		}			
		private DataValueList _GetKeys() {
			return new DataValueList(this);
		}
		internal DataValue _Select(long iRow) {
			String sVal = null;
			// Only the client returns the value text together with the key; the local path leaves
			// sVal null, so the text is looked up later when needed.
			long iKey = oClient != null ? oClient.Key(_oTable.Index, _iCol, iRow, out sVal) : oDbBase.Key(_oTable.Index, _iCol, iRow);
			return new DataValue(this, iKey, sVal);
		}
		internal Zendelor.CAT.Wrap.DbBase oDbBase {
			get { return _oTable.oDbBase ; }
		}
		internal Client oClient {
			get { return _oTable.oClient ; }
		}
	}
	public partial class DataColumn {
		public DataTable Table {
			get { return _GetTable() ; }
		}
		/// <summary>
		/// Returns the name of the column.
		/// </summary>
		public string Name {
			get { return _GetName(); }
		}


		/// <summary>
		/// Returns a list of the values it self.
		/// </summary>
		public DataValueList Values {
			get { return _GetKeys(); }
		}
		/// <summary>
		/// Returns the key with a specific id, 0..oColumn.Count-1
		/// </summary>
		/// <param name="iRow"></param>
		/// <returns></returns>
		public DataValue Select(int iRow) {
			return _Select(iRow);
		}

    }
}
namespace Zendelor.CAT.Database {
	/// <summary>
	/// Provides access to a key.
	/// </summary>
	public partial class DataValue {
		/// <summary>
		/// Only accessible for internal use.
		/// </summary>
		/// <param name="oColumn"></param>
		/// <param name="iKey"></param>
		internal DataValue(DataColumn oColumn, long iKey, string sValue, Zendelor.CAT.Wrap.MatchInfo[] oMatchInfo) {
			Init(oColumn, iKey, sValue, oMatchInfo);
		}
        /// <summary>
        /// Only accessible for internal use.
        /// </summary>
        /// <param name="oColumn"></param>
        /// <param name="iKey"></param>
        internal DataValue(DataColumn oColumn, long iKey, string sValue) {
            Init(oColumn, iKey, sValue, null);
        }
        /// <summary>
        /// Only accessible for internal use.
        /// </summary>
        /// <param name="oColumn"></param>
        /// <param name="iKey"></param>
        internal DataValue(DataColumn oColumn, long iKey) {
            Init(oColumn, iKey, null, null);
        }
        internal long Index {
			get { return _iKey; }
		}
	}
	public partial class DataValue {
		private DataColumn _oColumn;
		private long _iKey;
		private string _sValue;
		private Zendelor.CAT.Wrap.MatchInfo[] _oMatchInfo;
		internal Client.KeyMatchIt _oClientKeyMatchIt;
		internal Zendelor.CAT.Wrap.DbKeyMatchIt _oDbKeyMatchIt;

		/// <summary>
		/// Values read outside a key query carry no match info and return an empty array, never
		/// null.
		/// </summary>
		private MatchDetail[] _MatchDetail(FreeText oFreeText) {
			if (_oMatchInfo != null) return oFreeText.GetMatchDetails(_oMatchInfo);
			return new MatchDetail[0];
		}
		/// <summary>
		/// Builds one detail per match info with a single segment; Beg and End are character
		/// offsets into sFreeText, so the text must be the same one the query matched, or Substring
		/// can throw.
		/// </summary>
		private MatchDetail[] _MatchDetail(String sFreeText) {
			if (_oMatchInfo == null) return new MatchDetail[0];
			MatchDetail[] aoMatchDetails = new MatchDetail[_oMatchInfo.Length];
			for (int i = 0; i < _oMatchInfo.Length; i++) {
				Zendelor.CAT.Wrap.MatchInfo oMI = _oMatchInfo[i];
				MatchDetail o = new MatchDetail();
				// End is exclusive: Beg 3 and End 7 give a four-character Value.
				int iLen = oMI.End - oMI.Beg;
				o.Error = oMI.Err;
				o.Value = sFreeText.Substring(oMI.Beg, iLen);
				o.TextSegmentArr = new MatchDetail.TextSegment[1];
				MatchDetail.TextSegment oTS = new MatchDetail.TextSegment();
				oTS.Begin = oMI.Beg;
				oTS.End = oMI.End;
				o.TextSegmentArr[0] = oTS;
				aoMatchDetails[i] = o;
			}
			return aoMatchDetails;
		}
		private void Init(DataColumn oColumn, long iKey, string sValue, Zendelor.CAT.Wrap.MatchInfo[] oMatchInfo) {
			_oColumn = oColumn;
			_iKey = iKey;
			_sValue = sValue;
			_oMatchInfo = oMatchInfo;
		}
		private DataColumn _GetColumn() {
			return _oColumn;
		}

		private String _GetValue() {
			if (_sValue == null) {
				// The value is fetched once and cached; a DataValue built with a value, or after
				// the first call, never asks the backend again.
				_sValue = oClient != null ? oClient.KeyValue(_oColumn.Table.Index, _oColumn.Index, _iKey) 
				                          : oDbBase.KeyValue(_oColumn.Table.Index, _oColumn.Index, _iKey);
			}
			return _sValue;
		}
		private Zendelor.CAT.Wrap.DbBase oDbBase {
			get { return _oColumn.oDbBase; }
		}
		private Client oClient {
			get { return _oColumn.oClient; }
		}
	}
	public partial class DataValue {
		/// <summary>
		/// The DataColumn that contains this DataValue.
		/// </summary>
		public DataColumn Column {
			get { return _GetColumn() ; }
		}
		/// <summary>
		/// Returns the value of the DataValue in string representation.
		/// </summary>
		/// <returns></returns>
		public override string ToString() {
			return _GetValue();
		}
		/// <summary>
		/// Transforms a DataValue into a string by calling its ToString().
		/// </summary>
		/// <param name="o"></param>
		/// <returns></returns>
		public static implicit operator string(DataValue o) {
			return o.ToString();
		}
        /// <summary>
        /// Return details on how the value matches a given search term
        /// by information of the type FreeText.
        /// </summary>
        /// <param name="oFreeText"></param>
        /// <returns></returns>
        public MatchDetail[] MatchDetail(FreeText oFreeText) {
            return _MatchDetail(oFreeText);
        }
        /// <summary>
        /// Return details on how the value matches a given search term
        /// by an string representation of the search term or the pattern from.
        /// </summary>
        /// <param name="sFreeText"></param>
        /// <returns></returns>
        public MatchDetail[] MatchDetail(String sFreeText) {
            return _MatchDetail(sFreeText);
        }
        /// <summary>
        /// The sequential identifier of the key in its parent column object.
        /// </summary>
        public int Id {
			// Key indexes are long; checked throws OverflowException above Int32.MaxValue instead
			// of wrapping.
			get { return checked((Int32)_iKey); }
		}
	}
}
namespace Zendelor.CAT.Database {
	/// <summary>
	/// Provides access to the collection of keys in a column.
	/// </summary>
	public partial class DataValueGenerator : IEnumerable<DataValue> {
		private KeyQuery _oKeyQuery;

		internal DataValueGenerator(KeyQuery oKeyQuery) {
			_oKeyQuery = oKeyQuery;
		}
		public IEnumerator<DataValue> GetEnumerator() {
			return new KeyEnumerator(_oKeyQuery);
		}

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}
	}
}
namespace Zendelor.CAT.Database {
	/// <summary>
	/// Provides access to a collection of keys, used when selecting sorted
	/// subsets of rows. Otherwise the collection is always the set of all
	/// values in a column.
	/// </summary>
	public partial class DataValueList {
		/// <summary>
		/// Should only be constructed from within a DataColumn.
		/// </summary>
		/// <param name="oColumn"></param>
		internal DataValueList(DataColumn oColumn) {
			// A null _oItems marks the full-column list, where every key index from 0 to _iCount-1
			// is served directly by the backend.
			_oItems = null;
			_oColumn = oColumn;
			_iCount = oClient != null ? oClient.KeyCount(_oColumn.Table.Index, _oColumn.Index) 
			                          : oDbBase.KeyCount(_oColumn.Table.Index, _oColumn.Index);
		}
		/// <summary>
		/// Collects matching keys with their match info immediately, so MatchDetail works later
		/// without running the query again.
		/// </summary>
		internal DataValueList(KeyQuery oKeyQuery, int iMaxCount) {
			_oItems = new List<DataValue>();
			_oColumn = oKeyQuery._oColumn;
			if (oClient != null) {
				using(Client.KeyMatchIt oKMI = new Client.KeyMatchIt(oClient, oKeyQuery._oDbKeyMatchCfg)) {
					while (oKMI.Next()) {
						long k = oKMI.LastKey();
						Zendelor.CAT.Wrap.MatchInfo[] aoMatchInfo = oKMI.LastMatchInfo();
						// The value string is left null and fetched lazily by _GetValue on first
						// use.
						_oItems.Add(new DataValue(_oColumn, k, null, aoMatchInfo));
						// An iMaxCount of zero or less means no limit; for example 5 stops after
						// the fifth match.
						if (iMaxCount > 0 && _oItems.Count >= iMaxCount) break;
					}
				}
			} else {
				using(Zendelor.CAT.Wrap.DbKeyMatchIt oKMI = new Zendelor.CAT.Wrap.DbKeyMatchIt(oDbBase, oKeyQuery._oDbKeyMatchCfg)) {
					while (oKMI.Next()) {
						long k = oKMI.LastKey();
						Zendelor.CAT.Wrap.MatchInfo[] aoMatchInfo = oKMI.LastMatchInfo();
						_oItems.Add(new DataValue(_oColumn, k, null, aoMatchInfo));
						if (iMaxCount > 0 && _oItems.Count >= iMaxCount) break;
					}
				}
			}
			_iCount = _oItems.Count;
		}
	}
	public partial class DataValueList {
		private DataColumn _oColumn;
		/// <summary>
		/// Results Items in the list.
		/// </summary>
		private List<DataValue> _oItems;
		/// <summary>
		/// Number of items in the list. Equal to _oItems.Count.
		/// </summary>
		private long _iCount;
    }
	public partial class DataValueList: IList<DataValue> {    
		public int Count {
			get { return (Int32)_GetItemCount(); }
		}
		public bool IsReadOnly {
			get { return true; }
		}
		public bool Contains(DataValue oDataValue) {
			return _ItemIndex(oDataValue.Index) >= 0;
		}
		public int IndexOf(DataValue oDataValue) {
			long iIdx = _ItemIndex(oDataValue.Index);
			if (iIdx >= 0) return (Int32)iIdx;
			throw new CatException("Could not find key " + oDataValue.Index + "\n");
		}
		public void CopyTo(DataValue[] oKeys, int iIdx) {
			for (int i = 0; i < Count; i++) oKeys[iIdx + i] = _GetItem(i);
		}
		public void Add(DataValue oKey) {
			throw new ReadOnlyException("DataValueList.Add");
		}
		public void Clear() {
			throw new ReadOnlyException("DataValueList.Clear");
		}
		public bool Remove(DataValue oTable) {
			throw new ReadOnlyException("DataValueList.Remove");
		}
		public void Insert(int i, DataValue oDataValue) {
			throw new ReadOnlyException("DataValueList.Insert");
		}
		public void RemoveAt(int i, DataValue oDataValue) {
			throw new ReadOnlyException("DataValueList.Insert");
		}
		public void RemoveAt(int i) {
			throw new ReadOnlyException("DataValueList.RemoveAt");
		}

		public DataValue this[int i] {
			get { return _GetItem(i); }
			set { throw new ReadOnlyException("DataValueList[int] set"); }
		} 
        /// <summary>
        /// With no cached list every index below the backend key count is a valid key, so the
        /// position equals the key index; with a list it is a linear scan, so Contains and IndexOf
        /// cost O(n) there.
        /// </summary>
        private long _ItemIndex(long iItem) {
            if (_oItems == null) {
                if (iItem >= _iCount) return -1;
                return iItem;
            }
            for (int i = 0; i < _oItems.Count; i++) {
                if (_oItems[i].Index == iItem) return i;
            }
            return -1;
		}
		private DataValue _GetItem(long iItem) {
			// Out-of-range indexes return null instead of throwing, unlike DataRowList, whose
			// indexer throws from List<long> for a bad index when rows were selected by a query.
			if (iItem < 0 || iItem >= _iCount) return null;
			if (_oItems == null)
				return new DataValue(_oColumn, iItem);
			// _iCount equals _oItems.Count for query results, so the bound check above also guards
			// this cast and list access.
			return _oItems[(Int32)iItem];
		}
		public long _GetItemCount() {
			return _iCount;
		}
		#region Enumeration
		#region IEnumerable<DataValue> Members

		public IEnumerator<DataValue> GetEnumerator() {
			return new DataEnumerator<DataValue>(_GetItem,_GetItemCount());
		}
		#endregion

		#region IEnumerable Members

		IEnumerator IEnumerable.GetEnumerator() {
			return this.GetEnumerator();
		}
		#endregion
		#endregion

		private Zendelor.CAT.Wrap.DbBase oDbBase {
			get { return _oColumn.oDbBase ; }
		}
		private Client oClient {
			get { return _oColumn.oClient ; }
		}
	}

}
namespace Zendelor.CAT.Database {
	internal partial class KeyQuery {
		internal DataColumn _oColumn;
		internal Zendelor.CAT.Wrap.DbKeyMatchCfg _oDbKeyMatchCfg;
		internal KeyQuery(DataColumn oColumn) {
			_SetColumn(oColumn);
		}
		internal int TableIndex {
			get { return _oDbKeyMatchCfg.Table(); }
		}
		internal int ColumnIndex {
			get { return _oDbKeyMatchCfg.Column(); }
		}
	}
	internal partial class KeyQuery {
		private void _SetColumn(DataColumn oColumn) {
			_oColumn = oColumn;
			_oDbKeyMatchCfg = new Zendelor.CAT.Wrap.DbKeyMatchCfg();
			_oDbKeyMatchCfg.SetColumn(oColumn.Table.Index, oColumn.Index);
		}
		internal DataValueList GetResult(int iMaxCount) {
			return new DataValueList(this, iMaxCount);
		}
		internal DataValueGenerator GetGenerator() {
			return new DataValueGenerator(this);
		}
		public void SetSearchString(string sValue) {
			_oDbKeyMatchCfg.SetSearchString(sValue);
		}
		public void SetGlobbing(string sValue) {
			_oDbKeyMatchCfg.SetGlobbing(sValue);
		}
		public void SetRegexp(string sValue) {
			_oDbKeyMatchCfg.SetRegexp(sValue);
		}
		public void SetFreeText(string sFreeText) {
			_oDbKeyMatchCfg.SetFreeText(sFreeText);
		}
		public void SetFreeText(FreeText oFreeText) {
			_oDbKeyMatchCfg.SetFreeTextObj(oFreeText);
		}
		public void SetCompletionMode(ECompletionMode iCompletionMode) {
			// Before and Behind are separate flags; each unset side is left unbounded.
			EKeyBound iBegin = (iCompletionMode & ECompletionMode.Before) != 0 ? EKeyBound.eWhole : EKeyBound.eDontCare;
			_oDbKeyMatchCfg.SetKeyBoundStart((Int32)iBegin);
			EKeyBound iEnd = (iCompletionMode & ECompletionMode.Behind) != 0 ? EKeyBound.eWhole : EKeyBound.eDontCare;
			_oDbKeyMatchCfg.SetKeyBoundStop((Int32)iEnd);
		}
		public void SetWordBounds(EWordBounds iWordBounds) {
			// Uses the same start and stop bound setters as SetCompletionMode, so whichever of the
			// two is called last wins.
			EKeyBound iBegin = (iWordBounds & EWordBounds.IgnoreStart) != 0 ? EKeyBound.eIgnore : EKeyBound.eStart;
			_oDbKeyMatchCfg.SetKeyBoundStart((Int32)iBegin);
			EKeyBound iEnd = (iWordBounds & EWordBounds.IgnoreStop) != 0 ? EKeyBound.eIgnore : EKeyBound.eStop;
			_oDbKeyMatchCfg.SetKeyBoundStop((Int32)iEnd);
		}
        public void SetSortingMode(bool bTrue) {
            _oDbKeyMatchCfg.SetSortingMode(bTrue);
        }

        internal Zendelor.CAT.Wrap.DbBase oDbBase {
			get { return _oColumn.oDbBase ; }
		}
		internal Client oClient {
			get { return _oColumn.oClient ; }
		}

	}
}
