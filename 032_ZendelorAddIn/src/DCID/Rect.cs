/*
 * Wraps an interop rectangle, exposing its four edges as settable integers and forwarding size,
 * emptiness, copy, assign and clear to the COM object. Width, Height and IsEmpty are computed on
 * the COM side, not from the edge properties here. Copy wraps whatever rectangle the COM Copy
 * returns, while Assign changes this wrapped rectangle in place.
 */
using System;
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [CLSCompliant(true)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class Rect
    {
        internal Interop.Rect m_InternalCOMObject;

        [CLSCompliant(false)]
        public Rect(Interop.Rect value)
        {
            m_InternalCOMObject = value;
        }
        [CLSCompliant(false)]
        public Rect(Interop.RectClass value)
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
            get { return m_InternalCOMObject.IsEmpty; }
        }

        public void SetCoordinates(int lLeft, int lTop, int lRight, int lBottom)
        {
            m_InternalCOMObject.SetCoordinates(lLeft, lTop, lRight, lBottom);
        }
        /// <summary>
        /// All four values pass through zero-initialised locals, so the caller's incoming pLeft is
        /// never read and is overwritten like the out parameters; for example, a caller passing
        /// pLeft = 5 for a rectangle whose left edge is 10 gets 10 back.
        /// </summary>
        public void GetCoordinates(ref int pLeft, out int pTop, out int pRight, out int pBottom)
        {
            int Left = 0; int Top = 0; int Right = 0; int Bottom = 0;
            m_InternalCOMObject.GetCoordinates(ref Left, ref Top, ref Right, ref Bottom);
            pLeft = Left; pTop = Top; pRight = Right; pBottom = Bottom;
        }
        public int Width()
        {
            return m_InternalCOMObject.Width();
        }
        public int Height()
        {
            return m_InternalCOMObject.Height();
        }
        /// <summary>
        /// A null from the COM Copy is returned as null rather than wrapped.
        /// </summary>
        public Rect Copy()
        {
            Interop.Rect returnValue;
            returnValue = m_InternalCOMObject.Copy();
            if (returnValue == null) return null;
            return new Rect(returnValue);
        }
        /// <summary>
        /// Passing null forwards null to COM; otherwise pIRect's COM object is handed to the COM
        /// Assign.
        /// </summary>
        public void Assign(Rect pIRect)
        {
            m_InternalCOMObject.Assign(((pIRect == null) ? null : pIRect.m_InternalCOMObject));
        }
        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }
    }
}
