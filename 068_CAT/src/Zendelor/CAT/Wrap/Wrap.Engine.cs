/*
 * Managed wrappers over CAT engine objects kept on cat.Heap. DbBase holds a loaded dump,
 * DbKeyMatchCfg describes one key query, and DbKeyMatchIt and DbRowMatchIt iterate over the keys
 * and rows of that dump that match. DbDsc collects CSV sources, DbMgr.Compile writes them into a
 * dump directory, and DbBase.Load reads one back. Each wrapper reaches its engine object through
 * Ptr() and Heap.Get. Util parses cache sizes and word lists and forwards logging to cat.Engine.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using cat;

namespace Zendelor.CAT.Wrap
{
	/// <summary>Where a key was found in a free text: [Beg, End) with Err errors.</summary>
	public class MatchInfo
	{
		public int Beg, End;
		public double Err;
	}

	public sealed unsafe partial class DbBase
	{
		/// <summary>
		/// Every DbBase query goes through here, so any call before a successful Load throws
		/// CatException instead of using a null handle.
		/// </summary>
		private Dump Db()
		{
			Db.Base* p = Ptr();
			if (p == null) throw new CatException("Zendelor.CAT.Wrap.DbBase: no database loaded");
			return (Dump)Heap.Get(p);
		}
		internal Dump Dump() { return Db(); }

		public void Load(string sPath)
		{
			// The new dump is loaded before the old one is deleted, so a failing load leaves the
			// previous database in place.
			Dump d = cat.Dump.Load(sPath);
			DeleteObjects();
			_pDbBase = Heap.New<Db.Base>(d);
		}
		/// <summary>The engine's database object, for a host that shares it.</summary>
		public IntPtr InternalPointer { get { return (IntPtr)Ptr(); } }
		public long DataVersion() { return Db().Version; }
		public int SoftwareVersion() { return Engine.Build; }
		public string CompileTime() { return Db().CompileTime.ToString(); }
		public void CacheAllTables() { Db().CacheSize = _iMaxMem; }
		public void CacheColumns(int[] aiTabs, int[] aiCols) { Db().CacheSize = _iMaxMem; }
		public string[] Tables() { return Db().Tables.Select(t => t.Name).ToArray(); }
		public string[] Columns(int iTab) { return (string[])Db().Tab(iTab).Columns.Clone(); }
		public long RowCount(int iTab) { return Db().Tab(iTab).Rows.Count; }
		public long KeyCount(int iTab, int iCol) { return Db().Tab(iTab).Keys[iCol].Length; }
		public long Key(int iTab, int iCol, long iRow) { return Db().Tab(iTab).RowKeys[iCol][iRow]; }
		public string KeyValue(int iTab, int iCol, long iKey) { return Db().Tab(iTab).Keys[iCol][iKey]; }
		/// <summary>
		/// The table lookup runs only so that a bad iTab fails as it does in the other table calls;
		/// the result is the engine build.
		/// </summary>
		public int TabSoftwareVersion(int iTab) { Db().Tab(iTab); return Engine.Build; }
		public long TabDataVersion(int iTab) { Db().Tab(iTab); return Db().Version; }
		public string TabCompileTime(int iTab) { return Db().Tab(iTab).FileTime.ToString(); }
		public string TabSrcTime(int iTab) { return Db().Tab(iTab).FileTime.ToString(); }
	}

	/// <summary>The settings of one key query.</summary>
	public sealed class DbKeyMatchCfg
	{
		internal readonly KeyCfg Cfg = new KeyCfg();
		private byte[] _buf;

		public void SetColumn(int iTab, int iCol) { Cfg.Table = iTab; Cfg.Column = iCol; }
		public int Table() { return Cfg.Table; }
		public int Column() { return Cfg.Column; }
		/// <summary>
		/// Each text setter picks the string mode, stores a null text as empty, and clears any blob
		/// from InitBlob, so Buf is built again from the new text.
		/// </summary>
		public void SetSearchString(string s) { Cfg.StringMode = KeyCfg.ModeString; Cfg.Pattern = s ?? ""; _buf = null; }
		public void SetGlobbing(string s) { Cfg.StringMode = KeyCfg.ModeGlob; Cfg.Pattern = s ?? ""; _buf = null; }
		public void SetRegexp(string s) { Cfg.StringMode = KeyCfg.ModeRegexp; Cfg.Pattern = s ?? ""; _buf = null; }
		/// <summary>
		/// A string free text is stored as it is, while SetFreeTextObj stores the FreeText object.
		/// Buf calls ToString on either, which for FreeText returns its Text.
		/// </summary>
		public void SetFreeText(string s) { Cfg.StringMode = KeyCfg.ModeText; Cfg.FreeTextObj = s ?? ""; _buf = null; }
		public void SetFreeTextObj(FreeText o) { Cfg.StringMode = KeyCfg.ModeText; Cfg.FreeTextObj = o; _buf = null; }
		public void SetKeyBoundStart(int i) { Cfg.BoundStart = i; }
		public void SetKeyBoundStop(int i) { Cfg.BoundStop = i; }
		public void SetSortingMode(bool b) { Cfg.SortByQuality = b; }
		public void SetCharMode(int i) { Cfg.CharMode = i; }
		public void SetMatchQuality(int i) { Cfg.Quality = i; }
		public int MatchQuality() { return Cfg.Quality; }
		public int CharMode() { return Cfg.CharMode; }
		public int KeyBoundStart() { return Cfg.BoundStart; }
		public int KeyBoundStop() { return Cfg.BoundStop; }
		public bool SortByQuality() { return Cfg.SortByQuality; }
		public int StringMode() { return Cfg.StringMode; }
		public object FreeText() { return Cfg.FreeTextObj; }
		/// <summary>The query's text (pattern, or free text) as sent to a server.</summary>
		public byte[] Buf() { return _buf ?? Encoding.UTF8.GetBytes(Cfg.StringMode == KeyCfg.ModeText ? Cfg.FreeTextObj.ToString() : Cfg.Pattern); }
		/// <summary>
		/// Buf returns these bytes unchanged until the next text setter; the bound, quality and
		/// sorting setters leave them in place.
		/// </summary>
		public void InitBlob(byte[] ab) { _buf = ab; }
	}

	public sealed unsafe partial class DbKeyMatchIt
	{
		public DbKeyMatchIt(DbBase oDbBase, DbKeyMatchCfg oCfg)
		{
			// The iterator is built over the loaded dump and the config's KeyCfg, so the DbBase
			// must hold a database, or Dump throws CatException.
			_pDbKeyMatchIt = Heap.New<Db.KeyMatchItOld>(new KeyMatch(oDbBase.Dump(), oCfg.Cfg));
		}
		private KeyMatch It() { return (KeyMatch)Heap.Get(Ptr()); }
		public bool Next() { return It().Next(); }
		public void Reset() { It().Reset(); }
		public long LastKey() { return It().LastKey(); }
		public MatchInfo[] LastMatchInfo()
		{
			return It().LastSpans().Select(s => new MatchInfo { Beg = s.Beg, End = s.End, Err = s.Err }).ToArray();
		}
	}

	public sealed unsafe partial class DbRowMatchIt
	{
		public DbRowMatchIt()
		{
			_pDbRowMatchIt = Heap.New<Db.RowMatchIt>(new RowMatch());
		}
		private RowMatch It() { return (RowMatch)Heap.Get(Ptr()); }
		public void AddKeyQuery(DbBase oDbBase, DbKeyMatchCfg oCfg) { It().AddKeyQuery(oDbBase.Dump(), oCfg.Cfg); }
		public void AddSortColumn(DbBase oDbBase, int iTab, int iCol, int iMode) { It().AddSortColumn(oDbBase.Dump(), iTab, iCol, iMode); }
		/// <summary>
		/// The engine takes an int limit, so larger counts are clamped: 5000000000 becomes
		/// 2147483647, and smaller values pass unchanged.
		/// </summary>
		public void SetGlobalSorting(bool bUnique, bool bSortByQuality, long iMaxMatches) { It().SetGlobalSorting(bUnique, bSortByQuality, (int)Math.Min(iMaxMatches, int.MaxValue)); }
		public void Reset() { It().Reset(); }
		public void Init() { It().Init(); }
		/// <summary>The next matching row, or -1 at the end.</summary>
		public long Next() { return It().Next(); }
	}

	/// <summary>The CSV sources of a compile.</summary>
	public sealed unsafe partial class DbDsc
	{
		public DbDsc()
		{
			_pDbDsc = Heap.New<ci>(new List<Source>());
		}
		private void dlt(ci* p) { Heap.Delete(p); }
		private List<Source> L() { return (List<Source>)Heap.Get(Ptr()); }

		public int Add(string sCsv, string sName, ushort cSep)
		{
			if (string.IsNullOrEmpty(sName)) sName = Path.GetFileNameWithoutExtension(sCsv);
			// An empty name becomes the file name without extension (people.csv gives people), and
			// a zero separator is read from the file through Source.FromFile. The returned index
			// is the iTab that AddColumn and the getters take.
			L().Add(new Source { File = sCsv, Name = sName, Separator = cSep == 0 ? Source.FromFile(sCsv).Separator : (char)cSep });
			return L().Count - 1;
		}
		/// <summary>
		/// An empty column name falls back to the header, so the column keeps its CSV header as its
		/// name.
		/// </summary>
		public void AddColumn(int iTab, string sHeader, string sName) { L()[iTab].Columns.Add(new KeyValuePair<string, string>(sHeader, string.IsNullOrEmpty(sName) ? sHeader : sName)); }
		public void AddFromFile(string sCsv) { L().Add(Source.FromFile(sCsv)); }
		public void AddFromDir(string sDir)
		{
			// Files are sorted ordinally, ignoring case, so table indices follow file names rather
			// than the order the directory listing returns.
			foreach (string f in Directory.GetFiles(sDir, "*.csv").OrderBy(f => f, StringComparer.OrdinalIgnoreCase)) AddFromFile(f);
		}
		public int Count() { return L().Count; }
		public string GetSource(int iTab) { return L()[iTab].File; }
		public string GetName(int iTab) { return L()[iTab].Name; }
		public ushort GetSeparator(int iTab) { return L()[iTab].Separator; }
		public int GetColumns(int iTab) { return L()[iTab].Columns.Count; }
		public string GetColumnHeader(int iTab, int iCol) { return L()[iTab].Columns[iCol].Key; }
		public string GetColumnName(int iTab, int iCol) { return L()[iTab].Columns[iCol].Value; }
		internal List<Source> Sources() { return L(); }
	}

	public partial class DbMgr : IDisposable
	{
		private string _sDumpDir;

		public void SetDumpDir(string sDir) { _sDumpDir = sDir; }
		public void Reset() { _sDumpDir = null; }
		public void Dispose() { _sDumpDir = null; }

		/// <summary>Compiles the sources into the dump directory and counts the dump's version up.</summary>
		public void Compile(DbDsc oDbDsc, bool bUpdateOnly, long iMaxMem)
		{
			// SetDumpDir must run first; Reset and Dispose clear the directory again.
			if (string.IsNullOrEmpty(_sDumpDir)) throw new CatException("Zendelor.CAT.Wrap.DbMgr.Compile: no dump directory set");
			Directory.CreateDirectory(_sDumpDir);
			foreach (Source s in oDbDsc.Sources()) s.Compile(_sDumpDir, bUpdateOnly);
			// The version is raised only after every source has compiled, so a failing source
			// leaves the stored version as it was.
			cat.Dump.WriteVersion(_sDumpDir, cat.Dump.ReadVersion(_sDumpDir) + 1);
		}

		public static void Mirror(string sSrcDumpDir, string sDstDumpDir, int iMinVerCnt, double rMinTimeDiff)
		{
			cat.Dump.Mirror(sSrcDumpDir, sDstDumpDir, iMinVerCnt, rMinTimeDiff);
		}

		/// <summary>Removes leftovers of an interrupted mirror beside the dump; bRemove drops the dump too.</summary>
		public static void CleanDumpDir(string sDumpDir, int iKeepCnt, double rMinAge, bool bRemove)
		{
			cat.Dump.Clean(sDumpDir, bRemove);
		}
	}

	public partial class Util
	{
		public unsafe static string CvtToString(sbyte* s) { return new string(s); }

		/// <summary>A cache size: "256MB", "1GB", "512KB" or bytes; 0 or less gives 256 MB; at most 1 GB.</summary>
		public static long MaxMem(string sMemSize)
		{
			// For example, " 512kb " becomes "512KB", giving factor 1024, digits "512" and 524288
			// bytes. "2GB" gives 2147483648, which is cut to 1 GB. Text that does not parse yields
			// -1 and so 256 MB.
			string s = (sMemSize ?? "").Trim().ToUpperInvariant();
			long f = 1;
			if (s.EndsWith("KB")) f = 1L << 10; else if (s.EndsWith("MB")) f = 1L << 20; else if (s.EndsWith("GB")) f = 1L << 30;
			// TrimEnd removes any trailing run of K, M, G and B, so a plain B suffix such as
			// "100B" counts as bytes.
			s = s.TrimEnd('K', 'M', 'G', 'B').Trim();
			long v;
			return MaxMem(long.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v * f : -1);
		}
		public static long MaxMem(long iMaxMem)
		{
			if (iMaxMem <= 0) return 256L << 20;
			return Math.Min(iMaxMem, 1L << 30);
		}
		public static string CatVersion() { return Engine.Version; }
		/// <summary>
		/// Reports the managed heap size without forcing a collection first.
		/// </summary>
		public static long CatHeapSize() { return GC.GetTotalMemory(false); }
		public static void SetLogFile(string sFile) { Engine.LogFile = sFile; }
		public static void WriteLog(string sText) { Engine.Log(sText); }

		/// <summary>Splits a list of words; braces group words with spaces, "{}" is an empty word.</summary>
		public static string[] SplitList(string sList)
		{
			var res = new List<string>();
			string s = sList ?? "";
			int i = 0;
			while (i < s.Length)
			{
				if (char.IsWhiteSpace(s[i])) { i++; continue; }
				// A brace group runs to the next closing brace, so "a {b c} {} d" gives a, "b c",
				// an empty word and d. An unclosed brace takes the rest of the text.
				if (s[i] == '{')
				{
					int e = s.IndexOf('}', i + 1);
					if (e < 0) e = s.Length;
					res.Add(s.Substring(i + 1, e - i - 1));
					i = e + 1;
				}
				else
				{
					// A bare word ends only at whitespace, so braces inside it, as in "a{b", stay
					// part of the word.
					int e = i;
					while (e < s.Length && !char.IsWhiteSpace(s[e])) e++;
					res.Add(s.Substring(i, e - i));
					i = e;
				}
			}
			return res.ToArray();
		}
	}
}
