// Stand-in for the native text engine (TextEngine) behind the mixed-mode CAT assembly (030_CAT): the recognised pages
// (recognitions, raw lines, characters with alternatives and boxes, barcodes) and the free text built from one
// recognition of them (characters in reading order with their page, line and word), with the queries on both.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace TextEngine
{
	/// <summary>A recognised character: its text, box (left, top, right, bottom), reject flag and alternatives.</summary>
	public sealed class Chr
	{
		public string V = "";
		public int[] Box = new int[4];
		public bool Rej;
		public List<KeyValuePair<string, int>> Alts = new List<KeyValuePair<string, int>>();
		public Chr Clone() { return new Chr { V = V, Box = (int[])Box.Clone(), Rej = Rej, Alts = new List<KeyValuePair<string, int>>(Alts) }; }
	}

	/// <summary>A raw line of a recognition: its box, doc-text flag and the range of its characters.</summary>
	public sealed class RawLine
	{
		public int[] Box = new int[4];
		public int Flag, Beg, End;
	}

	/// <summary>What one recognition found on one page.</summary>
	public sealed class RecoPage
	{
		public List<Chr> Chars = new List<Chr>();
		public List<RawLine> Lines = new List<RawLine>();
		public List<string> DispNames = new List<string>();
		/// <summary>Words: runs of non-blank characters inside a raw line (begin, end, line).</summary>
		public List<int[]> Segs = new List<int[]>();

		public void ComputeSegs()
		{
			Segs.Clear();
			for (int l = 0; l < Lines.Count; l++)
			{
				int b = -1;
				for (int i = Lines[l].Beg; i <= Lines[l].End; i++)
				{
					bool blank = i == Lines[l].End || Chars[i].V.Trim().Length == 0;
					if (!blank && b < 0) b = i;
					if (blank && b >= 0) { Segs.Add(new[] { b, i, l }); b = -1; }
				}
			}
		}
		public RecoPage Clone()
		{
			var r = new RecoPage { DispNames = new List<string>(DispNames) };
			r.Chars.AddRange(Chars.Select(c => c.Clone()));
			r.Lines.AddRange(Lines.Select(l => new RawLine { Box = (int[])l.Box.Clone(), Flag = l.Flag, Beg = l.Beg, End = l.End }));
			r.ComputeSegs();
			return r;
		}
	}

	/// <summary>A barcode found by a barcode reader.</summary>
	public sealed class BarItem
	{
		public string Type = "", Value = "";
		public int Page;
		public int[] Box = new int[4];
	}

	/// <summary>The results of one barcode reader on a page.</summary>
	public sealed class BarReco
	{
		public string Name = "";
		public string[] DispNames = new string[0];
		public List<BarItem> Items = new List<BarItem>();
	}

	public sealed class PageM
	{
		public int W, H, ResX, ResY;
		public double Rot;
		/// <summary>Per recognition name (see <see cref="PagesModel.Recos"/>), what it found here; null where it found nothing.</summary>
		public List<RecoPage> Recos = new List<RecoPage>();
		public List<BarReco> BarRecos = new List<BarReco>();
		public Dictionary<string, object> Extra = new Dictionary<string, object>();

		public RecoPage Reco(int i, bool bCreate)
		{
			while (Recos.Count <= i) Recos.Add(null);
			if (Recos[i] == null && bCreate) Recos[i] = new RecoPage();
			return i < 0 ? null : Recos[i];
		}
		public PageM Clone()
		{
			var p = new PageM { W = W, H = H, ResX = ResX, ResY = ResY, Rot = Rot, Extra = new Dictionary<string, object>(Extra) };
			p.Recos.AddRange(Recos.Select(r => r == null ? null : r.Clone()));
			p.BarRecos.AddRange(BarRecos);
			return p;
		}
	}

	public sealed partial class PagesModel
	{
		private const int Magic = 0x54584650; // "PFXT"
		public List<string> Recos = new List<string>();
		public List<PageM> Pages = new List<PageM>();
		/// <summary>Where the next character of a build goes.</summary>
		public int CurPage = -1, CurReco = -1;

		public PageM Page(int i)
		{
			if (i < 0 || i >= Pages.Count) throw new ArgumentOutOfRangeException("iPage", "page " + i + " of " + Pages.Count);
			return Pages[i];
		}
		public int RecoIndex(string s) { return s == null ? -1 : Recos.IndexOf(s); }
		public int AddReco(string s) { int i = RecoIndex(s); if (i < 0) { Recos.Add(s); i = Recos.Count - 1; } return i; }
		public RecoPage Reco(int iReco, int iPage) { return iReco < 0 || iPage < 0 || iPage >= Pages.Count ? null : Page(iPage).Reco(iReco, false); }

		/// <summary>The recognition of that name (or, with bAlias, display name) on a page.</summary>
		public int FindReco(int iPage, string sReco, bool bAlias)
		{
			if (!bAlias) return RecoIndex(sReco);
			if (iPage < Pages.Count)
				for (int i = 0; i < Pages[iPage].Recos.Count; i++)
					if (Pages[iPage].Recos[i] != null && Pages[iPage].Recos[i].DispNames.Contains(sReco)) return i;
			return RecoIndex(sReco);
		}

		public void Clear() { Texts.Clear(); Recos.Clear(); Pages.Clear(); CurPage = CurReco = -1; }

		public void CopyFrom(PagesModel o)
		{
			Clear();
			Texts.AddRange(o.Texts);
			Recos.AddRange(o.Recos);
			Pages.AddRange(o.Pages.Select(p => p.Clone()));
		}

		/// <summary>Copies page iSrc of another model to position iDst (appending empty pages up to it); recognitions map by name.</summary>
		public void CopyPage(int iDst, PagesModel o, int iSrc)
		{
			PageM src = o.Page(iSrc), p = src.Clone();
			p.Recos.Clear();
			for (int i = 0; i < src.Recos.Count; i++)
				if (src.Recos[i] != null) { int j = AddReco(o.Recos[i]); p.Reco(j, false); p.Recos[j] = src.Recos[i].Clone(); }
			while (Pages.Count < iDst) Pages.Add(new PageM { W = p.W, H = p.H, ResX = p.ResX, ResY = p.ResY });
			if (iDst < Pages.Count) Pages[iDst] = p; else Pages.Add(p);
		}

		/// <summary>Text of page iPage in recognition iReco: raw lines joined by line feeds.</summary>
		public string PageText(int iReco, int iPage)
		{
			RecoPage r = Reco(iReco, iPage);
			if (r == null) return "";
			return string.Join("\n", r.Lines.Select(l => string.Concat(r.Chars.Skip(l.Beg).Take(l.End - l.Beg).Select(c => c.V.Length > 0 ? c.V.Substring(0, 1) : " "))));
		}

		public void Save(Stream s)
		{
			if (Pages.Count == 0) { Dump(s); return; }
			var w = new BinaryWriter(s, Encoding.UTF8);
			w.Write(Magic); w.Write(Recos.Count); foreach (string r in Recos) w.Write(r);
			w.Write(Pages.Count);
			foreach (PageM p in Pages)
			{
				w.Write(p.W); w.Write(p.H); w.Write(p.ResX); w.Write(p.ResY); w.Write(p.Rot);
				w.Write(p.Recos.Count);
				foreach (RecoPage r in p.Recos)
				{
					w.Write(r != null); if (r == null) continue;
					w.Write(r.DispNames.Count); foreach (string d in r.DispNames) w.Write(d);
					w.Write(r.Chars.Count);
					foreach (Chr c in r.Chars)
					{
						w.Write(c.V); WriteBox(w, c.Box); w.Write(c.Rej); w.Write(c.Alts.Count);
						foreach (var a in c.Alts) { w.Write(a.Key); w.Write(a.Value); }
					}
					w.Write(r.Lines.Count);
					foreach (RawLine l in r.Lines) { WriteBox(w, l.Box); w.Write(l.Flag); w.Write(l.Beg); w.Write(l.End); }
				}
				w.Write(p.BarRecos.Count);
				foreach (BarReco b in p.BarRecos)
				{
					w.Write(b.Name); w.Write(b.DispNames.Length); foreach (string d in b.DispNames) w.Write(d);
					w.Write(b.Items.Count);
					foreach (BarItem i in b.Items) { w.Write(i.Type); w.Write(i.Value); w.Write(i.Page); WriteBox(w, i.Box); }
				}
			}
			w.Flush();
		}

		public void Read(Stream s)
		{
			var r = new BinaryReader(s, Encoding.UTF8);
			int n = r.ReadInt32();
			Clear();
			if (n != Magic) { for (int i = 0; i < n; i++) Texts.Add(r.ReadString()); return; }
			for (int i = r.ReadInt32(); i > 0; i--) Recos.Add(r.ReadString());
			for (int ip = r.ReadInt32(); ip > 0; ip--)
			{
				var p = new PageM { W = r.ReadInt32(), H = r.ReadInt32(), ResX = r.ReadInt32(), ResY = r.ReadInt32(), Rot = r.ReadDouble() };
				for (int ir = r.ReadInt32(); ir > 0; ir--)
				{
					if (!r.ReadBoolean()) { p.Recos.Add(null); continue; }
					var rp = new RecoPage();
					for (int i = r.ReadInt32(); i > 0; i--) rp.DispNames.Add(r.ReadString());
					for (int i = r.ReadInt32(); i > 0; i--)
					{
						var c = new Chr { V = r.ReadString(), Box = ReadBox(r), Rej = r.ReadBoolean() };
						for (int a = r.ReadInt32(); a > 0; a--) c.Alts.Add(new KeyValuePair<string, int>(r.ReadString(), r.ReadInt32()));
						rp.Chars.Add(c);
					}
					for (int i = r.ReadInt32(); i > 0; i--) rp.Lines.Add(new RawLine { Box = ReadBox(r), Flag = r.ReadInt32(), Beg = r.ReadInt32(), End = r.ReadInt32() });
					rp.ComputeSegs();
					p.Recos.Add(rp);
				}
				for (int ib = r.ReadInt32(); ib > 0; ib--)
				{
					var b = new BarReco { Name = r.ReadString() };
					b.DispNames = new string[r.ReadInt32()];
					for (int i = 0; i < b.DispNames.Length; i++) b.DispNames[i] = r.ReadString();
					for (int i = r.ReadInt32(); i > 0; i--) b.Items.Add(new BarItem { Type = r.ReadString(), Value = r.ReadString(), Page = r.ReadInt32(), Box = ReadBox(r) });
					p.BarRecos.Add(b);
				}
				Pages.Add(p);
			}
		}
		private static void WriteBox(BinaryWriter w, int[] b) { foreach (int i in b) w.Write(i); }
		private static int[] ReadBox(BinaryReader r) { return new[] { r.ReadInt32(), r.ReadInt32(), r.ReadInt32(), r.ReadInt32() }; }
	}

	/// <summary>One character of a free text: the text char and where it came from (null for separators).</summary>
	public sealed class FChr
	{
		public char C;
		public int Page, Line, Seg = -1;
		public Chr Src;
	}

	/// <summary>
	/// The free text (TextEngine::Ftxt): characters in reading order; lines end with a line feed, pages with a form
	/// feed, words are separated by blanks. Pages, lines and words are ranges [begin, end) of it.
	/// </summary>
	public sealed partial class FtxtModel
	{
		public List<FChr> Chars = new List<FChr>();
		public List<int[]> PageR = new List<int[]>();   // begin, end, first line
		public List<int[]> LineR = new List<int[]>();   // begin, end, page
		public List<int[]> SegR = new List<int[]>();    // begin, end
		public List<int[]> PageSize = new List<int[]>(); // width, height, resolution x, y
		public bool FromString;
		private string _sText;

		public string Text
		{
			get { if (_sText == null) { var sb = new StringBuilder(Chars.Count); foreach (FChr c in Chars) sb.Append(c.C); _sText = sb.ToString(); } return _sText; }
			set { InitString(value); }
		}
		public int Size { get { return Chars.Count; } }

		public void Clear() { Chars.Clear(); PageR.Clear(); LineR.Clear(); SegR.Clear(); PageSize.Clear(); _sText = null; FromString = false; }

		/// <summary>A plain text: pages split at form feeds, lines at line feeds, words at blanks.</summary>
		public void InitString(string s)
		{
			Clear();
			FromString = true;
			string[] pages = (s ?? "").Split('\f');
			for (int p = 0; p < pages.Length; p++)
			{
				if (p > 0) Sep('\f');
				BeginPage(0, 0, 0, 0);
				string[] lines = pages[p].Split('\n');
				for (int l = 0; l < lines.Length; l++)
				{
					if (l > 0) Sep('\n');
					BeginLine();
					foreach (char c in lines[l].TrimEnd('\r')) AddChar(c, c == ' ' || c == '\t' ? null : new Chr { V = c.ToString() });
					EndLine();
				}
				EndPage();
			}
		}

		/// <summary>Appends page iPage of recognition sReco (an empty page where it found nothing).</summary>
		public void AddPage(PagesModel m, int iPage, string sReco, bool bAlias)
		{
			PageM p = m.Page(iPage);
			if (PageR.Count > 0) Sep('\f');
			BeginPage(p.W, p.H, p.ResX, p.ResY);
			RecoPage r = m.Reco(m.FindReco(iPage, sReco, bAlias), iPage);
			if (r != null)
				for (int l = 0; l < r.Lines.Count; l++)
				{
					if (l > 0) Sep('\n');
					BeginLine();
					for (int i = r.Lines[l].Beg; i < r.Lines[l].End; i++)
					{
						Chr c = r.Chars[i];
						bool blank = c.V.Trim().Length == 0;
						AddChar(blank ? ' ' : c.Rej || c.V.Length == 0 ? '\uE000' : c.V[0], blank ? null : c);
					}
					EndLine();
				}
			EndPage();
		}
		public void AddEmptyPage(int w, int h, int rx, int ry)
		{
			if (PageR.Count > 0) Sep('\f');
			BeginPage(w, h, rx, ry);
			EndPage();
		}

		// --- building ---
		private int _iSegBeg = -1;
		private void BeginPage(int w, int h, int rx, int ry) { PageR.Add(new[] { Chars.Count, -1, LineR.Count }); PageSize.Add(new[] { w, h, rx, ry }); }
		private void EndPage() { PageR[PageR.Count - 1][1] = Chars.Count; }
		private void BeginLine() { LineR.Add(new[] { Chars.Count, -1, PageR.Count - 1 }); }
		private void EndLine() { CloseSeg(); LineR[LineR.Count - 1][1] = Chars.Count; }
		private void CloseSeg() { if (_iSegBeg >= 0) { SegR.Add(new[] { _iSegBeg, Chars.Count }); _iSegBeg = -1; } }
		private void Sep(char c) { _sText = null; Chars.Add(new FChr { C = c, Page = PageR.Count - 1, Line = LineR.Count - 1 }); }
		private void AddChar(char c, Chr src)
		{
			_sText = null;
			if (src == null) CloseSeg(); else if (_iSegBeg < 0) _iSegBeg = Chars.Count;
			Chars.Add(new FChr { C = c, Page = PageR.Count - 1, Line = LineR.Count - 1, Seg = src == null ? -1 : SegR.Count, Src = src });
		}

		/// <summary>Inserts characters (with their sources) at the end of page iPage, as a new line.</summary>
		public void AppendToPage(int iPage, IList<Chr> chars)
		{
			var pages = new List<List<List<Chr>>>();
			for (int p = 0; p < PageR.Count; p++)
			{
				var lines = new List<List<Chr>>();
				for (int l = PageR[p][2]; l < LineR.Count && LineR[l][2] == p; l++)
					lines.Add(Chars.Skip(LineR[l][0]).Take(LineR[l][1] - LineR[l][0]).Select(c => c.Src ?? new Chr { V = c.C.ToString() }).ToList());
				if (p == iPage) lines.Add(chars.ToList());
				pages.Add(lines);
			}
			var sizes = PageSize.ToList();
			bool fs = FromString;
			Clear();
			FromString = fs;
			for (int p = 0; p < pages.Count; p++)
			{
				if (p > 0) Sep('\f');
				BeginPage(sizes[p][0], sizes[p][1], sizes[p][2], sizes[p][3]);
				for (int l = 0; l < pages[p].Count; l++)
				{
					if (l > 0) Sep('\n');
					BeginLine();
					foreach (Chr c in pages[p][l]) { bool blank = c.V.Trim().Length == 0; AddChar(blank ? ' ' : c.V[0], blank ? null : c); }
					EndLine();
				}
				EndPage();
			}
		}

		public void CopyFrom(FtxtModel o)
		{
			Clear();
			FromString = o.FromString;
			Chars.AddRange(o.Chars); PageR.AddRange(o.PageR.Select(a => (int[])a.Clone())); LineR.AddRange(o.LineR.Select(a => (int[])a.Clone()));
			SegR.AddRange(o.SegR.Select(a => (int[])a.Clone())); PageSize.AddRange(o.PageSize);
		}

		// --- queries ---
		public int CharToPage(int i) { return Chars.Count == 0 ? 0 : Chars[Math.Max(0, Math.Min(i, Chars.Count - 1))].Page; }
		public int CharToLine(int i) { return Chars.Count == 0 ? 0 : Math.Max(0, Chars[Math.Max(0, Math.Min(i, Chars.Count - 1))].Line); }
		public int SegOf(int i) { return i >= 0 && i < Chars.Count ? Chars[i].Seg : -1; }

		/// <summary>Union of the boxes of the characters in [b, e) (left, top, right, bottom); all zero when none has one.</summary>
		public int[] Box(int b, int e)
		{
			int[] r = null;
			for (int i = Math.Max(0, b); i < Math.Min(e, Chars.Count); i++)
			{
				Chr c = Chars[i].Src;
				if (c == null || (c.Box[2] <= c.Box[0] && c.Box[3] <= c.Box[1])) continue;
				if (r == null) r = (int[])c.Box.Clone();
				else { r[0] = Math.Min(r[0], c.Box[0]); r[1] = Math.Min(r[1], c.Box[1]); r[2] = Math.Max(r[2], c.Box[2]); r[3] = Math.Max(r[3], c.Box[3]); }
			}
			return r ?? new int[4];
		}

		/// <summary>Ranges of [b, e) whose characters lie in one of the included boxes (all when none) and in none of the excluded.</summary>
		public List<int[]> InRegion(int b, int e, int[][] incl, int[][] excl)
		{
			var res = new List<int[]>();
			int s = -1;
			for (int i = b; i <= e; i++)
			{
				bool ok = i < e && i < Chars.Count && Inside(i, incl, excl);
				if (ok && s < 0) s = i;
				if (!ok && s >= 0) { res.Add(new[] { s, i }); s = -1; }
			}
			return res;
		}
		private bool Inside(int i, int[][] incl, int[][] excl)
		{
			Chr c = Chars[i].Src;
			if (c == null) return (incl == null || incl.Length == 0) && true;
			int x = (c.Box[0] + c.Box[2]) / 2, y = (c.Box[1] + c.Box[3]) / 2;
			Func<int[], bool> In = a => x >= a[0] && x <= a[2] && y >= a[1] && y <= a[3];
			if (incl != null && incl.Length > 0 && !incl.Any(In)) return false;
			return excl == null || !excl.Any(In);
		}
	}
}

namespace TextEngine
{
	/// <summary>
	/// The region of a search (InclGeom / ExclGeom, each a list of Range: Left, Top, Width, Height, in pixels or with
	/// Percent in percent of the page, PageBeg, PageCnt): a match is kept when its characters lie in an included range
	/// (any, when none is given) and in no excluded one.
	/// </summary>
	public sealed class Geom
	{
		private sealed class Range { public int L, T, W, H, PageBeg, PageCnt; public bool Pct; }
		private readonly List<Range> _incl = new List<Range>(), _excl = new List<Range>();

		/// <summary>The region configured below n; null when there is none.</summary>
		public static Geom From(System.Xml.Linq.XElement n)
		{
			if (n == null) return null;
			var g = new Geom();
			foreach (var kind in new[] { "InclGeom", "ExclGeom" })
				foreach (var geo in n.Elements(kind))
				{
					bool pct = (string)geo.Element("Percent") == "True";
					foreach (var r in geo.Elements("Range"))
					{
						Func<string, int, int> V = (s, d) => { var e = r.Element(s); return e == null ? d : int.Parse(e.Value, System.Globalization.CultureInfo.InvariantCulture); };
						var x = new Range { L = V("Left", 0), T = V("Top", 0), W = V("Width", pct ? 100 : int.MaxValue / 4), H = V("Height", pct ? 100 : int.MaxValue / 4), PageBeg = V("PageBeg", 0), PageCnt = V("PageCnt", 0), Pct = pct };
						(kind == "InclGeom" ? g._incl : g._excl).Add(x);
					}
				}
			return g._incl.Count + g._excl.Count == 0 ? null : g;
		}

		private static bool In(Range r, FtxtModel m, int i)
		{
			int p = m.Chars[i].Page;
			if (p < r.PageBeg || (r.PageCnt > 0 && p >= r.PageBeg + r.PageCnt)) return false;
			Chr c = m.Chars[i].Src;
			if (c == null) return true;
			int x = (c.Box[0] + c.Box[2]) / 2, y = (c.Box[1] + c.Box[3]) / 2;
			int w = p < m.PageSize.Count ? m.PageSize[p][0] : 0, h = p < m.PageSize.Count ? m.PageSize[p][1] : 0;
			if (r.Pct) { if (w <= 0 || h <= 0) return true; x = (int)(x * 100L / w); y = (int)(y * 100L / h); }
			return x >= r.L && x < r.L + r.W && y >= r.T && y < r.T + r.H;
		}

		public bool Keeps(FtxtModel m, int b, int e)
		{
			for (int i = Math.Max(0, b); i < Math.Min(e, m.Size); i++)
			{
				if (m.Chars[i].Seg < 0 && m.Chars[i].Src == null) continue;   // blanks and separators
				if (_incl.Count > 0 && !_incl.Any(r => In(r, m, i))) return false;
				if (_excl.Any(r => In(r, m, i))) return false;
			}
			return true;
		}
	}
}
