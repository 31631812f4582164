/*
 * Wraps an interop rectangle: the four edge properties, SetCoordinates and GetCoordinates read and
 * write the interop object directly, while IsEmpty, Width and Height are computed on the interop
 * side. Copy yields a new wrapper over the rectangle the interop Copy returns, whereas Assign
 * changes this rectangle in place from another.
 */
using System;
using Zendelor.DCID.Interop;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public class Rect
    {
        internal Zendelor.DCID.Interop.Rect m_InternalCOMObject;
        [CLSCompliant(false)]
        public Rect(Zendelor.DCID.Interop.Rect value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public Rect(Zendelor.DCID.Interop.RectClass value)
        {
            m_InternalCOMObject = value;
        }


        public int Left
        {
            get
            {
                return m_InternalCOMObject.Left;
            }
            set
            {
                m_InternalCOMObject.Left = value;
            }
        }

        public int Top
        {
            get
            {
                return m_InternalCOMObject.Top;
            }
            set
            {
                m_InternalCOMObject.Top = value;
            }
        }

        public int Right
        {
            get
            {
                return m_InternalCOMObject.Right;
            }
            set
            {
                m_InternalCOMObject.Right = value;
            }
        }

        public int Bottom
        {
            get
            {
                return m_InternalCOMObject.Bottom;
            }
            set
            {
                m_InternalCOMObject.Bottom = value;
            }
        }

        public bool IsEmpty
        {
            get
            {
                return m_InternalCOMObject.IsEmpty;
            }
        }

        public void SetCoordinates(int lLeft, int lTop, int lRight, int lBottom)
        {
            m_InternalCOMObject.SetCoordinates(lLeft, lTop, lRight, lBottom);
        }

        /// <summary>
        /// pLeft is ref while the rest are out, so callers must initialise the left variable first;
        /// its incoming value is ignored and overwritten.
        /// </summary>
        public void GetCoordinates(ref int pLeft, out int pTop, out int pRight, out int pBottom)
        {
            // Locals start at zero because the interop call takes all four by ref; after it
            // returns they are copied out, so a rectangle with Left 10, Top 20, Right 110 and
            // Bottom 70 sets the four arguments to 10, 20, 110 and 70.
            int plLeft = 0, plTop = 0, plRight = 0, plBottom = 0;
            m_InternalCOMObject.GetCoordinates(ref plLeft, ref plTop, ref plRight, ref plBottom);
            pLeft = plLeft;pTop = plTop;pRight = plRight;pBottom = plBottom;
        }

        /// <summary>
        /// Width and Height come from the interop object; this wrapper does not compute them from
        /// the edges.
        /// </summary>
        public int Width()
        {
            return m_InternalCOMObject.Width();
        }

        public int Height()
        {
            return m_InternalCOMObject.Height();
        }

        public Zendelor.AddIn.DCID.Rect Copy()
        {
            Zendelor.DCID.Interop.Rect copy = m_InternalCOMObject.Copy();
            if (copy == null)
                return null;
            else
                return new Rect(copy);
        }

        public void Assign(Zendelor.AddIn.DCID.Rect pIRect)
        {
            m_InternalCOMObject.Assign((pIRect == null ? null : pIRect.m_InternalCOMObject));
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }
    }

}
