// Classes of the CAT library that its files use but that exist nowhere in the repository, written from their callers:
// character sets, characters, the deviation limits of fuzzy matching, and simple replacements.
using System;
using System.Text;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT
{
  /// <summary>A set of characters: a class such as "[a-z0-9]", or (IsSimple) the literal characters of a string.</summary>
  public partial class CharSet
  {
    private string _s;
    private bool _bClass;
    public CharSet(string s) : this(s, s != null && s.Length > 1 && s[0] == '[' && s[s.Length - 1] == ']') { }
    public CharSet(string s, bool bClass) { _s = s ?? ""; _bClass = bClass; }
    public bool IsSimple { get { return !_bClass; } }
    /// <summary>The characters of the set (setting it makes the set these literal characters).</summary>
    public string SimpleString { get { return _s; } set { _s = value ?? ""; _bClass = false; } }
    public static bool IsEmpty(CharSet o) { return o == null || o._s.Length == 0; }
    public static CharSet Copy(CharSet o) { return o == null ? null : new CharSet(o._s, o._bClass); }
    /// <summary>The set as the engine reads it: a class in brackets, literal characters escaped into one.</summary>
    public static implicit operator string(CharSet o)
    {
      if (o == null) return null;
      if (o._bClass) return o._s;
      var sb = new StringBuilder("[");
      foreach (char c in o._s) { if ("\\]^-[".IndexOf(c) >= 0) sb.Append('\\'); sb.Append(c); }
      return sb.Append(']').ToString();
    }
    public static implicit operator CharSet(string s) { return s == null ? null : new CharSet(s); }
    public override string ToString() { return this; }
  }

  /// <summary>A character value (0 = none).</summary>
  public class Char
  {
    public char Value;
    public Char() { }
    public Char(char c) { Value = c; }
    public Char(string s) { Value = string.IsNullOrEmpty(s) ? '\0' : s[0]; }
    public static Char Copy(Char o) { return o == null ? null : new Char(o.Value); }
    public static implicit operator Char(char c) { return new Char(c); }
    public static explicit operator int(Char o) { return o == null ? 0 : o.Value; }
    public static implicit operator string(Char o) { return o == null || o.Value == '\0' ? "" : o.Value.ToString(); }
    public static implicit operator Char(string s) { return s == null ? null : new Char(s); }
    public static implicit operator char(Char o) { return o == null ? '\0' : o.Value; }
    public override string ToString() { return (string)this; }
  }

  /// <summary>
  /// The errors a fuzzy match may have: globally (_iGlb, hundredths of an error; 100 = one error), in percent of the
  /// match length, and locally (per window of characters).
  /// </summary>
  public partial class MaxDeviation
  {
    public int _iGlb, _iLoc, _iPercent, _iRescale;
    private static readonly int[] Pct = { 0, 10, 20, 20, 25, 30, 40, 40, 0 };

    public Deviation Configuration
    {
      get { int i = Array.IndexOf(Pct, _iPercent); return _iGlb == 0 && _iPercent == 0 ? Deviation.Zero : i > 0 ? (Deviation)i : Deviation.UserDefined; }
      set { if (value != Deviation.UserDefined) { _iPercent = Pct[(int)value]; _iGlb = 0; } }
    }
    public LocalDeviation Local
    {
      get { int i = Array.IndexOf(Pct, _iLoc); return i > 0 ? (LocalDeviation)i : LocalDeviation.Unrestricted; }
      set { _iLoc = Pct[(int)value]; }
    }
    public int Percent { get { return _iPercent; } set { _iPercent = value; } }
    public void Reset() { _iGlb = _iLoc = _iPercent = _iRescale = 0; }
    public MaxDeviation Copy(MaxDeviation o)
    {
      return o == null ? null : new MaxDeviation { _iGlb = o._iGlb, _iLoc = o._iLoc, _iPercent = o._iPercent, _iRescale = o._iRescale };
    }
    /// <summary>Writes the limits for the engine (into the current node).</summary>
    public void DumpCfg(Data oData)
    {
      if (_iGlb != 0) oData.CreateChildInt("MaxDist", _iGlb);
      if (_iPercent != 0) oData.CreateChildInt("MaxPercent", _iPercent);
      if (_iLoc != 0) oData.CreateChildInt("MaxLocPercent", _iLoc);
      if (_iRescale != 0) oData.CreateChildInt("Rescale", _iRescale);
    }
    public void WriteToXML(Data oData)
    {
      oData.SetToNewSucc("MaxDeviation");
      oData.CreateChildInt("Glb", _iGlb); oData.CreateChildInt("Loc", _iLoc);
      oData.CreateChildInt("Percent", _iPercent); oData.CreateChildInt("Rescale", _iRescale);
      oData.SetToPred();
    }
    public void LoadFromXML(Data oData)
    {
      if (!oData.SetToSucc("MaxDeviation")) return;
      _iGlb = oData.GetChildValInt("Glb", 0); _iLoc = oData.GetChildValInt("Loc", 0);
      _iPercent = oData.GetChildValInt("Percent", 0); _iRescale = oData.GetChildValInt("Rescale", 0);
      oData.SetToPred();
    }
  }
  /// <summary>A simple replacement: a character and what it may stand for.</summary>
  public class Replacement
  {
    public Char Char;
    public string Replacements;
    public Replacement(Char c, string s) { Char = c; Replacements = s; }
    public Replacement Clone() { return new Replacement(Char.Copy(Char), Replacements); }
  }

}
