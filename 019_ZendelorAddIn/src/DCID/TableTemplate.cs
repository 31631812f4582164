/*
 * Wraps a COM table template and exposes its Columns as a string array. Reads go through Converter
 * from a COM variant, and writes pass the array through.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class TableTemplate
  {
    [CLSCompliant(false)]
    public TableTemplate(Zendelor.DCID.Interop.ITableTemplate value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.ITableTemplate m_InternalCOMObject;

    public System.String[] Columns
    {
      get
      {
        // Converter turns the variant into string[] on every read, so each call yields a new
        // array.
        return Converter.ConvertVariantToStringArray(m_InternalCOMObject.Columns);
      }
      set { m_InternalCOMObject.Columns = value; }
    }
  }
  
}
