using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Zendelor.CAT.Database;
using Zendelor.CAT.Wrap;
using Zendelor.DCat.Interop;

namespace Zendelor.DCat2
{
	/// <summary>
	/// wrap C# CATAssist into a VB .Net COM producing code.
	/// </summary>
	[ProgId("Zendelor.DCat2.Database")]
	[Guid("F96D1C3B-4F73-4f47-AFDE-99F6BA729AF8")]
	[ClassInterface(ClassInterfaceType.None)]
	public class Database :
		IDatabase
	{
		// CAT stuff.
		//
		private DataSet _oDataSet = null;
		
		// COM interface ----------------------------------------------------
		//
		string _sResult = null;
		string _sMirrorDir = null;
		string _sBasePath = null;
		string _sLogDir = null;
		int _iInstanceId = 0;
		int _iClientId = 0;
		string _sCache = null;
		int _iError = 0;

		public Database()
		{
			Aux.safeTrace("ctor", string.Empty);
			Aux.safeTrace("ctor", "assembly=" + this.GetType().Assembly.Location + " fullname=" + this.GetType().Assembly.FullName);
		}
		
		/// <summary>
		/// Apply a database option.
		/// </summary>
		/// <remarks>
		//    SetInstanceId
		//    SetClientId
		//    SetLogDir
		//    SetMirrorDir
		//    GetCatHeapSize
		//    GetCatVersion
		//    SetCacheSize
		//    InternalLoad
		//    GetBaseDirectory
		//    GetInternalPointer
		//    GetInterfaceName
		/// </remarks>
		public int Apply(string fct, object parameters)
		{
			try
			{
				// Every option starts with the error state reset. An exception thrown inside any
				// case is caught below and turned into error 1, with its message in Result.
				string sFct = "Apply";
				_sResult = null;
				_iError = 0;

				switch (fct)
				{
					case "load":
						if (!CheckInitialized(sFct))
							return 1;

						string sBasePath1 = Aux.UnpackStr(parameters);
						if (sBasePath1 == null)
							sBasePath1 = "";
						Aux.trace(sFct, fct + " " + sBasePath1);
						// With an empty path, ToFewParameters is called. If it does not throw,
						// Load("") closes the database and returns 0.
						if (sBasePath1 == "")
							Aux.ToFewParameters(sFct, fct);

						return Load(sBasePath1);

					case "rows":
						if (!CheckInitialized(sFct))
							return 1;

						string sTableName2 = Aux.UnpackStr(parameters);
						if (sTableName2 == null)
							sTableName2 = "";
						Aux.trace(sFct, fct + " " + sTableName2);
						if (sTableName2 == "")
							Aux.ToFewParameters(sFct, fct);
						_sResult = _oDataSet.Table(sTableName2).Rows.Count.ToString();

					break;

					case "tables":
						if (!CheckInitialized(sFct))
							return 1;

						Aux.trace(sFct, fct);
						List<string> tableNames = new List<string>();
						foreach (DataTable table in _oDataSet.Tables)
							tableNames.Add(table.Name);
						_sResult = ListToString(tableNames);

					break;

					case "fields":
						if (!CheckInitialized(sFct))
							return 1;

						string sTableName4 = Aux.UnpackStr(parameters);
						if (sTableName4 == null)
							sTableName4 = "";
						Aux.trace(sFct, fct + " " + sTableName4);
						if (sTableName4 == "")
							Aux.ToFewParameters(sFct, fct);
						List<string> fieldNames = new List<string>();
						foreach (DataColumn field in _oDataSet.Table(sTableName4).Columns)
							fieldNames.Add(field.Name);
						_sResult = ListToString(fieldNames);

					break;

					case "SetInstanceId":
						Aux.trace(sFct, fct);
						// Negative ids are clamped to 0. The ids are used in the log file name and
						// the mirror path.
						_iInstanceId = Aux.UnpackInt(parameters);
						if (_iInstanceId < 0)
							_iInstanceId = 0;
						Aux.trace(sFct, fct + " " + _iInstanceId.ToString());

					break;

					case "SetClientId":
						Aux.trace(sFct, fct);
						_iClientId = Aux.UnpackInt(parameters);
						if (_iClientId < 0)
							_iClientId = 0;
						Aux.trace(sFct, fct + " " + _iClientId.ToString());

					break;

					case "SetLogDir":
						_sLogDir = Aux.UnpackStr(parameters);
						Aux.trace(sFct, fct + " " + _sLogDir);

					break;

					case "SetMirrorDir":
						string sMirrorDir1 = Aux.UnpackStr(parameters);
						// A null or empty value disables mirroring. Otherwise backslashes become
						// slashes and a single trailing slash is removed, so "C:\m\" is stored as
						// "C:/m".
						if (sMirrorDir1 == null || sMirrorDir1 == "")
						{
							Aux.trace(sFct, fct);
							_sMirrorDir = null;
						}
						else
						{
							Aux.trace(sFct, fct + " " + sMirrorDir1);
							sMirrorDir1 = sMirrorDir1.Replace("\\", "/");
							if (sMirrorDir1.EndsWith("/"))
								sMirrorDir1 = sMirrorDir1.Remove(sMirrorDir1.Length - 1);
							_sMirrorDir = sMirrorDir1;
						}

					break;

					case "GetCatHeapSize":
						Aux.trace(sFct, fct);
						_sResult = Util.CatHeapSize().ToString();

					break;

					case "GetCatVersion":
						Aux.trace(sFct, fct);
						_sResult = Util.CatVersion();

					break;

					case "SetCacheSize":
						_sCache = Aux.UnpackStr(parameters);
						if (string.IsNullOrEmpty(_sCache))
							this.SetDefaultCache();
						Aux.trace(sFct, fct + " " + _sCache);

					break;

					case "InternalLoad":	// NOTE: DCatAssist intern, no info to the outside
						string sBasePath7 = Aux.UnpackStr(parameters);
						if (sBasePath7 == null)
							sBasePath7 = "";
						InternalLoad(sBasePath7);

					break;

					case "GetBaseDirectory":
						_sResult = _sBasePath;

					break;

					case "GetInternalPointer":
						// This throws when no database is loaded, and the resulting exception is
						// reported as error 1.
						_sResult = ((IntPtr)_oDataSet.InternalPointer).ToInt64().ToString();

					break;

					case "GetInterfaceName":
						_sResult = "Zendelor.DCat2";

					break;

					// A null option reaches this case rather than default, where fct.ToString()
					// would fail on null.
					case null:
						Aux.trace(sFct, fct);
						Aux.throwException(sFct, "empty option not allowd");

					break;

					default:
						Aux.throwException(sFct, "option '" + fct.ToString() + "' not implemented");
						break;
				}

			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return _iError;
		}

		
		/// <summary>
		/// Bind database to a given Interp object.
		/// </summary>
		/// <remarks>
		/// Does not exist for DCat2, set an error in case someone tries to use it.
		/// </remarks>
		public void Bind(Interp Interp)
		{
			// Bind only records an error for the client to read back; it never throws.
			_sResult = "Bind not implemented in DCat2";
			_iError = 1;
		}
		
		/// <summary>
		/// Check if entry exists and return boolean result.
		/// </summary>
		public int CheckEntries(string table, object columns, object values)
		{
			try
			{
				string sFct = "CheckEntries";
				if (!CheckInitialized(sFct))
					return 0;

				// handle possibly non-initialized value:
				if (table == null)
					table = "";
				if (columns == null)
					columns = new object[0];
				if (values == null)
					values = new object[0];

				Aux.trace(sFct, "table=" + table + ", columns=" + columns + ", values=" + values);

				Aux.CheckTable(sFct, table);
				string[] sColumns = Aux.UnpackStrArr(columns);
				string[] sValues = Aux.UnpackStrArr(values);
				Aux.CheckPar(sFct, "columns", sColumns);
				Aux.CheckPar(sFct, "values", sValues);

				DataTable orTable = _oDataSet.Tables[table];
				RowQuery oQuery = new RowQuery(orTable);
				// Columns and values are paired by index, and the shorter array sets the number of
				// filters. MaxNumberOfMatches = 1 below is enough because only existence is
				// reported.
				int iArrLength = sColumns.Length;
				if (iArrLength > sValues.Length)
					iArrLength = sValues.Length;
				int i;
				for (i = 0; i < iArrLength; i++)
				{
					string sColumn = sColumns[i];
					if (sColumn == null)
						sColumn = "";
					string sValue = sValues[i];
					if (sValue == null)
						sValue = "";
					// Search input value should match the code behind the data set values:
					sValue = sValue.Normalize( NormalizationForm.FormKC );
					oQuery.AddFilterColumnByString(sColumn, sValue);
				}
				oQuery.MaxNumberOfMatches = 1;
				if (oQuery.ResultList().Count > 0)
					return 1;

			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return 0;
		}

		/// <summary>
		/// Check if entry exists and return boolean result.
		/// </summary>
		public int CheckEntry(string table, string column, string value)
		{
			try
			{
				string sFct = "CheckEntry";
				if (!CheckInitialized(sFct))
					return 0;

				Aux.CheckTable(sFct, table);
				Aux.CheckColumn(sFct, column);
				if (value == null) value = "";
                // Search input value should match the code behind the data set values:
                value = value.Normalize( NormalizationForm.FormKC);
				Aux.trace(sFct, "table=" + table + ", column=" + column + ", value=" + value);

				// CheckEntries normalizes again. FormKC is idempotent, so the double normalization
				// does not change the value.
				return CheckEntries(table, new string[] {column}, new string[] {value});

			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return 0;
		}

		/// <summary>
		/// CheckSlowFullMatch
		/// </summary>
		public int CheckSlowFullMatch(string table, object columns, object values, object flags, int maxnumber)
		{
			// Always reports an error and returns 0.
			_sResult = "CheckSlowFullMatch not implemented in DCat2";
			_iError = 1;
			return 0;
		}

		/// <summary>
		/// Calling this also clears the error state and the last result.
		/// </summary>
		public void SetDefaultCache()
		{
			_sResult = null;
			_iError = 0;
			_sCache = "256MB";
		}
		
		/// <summary>
		/// Clear current sessions.
		/// </summary>
		public void Clear()
		{
			try
			{
				_sResult = null;
				_iError = 0;
				Aux.trace("Clear");

				_iInstanceId = 0;
				_sBasePath = null;
				_iClientId = 0;
				_sResult = null;
				if (_oDataSet != null)
				{
					_oDataSet.Dispose();
					_oDataSet = null;
				}
			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}
		}
		
		/// <summary>
		/// Retrieve the list of possible completions from a given table column.
		/// </summary>
		public object Completions(string table, string column, string value, int maxnumber)
		{
			try
			{
				string sFct = "Completions";
				if (!CheckInitialized(sFct))
					return new object[0];

				Aux.CheckTable(sFct, table);
				Aux.CheckColumn(sFct, column);
				if (value == null) value = "";
                // Search input value should match the code behind the data set values:
                value = value.Normalize( NormalizationForm.FormKC);
				Aux.trace(sFct, "table=" + table + ", column=" + column + ", value=" + value + ", maxnumber=" + maxnumber);

                DataColumn fldSearch = _oDataSet.Tables[table].Columns[column];
				StringValueQuery oValueQuery = new StringValueQuery( fldSearch, value, ECompletionMode.FromStart );

				List<string> resList = new List<string>();
                foreach ( DataValue dataVal in oValueQuery.ResultList() )
				{
                    resList.Add( dataVal.ToString() );
					// A maxnumber of zero or less returns every completion.
					if (maxnumber > 0 && resList.Count >= maxnumber)
						break;
				}

				object[] resObject = new object[resList.Count];
				for (int i = 0; i < resObject.Length; i++)
					resObject[i] = resList[i];

				return resObject;
			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return new object[0];
		}
		
		/// <summary>
		/// Contains the current ErrorState of the Interface.
		/// </summary>
		public int ErrorCode
		{
			get
			{
				return _iError;
			}
		}
		
		/// <summary>
		/// Find all matches in a given set of columns.
		/// </summary>
		/// <param name="table">data table name</param>
		/// <param name="columns">data column name list</param>
		/// <param name="values">data column value list</param>
		/// <param name="flags">option flags (e.g. TAKE_WORD_BEGIN=0x40, TAKE_WORD_MID=0x80, TAKE_WORD_END=0x100, TAKE_WORD_ANY=0x200, TAKE_FIRST_MATCH=0x01)</param>
		/// <param name="maxnumber">maximum number of matches</param>
		public object FullMatch(string table, object columns, object values, object flags, int maxnumber)
		{
			try
			{
				string sFct = "FullMatch";
				if (!CheckInitialized(sFct))
					return new object[0];

				Aux.CheckTable(sFct, table);
				string[] sColumns = Aux.UnpackStrArr(columns);
				string[] sValues = Aux.UnpackStrArr(values);
				int[] iFlags = Aux.UnpackIntArr(flags);
				Aux.CheckPar(sFct, "columns", sColumns);
				Aux.CheckPar(sFct, "values", sValues);
				Aux.CheckPar(sFct, "flags", iFlags);
				Aux.trace(sFct, table + ", " + sColumns + ", " + sValues + ", " + iFlags + ", " + maxnumber);

				// Only as many filters are added as the shortest of columns, values and flags
				// allows. Extra entries in the longer arrays are ignored; for example, 3 columns,
				// 2 values and 3 flags add 2 filters.
				int iArrLength = sColumns.Length;
				if (sValues.Length < iArrLength)
					iArrLength = sValues.Length;
				if (iFlags.Length < iArrLength)
					iArrLength = iFlags.Length;

				DataTable orTable = _oDataSet.Tables[table];
				RowQuery oQuery = new RowQuery(orTable);
				for (int i = 0; i < iArrLength; i++)
				{
					// input parameters:
					string sColumn = sColumns[i];
					Aux.CheckColumn(sFct, sColumn);
					string sValue = sValues[i];
					if (sValue == null)
						sValue = "";
                    // Search input value should match the code behind the data set values:
                    sValue = sValue.Normalize( NormalizationForm.FormKC);
					int iSearchOptions = iFlags[i];
					ECharMode eSecondLevelMode = ECharMode.IgnoreCase;
					EMatchQuality eSecondLevelQuality = EMatchQuality.Similar;
					ECompletionMode eStringMatchMode = ECompletionMode.Exact;

					// get options:
					if ( (iSearchOptions & 0x01) != 0 )
						eSecondLevelQuality = EMatchQuality.Equal;
					if ( (iSearchOptions & 0x04) != 0 )
						eStringMatchMode = ECompletionMode.FromStart;
					if ( (iSearchOptions & 0x40) != 0 )
						eSecondLevelQuality = EMatchQuality.WordBegin;
					if ( (iSearchOptions & 0x80) != 0 )
						eSecondLevelQuality = EMatchQuality.WordMiddle;
					if ( (iSearchOptions & 0x100) != 0 )
						eSecondLevelQuality = EMatchQuality.WordEnd;
					if ( (iSearchOptions & 0x200) != 0 )
						eSecondLevelQuality = EMatchQuality.Fuzzy;

					if ( (iSearchOptions & 0x02) != 0 )
						eSecondLevelMode = ECharMode.Regular;

					// set the options accordingly:
					if ( (iSearchOptions & 8) != 0 )
						// wildcard match
						oQuery.AddFilterColumnByRegexp( sColumn, sValue, eSecondLevelQuality, eSecondLevelMode, true );
					else if ( (iSearchOptions & 16) != 0 )
						// general text match
						oQuery.AddFilterColumnByText( sColumn, sValue, eSecondLevelQuality, eSecondLevelMode, EWordBounds.None );
					else
						// clasical word oriented match
						oQuery.AddFilterColumnByString( sColumn, sValue, eSecondLevelQuality, eSecondLevelMode, eStringMatchMode );

				}
				// Results are sorted by quality only when more than one match can be returned or
				// there is no limit. When maxnumber is exactly 1, the first match found is taken
				// without ranking.
				oQuery.SortByQuality = maxnumber > 1 || maxnumber == 0;
				// A maxnumber of zero or less leaves the query unlimited. The loop below applies
				// the same limit again while copying rows.
				if (maxnumber > 0) oQuery.MaxNumberOfMatches = maxnumber;
				List<DataRow> resList = new List<DataRow>();
				DataRowList rowList = oQuery.ResultList();
                Aux.trace("FullMatch: building ResultList, Count=" + rowList.Count);
				foreach (DataRow row in rowList)
				{
					resList.Add(row);
					if (maxnumber > 0 && resList.Count >= maxnumber)
						break;
				}
				object[] resObject = new object[resList.Count];
				for (int i = 0; i < resObject.Length; i++)
					resObject[i] = resList[i].Id + 1;

				return resObject;

			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return new object[0];
		}
		
		/// <summary>
		/// An initializing function. Can be used to "open" a database or to set new or default
		/// values. Basically the same as Clear() but takes an argument.
		/// </summary>
		public int Init(string sourcefile)
		{
			try
			{
				string sFct = "Init";
				_sResult = null;
				_iError = 0;
				Aux.trace(sFct, sourcefile);
				// Any open database is released before the source is parsed. An empty source list
				// therefore leaves the instance cleared and returns 0.
				if (_oDataSet != null)
				{
					_oDataSet.Dispose();
					_oDataSet = null;
				}

				// check sourcefile for special database location settings:
				string[] sFiles = Util.SplitList(sourcefile);
				if (sFiles.Length == 0 || sFiles[0] == null || sFiles[0] == "")
				{
					Clear();
				}
				else
				{
					if (sFiles[0] == ":0")
						Aux.throwException(sFct, "client/server model not implemented for DCat2");

					// The full source string, not only its first element, is passed to Load.
					return Load(sourcefile);
				}

				return 0;
			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return 1;
		}
		
		/// <summary>
		/// Return all matches.
		/// </summary>
		public object MatchEntries(string table, object columns, object values)
		{
			try
			{
				string sFct = "MatchEntries";
				if (!CheckInitialized(sFct))
					return new object[0];

				// handle possibly non-initialized value:
				if (table == null)
					table = "";
				if (columns == null)
					columns = new object[0];
				if (values == null)
					values = new object[0];

				Aux.trace(sFct, "table=" + table + ", columns=" + columns + ", values=" + values);

				Aux.CheckTable(sFct, table);
				string[] sColumns = Aux.UnpackStrArr(columns);
				string[] sValues = Aux.UnpackStrArr(values);
				Aux.CheckPar(sFct, "columns", sColumns);
				Aux.CheckPar(sFct, "values", sValues);

				DataTable orTable = _oDataSet.Tables[table];
				// Results are reported 1-based (row Id + 1), and the same convention applies to
				// FullMatch; Select takes these numbers back as rawid and subtracts one. For
				// example, the first table row, whose Id is 0, goes to the client as 1.
				RowQuery oQuery = new RowQuery(orTable);
				int iArrLength = sColumns.Length;
				if (iArrLength > sValues.Length)
					iArrLength = sValues.Length;
				int i;
				for (i = 0; i < iArrLength; i++)
				{
					string sColumn = sColumns[i];
					if (sColumn == null)
						sColumn = "";
					string sValue = sValues[i];
					if (sValue == null)
						sValue = "";
					// Search input value should match the code behind the data set values:
					sValue = sValue.Normalize(NormalizationForm.FormKC);
					oQuery.AddFilterColumnByString(sColumn, sValue, EMatchQuality.WordBegin);
				}
				DataRowList res = oQuery.ResultList();
				object[] resObject = new object[res.Count];
				for (i = 0; i < resObject.Length; i++)
					resObject[i] = res[i].Id + 1;

				return resObject;

			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return new object[0];
		}

		/// <summary>
		/// Return all matches.
		/// </summary>
		public object MatchEntry(string table, string column, string value)
		{
			try
			{
				string sFct = "MatchEntry";
				if (!CheckInitialized(sFct))
					return new object[0];

				Aux.CheckTable(sFct, table);
				Aux.CheckColumn(sFct, column);
				if (value == null) value = "";
                // Search input value should match the code behind the data set values:
                value = value.Normalize( NormalizationForm.FormKC);
				Aux.trace(sFct, "table=" + table + ", column=" + column + ", value=" + value);

				return MatchEntries(table, new string[] {column}, new string[] {value});

			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return new object[0];
		}
		
		/// <summary>
		/// Release database instance.
		/// </summary>
		public void ReleaseInstance()
		{
			Clear();
		}
		
		/// <summary>
		/// Result contains the result of the last operation.
		/// </summary>
		public string Result
		{
			get {
				// Result never returns null; an unset result reads as an empty string.
				if (_sResult != null)
					return _sResult;
				return "";
			}
		}
		
		/// <summary>
		/// Retrieve a value from a given tables column by selecting the rows id.
		/// </summary>
		public string Select(string table, string column, int rawid)
		{
			try
			{
				string sFct = "Select";
				if (!CheckInitialized(sFct))
					return "";

				Aux.CheckTable(sFct, table);
				Aux.CheckColumn(sFct, column);
				Aux.trace(sFct, "table=" + table + ", column=" + column + ", rawid=" + rawid);
				DataTable tbl = _oDataSet.Tables[table];
				if (rawid < 1 || rawid > tbl.Rows.Count)
					Aux.throwException(sFct, "invalid rawid " + rawid);

				// rawid is 1-based as returned by MatchEntries and FullMatch, so rawid 1 reads row
				// index 0. The range check above rejects 0, negatives and anything past Rows.Count
				// before this index is used.
				return tbl.Columns[column].Select(rawid - 1).ToString();

			}
			catch (Exception ex)
			{
				_sResult = ex.Message;
				_iError = 1;
			}

			return "";
		}

		/// <summary>
		/// Return time stamp of Database.
		/// </summary>
		public string TimeStamp
		{
			get
			{
				try
				{
					string sFct = "TimeStamp";
					if (!CheckInitialized(sFct))
						return (new System.DateTime()).ToString();

					Aux.trace(sFct);
					DateTime t = _oDataSet.CompileTime;

					return t.ToString();
				}
				catch (Exception ex)
				{
					_sResult = ex.Message;
					_iError = 1;
				}

				return (new System.DateTime()).ToString();
			}
		}


		// helper
		
		private bool CheckInitialized(string sFct)
		{
			// The error state is reset on every call. When no database is loaded, Result reads
			// "<function>: Database not initialized" and ErrorCode becomes 1.
			_sResult = null;
			_iError = 0;
			if (_oDataSet != null)
				return true;

			if (string.IsNullOrEmpty(sFct))
				this._sResult = "";
			else
				this._sResult = sFct + ": ";
			this._sResult += "Database not initialized";
			_iError = 1;
			
			return false;
		}
		
		private int Load(string sBasePath)
		{
			string sFct = "Load";

			// Message output is switched off before loading.
			Util.SetMsgOutput(false);

			if (sBasePath == null || sBasePath == "")
			{
				Clear();
				Aux.Msg(sFct, "database closed");
				return 0;
			}
			
			Aux.Msg("using CAT version : " + Util.CatVersion());

			// Check logging
			string sLogFileRel = null;
			// The log file is placed under the log directory, one file per instance id. It is only
			// set when a log directory has been given.
			if (_sLogDir != null)
			{
				sLogFileRel = "DCatLog/cat2_log_" + Aux.I2A(_iInstanceId) + ".txt";
				Util.SetLogFile( Path.Combine(_sLogDir, sLogFileRel) );
			}

			// Get the correct database path:
			string fileName = Path.GetFileName(sBasePath);
			// A path naming the dump file itself, compared case-insensitively, is reduced to its
			// directory. Either form of the path then resolves to <dir>/x4d_db.
			if ( string.Compare(fileName, "x4d_db.dmp", true) == 0 
				||	string.Compare(fileName, "x4d_db.dump", true) == 0 
			   )
			{
				sBasePath = Path.GetDirectoryName(sBasePath);
			}

			string srcPath = sBasePath;
			sBasePath = Path.Combine(sBasePath, "x4d_db"); // previously the default name was "x4d_db.dmp", now "x4d_db"
			Aux.Msg("loading database from " + sBasePath);

			// check path and load database
			int tries = 0;
			// Each pass re-tests the directory. The first miss is logged once, then up to 9
			// further passes wait 500 ms each, roughly 4.5 s in total, before the instance is
			// cleared and 1 is returned with the message in Result.
			while (!Directory.Exists(sBasePath))
			{
				// The last Win32 error is only appended to the message when it is non-zero.
				int errcode = System.Runtime.InteropServices.Marshal.GetLastWin32Error();
				string mess = "No database found at " + srcPath + " or access denied!";
				if (errcode != 0)
					mess += " Error code after call to Directory.Exists(): " + errcode;
				if (tries == 0)
				{
					Aux.Msg(mess);
					Aux.trace(mess);
					Util.WriteLog(mess + "\n");
				}
				else
				{
					// Central day schedule problem of 2010-12-08
					// this is an unusual case, located in a webservice context:
					// for abouther 5 sec we get no return from file open (or even directory exitst?!?)
					if (tries < 10)
						Thread.Sleep(500);
					else
					{
						// another call of Init() within 10 seconds remains of the event of 2010-12-08
						Clear();
						Aux.Msg(sFct, "database closed");
						_sResult = "ERROR: " + mess;
						_iError = 1;
						return 1;
					}
				}

				++tries;
			}


			// When a mirror directory is set, the database is copied to a per-client, per-instance
			// subdirectory (client_<id>/inst_<id>/x4d_db) and then loaded from that copy. The copy
			// target is cleaned beforehand.
			if (_sMirrorDir != null)
			{
				string sMirrorDir = _sMirrorDir + "/client_" + Aux.I2A(_iClientId) + "/inst_" + Aux.I2A(_iInstanceId) + "/x4d_db";
				DbMgr.CleanDumpDir(sMirrorDir, 1, 0, false);
				// Client id 0 passes -1 as the mirror level and any other client passes 0.
				double lev = _iClientId == 0 ? -1 : 0;
				Aux.Msg(sFct, "mirroring into " + sMirrorDir);
				DataManager.Mirror(sBasePath, sMirrorDir, 1, lev);
				sBasePath = sMirrorDir;
			}

			// load the database:
			_sBasePath = sBasePath;
			Aux.Msg(sFct, "database opened at " + sBasePath);
			if (_oDataSet != null)
			{
				_oDataSet.Dispose();
				_oDataSet = null;
			}
			_oDataSet = new DataSet(sBasePath);


			// The cache size is defaulted only here, just before caching, so a value set with
			// SetCacheSize beforehand is kept.
			if (string.IsNullOrEmpty(_sCache))
				SetDefaultCache();

			Aux.trace(sFct, "caching " + _sCache);
			_oDataSet.CacheAllColumns(_sCache);
			Aux.trace(sFct, "caching done");

			return 0;
		}
		
		/// <summary>
		/// Entries are joined with single spaces. An empty entry becomes "{}" and an entry
		/// containing a space is wrapped in braces, so ["a", "b c", ""] gives "a {b c} {}".
		/// </summary>
		private string ListToString(List<string> oList)
		{
			// convert list into white space separated string
			// surround words with white space in brackets "{}"
			string sRes = "";
			foreach (string s1 in oList)
			{
				string s2 = s1;
				if (s2 == "")
					s2 = "{}";
				else if ( s2.IndexOf(' ') >= 0 )
					s2 = "{" + s2 + "}";
				if (sRes == "")
					sRes = s2;
				else
					sRes += " " + s2;
			}
			return sRes;
		}

		private void InternalLoad(string sBasePath)
		{
			string sFct = "InternalLoad";

			Util.SetMsgOutput(false);
			
			// first, close the current database:
			Clear();
			if (sBasePath == null || sBasePath == "")
			{
				Aux.Msg(sFct, "database closed");
				return;
			}

			// Get the correct database path:
			string fileName = Path.GetFileName(sBasePath);
			// Uses the same path resolution as Load, but InternalLoad skips the existence retry,
			// the mirroring and the cache defaulting.
			if ( string.Compare(fileName, "x4d_db.dmp", true) == 0 
				||	string.Compare(fileName, "x4d_db.dump", true) == 0 
			   )
			{
				sBasePath = Path.GetDirectoryName(sBasePath);
			}
			sBasePath = Path.Combine(sBasePath, "x4d_db"); // previously the default name was "x4d_db.dmp", now "x4d_db"

			// load new database:
			_sBasePath = sBasePath;
			Aux.Msg(sFct, "database opened at " + sBasePath);
			_oDataSet = new DataSet(sBasePath);

			// _sCache is not defaulted on this path and may still be null if SetCacheSize was
			// never called.
			Aux.trace(sFct, "caching " + _sCache);
			_oDataSet.CacheAllColumns(_sCache);
			Aux.trace(sFct, "caching done");
		}
		
	}//class
}//namespace
