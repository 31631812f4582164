/*
 * Presents one interop anchor point to add-in code as read-only geometry plus a writable
 * SignificantRegion. Each Rect getter reads the interop property, returns null when it is null and
 * otherwise wraps it in a new Rect, so two reads give different wrapper objects over whatever the
 * interop side returned; compare contents, not references.
 */
using System;
using Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class AnchorPoint
    {
        internal Zendelor.DCID.Interop.IAnchorPoint m_InternalCOMObject;
        [CLSCompliant(false)]
        public AnchorPoint(Zendelor.DCID.Interop.IAnchorPoint value)
        {
            m_InternalCOMObject = value;
        }

        public int Index
        {
            get
            {
                return m_InternalCOMObject.Index;

            }
        }

        public Zendelor.AddIn.DCID.Rect ObjectMinSize
        {
            get
            {
                // The interop property is read twice here, once for the null test and once for
                // wrapping, so each access crosses the interop boundary two times.
                if (m_InternalCOMObject.ObjectMinSize == null)
                    return null;
                else
                    return new Rect(m_InternalCOMObject.ObjectMinSize);
            }
        }

        public Zendelor.AddIn.DCID.Rect ObjectMaxSize
        {
            get
            {
                if (m_InternalCOMObject.ObjectMaxSize == null)
                    return null;
                else
                    return new Rect(m_InternalCOMObject.ObjectMaxSize);
            }
        }

        public Zendelor.AddIn.DCID.Rect ObjectSize
        {
            get
            {
                if (m_InternalCOMObject.ObjectSize == null)
                    return null;
                else
                    return new Rect(m_InternalCOMObject.ObjectSize);
            }
        }

        public Zendelor.AddIn.DCID.Rect ROI
        {
            get
            {
                if (m_InternalCOMObject.ROI == null)
                    return null;
                else
                    return new Rect(m_InternalCOMObject.ROI);
            }
        }

        public TRange ObjectPixel
        {
            get
            {
                // Built from the Min and Max read at call time; there is no setter, so a range
                // cannot be written back through this property.
                return new TRange(m_InternalCOMObject.ObjectPixel.Min, m_InternalCOMObject.ObjectPixel.Max);
            }
        }

        public EAnchor SignificantRegion
        {
            get
            {
                // Both directions cast by numeric value between the interop and add-in EAnchor
                // enums, so the two must keep matching underlying values; an unmatched number
                // passes through unchecked.
                return (EAnchor)m_InternalCOMObject.SignificantRegion;
            }
            set
            {
                m_InternalCOMObject.SignificantRegion = (Zendelor.DCID.Interop.EAnchor)value;
            }
        }
    }

}
