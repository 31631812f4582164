/*
 * Wraps a COM super table and exposes two rectangles, BoundingBox and AnalyzeROI. Each is a new
 * Rect wrapper per read, or null when the COM property is null.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class SuperTable
  {
    [CLSCompliant(false)]
    public SuperTable(Zendelor.DCID.Interop.ISuperTable value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.ISuperTable m_InternalCOMObject;

    public Zendelor.AddIn.DCID.Rect BoundingBox
    {
      get
      {
        // The COM property is read twice, once for the test and once for the wrapper.
        if (m_InternalCOMObject.BoundingBox == null)
        {
          return null;
        }
        return new Rect(m_InternalCOMObject.BoundingBox);
      }
    }
    public Zendelor.AddIn.DCID.Rect AnalyzeROI
    {
      get
      {
        if (m_InternalCOMObject.AnalyzeROI == null)
        {
          return null;
        }
        return new Rect(m_InternalCOMObject.AnalyzeROI);
      }
    }
  }
  
}
