/*
 * Wraps the DCat COM regular-expression object and forwards each call to one held COM instance.
 * Match and Find convert their integer results to booleans through Converter. FirstError and
 * Levenshtein return the COM integer as is.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
  // UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
  [CLSCompliant(true), ComVisible(false)]
  public class RegExp
  {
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
      return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.Match(regexp, teststr));
    }
    public int FirstError(string regexp, string teststr)
    {
      return m_InternalCOMObject.FirstError(regexp, teststr);
    }
    public bool Find(string regexp, string teststr)
    {
      return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.Find(regexp, teststr));
    }
    /// <summary>
    /// The ELevenshteinFlag value is cast to its underlying int for the COM call, so any value,
    /// including one not declared in the enum, passes through unchecked.
    /// </summary>
    public int Levenshtein(string regexp, string teststr, Zendelor.AddIn.DCAT.ELevenshteinFlag flags)
    {
      return m_InternalCOMObject.Levenshtein(regexp, teststr, (int)flags);
    }
  }
}
