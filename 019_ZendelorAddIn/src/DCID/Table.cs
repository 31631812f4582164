/*
 * Wraps a COM table and exposes BoundingBox and AnalyzeROI. Each read returns a new Rect wrapper,
 * or null when the COM property is null.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class Table
  {
    [CLSCompliant(false)]
    public Table(Zendelor.DCID.Interop.ITable value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.ITable m_InternalCOMObject;

    public Zendelor.AddIn.DCID.Rect BoundingBox
    {
      get
      {
        // BoundingBox is read from COM twice: for the null test and for the wrapper.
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
