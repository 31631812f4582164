using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCAT
{
  // UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
  [CLSCompliant(true), ComVisible(false)]
  public class Interpreter
  {
    /// <summary>
    /// The wrapped COM interpreter; Database.Bind reads this field directly.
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
      int Eval = m_InternalCOMObject.Eval(script);
      return Eval;
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }
    public string[] SplitList(String strlist)
    {
      // The list string is split on the COM side and the returned variant converted to a string
      // array.
      string[] SplitList = Converter.ConvertVariantToStringArray(m_InternalCOMObject.SplitList(strlist));
      return SplitList;
    }
    public string MergeList(string[] array)
    {
      // The managed array is converted to an object array before the COM call.
      string MergeList = m_InternalCOMObject.MergeList(Converter.ConvertStringArrayToObjectArray(array));
      return MergeList;
    }
    public int Apply(string fct, string[] parameters)
    {
      // Same parameter conversion as in MergeList.
      int Apply = m_InternalCOMObject.Apply(fct, Converter.ConvertStringArrayToObjectArray(parameters));
      return Apply;
    }
    public string Append(string oldlist, String element)
    {
      string Append = m_InternalCOMObject.Append(oldlist, element);
      return Append;
    }
    public string Index(string strlist, int n)
    {
      string Index = m_InternalCOMObject.Index(strlist, n);
      return Index;
    }
    public int Length(string strlist)
    {
      int Length = m_InternalCOMObject.Length(strlist);
      return Length;
    }
    /// <summary>
    /// Passed through as an int, not a bool.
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
