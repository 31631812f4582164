/*
 * Defines Amount, which gives read-only access to an amount's BoundingBox and AnalyzeROI as add-in
 * Rect wrappers, returning null when the interop property is null and a new wrapper on each read.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class Amount
    {
        internal Zendelor.DCID.Interop.IAmount m_InternalCOMObject;
        [CLSCompliant(false)]
        public Amount(Zendelor.DCID.Interop.IAmount value)
        {
            m_InternalCOMObject = value;
        }


        public Zendelor.AddIn.DCID.Rect BoundingBox
        {
            get
            {
                // The interop BoundingBox is read twice, once for the null test and once to wrap
                // it.
                if (m_InternalCOMObject.BoundingBox == null)
                    return null;
                else
                    return new Rect(m_InternalCOMObject.BoundingBox);
            }
        }

        public Zendelor.AddIn.DCID.Rect AnalyzeROI
        {
            get
            {
                if (m_InternalCOMObject.AnalyzeROI == null)
                    return null;
                else
                    return new Rect(m_InternalCOMObject.AnalyzeROI);
            }
        }
    }

}
