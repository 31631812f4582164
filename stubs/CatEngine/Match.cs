// Stand-in for the native CAT engine's key and row matching: which keys (distinct values) of a column fit a search
// string, a wildcard pattern, a regular expression, or occur in a free text, with error tolerance by match quality,
// character modes and bounds; and which rows fit all key queries of a table, sorted and limited.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace cat
{
	/// <summary>A match of a key inside a free text: [Beg, End) with Err edit errors.</summary>
	public struct Span { public int Beg, End, Err; }

	/// <summary>Configuration of one key query.</summary>
	public sealed class KeyCfg
	{
		public const int ModeString = 0, ModeGlob = 1, ModeRegexp = 2, ModeText = 3;
		// character modes (flags)
		public const int IgnoreCase = 1, StdClasses = 2, ExpandUmlauts = 4, IgnoreAccents = 8;
		// bounds
		public const int AtStringBound = 0, AtWordBound = 1, Inside = 2, Outside = 3;
		// qualities 10..12: exact match at a word's begin, inside a word, at a word's end
		public const int WordBegin = 10, WordMiddle = 11, WordEnd = 12;

		public int Table, Column, Quality, CharMode = IgnoreCase, BoundStart, BoundStop, StringMode;
		public bool SortByQuality;
		public string Pattern = "";
		public object FreeTextObj;
		/// <summary>The free text of a text query (a string or a free-text object).</summary>
		public string Text { get { return FreeTextObj == null ? null : FreeTextObj.ToString(); } }

		/// <summary>Edit errors allowed for a text of length n.</summary>
		public int Errors(int n)
		{
			switch (Quality)
			{
				case 0: return 0;
				case 1: return 1;
				case 2: return 2;
				case 3: return n / 10;
				case 4: return n / 8;
				case 5: return n / 6;
				case 6: return n / 5;
				case 7: return n / 4;
				case 8: return n / 3;
				case 9: return n / 2;
				default: return 0;
			}
		}

		/// <summary>The text as compared under the character mode, with each compared char's index in the original.</summary>
		public string Norm(string s, out int[] map)
		{
			var sb = new StringBuilder();
			var m = new List<int>();
			for (int i = 0; i < s.Length; i++)
			{
				string c = s[i].ToString();
				if ((CharMode & (IgnoreCase | StdClasses)) != 0) c = c.ToLowerInvariant();
				if ((CharMode & ExpandUmlauts) != 0)
					switch (c)
					{
						case "ä": c = "ae"; break; case "ö": c = "oe"; break; case "ü": c = "ue"; break; case "ß": c = "ss"; break;
						case "Ä": c = "Ae"; break; case "Ö": c = "Oe"; break; case "Ü": c = "Ue"; break;
					}
				if ((CharMode & (StdClasses | IgnoreAccents)) != 0)
					c = new string(c.Normalize(NormalizationForm.FormD).Where(ch => CharUnicodeInfo.GetUnicodeCategory(ch) != UnicodeCategory.NonSpacingMark).ToArray());
				foreach (char ch in c) { sb.Append(ch); m.Add(i); }
			}
			m.Add(s.Length);
			map = m.ToArray();
			return sb.ToString();
		}
		public string Norm(string s) { int[] m; return Norm(s, out m); }

		private static bool IsWord(string s, int i) { return i >= 0 && i < s.Length && char.IsLetterOrDigit(s[i]); }
		private static bool CanStart(string s, int i, int bound)
		{
			if (bound == AtStringBound) return i == 0;
			if (bound == AtWordBound) return !IsWord(s, i - 1);
			return true;
		}
		private static bool CanStop(string s, int e, int bound)
		{
			if (bound == AtStringBound) return e == s.Length;
			if (bound == AtWordBound) return !IsWord(s, e);
			return true;
		}

		/// <summary>
		/// Best approximate occurrence of p in s whose start and end fit the bounds: edit distance, begin, end;
		/// distance -1 when none is within maxErr.
		/// </summary>
		public static int Find(string p, string s, int bStart, int bStop, int maxErr, out int beg, out int end)
		{
			beg = end = 0;
			int best = -1;
			int[] prev = new int[p.Length + 1], cur = new int[p.Length + 1];
			for (int st = 0; st <= s.Length; st++)
			{
				if (!CanStart(s, st, bStart)) continue;
				for (int j = 0; j <= p.Length; j++) prev[j] = j;
				for (int e = st; e <= s.Length; e++)
				{
					if (e > st)
					{
						cur[0] = e - st;
						for (int j = 1; j <= p.Length; j++)
							cur[j] = Math.Min(Math.Min(cur[j - 1] + 1, prev[j] + 1), prev[j - 1] + (p[j - 1] == s[e - 1] ? 0 : 1));
						var t = prev; prev = cur; cur = t;
					}
					if (e - st > p.Length + maxErr) break;
					int d = prev[p.Length];
					if (d <= maxErr && CanStop(s, e, bStop) && e > st && (best < 0 || d < best))
					{
						best = d; beg = st; end = e;
						if (d == 0) return 0;
					}
				}
			}
			return best;
		}

		/// <summary>Whether key k fits this query: quality score (errors, lower is better) or -1, with the match spans.</summary>
		public int Test(string key, string text, out Span[] spans)
		{
			spans = new Span[0];
			int beg, end;
			// a search string holds * and ? as wildcards where it need not be equal (DCat's Fuzzy mode with the asterisk option)
			if (StringMode == ModeRegexp || StringMode == ModeGlob || (StringMode == ModeString && Quality != 0 && Pattern.IndexOfAny(new[] { '*', '?' }) >= 0))
			{
				string re = StringMode != ModeRegexp ? Regex.Escape(Norm(Pattern)).Replace(@"\*", ".*").Replace(@"\?", ".")
					: Regex.Replace(Pattern, @"\\.|[^\x00-\x7F]", m => m.Length > 1 ? m.Value : Norm(m.Value));   // a regular expression's letters as the key's are read, its escapes as written (the case is left to the option below)
				var opt = (CharMode & (IgnoreCase | StdClasses)) != 0 ? RegexOptions.IgnoreCase : RegexOptions.None;
				// a completion (Inside, Outside) leaves that end open
				return Regex.IsMatch(Norm(key), (BoundStart >= Inside ? "" : "^") + "(?:" + re + ")" + (BoundStop >= Inside ? "" : "$"), opt | RegexOptions.CultureInvariant) ? 0 : -1;
			}
			if (StringMode == ModeText)
			{
				int[] map;
				string t = Norm(text ?? "", out map), k = Norm(key);
				if (k.Length == 0) return -1;
				int d = Find(k, t, BoundStart == Inside ? Inside : AtWordBound, BoundStop == Inside ? Inside : AtWordBound, Errors(k.Length), out beg, out end);
				if (d < 0) return -1;
				spans = new[] { new Span { Beg = map[beg], End = map[end], Err = d } };
				return d;
			}
			string p = Norm(Pattern), s = Norm(key);
			int bs = BoundStart, be = BoundStop;
			if (Quality == WordBegin) { bs = AtWordBound; be = Outside; }
			else if (Quality == WordMiddle) { bs = Inside; be = Inside; }
			else if (Quality == WordEnd) { bs = Inside; be = AtWordBound; }
			if (p.Length == 0) return bs == AtStringBound && be == AtStringBound && s.Length > 0 ? -1 : 0;
			int r = Find(p, s, bs, be, Errors(p.Length), out beg, out end);
			if (r >= 0) spans = new[] { new Span { Beg = beg, End = end, Err = r } };
			return r;
		}
	}

	/// <summary>Iterates the keys of a column that fit a key query.</summary>
	public sealed class KeyMatch
	{
		private readonly List<KeyValuePair<long, Span[]>> _hits = new List<KeyValuePair<long, Span[]>>();
		private int _pos = -1;

		public KeyMatch(Dump db, KeyCfg cfg)
		{
			string[] keys = db.Tab(cfg.Table).Keys[cfg.Column];
			string text = cfg.Text;
			var q = new List<int>();
			for (int i = 0; i < keys.Length; i++)
			{
				Span[] sp;
				int d = cfg.Test(keys[i], text, out sp);
				if (d < 0) continue;
				_hits.Add(new KeyValuePair<long, Span[]>(i, sp));
				q.Add(d);
			}
			if (cfg.SortByQuality)
			{
				var order = Enumerable.Range(0, _hits.Count).OrderBy(i => q[i]).ThenBy(i => i).Select(i => _hits[i]).ToList();
				_hits.Clear(); _hits.AddRange(order);
			}
		}
		public bool Next() { return ++_pos < _hits.Count; }
		public void Reset() { _pos = -1; }
		public long LastKey() { return _hits[_pos].Key; }
		public Span[] LastSpans() { return _hits[_pos].Value; }
	}

	/// <summary>Iterates the rows of a table that fit all its key queries.</summary>
	public sealed class RowMatch
	{
		private readonly List<KeyCfg> _queries = new List<KeyCfg>();
		private readonly List<int[]> _sort = new List<int[]>();
		private bool _unique, _byQuality;
		private int _max;
		private Dump _db;
		private List<long> _rows;
		private int _pos = -1;

		public void AddKeyQuery(Dump db, KeyCfg cfg) { _db = db; _queries.Add(cfg); }
		public void AddSortColumn(Dump db, int tab, int col, int mode) { _db = db; _sort.Add(new[] { tab, col, mode }); }
		public void SetGlobalSorting(bool unique, bool byQuality, int max) { _unique = unique; _byQuality = byQuality; _max = max; }

		public void Init()
		{
			_rows = new List<long>();
			_pos = -1;
			if (_queries.Count == 0) return;
			Table t = _db.Tab(_queries[0].Table);
			var score = new Dictionary<long, int>();
			for (int r = 0; r < t.Rows.Count; r++) score[r] = 0;
			foreach (KeyCfg q in _queries)
			{
				var fit = new Dictionary<int, int>();
				string[] keys = t.Keys[q.Column];
				string text = q.Text;
				for (int k = 0; k < keys.Length; k++) { Span[] sp; int d = q.Test(keys[k], text, out sp); if (d >= 0) fit[k] = d; }
				foreach (long r in score.Keys.ToList())
				{
					int d;
					if (fit.TryGetValue(t.RowKeys[q.Column][r], out d)) score[r] += d; else score.Remove(r);
				}
			}
			IEnumerable<long> rows = score.Keys.OrderBy(r => r);
			IOrderedEnumerable<long> o = _byQuality ? rows.OrderBy(r => score[r]) : rows.OrderBy(r => 0);
			foreach (int[] s in _sort)
			{
				int c = s[1], m = s[2];
				if (m == 0) continue;
				if (m == 2) o = o.ThenBy(r => long.TryParse(t.Rows[(int)r][c], out long v) ? v : long.MaxValue);
				else if (m == 3) o = o.ThenBy(r => double.TryParse(t.Rows[(int)r][c], NumberStyles.Float, CultureInfo.InvariantCulture, out double v) ? v : double.MaxValue);
				else o = o.ThenBy(r => t.Rows[(int)r][c], m == 4 ? StringComparer.OrdinalIgnoreCase : StringComparer.Ordinal);
			}
			var seen = new HashSet<string>();
			foreach (long r in o.ThenBy(r => r))
			{
				if (_unique && !seen.Add(string.Join("\u0001", t.Rows[(int)r]))) continue;
				_rows.Add(r);
				if (_max > 0 && _rows.Count >= _max) break;
			}
		}
		public void Reset() { _pos = -1; }
		/// <summary>The next row index, or -1 when there is none.</summary>
		public long Next() { return _rows != null && ++_pos < _rows.Count ? _rows[_pos] : -1; }
	}

	/// <summary>Engine-wide state: version, message output, log file.</summary>
	public static class Engine
	{
		public static bool ToConsole = true;
		public static string LogFile;
		public static string Version { get { return typeof(Engine).Assembly.GetName().Version.ToString(); } }
		public static int Build { get { return typeof(Engine).Assembly.GetName().Version.Build; } }
		public static void Log(string s)
		{
			if (LogFile == null) return;
			System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(LogFile)));
			System.IO.File.AppendAllText(LogFile, s);
		}
	}
}
