using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Zendelor.CAT.Database
{
	public sealed class DataManager : Zendelor.CAT.SealedDisposer
	{
		public string DumpDirectory
		{
			set { _SetDumpDir(value); }
		}


		public void ClearDataSources()
		{
			_ClearDataSources();
		}


		public DataSource AddDataSource(string sSourceCSV, string sTableName, char cSeparator)
		{
			return _AddDataSource(sSourceCSV, sTableName, cSeparator);
		}

		public DataSource AddDataSource(string sSourceCSV, string sTableName)
		{
			return _AddDataSource(sSourceCSV, sTableName, '\0');
		}

		public DataSource AddDataSource(string sSourceCSV, char cSeparator)
		{
			return _AddDataSource(sSourceCSV, null, cSeparator);
		}

		public DataSource AddDataSource(string sSourceCSV)
		{
			return _AddDataSource(sSourceCSV, null, '\0');
		}

		public void AddDataSourceFromFile(string sSourceCSV)
		{
			_AddSourceFromFile(sSourceCSV);
		}

		public void AddDataSourcesFromDirectory(string sSourceDir)
		{
			_AddSourcesFromDirectory(sSourceDir);
		}


		/// <summary>
		/// set maximum memory for dictionary compilation.
		/// values larger than 4095 are limited to 4096
		/// </summary>
		/// <param name="iMaxMemMB">maximum amount of memory for index</param>
		public void SetMemorySize(Int32 iMaxMemMB)
		{
			_SetMemorySize(iMaxMemMB);
		}

		public void Update()
		{
			_Compile(true); // only read source that has changed
		}

		public void Build()
		{
			_Compile(false); // read all source
		}


		public void Reset()
		{
			_Reset();
		}


		public static void Mirror(string sSrcDumpDir, string sDstDumpDir, Int32 iMinVerCnt, double rMinTimeDiff)
		{
			_Mirror(sSrcDumpDir, sDstDumpDir, iMinVerCnt, rMinTimeDiff);
		}


		public void DumpToFile(string sFileName)
		{

		}

		public void DumpTableToFile(string sFileName)
		{

		}

		public void LoadFromFile(string fileName)
		{

		}

		public void LoadTableFromFile(string fileName)
		{

		}


		#region Private stuff

		private Wrap.DbMgr _oDbMgr;

		// speed up lookup time
		private SortedDictionary<string, Int32> _oDictionary;

		private long _iMaxMem = Wrap.Util.MaxMem(-1);

		private List<DataSource> _oDataSourceList = new List<DataSource>();

		public DataManager()
		{
			_oDbMgr = new Wrap.DbMgr();
			_oDictionary = new SortedDictionary<string, int>(new StrCmpI());
			_oDataSourceList = new List<DataSource>();
		}


		private void _SetDumpDir(string sDumpDir)
		{
			_oDbMgr.SetDumpDir(sDumpDir);
		}

		private void _Compile(bool bUpdateOnly)
		{
			using (Wrap.DbDsc oDbDsc = new Wrap.DbDsc())
			{
				foreach (DataSource oDataSource in _oDataSourceList)
				{
					oDataSource.AddTo(oDbDsc);
				}

				_oDbMgr.Compile(oDbDsc, bUpdateOnly, _iMaxMem);
			}
		}

		private void _SetMemorySize(int iMaxMemMB)
		{
			if (iMaxMemMB > 4095)
			{
				iMaxMemMB = 4096;
			}

			_iMaxMem = Wrap.Util.MaxMem((long)iMaxMemMB << 20);
		}

		private void _Reset()
		{
			_oDbMgr.Reset();
		}

		private static void _Mirror(string sSrcDumpDir, string sDstDumpDir, Int32 iMinVerCnt, double rMinTimeDiff)
		{
			Wrap.DbMgr.Mirror(sSrcDumpDir, sDstDumpDir, iMinVerCnt, rMinTimeDiff);
		}

		private void _ClearDataSources()
		{
			_oDictionary.Clear();
			_oDataSourceList.Clear();
		}

		private DataSource _AddDataSource(DataSource oDataSource)
		{
			int iPos = _oDataSourceList.Count;

			_oDictionary.Add(oDataSource.Name(), iPos);
			_oDataSourceList.Add(oDataSource);

			return oDataSource;
		}
		/// <summary>
		/// Sets the input as source for the lexicon.
		/// </summary>
		/// <param name="sSourceCSV">The name of file from which the lexicon should load data (must be a .csv file).
		/// </param>
		/// <param name="sTableName">DEPRECATED! if this parameter ist set the table will have this name; 
		/// otherwise the name of the csv file without extension will be used</param>
		/// <returns></returns>
		private DataSource _AddDataSource(string sSourceCSV, string sTableName, char cSeparator)
		{
			return _AddDataSource(new DataSource(sSourceCSV, sTableName, cSeparator));
		}

		private void _AddDataDsc(Wrap.DbDsc oDbDsc, int iTab)
		{
			_AddDataSource(new DataSource(oDbDsc, iTab));
		}


		private void _AddSourceFromFile(String sCsvFile)
		{
			using (Wrap.DbDsc oDbDsc = new Wrap.DbDsc())
			{
				oDbDsc.AddFromFile(sCsvFile);

				_AddDataDsc(oDbDsc, 0);
			}
		}

		private void _AddSourcesFromDirectory(String sDir)
		{
			using (Wrap.DbDsc oDbDsc = new Wrap.DbDsc())
			{
				oDbDsc.AddFromDir(sDir);

				int iTabCnt = oDbDsc.Count();

				System.Diagnostics.Trace.WriteLine(sDir + ": " + iTabCnt + " tables");

				for (int iTab = 0; iTab < iTabCnt; iTab++)
				{
					_AddDataDsc(oDbDsc, iTab);
				}
			}
		}

		protected override void DeleteObjects()
		{
			if (_oDbMgr != null)
			{
				_oDbMgr.Dispose();
			}
		}

		#endregion Private stuff
	}
}
