/*
 * Wraps an interop amount object and exposes its two rectangles as Rect wrappers. Each read asks
 * the COM object again and returns null when it has no rectangle, or else a new Rect, so two reads
 * never give the same wrapper instance.
 */
using System;
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class Amount
    {
        internal Interop.IAmount m_InternalCOMObject;
        
        [CLSCompliant(false)]
        public Amount(Interop.IAmount value)
        {
            m_InternalCOMObject = value;
        }

        public Rect BoundingBox
        { 
            get
            {
                if (m_InternalCOMObject.BoundingBox == null) return null;
                return new Rect(m_InternalCOMObject.BoundingBox);
            } 
        }

        public Rect AnalyzeROI
        {
            get
            {
                if (m_InternalCOMObject.AnalyzeROI == null) return null;
                return new Rect(m_InternalCOMObject.AnalyzeROI);
            }
        }
    }
}
