/*
 * Wraps the DCat COM interpreter so .NET code can evaluate scripts and work with string lists,
 * forwarding every call to one held COM instance. List results that arrive as variants go through
 * Converter to become string arrays. String array arguments to MergeList and Apply are converted
 * to object arrays first. Database.Bind reads this wrapper's internal field to attach the same COM
 * interpreter to a database.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
  // UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
  [CLSCompliant(true), ComVisible(false)]
  public class Interpreter
  {
    /// <summary>
    /// Internal so that Database.Bind can pass the COM interpreter straight to the COM database
    /// without exposing it publicly.
    /// </summary>
    internal Zendelor.DCat.Interop.Interp m_InternalCOMObject;
    [CLSCompliant(false)]
    public Interpreter(Zendelor.DCat.Interop.Interp value)
    {
      m_InternalCOMObject = value;
    }
    [CLSCompliant(false)]
    public Interpreter(Zendelor.DCat.Interop.InterpClass value)
    {
      m_InternalCOMObject = value;
    }
    public string Result
    {
      get
      {
        return m_InternalCOMObject.Result;
      }
    }
    public int Eval(string script)
    {
      return m_InternalCOMObject.Eval(script);
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }
    public string[] SplitList(String strlist)
    {
      return Converter.ConvertVariantToStringArray(m_InternalCOMObject.SplitList(strlist));
    }
    public string MergeList(string[] array)
    {
      return m_InternalCOMObject.MergeList(Converter.ConvertStringArrayToObjectArray(array));
    }
    public int Apply(string fct, string[] parameters)
    {
      return m_InternalCOMObject.Apply(fct, Converter.ConvertStringArrayToObjectArray(parameters));
    }
    public string Append(string oldlist, String element)
    {
      return m_InternalCOMObject.Append(oldlist, element);
    }
    public string Index(string strlist, int n)
    {
      return m_InternalCOMObject.Index(strlist, n);
    }
    public int Length(string strlist)
    {
      return m_InternalCOMObject.Length(strlist);
    }
    /// <summary>
    /// The int flag is passed on unchanged; no conversion to or from boolean is done here.
    /// </summary>
    public void SetDebugMode(int activate)
    {
      m_InternalCOMObject.SetDebugMode(activate);
    }
    public void SetLogPath(string pathname)
    {
      m_InternalCOMObject.SetLogPath(pathname);
    }
    public void SetInstanceID(int id)
    {
      m_InternalCOMObject.SetInstanceID(id);
    }
  }
}
