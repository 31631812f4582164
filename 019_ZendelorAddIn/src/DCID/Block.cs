/*
 * Gives read-only access to a block's BoundingBox and AnalyzeROI as add-in Rect wrappers,
 * returning null whenever the interop property is null and a new wrapper on every read otherwise.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class Block
    {
        internal Zendelor.DCID.Interop.IBlock m_InternalCOMObject;
        [CLSCompliant(false)]
        public Block(Zendelor.DCID.Interop.IBlock value)
        {
            m_InternalCOMObject = value;
        }


        public Zendelor.AddIn.DCID.Rect BoundingBox
        {
            get
            {
                // No setter exists here, but the returned Rect has setters of its own; changes
                // made through it go to whatever interop rectangle this property returned.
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
