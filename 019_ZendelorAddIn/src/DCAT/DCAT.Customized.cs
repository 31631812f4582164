/*
 * Exposes a database object from the DCat COM interop layer to .NET callers by holding one COM
 * instance and forwarding each call to it. Results that come back as variants or integer codes
 * pass through Converter helpers, which return string arrays, int arrays or booleans. String array
 * arguments for Apply also go through Converter first. Bind links this database to an Interpreter
 * by handing over that wrapper's internal COM object.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
  // UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
  [ComVisible(false), CLSCompliant(true)]
  public class Database
  {
    /// <summary>
    /// Set once by a constructor and never checked for null afterwards; every member below
    /// dereferences it, so a wrapper built around null throws on first use.
    /// </summary>
    internal Zendelor.DCat.Interop.Database m_InternalCOMObject;
    [CLSCompliant(false)]
    public Database(Zendelor.DCat.Interop.Database value)
    {
      m_InternalCOMObject = value;
    }
    /// <summary>
    /// This overload takes the coclass type and stores it in the same interface-typed field, so
    /// both constructors produce wrappers that behave the same way.
    /// </summary>
    [CLSCompliant(false)]
    public Database(Zendelor.DCat.Interop.DatabaseClass value)
    {
      m_InternalCOMObject = value;
    }
    public int ErrorCode
    {
      get
      {
        return m_InternalCOMObject.ErrorCode;
      }
    }
    public string Result
    {
      get
      {
        return m_InternalCOMObject.Result;
      }
    }
    public string TimeStamp
    {
      get
      {
        return m_InternalCOMObject.TimeStamp;
      }
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }
    public int Init(string sourcefile)
    {
      return m_InternalCOMObject.Init(sourcefile);
    }
    public string[] Completions(string table, string column, string value, int maxnumber)
    {
      return Converter.ConvertVariantToStringArray(m_InternalCOMObject.Completions(table, column, value, maxnumber));
    }
    public bool CheckEntry(string table, string column, string value)
    {
      return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.CheckEntry(table, column, value));
    }
    public bool CheckEntries(string table, string[] columns, string[] values)
    {
      return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.CheckEntries(table, columns, values));
    }
    public int[] MatchEntry(string table, string column, string value)
    {
      return Converter.ConvertVariantToIntArray(m_InternalCOMObject.MatchEntry(table, column, value));
    }
    public int[] MatchEntries(string table, string[] columns, string[] values)
    {
      return Converter.ConvertVariantToIntArray(m_InternalCOMObject.MatchEntries(table, columns, values));
    }
    public string Select(string table, string column, int rawid)
    {
      return m_InternalCOMObject.Select(table, column, rawid);
    }
    /// <summary>
    /// The parameter strings pass through Converter.ConvertStringArrayToObjectArray before the COM
    /// call, and the COM integer result is returned unchanged.
    /// </summary>
    public int Apply(string fct, string[] parameters)
    {
      return m_InternalCOMObject.Apply(fct, Converter.ConvertStringArrayToObjectArray(parameters));
    }
    /// <summary>
    /// A null Interp is forwarded as null rather than dereferenced; otherwise the interpreter's
    /// internal COM object is handed directly to the COM database.
    /// </summary>
    public void Bind(Interpreter Interp)
    {
      m_InternalCOMObject.Bind((Interp == null) ? (null) : (Interp.m_InternalCOMObject));
    }
    public int[] FullMatch(string table, string[] columns, string[] values, EDBSearchMode[] flags, int maxnumber)
    {
      return Converter.ConvertVariantToIntArray(m_InternalCOMObject.FullMatch(table, columns, values, flags, maxnumber));
    }
    public void ReleaseInstance()
    {
      m_InternalCOMObject.ReleaseInstance();
    }
    /// <summary>
    /// Takes the same arguments as FullMatch, but the COM integer result is reduced to a boolean
    /// through Converter instead of being converted to an id array.
    /// </summary>
    public bool CheckSlowFullMatch(string table, string[] columns, string[] values, EDBSearchMode[] flags, int maxnumber)
    {
      return Converter.ConvertCATIntToBoolean(m_InternalCOMObject.CheckSlowFullMatch(table, columns, values, flags, maxnumber));
    }
  }
}
