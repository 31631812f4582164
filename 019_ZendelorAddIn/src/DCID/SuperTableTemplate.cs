/*
 * Holds a COM super-table template reference. It offers no members beyond the constructor and the
 * internal field.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class SuperTableTemplate
  {
    [CLSCompliant(false)]
    public SuperTableTemplate(Zendelor.DCID.Interop.ISuperTableTemplate value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.ISuperTableTemplate m_InternalCOMObject;
  }
  
}
