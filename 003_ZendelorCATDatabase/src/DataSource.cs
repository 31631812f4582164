/*
 * Describes one table to be compiled from a CSV source: the source path, the table name, the
 * separator character and an ordered list of column descriptions. AddTo copies this into a
 * Wrap.DbDsc, adding the table first and then each column, in insertion order, under the index
 * that Add returned.
 */
using System.Collections.Generic;

namespace Zendelor.CAT.Database
{
	/// <summary>
	/// Represents a table source of a DataManager
	/// </summary>
	public sealed class DataSource
	{
		private string _sTable;
		private string _sSourceCSV;
		private char _cSeparator;

		private List<ColumnDescription> _oColumns; // contains all added Headers

		#region Private stuff

		internal DataSource(string sSourceCSV, string sTableName, char cSeparator)
		{
			_sSourceCSV = sSourceCSV;
			_sTable = sTableName;
			_cSeparator = cSeparator;
			_oColumns = new List<ColumnDescription>();

			// A null or empty name falls back to the file name without its extension, so
			// "data/people.csv" becomes the table "people".
			if (_sTable == null || _sTable == "")
			{
				_sTable = System.IO.Path.GetFileNameWithoutExtension(_sSourceCSV);
			}
		}

		internal DataSource(Wrap.DbDsc oDbDsc, int iTab)
		{
			_sSourceCSV = oDbDsc.GetSource(iTab);
			_sTable = oDbDsc.GetName(iTab);
			_cSeparator = (char)oDbDsc.GetSeparator(iTab);
			_oColumns = new List<ColumnDescription>();

			int iCols = oDbDsc.GetColumns(iTab);
			System.Diagnostics.Trace.WriteLine("table " + _sTable + " has " + iCols + " columns");

			for (int iCol = 0; iCol < iCols; iCol++)
			{
				string sCol = oDbDsc.GetColumnName(iTab, iCol);
				string sHdr = oDbDsc.GetColumnHeader(iTab, iCol);
				_AddColumn(sHdr, sCol);
			}
		}

		internal void AddTo(Wrap.DbDsc oDbDsc)
		{
			// The char separator is passed as a ushort, so the '\0' that DataManager uses when no
			// separator is given travels as 0.
			int iTab = oDbDsc.Add(_sSourceCSV, _sTable, (ushort)_cSeparator);

			foreach (ColumnDescription oColDsc in _oColumns)
			{
				oDbDsc.AddColumn(iTab, oColDsc.Header(), oColDsc.Name());
			}
		}

		internal string Name()
		{
			return _sTable;
		}

		internal string Source()
		{
			return _sSourceCSV;
		}

		internal char Separator()
		{
			return _cSeparator;
		}

		private void _AddColumn(string sHeader, string sColumn)
		{
			ColumnDescription oCol = new ColumnDescription(sHeader, sColumn);

			if (_oColumns == null)
			{
				_oColumns = new List<ColumnDescription>();
			}

			_oColumns.Add(oCol);
		}

		#endregion Private stuff

		#region Public stuff

		/// <summary>
		/// Adds a column that reads the given CSV header into the given column name.
		/// </summary>
		/// <param name="sHeaderName">Header from CSV</param>
		/// <param name="sColumn">name of the column in the output table</param>
		public void AddColumn(string sHeaderName, string sColumn)
		{
			_AddColumn(sHeaderName, sColumn);
		}


		/// <summary>
		/// The CSV header also serves as the column name.
		/// </summary>
		public void AddColumn(string sHeaderName)
		{
			_AddColumn(sHeaderName, sHeaderName);
		}


		public void AddAllColumns()
		{

		}


		public void RemoveColumn(string sColumn)
		{

		}


		#endregion Public stuff
	}


	// for internal use
	class ColumnDescription
	{
		private string _sColumn;
		private string _sHeader;

		/// <summary>
		/// Each name falls back to the other when it is null, so (null, "City") gives "City" for
		/// both; when both are null, both stay null.
		/// </summary>
		internal ColumnDescription(string sHeader, string sColumn)
		{
			_sColumn = sColumn;
			_sHeader = sHeader;

			if (_sHeader == null)
			{
				_sHeader = sColumn;
			}

			if (_sColumn == null)
			{
				_sColumn = _sHeader;
			}
		}

		internal string Name()
		{
			return _sColumn;
		}

		internal string Header()
		{
			return _sHeader;
		}
	}
}
