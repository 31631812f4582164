/*
 * Wraps a COM table row and exposes BoundingBox and AnalyzeROI. Each read returns a new Rect, or
 * null when COM returns null.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class TableRow
  {
    [CLSCompliant(false)]
    public TableRow(Zendelor.DCID.Interop.ITableRow value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.ITableRow m_InternalCOMObject;

    public Zendelor.AddIn.DCID.Rect BoundingBox
    {
      get
      {
        // Each access reads the COM property twice, so the test and the wrapped value come from
        // separate calls.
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
