// Members of the wrapper's managed half lost from the decompiled fragment, written from the callers in the CAT library
// (057_BRAROZOX4DCAT): value types of the engine (boxes, character sets, deviation limits, match infos), the free text,
// pages, regular expression, data tree and master-data handles. The work is done by the text-engine stand-in
// (stubs/TextEngine) and, for master data, by the CAT engine stand-in's dump reader (stubs/CatEngine).
using global::System;
using global::System.Collections;
using global::System.Collections.Generic;
using global::System.Drawing;
using global::System.Globalization;
using global::System.IO;
using global::System.Linq;
using global::System.Text;
using global::System.Xml.Linq;
using global::TextEngine;

namespace BRAROZO.X4D.CAT.Internal
{
  /// <summary>A rectangle in page pixels: left X0, top Y0, right X1, bottom Y1 (exclusive).</summary>
  public class Box
  {
    public int X0, Y0, X1, Y1;
    public Box() { }
    public Box(int[] a) { X0 = a[0]; Y0 = a[1]; X1 = a[2]; Y1 = a[3]; }
    public int X { get { return X0; } }
    public int Y { get { return Y0; } }
    public int W { get { return X1 - X0; } }
    public int H { get { return Y1 - Y0; } }
    public bool IsEmpty { get { return W <= 0 || H <= 0; } }
    public Rectangle Rectangle
    {
      get { return new Rectangle(X0, Y0, W, H); }
      set { X0 = value.Left; Y0 = value.Top; X1 = value.Right; Y1 = value.Bottom; }
    }
    public void Init(int x, int y, int w, int h) { X0 = x; Y0 = y; X1 = x + w; Y1 = y + h; }
    /// <summary>Grows this box to hold o too (an empty box takes o).</summary>
    public void Swallow(Box o)
    {
      if (o == null || o.IsEmpty) return;
      if (IsEmpty) { X0 = o.X0; Y0 = o.Y0; X1 = o.X1; Y1 = o.Y1; return; }
      X0 = Math.Min(X0, o.X0); Y0 = Math.Min(Y0, o.Y0); X1 = Math.Max(X1, o.X1); Y1 = Math.Max(Y1, o.Y1);
    }
    public Box Copy() { return new Box { X0 = X0, Y0 = Y0, X1 = X1, Y1 = Y1 }; }
    /// <summary>A box given in percent of the page, in pixels of a page iWidth x iHeight.</summary>
    public Box FromPercent(int iWidth, int iHeight)
    {
      return new Box { X0 = X0 * iWidth / 100, Y0 = Y0 * iHeight / 100, X1 = X1 * iWidth / 100, Y1 = Y1 * iHeight / 100 };
    }
    public string Fmt() { return string.Format(CultureInfo.InvariantCulture, "({0},{1},{2},{3})", X0, Y0, X1, Y1); }
    public override string ToString() { return Fmt(); }
    internal int[] Arr { get { return new[] { X0, Y0, X1, Y1 }; } }
  }

  /// <summary>A range [Beg, End) of a free text.</summary>
  public struct IntRange { public int Beg, End; public IntRange(int b, int e) { Beg = b; End = e; } }

  /// <summary>Where something matched: [Beg, End), distance (hundredths of errors), quality, groups and corrected text.</summary>
  public class MatchInfo
  {
    public int Beg, End, Dist, Qual;
    public double Deviation { get { return Dist / 100.0; } }
    /// <summary>The text as corrected to fit the pattern.</summary>
    public string Correction = "";
    /// <summary>Per group of a regular expression, its captures.</summary>
    public List<List<MatchInfo>> Groups = new List<List<MatchInfo>>();
    public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "{0}+{1}({2})", Beg, End - Beg, Dist); }
    internal static MatchInfo From(RxMatch m)
    {
      var r = new MatchInfo { Beg = m.Beg, End = m.End, Dist = m.Err * 100, Correction = m.Corr, Qual = 100 - Math.Min(100, m.Err * 100 / Math.Max(1, m.End - m.Beg)) };
      foreach (var g in m.Groups)
        r.Groups.Add(g.Select(c => new MatchInfo { Beg = c.Item1, End = c.Item2, Correction = c.Item3, Dist = r.Dist }).ToList());
      return r;
    }
  }

  /// <summary>A barcode as recognised on a page.</summary>
  public class BarcodeItem
  {
    public string FullType, Value;
    public int Page;
    public Box Box = new Box();
  }

  /// <summary>A barcode found by a barcode search, with the master-data row its value matched.</summary>
  public class BarcodeMatch
  {
    public string RecoName, FullType, Value, Text, Entry;
    public int Page, TypeId, Key = -1, Row = -1;
    public Box Box = new Box();
  }

  /// <summary>How blanks in the input are treated (flags).</summary>
  [Flags] public enum WhiteCharAction { None = 0, SkipSep = 1, LeaveLftGrp = 2 }
  /// <summary>Standard character classes that replacements expand (flags).</summary>
  [Flags] public enum StdClassExpansion { None = 0, Digits = 1, LeftRight = 2 }

  /// <summary>Engine-wide helpers.</summary>
  public static class Glb
  {
    public static void Prt(string s) { Msg.Prt(s); }
    public static void ResetFPU() { }
    public static void CheckDisposed(Hndl o, string sMethod) { OutputHub.CheckNonNull(o, sMethod); if (o.Disposed) throw new ObjectDisposedException(o.GetType().Name, sMethod); }
    /// <summary>The pairwise intersections of two box lists (empty boxes left out; one empty box when none remains).</summary>
    public static Box[] Intersection(Box[] a, Box[] b)
    {
      var r = new List<Box>();
      foreach (Box x in a) foreach (Box y in b)
        {
          var i = new Box { X0 = Math.Max(x.X0, y.X0), Y0 = Math.Max(x.Y0, y.Y0), X1 = Math.Min(x.X1, y.X1), Y1 = Math.Min(x.Y1, y.Y1) };
          if (!i.IsEmpty) r.Add(i);
        }
      if (r.Count == 0) r.Add(new Box());
      return r.ToArray();
    }
  }

  public partial class Aux
  {
    public static string Str(string s) { return s ?? ""; }
    public static int StringToInt(string s) { return string.IsNullOrEmpty(s) ? 0 : char.ConvertToUtf32(s, 0); }
    public static string IntToString(int i) { return i <= 0 ? "" : char.ConvertFromUtf32(i); }
    public static int[] StringToIntArr(string s)
    {
      var l = new List<int>();
      for (int i = 0; i < (s ?? "").Length; i += char.IsSurrogatePair(s, i) ? 2 : 1) l.Add(char.ConvertToUtf32(s, i));
      return l.ToArray();
    }
    public static int StringLength(string s) { return StringToIntArr(s).Length; }
    public static List<int> SortedKeys<T>(IDictionary<int, T> d) { var l = d.Keys.ToList(); l.Sort(); return l; }
    public static List<int> SortedKeys(IEnumerable<int> d) { var l = d.ToList(); l.Sort(); return l; }
    public static string ToString(double r) { return r.ToString("R", NumFmt); }
  }

  /// <summary>A read-only list whose items come from an iteration (start, next index, item of index, stop).</summary>
  public class ReadOnlyList<T> : IEnumerable<T>
  {
    private GetItemDelegate<T> _fGet;
    private StarIterationDelegate _fStart;
    private CanIterateDelegate _fCan;
    private ToNextDelegate _fNext;
    private StopIterationDelegate _fStop;
    private List<long> _oIdx;

    protected ReadOnlyList() { }
    /// <summary>The items 0 .. iCount-1.</summary>
    protected ReadOnlyList(GetItemDelegate<T> fGet, int iCount)
    {
      long i = 0;
      Init(fGet, () => i = 0, () => true, () => i < iCount ? i++ : -1, () => { });
    }
    protected void Init(GetItemDelegate<T> fGet, StarIterationDelegate fStart, CanIterateDelegate fCan, ToNextDelegate fNext, StopIterationDelegate fStop)
    {
      _fGet = fGet; _fStart = fStart; _fCan = fCan; _fNext = fNext; _fStop = fStop; _oIdx = null;
    }
    /// <summary>The indices one iteration yields (start, next until -1, stop).</summary>
    private List<long> Indices()
    {
      if (_oIdx != null) return _oIdx;
      var l = new List<long>();
      _fStart?.Invoke();
      try { for (long i = _fNext(); i >= 0; i = _fNext()) l.Add(i); }
      finally { _fStop?.Invoke(); }
      return _oIdx = l;
    }
    public int Count { get { return Indices().Count; } }
    public T this[int i] { get { return _fGet(checked((int)Indices()[i])); } }
    /// <summary>Each item is made while the iteration stands on it.</summary>
    public IEnumerator<T> GetEnumerator()
    {
      _fStart?.Invoke();
      try { for (long i = _fNext(); i >= 0; i = _fNext()) yield return _fGet(checked((int)i)); }
      finally { _fStop?.Invoke(); }
    }
    IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
  }

  // ---------------------------------------------------------------- data tree

  public partial class Data
  {
    public void Init() { Tree.Load(new XElement("Data")); }
    public bool IsNode() { return Tree.Cur != null; }
    public void SetToRoot() { Tree.Cur = Tree.Root; }
    public int GetNodeId() { return Tree.Id(Tree.Cur); }
    public void SetToNode(int i) { Tree.Cur = Tree.Node(i); }
    /// <summary>The ids of the children named sName.</summary>
    public int[] GetNamedSuccArr(string sName)
    {
      return Tree.Cur.Elements(sName).Select(Tree.Id).ToArray();
    }
    public void SetAttVal(string sName, string sVal) { Tree.AddAttribute(sName, sVal); }
    public string GetAttVal(string sName) { return (string)Tree.Cur.Attribute(sName); }
    public void SetRootName(string s) { Tree.Root.Name = s; }
    /// <summary>Copies the whole tree as a child of oDst's current node.</summary>
    public void CopyTo(Data oDst, bool bAsChild) { if (bAsChild) oDst.Tree.Cur.Add(new XElement(Tree.Root)); else oDst.Tree.Load(new XElement(Tree.Root)); }
    public byte[] ToBuffer(bool bCompress) { return Encoding.UTF8.GetBytes(ToXMLString(0)); }
    public void LoadFromBuffer(byte[] o, bool bCompressed) { LoadFromXMLString(Encoding.UTF8.GetString(o), 0); }
    public string GetChildValStr(string sName) { return GetChildValStr(sName, null); }
    internal XElement Node { get { return Tree.Cur; } }
  }

  // ---------------------------------------------------------------- pages

  public partial class Pages
  {
    private PageM P(int i) { return Model.Page(i); }
    private RecoPage R(int iReco, int iPage)
    {
      RecoPage r = Model.Reco(iReco, iPage);
      if (r == null) throw new ArgumentOutOfRangeException("iReco", "no recognition " + iReco + " on page " + iPage);
      return r;
    }
    public IntPtr IntPtr { get { return handle; } }
    public void Clear() { Model.Clear(); }
    public void CopyFrom(Pages o) { Model.CopyFrom(o.Model); }
    public void CopyPage(int iDst, Pages o, int iSrc) { Model.CopyPage(iDst, o.Model, iSrc); }
    public int PageCount() { return Model.Pages.Count > 0 ? Model.Pages.Count : Model.Texts.Count; }
    public int Width(int i) { return i < Model.Pages.Count ? P(i).W : 0; }
    public int Height(int i) { return i < Model.Pages.Count ? P(i).H : 0; }
    public int ResX(int i) { return i < Model.Pages.Count ? P(i).ResX : 0; }
    public int ResY(int i) { return i < Model.Pages.Count ? P(i).ResY : 0; }
    public double Rotation(int i) { return i < Model.Pages.Count ? P(i).Rot : 0; }
    public int RecoCount() { return Model.Recos.Count; }
    public string RecoName(int i) { return Model.Recos[i]; }
    public int RecoIndex(string s) { return Model.RecoIndex(s); }

    public void LoadFromFile(string s) { using (var f = File.OpenRead(s)) Model.Read(f); }
    public void LoadFromBuffer(byte[] o) { Model.Read(new MemoryStream(o)); }
    public void DumpToFile(string s) { using (var f = File.Create(s)) Model.Save(f); }
    public byte[] DumpToBuffer() { var m = new MemoryStream(); Model.Save(m); return m.ToArray(); }

    // building
    public void AddPage(int w, int h, int rx, int ry, double rot)
    {
      Model.Pages.Add(new PageM { W = w, H = h, ResX = rx, ResY = ry, Rot = rot });
      Model.CurPage = Model.Pages.Count - 1; Model.CurReco = -1;
    }
    public void AddReco(string s) { Model.CurReco = Model.AddReco(s); P(Model.CurPage).Reco(Model.CurReco, true); }
    public void CreateReco(int iPage, string s)
    {
      while (Model.Pages.Count <= iPage) Model.Pages.Add(new PageM());
      Model.CurPage = iPage; Model.CurReco = Model.AddReco(s); P(iPage).Reco(Model.CurReco, true);
    }
    private RecoPage Cur { get { return P(Model.CurPage).Reco(Model.CurReco, true); } }
    public void AddRawLine(Box b, int iFlag) { RecoPage r = Cur; r.Lines.Add(new RawLine { Box = b.Arr, Flag = iFlag, Beg = r.Chars.Count, End = r.Chars.Count }); }
    public void AddChar(Box b, string s)
    {
      RecoPage r = Cur;
      if (r.Lines.Count == 0) AddRawLine(b, 0);
      r.Chars.Add(new Chr { V = s ?? "", Box = b.Arr, Rej = s == "\uE000" });
      r.Lines[r.Lines.Count - 1].End = r.Chars.Count;
      r.ComputeSegs();
    }
    public void AddAlt(string s, int iErr) { RecoPage r = Cur; r.Chars[r.Chars.Count - 1].Alts.Add(new KeyValuePair<string, int>(s, iErr)); }
    /// <summary>A text typed in rather than recognised: one line in box b, its characters spread over the box.</summary>
    public void AddArtificalText(int iPage, string s, Box b)
    {
      Model.CurPage = iPage;
      AddRawLine(b, 0);
      int n = Math.Max(1, s.Length);
      for (int i = 0; i < s.Length; i++)
      {
        var cb = new Box { X0 = b.X0 + b.W * i / n, Y0 = b.Y0, X1 = b.X0 + b.W * (i + 1) / n, Y1 = b.Y1 };
        AddChar(cb, s[i].ToString()); AddAlt(s[i].ToString(), 0);
      }
    }
    public void SetRawLineDocTextFlag(int iPage, int iReco, int iLine, bool bFlag) { R(iReco, iPage).Lines[iLine].Flag = bFlag ? 1 : 0; }
    public bool GetRawLineDocTextFlag(int iReco, int iPage, int iLine) { return iLine >= 0 && R(iReco, iPage).Lines[iLine].Flag != 0; }
    public void AddBarReco(int iPage, int iBarReco, string sName, string[] oDispNames)
    {
      var l = P(iPage).BarRecos;
      while (l.Count <= iBarReco) l.Add(new BarReco());
      l[iBarReco].Name = sName ?? ""; l[iBarReco].DispNames = oDispNames ?? new string[0];
    }
    public void AddBarcode(int iPage, int iBarReco, BarcodeItem o)
    {
      P(iPage).BarRecos[iBarReco].Items.Add(new BarItem { Type = o.FullType ?? "", Value = o.Value ?? "", Page = o.Page, Box = o.Box.Arr });
    }
    public int BarRecoCount(int iPage) { return P(iPage).BarRecos.Count; }
    public string BarRecoName(int iPage, int i) { return P(iPage).BarRecos[i].Name; }
    public string[] BarRecoDispNames(int iPage, int i) { return P(iPage).BarRecos[i].DispNames; }
    public BarcodeItem[] Barcodes(int iPage, int i)
    {
      return P(iPage).BarRecos[i].Items.Select(x => new BarcodeItem { FullType = x.Type, Value = x.Value, Page = x.Page, Box = new Box(x.Box) }).ToArray();
    }
    /// <summary>Objects kept with a page and recognition (text structures, logos); not written to dumps.</summary>
    public object GetExtra(int iPage, string sKey) { object o; return iPage < Model.Pages.Count && P(iPage).Extra.TryGetValue(sKey, out o) ? o : null; }
    public void SetExtra(int iPage, string sKey, object o) { P(iPage).Extra[sKey] = o; }

    // reading
    public int RawLineCount(int iReco, int iPage) { RecoPage r = Model.Reco(iReco, iPage); return r == null ? 0 : r.Lines.Count; }
    public Box RawLineBox(int iReco, int iPage, int i) { return new Box(R(iReco, iPage).Lines[i].Box); }
    public int RawLineIndex(int iReco, int iPage, int iChr) { return R(iReco, iPage).Lines.FindIndex(l => iChr >= l.Beg && iChr < l.End); }
    public int LineCount(int iReco, int iPage) { return RawLineCount(iReco, iPage); }
    public int[] LineSegArr(int iReco, int iPage, int iLine)
    {
      RecoPage r = R(iReco, iPage);
      return Enumerable.Range(0, r.Segs.Count).Where(s => r.Segs[s][2] == iLine).ToArray();
    }
    public Box SegBox(int iReco, int iPage, int iSeg)
    {
      RecoPage r = R(iReco, iPage); var b = new Box();
      for (int i = r.Segs[iSeg][0]; i < r.Segs[iSeg][1]; i++) b.Swallow(new Box(r.Chars[i].Box));
      return b;
    }
    public int SegBeg(int iReco, int iPage, int iSeg) { return R(iReco, iPage).Segs[iSeg][0]; }
    public int SegEnd(int iReco, int iPage, int iSeg) { return R(iReco, iPage).Segs[iSeg][1]; }
    public Box ChrBox(int iReco, int iPage, int iChr) { return new Box(R(iReco, iPage).Chars[iChr].Box); }
    public bool ChrRejected(int iReco, int iPage, int iChr) { return R(iReco, iPage).Chars[iChr].Rej; }
    public int ChrSize(int iReco, int iPage, int iChr) { return R(iReco, iPage).Chars[iChr].Alts.Count; }
    public string ChrAlt(int iReco, int iPage, int iChr, int iAlt) { return R(iReco, iPage).Chars[iChr].Alts[iAlt].Key; }
    public int ChrAltErr(int iReco, int iPage, int iChr, int iAlt) { return R(iReco, iPage).Chars[iChr].Alts[iAlt].Value; }
    public void ComputeLines() { foreach (PageM p in Model.Pages) foreach (RecoPage r in p.Recos) r?.ComputeSegs(); }
    public void RecomputeCommLines() { ComputeLines(); }
    /// <summary>The line of another recognition that lies best on line iLine of recognition iReco (by box overlap); -1 when none.</summary>
    public int CommLineIdx(int iReco, int iPage, int iLine, bool bAny) { return RawLineCount(iReco, iPage) > iLine ? iLine : -1; }

    // display names
    public string[] AllDispNames() { return Model.Pages.SelectMany(p => p.Recos.Where(r => r != null).SelectMany(r => r.DispNames)).Distinct().ToArray(); }
    public string[] DispNamesOnPage(int iPage) { return P(iPage).Recos.Where(r => r != null).SelectMany(r => r.DispNames).Distinct().ToArray(); }
    public string[] DispNamesFromRecoId(int iPage, string sReco) { RecoPage r = Model.Reco(RecoIndex(sReco), iPage); return r == null ? new string[0] : r.DispNames.ToArray(); }
    public string RecoIdFromDispName(int iPage, string sName) { int i = Model.FindReco(iPage, sName, true); return i < 0 ? null : Model.Recos[i]; }
    public void SetRecoDispName(int iPage, string sReco, string sName) { SetRecoDispNames(iPage, sReco, new[] { sName }); }
    public void SetRecoDispNames(int iPage, string sReco, string[] oNames) { RecoPage r = P(iPage).Reco(Model.AddReco(sReco), true); r.DispNames = (oNames ?? new string[0]).ToList(); }

    /// <summary>Whether recognition sId (or one shown as sDispName; with bBarcode, a barcode reader) has a result on every page.</summary>
    public bool RecoComplete(string sId, string sDispName, bool bBarcode)
    {
      if (Model.Pages.Count == 0) return false;
      if (bBarcode) return Model.Pages.All(p => p.BarRecos.Any(b => b.Name == sId || b.DispNames.Contains(sDispName)));
      for (int p = 0; p < Model.Pages.Count; p++)
        if (Model.Reco(Model.FindReco(p, sId, false), p) == null && Model.Reco(Model.FindReco(p, sDispName, true), p) == null) return false;
      return true;
    }

    /// <summary>The layout of a page: its raw line boxes (first recognition) in tenths of the page size.</summary>
    public byte[] GetLayout(int iPage, bool bAll)
    {
      var ms = new MemoryStream(); var w = new BinaryWriter(ms);
      PageM p = P(iPage);
      RecoPage r = p.Recos.FirstOrDefault(x => x != null);
      if (r != null)
        foreach (RawLine l in r.Lines)
          foreach (int v in new[] { l.Box[0] * 100 / Math.Max(1, p.W), l.Box[1] * 100 / Math.Max(1, p.H), l.Box[2] * 100 / Math.Max(1, p.W), l.Box[3] * 100 / Math.Max(1, p.H) })
            w.Write((byte)Math.Max(0, Math.Min(255, v)));
      w.Flush();
      return ms.ToArray();
    }
    /// <summary>How well two layouts agree (0..100): the share of lines of one that have a line of the other within two tenths.</summary>
    public static int CmpLayout(byte[] a, byte[] b, out int iLinesA, out int iLinesB, bool bAll)
    {
      iLinesA = (a ?? new byte[0]).Length / 4; iLinesB = (b ?? new byte[0]).Length / 4;
      if (iLinesA == 0 || iLinesB == 0) return iLinesA == iLinesB ? 100 : 0;
      int hit = 0;
      for (int i = 0; i < iLinesA; i++)
        for (int j = 0; j < iLinesB; j++)
          if (Enumerable.Range(0, 4).All(k => Math.Abs(a[4 * i + k] - b[4 * j + k]) <= 2)) { hit++; break; }
      return hit * 100 / Math.Max(iLinesA, iLinesB);
    }
  }

  // ---------------------------------------------------------------- free text

  public partial class Ftxt
  {
    /// <summary>Whether c is in a character set given as a class ("[...]") or as its characters.</summary>
    internal static bool InSet(string sSet, char c)
    {
      if (string.IsNullOrEmpty(sSet)) return false;
      try { return global::System.Text.RegularExpressions.Regex.IsMatch(c.ToString(), sSet); }
      catch (ArgumentException) { return sSet.IndexOf(c) >= 0; }
    }
    private static int[][] Arr(Box[] a) { return a == null ? null : a.Select(b => b.Arr).ToArray(); }
    public int Size() { return Model.Size; }
    public bool IsFromString { get { return Model.FromString; } }
    public bool IsSimpleString { get { return Model.FromString && Model.PageR.Count <= 1 && Model.LineR.Count <= 1; } }
    public void Clear() { Model.Clear(); }
    public void CopyFrom(Ftxt o) { Model.CopyFrom(o.Model); Model.Id = o.Model.Id; }
    /// <summary>A copy of another free text (with replacements of the parameters left to the iterator).</summary>
    public void Init(Ftxt o, Data pData) { CopyFrom(o); Model.Data = pData; }
    /// <summary>The text of recognition pReco of all pages (pReco a display name when the parameters say UseRecoAlias).</summary>
    private void InitFrom(Pages pPages, string pReco, bool bAlias, Data pData, int iId)
    {
      PagesModel pm = pPages.Model;
      bAlias |= pData != null && pData.Node.Descendants("UseRecoAlias").Any();
      if (pm.Pages.Count == 0) { Init(string.Join("\f", pm.Texts.ToArray()), pData, iId); return; }
      FtxtModel m = Model;
      m.Clear(); m.Data = pData; m.Id = iId;
      for (int p = 0; p < pm.Pages.Count; p++) m.AddPage(pm, p, pReco, bAlias);
    }
    public void AddPage(int w, int h, int rx, int ry, string sReco) { Model.AddEmptyPage(w, h, rx, ry); }
    public void AddPage(Pages pPages, int iPage, string sReco, bool bAlias) { Model.AddPage(pPages.Model, iPage, sReco, bAlias); }
    /// <summary>Adds the text of page iSrcPage of pPages that lies in the region (moved by x, y) at the end of page iPage.</summary>
    public void AddToPage(int iPage, Pages pPages, int iSrcPage, string sReco, bool bAlias, Box[] oIncl, Box[] oExcl, int iWordMode, int iMoveX, int iMoveY)
    {
      var src = new FtxtModel();
      src.AddPage(pPages.Model, iSrcPage, sReco, bAlias);
      var chars = new List<Chr>();
      foreach (int[] r in src.InRegion(0, src.Size, Arr(oIncl), Arr(oExcl)))
        for (int i = r[0]; i < r[1]; i++)
        {
          FChr f = src.Chars[i];
          if (f.C == '\n') { chars.Add(new Chr { V = " " }); continue; }
          Chr c = f.Src == null ? new Chr { V = f.C.ToString() } : f.Src.Clone();
          c.Box = new[] { c.Box[0] + iMoveX, c.Box[1] + iMoveY, c.Box[2] + iMoveX, c.Box[3] + iMoveY };
          chars.Add(c);
        }
      Model.AppendToPage(iPage, chars);
    }

    // structure
    public int PageCount() { return Model.PageR.Count; }
    public int PageBeg(int p) { return p >= Model.PageR.Count ? Model.Size : Model.PageR[p][0]; }
    public int PageEnd(int p) { return p >= Model.PageR.Count ? Model.Size : Model.PageR[p][1]; }
    public int PageLineBeg(int p) { return p >= Model.PageR.Count ? Model.LineR.Count : Model.PageR[p][2]; }
    public int PageLineCnt(int p) { return p >= Model.PageR.Count ? 0 : (p + 1 < Model.PageR.Count ? Model.PageR[p + 1][2] : Model.LineR.Count) - Model.PageR[p][2]; }
    public int LineCharBeg(int l) { return l >= Model.LineR.Count ? Model.Size : Model.LineR[l][0]; }
    public int LineCharEnd(int l) { return l >= Model.LineR.Count ? Model.Size : Model.LineR[l][1]; }
    public int LineToPage(int l) { return Model.LineR.Count == 0 ? 0 : Model.LineR[Math.Min(l, Model.LineR.Count - 1)][2]; }
    public int CharToPage(int i) { return Model.CharToPage(i); }
    public int CharToLine(int i) { return Model.CharToLine(i); }
    public int PageCnt(int b, int e) { return e <= b ? 0 : CharToPage(e - 1) - CharToPage(b) + 1; }
    public int LineCnt(int b, int e) { return e <= b ? 0 : CharToLine(e - 1) - CharToLine(b) + 1; }
    /// <summary>Begin of the word holding character i, not before lo (i itself when it is in no word).</summary>
    public int GetSegBeg(int i, int lo, int hi) { int s = Model.SegOf(i); return s < 0 ? i : Math.Max(lo, Model.SegR[s][0]); }
    public int GetSegEnd(int i, int lo, int hi) { int s = Model.SegOf(i); return s < 0 ? i + 1 : Math.Min(hi, Model.SegR[s][1]); }
    /// <summary>The begin of the first word that begins in [i, e) (false when none).</summary>
    public bool FirstSegBeg(ref int i, int b, int e)
    {
      int from = Math.Max(i, b);
      int[] s = Model.SegR.FirstOrDefault(r => r[1] > from && Math.Max(r[0], from) < e);
      if (s == null) return false;
      i = Math.Max(s[0], from); return true;
    }
    /// <summary>The end of the word that holds character b (clipped to e; false when b is in none).</summary>
    public bool FirstSegEnd(ref int i, int b, int e)
    {
      int s = Model.SegOf(b);
      if (s < 0) return false;
      i = Math.Min(Model.SegR[s][1], e); return true;
    }
    public bool LastSegBeg(out int i, int b, int e)
    {
      int[] s = Model.SegR.LastOrDefault(r => r[0] >= b && r[0] < e);
      i = s == null ? -1 : s[0]; return s != null;
    }
    public bool LastSegEnd(out int i, int b, int e)
    {
      int s = Model.SegOf(b);
      i = s < 0 ? b : Math.Min(Model.SegR[s][1], Math.Max(e, b + 1)); return s >= 0;
    }
    public IntRange[] SplitIntoSegments(int b, int e)
    {
      return Model.SegR.Where(r => r[1] > b && r[0] < e).Select(r => new IntRange(Math.Max(r[0], b), Math.Min(r[1], e))).ToArray();
    }
    /// <summary>A range that runs over several lines, as one range per line.</summary>
    public IntRange[] SplitForkedMatch(int b, int e)
    {
      var l = new List<IntRange>();
      for (int ln = CharToLine(b); b < e && ln < Model.LineR.Count; ln++)
      {
        int le = Math.Min(e, Model.LineR[ln][1]);
        if (le > b) l.Add(new IntRange(b, le));
        b = ln + 1 < Model.LineR.Count ? Math.Max(b, Model.LineR[ln + 1][0]) : e;
      }
      if (l.Count == 0 && e > b) l.Add(new IntRange(b, e));
      return l.ToArray();
    }
    public IntRange[] GetSubTxtRanges(int b, int e, Box[] oIncl, Box[] oExcl, int iMode, int iItems)
    {
      return Model.InRegion(b, e, Arr(oIncl), Arr(oExcl)).Select(r => new IntRange(r[0], r[1])).ToArray();
    }
    public Box GetBox(int b, int e) { return new Box(Model.Box(b, e)); }
    public int CharHeight()
    {
      var h = Model.Chars.Where(c => c.Src != null && c.Src.Box[3] > c.Src.Box[1]).Select(c => c.Src.Box[3] - c.Src.Box[1]).OrderBy(x => x).ToList();
      return h.Count == 0 ? 0 : h[h.Count / 2];
    }
    /// <summary>Width of the blank between two positions (the horizontal gap between their characters).</summary>
    public int GetSpaceWidth(int b, int e)
    {
      Box l = GetBox(Math.Max(0, b - 1), b), r = GetBox(e, e + 1);
      return Math.Max(0, r.X0 - l.X1);
    }
    /// <summary>The first word whose box is nearest to (x, y) on page iPage: its begin.</summary>
    public int FindNearestSeg(int iPage, int x, int y)
    {
      int best = -1; long d = long.MaxValue;
      foreach (int[] s in Model.SegR)
      {
        if (CharToPage(s[0]) != iPage) continue;
        Box bx = GetBox(s[0], s[1]);
        long dx = x < bx.X0 ? bx.X0 - x : x > bx.X1 ? x - bx.X1 : 0, dy = y < bx.Y0 ? bx.Y0 - y : y > bx.Y1 ? y - bx.Y1 : 0;
        if (dx * dx + dy * dy < d) { d = dx * dx + dy * dy; best = s[0]; }
      }
      return best;
    }

    // characters
    private Chr Src(int i) { return Model.Chars[i].Src; }
    public Box ChrBox(int i) { Chr c = Src(i); return c == null ? new Box() : new Box(c.Box); }
    public bool ChrRejected(int i) { Chr c = Src(i); return c != null && c.Rej; }
    public int FuzChrSize(int i) { Chr c = Src(i); return c == null ? 1 : Math.Max(1, c.Alts.Count); }
    public string FuzChrAlt(int i, int a) { Chr c = Src(i); return c == null || c.Alts.Count == 0 ? Model.Chars[i].C.ToString() : c.Alts[a].Key; }
    public int FuzChrAltErr(int i, int a) { Chr c = Src(i); return c == null || c.Alts.Count == 0 ? 0 : c.Alts[a].Value; }
    public int ChrSize(int i) { Chr c = Src(i); return c == null ? 1 : c.Alts.Count(a => a.Key.Length <= 1 || char.IsSurrogatePair(a.Key, 0)); }
    public int ChrNth(int i, int j) { Chr c = Src(i); return c == null ? Model.Chars[i].C : char.ConvertToUtf32(c.Alts.Where(a => a.Key.Length <= 1 || char.IsSurrogatePair(a.Key, 0)).ElementAt(j).Key, 0); }
    public int BigAlts(int i) { Chr c = Src(i); return c == null ? 0 : c.Alts.Count - ChrSize(i); }
    public string BigAlt(int i, int j) { return Src(i).Alts.Where(a => !(a.Key.Length <= 1 || char.IsSurrogatePair(a.Key, 0))).ElementAt(j).Key; }
    public int CountCharSet(int b, int e, string sSet) { return CountCharSetExcl(b, e, sSet, null); }
    public int CountCharSetExcl(int b, int e, string sSet, string sExcl)
    {
      string t = Model.Text; int n = 0;
      for (int i = Math.Max(0, b); i < Math.Min(e, t.Length); i++)
        if (InSet(sSet, t[i]) && !InSet(sExcl, t[i])) n++;
      return n;
    }
    /// <summary>From i, the position after the characters of the set (not beyond e).</summary>
    public int SkipCharSetRight(int i, int b, int e, string sSet)
    {
      string t = Model.Text;
      while (i < e && i < t.Length && InSet(sSet, t[i])) i++;
      return i;
    }

    // text output
    /// <summary>The text of the pages [b, e) with rejected characters shown as iReject.</summary>
    public string Fmt(int iPageBeg, int iPageEnd, int iReject)
    {
      if (iPageEnd < 0 || iPageEnd > PageCount()) iPageEnd = PageCount();
      string s = ToString(PageBeg(iPageBeg), iPageBeg < iPageEnd ? PageEnd(iPageEnd - 1) : PageBeg(iPageBeg), 0);
      return iReject > 0 ? s.Replace("\uE000", char.ConvertFromUtf32(iReject)) : s;
    }
    /// <summary>The whole text; mode -1 lists the characters one per line with their alternatives.</summary>
    public string Prt(int iMode, int iReject)
    {
      if (iMode >= 0) return Fmt(0, -1, iReject);
      var sb = new StringBuilder();
      for (int i = 0; i < Size(); i++)
      {
        sb.Append(i).Append(": '").Append(Model.Chars[i].C).Append('\'');
        Chr c = Src(i);
        if (c != null) foreach (var a in c.Alts) sb.Append(' ').Append(a.Key).Append('(').Append(a.Value).Append(')');
        sb.Append('\n');
      }
      return sb.ToString();
    }
    public void BatchPrt(int iMode, int iReject) { Msg.Prt(Prt(iMode, iReject)); }

    // searches
    private static RxPar ParFrom(XElement n, int iLen)
    {
      var p = new RxPar();
      if (n == null) return p;
      Func<string, string> V = s => (string)n.Descendants(s).FirstOrDefault();
      p.WithinLine = V("WithinLine") == "True";
      p.NoCase = V("NoCase") == "True" || V("ExpandNoCase") == "True";
      p.MaxGlb = int.Parse(V("MaxDist") ?? "0", CultureInfo.InvariantCulture);
      p.Percent = int.Parse(V("MaxPercent") ?? "0", CultureInfo.InvariantCulture);
      p.TxtBeg = int.Parse(V("TxtBeg") ?? "0", CultureInfo.InvariantCulture);
      p.TxtEnd = int.Parse(V("TxtEnd") ?? "-1", CultureInfo.InvariantCulture);
      p.SkipSpace = V("SkipSepTxt") != null;
      string sb = V("StartBound"), se = V("StopBound");
      p.WordStart = sb != null && sb != "None"; p.WordEnd = se != null && se != "None";
      p.All = V("All") == "True";
      return p;
    }
    /// <summary>Where the text sInput occurs (fuzzily, as configured in oCfg: MatchPar MaxDist/MaxPercent, bounds, region) in this text.</summary>
    public MatchInfo[] SearchText(string sInput, Data oCfg)
    {
      RxPar p = ParFrom(oCfg.Node, sInput.Length);
      var rx = new FuzzyRegex(global::System.Text.RegularExpressions.Regex.Escape(sInput).Replace("\\ ", " "), p.NoCase);
      Geom g = Geom.From(oCfg.Node.Element("MatchPar") ?? oCfg.Node);
      return rx.Matches(Model.Text, p).Where(x => g == null || g.Keeps(Model, x.Beg, x.End)).Select(MatchInfo.From).ToArray();
    }
    private static readonly string[] DefMonths = {
      "jan|januar|january|janvier", "feb|februar|february|février|fevrier", "mär|märz|mar|march|mars", "apr|april|avril", "mai|may",
      "jun|juni|june|juin", "jul|juli|july|juillet", "aug|august|août|aout", "sep|sept|september|septembre", "okt|oct|oktober|october|octobre",
      "nov|november|novembre", "dez|dec|dezember|december|décembre|decembre" };
    private static string Val(XElement n, string s) { return (string)n.Descendants(s).FirstOrDefault(); }
    /// <summary>Whether [b, e) lies in the text range (TxtBeg, TxtEnd) and the region of the search's RexpItPar node n.</summary>
    private bool InSearchRange(XElement n, int b, int e)
    {
      RxPar p = ParFrom(n, 0); Geom g = Geom.From(n);
      return n == null || (b >= p.TxtBeg && (p.TxtEnd < 0 || e <= p.TxtEnd) && (g == null || g.Keeps(Model, b, e)));
    }
    /// <summary>
    /// Dates in the text (day.month.year, year-month-day, day month-name year; month names from the configuration or the
    /// default ones; numeric ones in the orders DateOrdering allows, day or year first when none is given), shifted by
    /// YearShift years, between MinDate and MaxDate when given, in the text range and region of RexpItPar, as yyyy-MM-dd
    /// with their places.
    /// </summary>
    public string[] SearchDates(Data oCfg, MatchInfoArr oRes)
    {
      XElement n = oCfg.Node; while (n.Parent != null) n = n.Parent;
      var months = new List<string>[12];
      for (int i = 0; i < 12; i++)
      {
        months[i] = n.Descendants(string.Format("Month_{0:00}", i + 1)).Select(e => e.Value.ToLowerInvariant()).ToList();
        if (Val(n, "UseDefaultMonths") != "False") months[i].AddRange(DefMonths[i].Split('|'));
      }
      string names = string.Join("|", months.SelectMany(m => m).Where(m => m.Length > 0).Distinct().OrderByDescending(m => m.Length).Select(m => global::System.Text.RegularExpressions.Regex.Escape(m)));
      string sMin = Val(n, "MinDate"), sMax = Val(n, "MaxDate");
      List<string> ord = n.Descendants("DateOrdering").Select(e => e.Value).ToList();
      int iShift = int.Parse(Val(n, "YearShift") ?? "0", CultureInfo.InvariantCulture);
      var l = new List<string>();
      var re = new global::System.Text.RegularExpressions.Regex(@"\b(?:(\d{1,2})[./-](\d{1,2})[./-](\d{4}|\d{2})|(\d{4})-(\d{1,2})-(\d{1,2})" + (names.Length > 0 ? @"|(\d{1,2})\.?\s*(" + names + @")\.?\s*(\d{4}|\d{2})" : "") + @")\b",
        global::System.Text.RegularExpressions.RegexOptions.IgnoreCase);
      foreach (global::System.Text.RegularExpressions.Match m in re.Matches(Model.Text))
      {
        int y, mo, d;
        if (!InSearchRange(n.Descendants("RexpItPar").FirstOrDefault(), m.Index, m.Index + m.Length)) continue;
        if (!m.Groups[7].Success)
        {
          // month first (YMD, MDY) or day first (YDM, DMY), preferring the order named first where both are allowed
          bool yFirst = m.Groups[4].Success;
          int a = int.Parse(m.Groups[yFirst ? 5 : 1].Value), c = int.Parse(m.Groups[yFirst ? 6 : 2].Value);
          bool mf = ord.Count == 0 ? yFirst : ord.Contains(yFirst ? "YMD" : "MDY"), df = ord.Count == 0 ? !yFirst : ord.Contains(yFirst ? "YDM" : "DMY");
          if (!mf && !df) continue;
          bool useM = mf && (!df || (yFirst ? a <= 12 : c > 12 && a <= 12));
          y = int.Parse(m.Groups[yFirst ? 4 : 3].Value); mo = useM ? a : c; d = useM ? c : a;
        }
        else { d = int.Parse(m.Groups[7].Value); string mn = m.Groups[8].Value.ToLowerInvariant(); mo = Array.FindIndex(months, x => x.Contains(mn)) + 1; y = int.Parse(m.Groups[9].Value); }
        if (y < 100) y += y < 50 ? 2000 : 1900;
        y += iShift;
        if (mo < 1 || mo > 12 || y > 9999 || d < 1 || d > DateTime.DaysInMonth(y, mo)) continue;
        string sDate = string.Format(CultureInfo.InvariantCulture, "{0:0000}-{1:00}-{2:00}", y, mo, d);
        if ((sMin != null && string.CompareOrdinal(sDate, sMin) < 0) || (sMax != null && string.CompareOrdinal(sDate, sMax) > 0)) continue;
        l.Add(sDate);
        oRes.Add(new MatchInfo { Beg = m.Index, End = m.Index + m.Length, Qual = 100 });
      }
      return l.ToArray();
    }
    /// <summary>
    /// Numbers in the text (with optional thousands separators and a decimal part after DecimalSep), within MinVal..MaxVal
    /// and MinDecimal..MaxDecimal decimals, in the text range and region of RexpItPar, in invariant form with their places.
    /// </summary>
    public string[] SearchNumbers(Data oCfg, MatchInfoArr oRes)
    {
      XElement n = oCfg.Node; while (n.Parent != null) n = n.Parent;
      string dec = Val(n, "DecimalSep");
      char cDec = string.IsNullOrEmpty(dec) ? ',' : dec[0], cTh = cDec == ',' ? '.' : ',';
      double rMin = double.Parse(Val(n, "MinVal") ?? "-1e300", CultureInfo.InvariantCulture), rMax = double.Parse(Val(n, "MaxVal") ?? "1e300", CultureInfo.InvariantCulture);
      int iMinDec = int.Parse(Val(n, "MinDecimal") ?? "0", CultureInfo.InvariantCulture), iMaxDec = int.Parse(Val(n, "MaxDecimal") ?? "-1", CultureInfo.InvariantCulture);
      var l = new List<string>();
      string th = global::System.Text.RegularExpressions.Regex.Escape(cTh.ToString()), de = global::System.Text.RegularExpressions.Regex.Escape(cDec.ToString());
      var re = new global::System.Text.RegularExpressions.Regex(@"(?<![\d" + th + de + @"])-?(?:\d{1,3}(?:" + th + @"\d{3})+|\d+)(?:" + de + @"(\d+))?(?![\d])");
      foreach (global::System.Text.RegularExpressions.Match m in re.Matches(Model.Text))
      {
        int iDec = m.Groups[1].Success ? m.Groups[1].Length : 0;
        if (!InSearchRange(n.Descendants("RexpItPar").FirstOrDefault(), m.Index, m.Index + m.Length)) continue;
        if (iDec < iMinDec || (iMaxDec >= 0 && iDec > iMaxDec)) continue;
        string v = m.Value.Replace(cTh.ToString(), "").Replace(cDec, '.');
        double r = double.Parse(v, CultureInfo.InvariantCulture);
        if (r < rMin || r > rMax) continue;
        l.Add(v);
        oRes.Add(new MatchInfo { Beg = m.Index, End = m.Index + m.Length, Qual = 100 });
      }
      return l.ToArray();
    }
    /// <summary>
    /// The barcodes of the pages whose type fits TypeRexp and value ValRexp (whole, the type ignoring case), each with the
    /// master-data row its value is a key of (only of column Col of table Tab, and only a row holding FilterVal in FilterCol,
    /// when oCfg names them: then a barcode without such a row is left out), on the pages and in the region oCfg gives.
    /// </summary>
    public static BarcodeMatch[] SearchBarcodes(Pages pPages, Data oCfg, DbBase oDb)
    {
      Func<string, string> V = s => { string v = oCfg.Node == null ? null : (string)oCfg.Node.Element(s); return v == "" ? null : v; };   // an empty setting is none
      string sType = V("TypeRexp"), sVal = V("ValRexp");
      var l = new List<BarcodeMatch>();
      // the region is checked as for a text: on a one-character text standing where the barcode stands
      Geom g = Geom.From(oCfg.Node);
      var gm = new FtxtModel { PageSize = pPages.Model.Pages.Select(x => new[] { x.W, x.H }).ToList() };
      for (int p = 0; p < pPages.Model.Pages.Count; p++)
        foreach (BarReco b in pPages.Model.Pages[p].BarRecos)
          foreach (BarItem i in b.Items)
          {
            gm.Chars.Clear(); gm.Chars.Add(new FChr { Page = p, Seg = 0, Src = new Chr { Box = i.Box } });
            if (g != null && !g.Keeps(gm, 0, 1)) continue;
            if (sType != null && !global::System.Text.RegularExpressions.Regex.IsMatch(i.Type, "^(?:" + sType + ")$", global::System.Text.RegularExpressions.RegexOptions.IgnoreCase)) continue;
            if (sVal != null && !global::System.Text.RegularExpressions.Regex.IsMatch(i.Value, "^(?:" + sVal + ")$")) continue;
            var m = new BarcodeMatch { RecoName = b.Name, Page = p, FullType = i.Type, Value = i.Value, Text = i.Value, Box = new Box(i.Box) };
            if (oDb != null) oDb.FindValue(i.Value, m, V);
            if (oDb != null && V("Tab") != null && m.Row < 0) continue;
            l.Add(m);
          }
      return l.ToArray();
    }
    /// <summary>
    /// Whether box b lies in one of the directions iDirs of box a (SearchDirection flags: 1 N, 2 NE, 4 E, 8 SE, 16 S, 32 SW,
    /// 64 W, 128 NW; E and W on a's line) within the distances iN, iE, iS, iW: across in character heights iH, up and down
    /// in half character heights (VerticalLines n gives 1 + 2n); true where the text has no boxes.
    /// </summary>
    private static bool InReach(Box a, Box b, int iDirs, int iN, int iE, int iS, int iW, int iH)
    {
      if (a.IsEmpty || b.IsEmpty) return true;
      int h = b.X0 >= a.X1 ? 1 : b.X1 <= a.X0 ? -1 : 0, v = b.Y0 >= a.Y1 ? 1 : b.Y1 <= a.Y0 ? -1 : 0;
      int dir = v < 0 ? (h > 0 ? 2 : h < 0 ? 128 : 1) : v > 0 ? (h > 0 ? 8 : h < 0 ? 32 : 16) : (h > 0 ? 4 : h < 0 ? 64 : 0);
      long dx = Math.Max(0, Math.Max(b.X0 - a.X1, a.X0 - b.X1)), dy = Math.Max(0, Math.Max(b.Y0 - a.Y1, a.Y0 - b.Y1));
      return (iDirs & dir) != 0 && dx <= (long)(h > 0 ? iE : iW) * iH && 2 * dy <= (long)(v > 0 ? iS : iN) * iH;
    }
    /// <summary>
    /// The range to search on page iPage: the lines that hold a word in reach of the given boxes (directions iDirs, distances
    /// N iMaxD, E iMinD, S iMaxDd, W iMinDd, see InReach); all of the page when there are no boxes.
    /// </summary>
    public int SelectSearchRange(ref int iEnd, int iPage, Box[] oBoxes, int iDirs, int iMaxD, int iMinD, int iMaxDd, int iMinDd, int iAlign, int iSkip, int iOpt)
    {
      iEnd = PageEnd(iPage);
      int b = PageBeg(iPage), h = CharHeight(), first = -1;
      if (oBoxes == null || oBoxes.Length == 0) return b;
      for (int l = PageLineBeg(iPage); l < PageLineBeg(iPage) + PageLineCnt(iPage); l++)
        if (SplitIntoSegments(LineCharBeg(l), LineCharEnd(l)).Any(s => oBoxes.Any(a => InReach(a, GetBox(s.Beg, s.End), iDirs, iMaxD, iMinD, iMaxDd, iMinDd, h))))
        { if (first < 0) first = LineCharBeg(l); b = LineCharEnd(l); }
      if (first < 0) return iEnd;
      iEnd = b;
      return first;
    }
    /// <summary>For each box of oFrom, the nearest box of oTo in reach of it (see InReach): Beg = index in oFrom, End = index in oTo.</summary>
    public MatchInfo[] SelectNextSearchStep(int iPage, Box[] oFrom, Box[] oTo, int iDirs, int iMaxD, int iMinD, int iMaxDd, int iMinDd, int iAlign, int iSkip, int iSel)
    {
      var l = new List<MatchInfo>();
      int h = CharHeight();
      for (int i = 0; i < oFrom.Length; i++)
      {
        int best = -1; long d = long.MaxValue;
        for (int j = 0; j < oTo.Length; j++)
        {
          long dx = Math.Max(0, Math.Max(oTo[j].X0 - oFrom[i].X1, oFrom[i].X0 - oTo[j].X1)), dy = Math.Max(0, Math.Max(oTo[j].Y0 - oFrom[i].Y1, oFrom[i].Y0 - oTo[j].Y1));
          if (!InReach(oFrom[i], oTo[j], iDirs, iMaxD, iMinD, iMaxDd, iMinDd, h)) continue;
          if (dx * dx + dy * dy < d) { d = dx * dx + dy * dy; best = j; }
        }
        if (best >= 0) l.Add(new MatchInfo { Beg = i, End = best, Dist = (int)Math.Sqrt(d) });
      }
      return l.ToArray();
    }
    /// <summary>Substitutions on the text: each Subst node replaces its regular expression (Rexp) by Repl, into oDst.</summary>
    public void RegSub(Ftxt oDst, Data oCfg)
    {
      string s = Model.Text;
      foreach (XElement e in oCfg.Node.DescendantsAndSelf().Where(x => x.Element("Rexp") != null))
        s = global::System.Text.RegularExpressions.Regex.Replace(s, (string)e.Element("Rexp"), (string)e.Element("Repl") ?? "");
      if (s == Model.Text) { if (oDst != this) oDst.CopyFrom(this); return; }
      oDst.Init(s, Model.Data as Data, Model.Id);
    }
  }

  public partial class FtxtSet
  {
    internal Dictionary<string, Ftxt> Items { get { return Target<Dictionary<string, Ftxt>>(); } }
    public void Add(string sRef, Ftxt o) { Items[sRef] = o; }
  }

  // ---------------------------------------------------------------- regular expressions

  public partial class Rexp0
  {
    internal FuzzyRegex Rx { get { return Target<Holder<FuzzyRegex>>().Value; } }
    internal RexpCompileOpts Opts;
    public void Compile(string sRexp, RexpCompileOpts iOpts, string sCompCfg)
    {
      Opts = iOpts;
      Target<Holder<FuzzyRegex>>().Value = new FuzzyRegex(sRexp, (iOpts & RexpCompileOpts.NoCase) != 0);
    }
    public int GroupCount() { return Rx.GroupCount; }
    public string GroupName(int i) { return Rx.GroupNames[i]; }
    public static string CheckSyntax(string s) { return FuzzyRegex.Check(s); }
    /// <summary>A regular expression that matches the text s literally.</summary>
    public static string StrToRexp(string s) { return global::System.Text.RegularExpressions.Regex.Escape(s ?? "").Replace("\\ ", " "); }
  }

  public partial class Rexp0_It
  {
    /// <summary>Finds the matches of the compiled expression in the text, as the parameters (RexpItPar) say.</summary>
    public void Init(Rexp0 oRexp, Ftxt oFtxt, Data oData)
    {
      XElement par = oData.Node.DescendantsAndSelf("RexpItPar").FirstOrDefault();
      RxPar p = ParFrom(par);
      RexpCompileOpts o = oRexp.Opts;
      p.NoCase = (o & RexpCompileOpts.NoCase) != 0;
      p.SkipSpace |= (o & RexpCompileOpts.IgnoreSpace) != 0;
      p.WordStart = (o & (RexpCompileOpts.WithWord | RexpCompileOpts.WithLin | RexpCompileOpts.AtSep)) != 0;
      p.WordEnd = (o & (RexpCompileOpts.WithWordEnd | RexpCompileOpts.WithLinEnd | RexpCompileOpts.AtSepEnd)) != 0;
      p.InputStart = (o & RexpCompileOpts.WithTran) != 0;
      p.InputEnd = (o & RexpCompileOpts.WithTranEnd) != 0;
      p.Repl.AddRange(oData.Node.DescendantsAndSelf("TxtPar").Elements("Replacement").Select(e => e.Value));
      MatchList m = Target<MatchList>();
      m.Items.Clear(); m.Pos = 0;
      Geom g = Geom.From(par);
      m.Infos = oRexp.Rx.Matches(oFtxt.Model.Text, p).Where(x => g == null || g.Keeps(oFtxt.Model, x.Beg, x.End)).Select(MatchInfo.From).Cast<object>().ToList();
      foreach (object x in m.Infos) m.Items.Add(new int[0]);
    }
    private static RxPar ParFrom(XElement n)
    {
      var p = new RxPar();
      if (n == null) return p;
      Func<string, string> V = s => (string)n.Element(s);
      p.WithinLine = V("WithinLine") == "True";
      p.All = V("All") == "True";
      p.MaxGlb = int.Parse(V("MaxDist") ?? "0", CultureInfo.InvariantCulture);
      p.Percent = int.Parse(V("MaxPercent") ?? "0", CultureInfo.InvariantCulture);
      p.TxtBeg = int.Parse(V("TxtBeg") ?? "0", CultureInfo.InvariantCulture);
      p.TxtEnd = int.Parse(V("TxtEnd") ?? "-1", CultureInfo.InvariantCulture);
      p.SkipSpace = V("SkipSepTxt") != null;
      string skip = V("SkipTxt");
      if (!string.IsNullOrEmpty(skip)) p.SkipChars = new string(Enumerable.Range(32, 0x250).Select(i => (char)i).Where(c => Ftxt.InSet(skip, c)).ToArray());
      return p;
    }
    public void AddFiltered(MatchInfoArr oArr) { MatchList m = Target<MatchList>(); oArr.Add((MatchInfo)m.Infos[m.Pos]); }
    /// <summary>Positions stay those of the source text (the iterator works on it directly).</summary>
    public void MapToSource(MatchInfoArr oArr) { }
  }

  public partial class MatchInfoArr
  {
    private List<MatchInfo> List { get { return Target<List<MatchInfo>>(); } }
    public MatchInfo Get(int i) { return List[i]; }
    public MatchInfo[] Get() { return List.ToArray(); }
    public void Add(MatchInfo o) { List.Add(o); }
  }

  /// <summary>A box for a managed value kept behind a handle.</summary>
  public sealed class Holder<T> { public T Value; }

  // ---------------------------------------------------------------- master data

  public partial class DbBase
  {
    private Holder<cat.Dump> H { get { if (IsInvalid) SetHandle(new Holder<cat.Dump>()); unsafe { return (Holder<cat.Dump>)Heap.Get(handle.ToPointer()); } } }
    internal cat.Dump Db { get { cat.Dump d = H.Value; if (d == null) throw new InvalidOperationException("no database loaded"); return d; } }
    private cat.Table T(int i) { return Db.Tab(i); }

    public void Load(string sPath) { H.Value = cat.Dump.Load(sPath); if (_iMaxMem > 0) H.Value.CacheSize = _iMaxMem; }
    public void Clear() { H.Value = null; }
    public string GetBaseDir() { return Db.Dir; }
    /// <summary>The loaded database as a pointer another reader can attach to (see SetInternalPtr).</summary>
    public IntPtr GetInternalPtr() { return global::System.Runtime.InteropServices.GCHandle.ToIntPtr(global::System.Runtime.InteropServices.GCHandle.Alloc(Db)); }
    public void SetInternalPtr(IntPtr p) { H.Value = (cat.Dump)global::System.Runtime.InteropServices.GCHandle.FromIntPtr(p).Target; }
    public string[] Tables() { return Db.Tables.Select(t => t.Name).ToArray(); }
    public string[] Columns(int iTab) { return T(iTab).Columns; }
    public long RowCount(int iTab) { return T(iTab).Rows.Count; }
    public long KeyCount(int iTab, int iCol) { return T(iTab).Keys[iCol].Length; }
    /// <summary>The key (index of the distinct value) of row iRow in column iCol.</summary>
    public long Key(int iTab, int iCol, long iRow) { return T(iTab).RowKeys[iCol][iRow]; }
    public string KeyValue(int iTab, int iCol, int iKey) { return T(iTab).Keys[iCol][iKey]; }
    /// <summary>The rows whose column iCol holds key iKey, as runs of consecutive rows.</summary>
    public void KeyRowBits(RunLenIt oRes, int iTab, int iCol, int iKey)
    {
      int[] rk = T(iTab).RowKeys[iCol];
      var runs = new List<int[]>();
      for (int r = 0; r < rk.Length; r++)
        if (rk[r] == iKey) { if (runs.Count > 0 && runs[runs.Count - 1][1] == r) runs[runs.Count - 1][1] = r + 1; else runs.Add(new[] { r, r + 1 }); }
      oRes.Set(runs);
    }
    public long DataVersion() { return Db.Version; }
    public long SoftwareVersion() { return OutputHub.Version.Major; }
    public string CompileTime() { return Db.CompileTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture); }
    public long TabDataVersion(int iTab) { T(iTab); return Db.Version; }
    public long TabSoftwareVersion(int iTab) { T(iTab); return SoftwareVersion(); }
    public string TabCompileTime(int iTab) { return T(iTab).FileTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture); }
    public string TabSrcTime(int iTab) { return TabCompileTime(iTab); }
    /// <summary>The dump is read whole on load: caching has nothing left to do.</summary>
    public void CacheAllTables() { Db.GetType(); }
    public void CacheTable(int iTab) { T(iTab); }
    public void ClearAllTableCaches() { }

    /// <summary>Compiles the source tables (SrcPath: one CSV per table, first line the columns) into the dump at DbPath.</summary>
    public static void Compile(Data oData, bool bThrow, int iDbgDepth)
    {
      XElement n = oData.Node;
      while (n.Parent != null) n = n.Parent;
      string sDb = (string)n.Element("DbPath"), sSrc = (string)n.Element("SrcPath");
      bool bUpdate = (string)n.Element("Update") == "True";
      if (sDb == null || sSrc == null) throw new ArgumentException("DbPath and SrcPath are needed to compile a database");
      string[] files = Directory.GetFiles(sSrc, "*.csv");
      Directory.CreateDirectory(sDb);
      foreach (string f in files) cat.Source.FromFile(f).Compile(sDb, bUpdate);
      cat.Dump.WriteVersion(sDb, cat.Dump.ReadVersion(sDb) + 1);
      n.Add(new XElement("CompileResult", new XElement("Tables", files.Length)));
    }
    public static void Mirror(string sSrc, string sDst, int iMinVerCnt, double rMinTimeDiff) { cat.Dump.Mirror(sSrc, sDst, iMinVerCnt, rMinTimeDiff); }

    /// <summary>
    /// The first table row one of whose columns holds the value s (for barcodes); only table Tab, column Col and rows holding
    /// FilterVal in FilterCol where V (the search's settings) names them, MatchNoCase/FilterNoCase ignoring case.
    /// </summary>
    internal void FindValue(string s, BarcodeMatch m, Func<string, string> V)
    {
      if (H.Value == null) return;
      Func<string, string, bool> Is = (a, b) => b == null || string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
      StringComparison mc = V("MatchNoCase") == "True" ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal, fc = V("FilterNoCase") == "True" ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
      foreach (cat.Table t in Db.Tables.Where(x => Is(x.Name, V("Tab"))))
      {
        int f = V("FilterCol") == null ? -1 : Array.FindIndex(t.Columns, x => Is(x, V("FilterCol")));
        for (int c = 0; c < t.Columns.Length; c++)
          for (int r = 0; Is(t.Columns[c], V("Col")) && r < t.Rows.Count; r++)
            if (string.Equals(t.Rows[r][c], s, mc) && (V("FilterCol") == null || (f >= 0 && string.Equals(t.Rows[r][f], V("FilterVal") ?? "", fc)))) { m.Key = c; m.Row = r; m.Entry = s; return; }
      }
    }
  }

  public partial class RunLenIt
  {
    private MatchList L { get { return Target<MatchList>(); } }
    internal void Set(List<int[]> runs) { L.Items = runs; L.Pos = 0; }
    public bool Valid() { return L.Pos < L.Items.Count; }
    public void Next() { L.Pos++; }
    public int Beg() { return L.Items[L.Pos][0]; }
    public int End() { return L.Items[L.Pos][1]; }
  }

  /// <summary>How one column's keys are searched in a text (read from the configuration DataSet writes).</summary>
  internal sealed class KeyQuery
  {
    public int Tab, Col;
    public string ColName;
    public RxPar Par;
    public bool NoCase;
    public int Mode; // 0 strings in the text, 1 the text as a regular expression over keys, 2 the text as a wildcard pattern
    /// <summary>StopBound "Outside" (a completion): the key runs on past the end of the text, which it begins with.</summary>
    public bool Complete;
    public List<XElement> Filters = new List<XElement>();
    public Geom Region;

    public static KeyQuery From(XElement n, DbBase db)
    {
      var q = new KeyQuery();
      string tab = (string)n.Element("Tab"), col = (string)n.Element("Col");
      q.Tab = Array.FindIndex(db.Tables(), t => string.Equals(t, tab, StringComparison.OrdinalIgnoreCase));
      if (q.Tab < 0) throw new ArgumentException("no table " + tab);
      q.Col = Array.FindIndex(db.Columns(q.Tab), c => string.Equals(c, col, StringComparison.OrdinalIgnoreCase));
      if (q.Col < 0) throw new ArgumentException("no column " + col + " in table " + tab);
      q.ColName = col;
      XElement tp = n.Element("TxtPar"), mp = n.Element("MatchPar");
      q.NoCase = tp != null && (string)tp.Element("ExpandNoCase") == "True";
      string mode = tp == null ? null : (string)tp.Element("StringMode");
      q.Mode = mode == "Regex" ? 1 : mode == "Globbing" ? 2 : 0;
      q.Par = new RxPar { NoCase = q.NoCase };
      if (mp != null)
      {
        Func<string, string> V = s => (string)mp.Element(s);
        q.Par.MaxGlb = int.Parse(V("MaxDist") ?? "0", CultureInfo.InvariantCulture);
        q.Par.Percent = int.Parse(V("MaxPercent") ?? "0", CultureInfo.InvariantCulture);
        q.Par.WithinLine = V("WithinLine") == "True";
        q.Par.SkipSpace = V("SkipSepTxt") != null;
        q.Par.TxtBeg = int.Parse(V("TxtBeg") ?? "0", CultureInfo.InvariantCulture);
        q.Par.TxtEnd = int.Parse(V("TxtEnd") ?? "-1", CultureInfo.InvariantCulture);
        string sb = V("StartBound"), se = V("StopBound");
        q.Par.InputStart = sb == "AtStringBound"; q.Par.WordStart = sb != null && !q.Par.InputStart;
        q.Par.InputEnd = se == "AtStringBound"; q.Par.WordEnd = se != null && !q.Par.InputEnd;
        q.Complete = se == "Outside";
      }
      q.Filters.AddRange(n.Elements("KeyFilter"));
      q.Region = Geom.From(mp);
      return q;
    }

    /// <summary>Where key k occurs in the text (empty when it doesn't), inside the region when the text has one (oModel).</summary>
    public List<MatchInfo> Find(string sKey, string sText, FtxtModel oModel)
    {
      List<MatchInfo> l = Find(sKey, sText);
      if (Region != null && oModel != null) l.RemoveAll(x => !Region.Keeps(oModel, x.Beg, x.End));
      return l;
    }
    private List<MatchInfo> Find(string sKey, string sText)
    {
      if (string.IsNullOrEmpty(sKey)) return new List<MatchInfo>();
      if (Mode != 0)
      {
        string re = Mode == 2 ? global::System.Text.RegularExpressions.Regex.Escape(sText).Replace("\\*", ".*").Replace("\\?", ".") : sText;
        bool ok = global::System.Text.RegularExpressions.Regex.IsMatch(sKey, "^(?:" + re + ")$", NoCase ? global::System.Text.RegularExpressions.RegexOptions.IgnoreCase : 0);
        return ok ? new List<MatchInfo> { new MatchInfo { Beg = 0, End = sText.Length, Qual = 100 } } : new List<MatchInfo>();
      }
      if (Complete)
        return FuzzyRegex.FindLiteral(sText, sKey, new RxPar { NoCase = NoCase, MaxGlb = Par.MaxGlb, Percent = Par.Percent, InputStart = true }).Take(1)
          .Select(x => new MatchInfo { Beg = 0, End = sText.Length, Dist = x.Err * 100, Correction = sKey, Qual = 100 - Math.Min(100, x.Err * 100 / Math.Max(1, sText.Length)) }).ToList();
      if (!MayOccur(sKey, sText)) return new List<MatchInfo>();
      if (!Par.SkipSpace && Par.SkipChars.Length == 0) return FuzzyRegex.FindLiteral(sKey, sText, Par).Select(MatchInfo.From).ToList();
      var rx = new FuzzyRegex(Rexp0.StrToRexp(sKey), NoCase);
      return rx.Matches(sText, Par).Select(MatchInfo.From).ToList();
    }

    /// <summary>
    /// A key with up to k errors in the text holds one of its k+1 pieces unchanged: false when none occurs (not checked
    /// where blanks or other characters of the text may be skipped).
    /// </summary>
    private bool MayOccur(string sKey, string sText)
    {
      int k = Par.Limit(2 * sKey.Length);
      if (Par.SkipSpace || Par.SkipChars.Length > 0 || k + 1 > sKey.Length) return true;
      string t = NoCase ? sText.ToLowerInvariant() : sText, key = NoCase ? sKey.ToLowerInvariant() : sKey;
      int n = k + 1, len = key.Length / n;
      for (int i = 0; i < n; i++)
        if (t.IndexOf(key.Substring(i * len, i == n - 1 ? key.Length - i * len : len), StringComparison.Ordinal) >= 0) return true;
      return false;
    }
  }

  public partial class KeyMatchIt
  {
    private sealed class State { public DbBase Db; public KeyQuery Q; public string Text; public FtxtModel Model; public List<KeyValuePair<int, List<MatchInfo>>> Hits; public int Pos = -1; }
    private State S { get { return Target<State>(); } }

    /// <summary>Finds the keys of the configured column that occur in the free text.</summary>
    public void SetCfg(Data oCfg, DbBase oDb, Ftxt oFtxt)
    {
      XElement n = oCfg.Node; while (n.Parent != null) n = n.Parent;
      State s = S;
      s.Db = oDb; s.Q = KeyQuery.From(n, oDb); s.Text = oFtxt.ToString(); s.Model = oFtxt.Model; s.Pos = -1;
      s.Hits = new List<KeyValuePair<int, List<MatchInfo>>>();
      int cnt = (int)oDb.KeyCount(s.Q.Tab, s.Q.Col);
      for (int k = 0; k < cnt; k++)
      {
        List<MatchInfo> m = s.Q.Find(oDb.KeyValue(s.Q.Tab, s.Q.Col, k), s.Text, s.Model);
        if (m.Count > 0) s.Hits.Add(new KeyValuePair<int, List<MatchInfo>>(k, m));
      }
      s.Hits.Sort((a, b) => a.Value.Min(x => x.Dist).CompareTo(b.Value.Min(x => x.Dist)));
    }
    public bool Next() { return ++S.Pos < S.Hits.Count; }
    public long LastKey() { State s = S; return s.Pos >= 0 && s.Pos < s.Hits.Count ? s.Hits[s.Pos].Key : -1; }
    public bool CheckMatch(long iKey)
    {
      State s = S;
      int i = s.Hits.FindIndex(h => h.Key == iKey);
      if (i >= 0) s.Pos = i;
      return i >= 0;
    }
    public string ColumnName() { return S.Q.ColName; }
    public void WriteMatchInfo(MatchInfoArr oArr) { foreach (MatchInfo m in S.Hits[S.Pos].Value) oArr.Add(m); }
  }

  public partial class TabMatch
  {
    private sealed class Col { public string Name, Ftxt; public KeyQuery Q; public bool Excluding; }
    private sealed class Row { public int Id, Dist, Qual; public List<MatchInfo[]> Sel = new List<MatchInfo[]>(); }
    private sealed class State
    {
      public DbBase Db; public int Tab; public List<Col> Cols = new List<Col>(); public Dictionary<string, string> Texts = new Dictionary<string, string>();
      public Dictionary<string, FtxtModel> Models = new Dictionary<string, FtxtModel>();
      public int Max; public string Sort; public int MaxComb;
      public List<Row> Rows = new List<Row>(); public int Pos; public Row Cur; public int SelPos;
    }
    private State S { get { return Target<State>(); } }

    /// <summary>Takes the lookup configuration: the table, its match columns (each with its text) and the sorting.</summary>
    public void SetCfg(Data oCfg, DbBase oDb, FtxtSet oSet)
    {
      XElement n = oCfg.Node; while (n.Parent != null) n = n.Parent;
      State s = S;
      s.Db = oDb; s.Cols.Clear(); s.Texts.Clear(); s.Models.Clear();
      string tab = (string)n.Element("Tab");
      s.Tab = Array.FindIndex(oDb.Tables(), t => string.Equals(t, tab, StringComparison.OrdinalIgnoreCase));
      if (s.Tab < 0) throw new ArgumentException("no table " + tab);
      foreach (XElement f in n.Elements("FreeText")) s.Texts[(string)f.Attribute("Id")] = f.Value;
      foreach (var kv in oSet.Items) { s.Texts[kv.Key] = kv.Value.ToString(); s.Models[kv.Key] = kv.Value.Model; }
      foreach (XElement c in n.Elements("Col"))
        s.Cols.Add(new Col { Name = (string)c.Element("Col"), Ftxt = (string)c.Attribute("Ftxt"), Q = KeyQuery.From(c, oDb), Excluding = (string)c.Element("Excluding") == "True" });
      s.Max = (int?)n.Element("MaxMatches") ?? 0;
      s.MaxComb = (int?)n.Element("MaxCombinations") ?? 0;
      s.Sort = n.Element("SortByRowId") != null ? "Row" : n.Element("SortByQual") != null ? "Qual" : n.Element("SortByDist") != null ? "Dist" : n.Element("SortByKey") != null ? "Key" : "Dist";
    }

    /// <summary>Finds the rows whose keys in the match columns iIdx all occur in their texts (0 done, 2 timed out).</summary>
    public int Execute(int[] iIdx)
    {
      State s = S;
      s.Rows.Clear(); s.Pos = 0; s.Cur = null;
      cat.Table t = s.Db.Db.Tab(s.Tab);
      Dictionary<int, Row> rows = null;
      var excluded = new HashSet<int>();
      foreach (int ci in iIdx)
      {
        Col c = s.Cols[ci];
        string text;
        if (!s.Texts.TryGetValue(c.Ftxt ?? "", out text)) text = "";
        FtxtModel model;
        s.Models.TryGetValue(c.Ftxt ?? "", out model);
        var keyHits = new Dictionary<int, List<MatchInfo>>();
        string[] keys = t.Keys[c.Q.Col];
        for (int k = 0; k < keys.Length; k++) { var m = c.Q.Find(keys[k], text, model); if (m.Count > 0) keyHits[k] = m; }
        int[] rk = t.RowKeys[c.Q.Col];
        if (c.Excluding) { for (int r = 0; r < rk.Length; r++) if (keyHits.ContainsKey(rk[r])) excluded.Add(r); continue; }
        var next = new Dictionary<int, Row>();
        for (int r = 0; r < rk.Length; r++)
        {
          List<MatchInfo> m;
          if (!keyHits.TryGetValue(rk[r], out m)) continue;
          if (rows != null && !rows.ContainsKey(r)) continue;
          Row row = rows == null ? new Row { Id = r, Sel = { new MatchInfo[0] } } : rows[r];
          var sel = new List<MatchInfo[]>();
          foreach (MatchInfo[] a in row.Sel) foreach (MatchInfo x in m) sel.Add(a.Concat(new[] { x }).ToArray());
          row.Sel = sel.OrderBy(a => a.Sum(x => x.Dist)).Take(s.MaxComb > 0 ? s.MaxComb : 100).ToList();
          next[r] = row;
        }
        rows = next;
      }
      if (rows == null) return 0;
      foreach (Row r in rows.Values)
      {
        if (excluded.Contains(r.Id)) continue;
        r.Dist = r.Sel.Count == 0 ? 0 : r.Sel[0].Sum(x => x.Dist);
        r.Qual = r.Sel.Count == 0 ? 0 : (int)r.Sel[0].Average(x => x.Qual);
        s.Rows.Add(r);
      }
      IEnumerable<Row> o = s.Sort == "Row" ? s.Rows.OrderBy(r => r.Id) : s.Sort == "Qual" ? s.Rows.OrderByDescending(r => r.Qual).ThenBy(r => r.Id)
        : s.Sort == "Key" ? s.Rows.OrderBy(r => string.Join("\u0001", t.Rows[r.Id])) : s.Rows.OrderBy(r => r.Dist).ThenBy(r => r.Id);
      s.Rows = o.Take(s.Max > 0 ? s.Max : int.MaxValue).ToList();
      return 0;
    }
    public void FirstRow() { S.Pos = 0; }
    public bool NextRow() { return ++S.Pos < S.Rows.Count; }
    public long CurrRow() { State s = S; return s.Pos < s.Rows.Count ? s.Rows[s.Pos].Id : -1; }
    public void SetRow(long iRow) { State s = S; s.Cur = s.Rows.FirstOrDefault(r => r.Id == iRow); s.SelPos = 0; }
    public int MatchColCnt() { return S.Cols.Count; }
    public string MatchColName(int i) { return S.Cols[i].Name; }
    public string MatchColFtxtName(int i) { return S.Cols[i].Ftxt; }
    public bool SelectionValid() { State s = S; return s.Cur != null && s.SelPos < s.Cur.Sel.Count; }
    public bool NextSelection() { State s = S; return ++s.SelPos < (s.Cur == null ? 0 : s.Cur.Sel.Count); }
    public int SelectionDist() { State s = S; return s.Cur.Sel[s.SelPos].Sum(x => x.Dist); }
    public int SelectionQual() { State s = S; MatchInfo[] a = s.Cur.Sel[s.SelPos]; return a.Length == 0 ? 0 : (int)a.Average(x => x.Qual); }
    /// <summary>The capture of match column c in the current selection (null when that column took no part).</summary>
    public MatchInfo SelectionMatchInfo(int c) { State s = S; MatchInfo[] a = s.Cur.Sel[s.SelPos]; return c < a.Length ? a[c] : null; }
  }
}

namespace BRAROZO.X4D.CAT.Internal.Xml
{
  /// <summary>An XML document being written (see Node): a ROOT element that holds the nodes made from it.</summary>
  public class Root
  {
    internal XElement Top = new XElement("ROOT");
    public string SaveToString() { return Top.ToString(); }
    public void Print() { Msg.Prt(SaveToString()); }
  }

  /// <summary>A node of an XML document.</summary>
  public class Node
  {
    private readonly Root _oRoot;
    private readonly XElement _e;
    public Node(Root oRoot) { _oRoot = oRoot; }
    private Node(Root oRoot, XElement e) { _oRoot = oRoot; _e = e; }
    public Node CreateNewChild(string sName)
    {
      var e = new XElement(sName);
      (_e ?? _oRoot.Top).Add(e);
      return new Node(_oRoot, e);
    }
    public Node CreateNewChild(string sName, object oValue) { Node n = CreateNewChild(sName); n._e.Value = Convert.ToString(oValue, CultureInfo.InvariantCulture) ?? ""; return n; }
    public void SetAttribute(string sName, string sValue) { _e.SetAttributeValue(sName, sValue); }
  }
}
