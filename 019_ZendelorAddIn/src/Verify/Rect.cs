/*
 * Wraps an engine rectangle given by four integer coordinates, x1, x2, y1 and y2, each a
 * read-write property forwarded to the engine object. The constructor passes the interface to
 * WrapperList.AddToList with the label "Rect".
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Verify
{
    [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
    public class Rect
    {
        internal Zendelor.Verify.Interop.IRect m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Rect(Zendelor.Verify.Interop.IRect value)
        {
            WrapperList.AddToList(value, "Rect");
            m_InternalCOMObject = value;
        }

        /// <summary>
        /// Each setter writes one coordinate on its own, so between two sets the rectangle can hold
        /// x1 greater than x2. Nothing here reorders or checks the values.
        /// </summary>
        public int x1
        {
            get
            {
                return this.m_InternalCOMObject.x1;
            }
            set
            {
                this.m_InternalCOMObject.x1 = value;
            }
        }

        public int x2
        {
            get
            {
                return this.m_InternalCOMObject.x2;
            }
            set
            {
                this.m_InternalCOMObject.x2 = value;
            }
        }

        public int y1
        {
            get
            {
                return this.m_InternalCOMObject.y1;
            }
            set
            {
                this.m_InternalCOMObject.y1 = value;
            }
        }

        public int y2
        {
            get
            {
                return this.m_InternalCOMObject.y2;
            }
            set
            {
                this.m_InternalCOMObject.y2 = value;
            }
        }
    }
}
