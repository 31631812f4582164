/*
 * Holds a COM table-row template reference. It has no members beyond the constructor and the
 * internal field.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class TableRowTemplate
  {
    [CLSCompliant(false)]
    public TableRowTemplate(Zendelor.DCID.Interop.ITableRowTemplate value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.ITableRowTemplate m_InternalCOMObject;
  }
  
}
