namespace BRAROZO.X4D.CAT.Internal;
using global::System;
using global::System.Globalization;
using global::System.IO;
using global::System.Text;
using global::System.Xml.Linq;
using global::TextEngine;
#pragma warning disable 1591

// The managed half of the wrapper that calls into the native engine (lost from the decompiled fragment), written
// from its callers: handle and disposer bases, and the native-calling members of the partial classes. The engine
// objects behind the handles are the stand-in's (stubs/TextEngine).

/// <summary>Owner of one native engine block; releases it once on dispose (or finalisation).</summary>
public class Hndl : IDisposable
{
  protected IntPtr handle = IntPtr.Zero;
  private bool _bDisposed;

  public static int HandlesInUse { get { return Util.HndlCnt; } }
  public bool Disposed { get { return _bDisposed; } }
  public virtual bool IsInvalid { get { return handle == IntPtr.Zero; } }

  /// <summary>Attaches a new engine object (any previous one is released).</summary>
  protected void SetHandle(object oTarget)
  {
    Release();
    handle = Heap.New(oTarget);
    Util.HndlCnt++;
  }
  /// <summary>The engine object behind the handle, made on first use.</summary>
  protected T Target<T>() where T : class, new()
  {
    if (IsInvalid) SetHandle(new T());
    unsafe { return (T)Heap.Get(handle.ToPointer()); }
  }
  private void Release()
  {
    if (handle == IntPtr.Zero) return;
    Heap.Delete(handle);
    handle = IntPtr.Zero;
    Util.HndlCnt--;
  }

  /// <summary>Throws once disposed; objects of the library built on Hndl (free texts, data sets) may hold no handle of their own.</summary>
  public string CheckDisposed(string sMethod)
  {
    if (_bDisposed) throw new ObjectDisposedException(GetType().Name, Msg.Fct(sMethod, null));
    return sMethod;
  }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
  /// <summary>Releases what a derived object holds besides its handle (called once, on dispose).</summary>
  protected virtual void CleanupUnmanagedObjects() { }
  protected virtual void Dispose(bool bDisposing)
  {
    if (_bDisposed) return;
    _bDisposed = true;
    if (bDisposing) CleanupUnmanagedObjects();
    Release();
  }
  ~Hndl() { Dispose(false); }
}

/// <summary>Base of managed objects that own engine objects; counts those not yet disposed.</summary>
public class Disposer : IDisposable
{
  private bool _bDisposed;
  private static int _iInUse;
  public static int DisposersInUse { get { return _iInUse; } }
  public bool Disposed { get { return _bDisposed; } }

  public Disposer() { _iInUse++; }
  protected virtual void CleanupManagedObjects() { }
  protected virtual void CleanupUnmanagedObjects() { }
  public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
  protected virtual void Dispose(bool bDisposing)
  {
    if (_bDisposed) return;
    _bDisposed = true;
    _iInUse--;
    if (bDisposing) CleanupManagedObjects();
    CleanupUnmanagedObjects();
  }
  ~Disposer() { Dispose(false); }
}

/// <summary>A name/value pair (XML attribute).</summary>
public class StrPair
{
  public string Name;
  public string Value;
  public StrPair(string sName, string sValue) { Name = sName; Value = sValue; }
}

/// <summary>A corresponding range (begin, end) of a capture in the text.</summary>
public struct CorrInfo
{
  public int Beg;
  public int End;
}

/// <summary>Number text helpers of the engine: numbers are written and read in invariant form.</summary>
public partial class Aux
{
  public static readonly NumberFormatInfo NumFmt = CultureInfo.InvariantCulture.NumberFormat;
  public static double StrToDbl(string s) { return double.Parse(s, NumberStyles.Float, NumFmt); }
}

public partial class Data
{
  private DataCursor Tree { get { return Target<DataCursor>(); } }

  public bool SetToSucc(string sName, int iIdx) { return Tree.SetToSucc(sName, iIdx); }
  public bool SetToPred() { return Tree.SetToPred(); }
  public void SetToNewSucc(string sName) { Tree.SetToNewSucc(sName); }

  public string GetValStr() { return Tree.GetVal(); }
  public bool GetValBool() { return bool.Parse(Tree.GetVal()); }
  public byte GetValByte() { return byte.Parse(Tree.GetVal(), Aux.NumFmt); }
  public int GetValInt() { return int.Parse(Tree.GetVal(), Aux.NumFmt); }
  public long GetValLng() { return long.Parse(Tree.GetVal(), Aux.NumFmt); }
  public double GetValFlt() { return Aux.StrToDbl(Tree.GetVal()); }
  public double GetValDbl() { return Aux.StrToDbl(Tree.GetVal()); }
  public string GetValDate() { return Tree.GetVal(); }
  public byte[] GetValBin() { return Convert.FromBase64String(Tree.GetVal()); }
  public uint[] GetValQuad() { return Array.ConvertAll(Tree.GetVal().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries), s => uint.Parse(s, Aux.NumFmt)); }

  public void SetValStr(string v) { Tree.SetVal("str", v); }
  public void SetValBool(bool v) { Tree.SetVal("bool", v.ToString()); }
  public void SetValInt(int v) { Tree.SetVal("int", v.ToString(Aux.NumFmt)); }
  public void SetValLng(long v) { Tree.SetVal("lng", v.ToString(Aux.NumFmt)); }
  public void SetValDbl(double v) { Tree.SetVal("dbl", v.ToString("R", Aux.NumFmt)); }
  public void SetValBin(byte[] v) { Tree.SetVal("bin", Convert.ToBase64String(v)); }

  /// <summary>Sets the attributes on the current node; null adds none.</summary>
  public void AddAttributes(StrPair[] pAttArr)
  {
    if (pAttArr == null) return;
    foreach (StrPair p in pAttArr) Tree.AddAttribute(p.Name, p.Value);
  }

  /// <summary>The whole tree as XML; flag 128 indents it.</summary>
  public string ToXMLString(int iFlags) { return Tree.ToXml((iFlags & 128) != 0); }
  public void LoadFromXMLString(string s, int iFlags) { Tree.Load(XElement.Parse(s)); }
  public void LoadFromXMLFile(string s, int iFlags) { Tree.Load(XElement.Load(s)); }
}

public partial class Pages
{
  internal PagesModel Model { get { return Target<PagesModel>(); } }
  public void Load(Stream pStream, bool bLeaveOpen) { Model.Load(pStream); if (!bLeaveOpen) pStream.Dispose(); }
  public void Dump(Stream pStream, bool bLeaveOpen) { Model.Save(pStream); if (!bLeaveOpen) pStream.Dispose(); }
}

public partial class Ftxt
{
  internal FtxtModel Model { get { return Target<FtxtModel>(); } }

  /// <summary>The free text of all pages, one form feed between pages.</summary>
  public void Init(Pages pPages, string pReco, Data pData, int iId)
  {
    InitFrom(pPages, pReco, false, pData, iId);
  }
  public void Init(string pStr, Data pData, int iId)
  {
    FtxtModel m = Model;
    m.Text = pStr ?? ""; m.Data = pData; m.Id = iId;
  }
  /// <summary>The text from iBeg to iEnd (exclusive; -1 = to the end).</summary>
  public string ToString(int iBeg, int iEnd, int iMode)
  {
    string s = Model.Text;
    if (iEnd < 0 || iEnd > s.Length) iEnd = s.Length;
    return iBeg >= iEnd ? "" : s.Substring(iBeg, iEnd - iBeg);
  }
  static string GetReject() { return FtxtModel.Reject; }
  static void SetReject(string s) { FtxtModel.Reject = s; }
  static public bool CheckVerticalLines(Ftxt[] pFtxtArr, MatchInfoArr pMatchArr, int iMaxLines, int iPage)
  {
    throw new NotSupportedException("CheckVerticalLines: line geometry is not in the text-engine stand-in");
  }
}

public partial class MatchInfoArr
{
  int Count() { return Target<global::System.Collections.Generic.List<MatchInfo>>().Count; }
}

public partial class Rexp0_MatchDetails
{
  /// <summary>The captures of group iGroup (begin, end pairs); an absent group gives none.</summary>
  public CorrInfo[] Captures(int iGroup, bool bAll)
  {
    MatchList m = Target<MatchList>();
    var lst = new global::System.Collections.Generic.List<CorrInfo>();
    foreach (int[] a in m.Items)
      if (2 * iGroup + 1 < a.Length && a[2 * iGroup] >= 0) { lst.Add(new CorrInfo { Beg = a[2 * iGroup], End = a[2 * iGroup + 1] }); if (!bAll) break; }
    return lst.ToArray();
  }
}

public partial class Rexp0_It
{
  public bool Valid() { MatchList m = Target<MatchList>(); return m.Pos < m.Items.Count; }
  public void Next() { Target<MatchList>().Pos++; }
}

public partial class Str
{
  public void Normalize(NormalizationForm eForm)
  {
    StrModel m = Target<StrModel>();
    m.Text = m.Text.Normalize(eForm);
  }
}

public partial class Arr<T>
{
  public static int ElementSize { get { return global::System.Runtime.InteropServices.Marshal.SizeOf(typeof(T)); } }
  private byte[] Buf { get { if (IsInvalid) SetHandle(new byte[0]); unsafe { return (byte[])Heap.Get(handle.ToPointer()); } } }

  public unsafe void Set(int i, T o)
  {
    fixed (byte* p = Buf) global::System.Runtime.InteropServices.Marshal.StructureToPtr(o, (IntPtr)(p + (long)i * ElementSize), false);
  }
  public unsafe T Get(int i)
  {
    fixed (byte* p = Buf) return (T)global::System.Runtime.InteropServices.Marshal.PtrToStructure((IntPtr)(p + (long)i * ElementSize), typeof(T));
  }
}
