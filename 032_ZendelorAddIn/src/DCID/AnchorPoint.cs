/*
 * Wraps an interop anchor point, turning its rectangle properties into Rect wrappers and its pixel
 * range into a TRange value. Each Rect getter returns null when the COM property is null and
 * otherwise a new wrapper on every read. Index and SignificantRegion pass straight through, and
 * SignificantRegion is the only settable member.
 */
using System;
using System.Linq;
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public class AnchorPoint
    {
        internal Interop.IAnchorPoint m_InternalCOMObject;

        [CLSCompliant(false)]
        public AnchorPoint(Interop.IAnchorPoint value)
        {
            m_InternalCOMObject = value;
        }

        public int Index
        {
            get { return m_InternalCOMObject.Index; }
        }

        public Rect ObjectMinSize
        {
            get
            {
                // The null test and the wrap each read the COM property, so one access crosses
                // into COM twice.
                if (m_InternalCOMObject.ObjectMinSize == null) return null;
                return new Rect(m_InternalCOMObject.ObjectMinSize);
            }
        }

        public Rect ObjectMaxSize
        {
            get
            {
                if (m_InternalCOMObject.ObjectMaxSize == null) return null;
                return new Rect(m_InternalCOMObject.ObjectMaxSize);
            }
        }

        public Rect ObjectSize
        {
            get
            {
                if (m_InternalCOMObject.ObjectSize == null) return null;
                return new Rect(m_InternalCOMObject.ObjectSize);
            }
        }

        public Rect ROI
        {
            get
            {
                if (m_InternalCOMObject.ROI == null) return null;
                return new Rect(m_InternalCOMObject.ROI);
            }
        }

        /// <summary>
        /// Copies Min and Max into a new struct, so changing the returned TRange leaves the anchor
        /// point unchanged; ObjectPixel is read from COM once for each bound.
        /// </summary>
        public TRange ObjectPixel
        {
            get
            {
                return new TRange(m_InternalCOMObject.ObjectPixel.Min, m_InternalCOMObject.ObjectPixel.Max);
            }
        }

        public EAnchor SignificantRegion
        {
            get
            {
                return m_InternalCOMObject.SignificantRegion;
            }
            set
            {
                m_InternalCOMObject.SignificantRegion = value;
            }
        }
    }
}
