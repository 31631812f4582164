using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
  // UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
  [CLSCompliant(true), ComVisible(false)]
  public class RegExp
  {
    /// <summary>
    /// The wrapped COM object; all members forward to it.
    /// </summary>
    internal Zendelor.DCat.Interop.Rexp m_InternalCOMObject;
    [CLSCompliant(false)]
    public RegExp(Zendelor.DCat.Interop.Rexp value)
    {
      m_InternalCOMObject = value;
    }
    [CLSCompliant(false)]
    public RegExp(Zendelor.DCat.Interop.RexpClass value)
    {
      m_InternalCOMObject = value;
    }
    public bool Match(string regexp, string teststr)
    {
      // The integer result from COM is mapped to a bool by Converter.
      bool Match = Converter.ConvertCATIntToBoolean(m_InternalCOMObject.Match(regexp, teststr));
      return Match;
    }
    public int FirstError(string regexp, string teststr)
    {
      int FirstError = m_InternalCOMObject.FirstError(regexp, teststr);
      return FirstError;
    }
    public bool Find(string regexp, string teststr)
    {
      // Same integer-to-bool mapping as Match.
      bool Find = Converter.ConvertCATIntToBoolean(m_InternalCOMObject.Find(regexp, teststr));
      return Find;
    }
    public int Levenshtein(string regexp, string teststr, Zendelor.AddIn.DCAT.ELevenshteinFlag flags)
    {
      // The managed enum is cast to int for the COM call, so its values must line up with the COM
      // side.
      int Levenshtein = m_InternalCOMObject.Levenshtein(regexp, teststr, (int)flags);
      return Levenshtein;
    }
  }
}
