/*
 * Reads and writes a COM rectangle's four int edges, one at a time or all together through
 * SetCoordinates and GetCoordinates. Width, Height and IsEmpty are computed by the COM object
 * rather than here. Assign, Copy and Clear also act on the COM side, so the wrapper holds no
 * coordinates of its own.
 */
using System;

namespace Zendelor.AddIn.DRID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.CLSCompliant(true)]
    public class Rect
    {
        internal Zendelor.DRID.Interop.IRect m_InternalCOMObject;

        [System.CLSCompliant(false)]
        public Rect(Zendelor.DRID.Interop.IRect value)
        {
            this.m_InternalCOMObject = value;
        }

        public int Left
        {
            get
            {
                return this.m_InternalCOMObject.Left;
            }
            set
            {
                this.m_InternalCOMObject.Left = value;
            }
        }

        public int Top
        {
            get
            {
                return this.m_InternalCOMObject.Top;
            }
            set
            {
                this.m_InternalCOMObject.Top = value;
            }
        }

        public int Right
        {
            get
            {
                return this.m_InternalCOMObject.Right;
            }
            set
            {
                this.m_InternalCOMObject.Right = value;
            }
        }

        public int Bottom
        {
            get
            {
                return this.m_InternalCOMObject.Bottom;
            }
            set
            {
                this.m_InternalCOMObject.Bottom = value;
            }
        }

        public bool IsEmpty
        {
            get
            {
                return this.m_InternalCOMObject.IsEmpty;
            }
        }

        public void SetCoordinates(int lLeft, int lTop, int lRight, int lBottom)
        {
            this.m_InternalCOMObject.SetCoordinates(lLeft, lTop, lRight, lBottom);
        }

        /// <summary>
        /// COM fills the four ref parameters. Their incoming values are passed in too, so callers
        /// must initialize them, as C# requires for ref arguments.
        /// </summary>
        public void GetCoordinates(ref int pLeft, ref int pTop, ref int pRight, ref int pBottom)
        {
            this.m_InternalCOMObject.GetCoordinates(ref pLeft, ref pTop, ref pRight, ref pBottom);
        }

        public int Width()
        {
            return this.m_InternalCOMObject.Width();
        }

        public int Height()
        {
            return this.m_InternalCOMObject.Height();
        }

        /// <summary>
        /// A null source is passed to COM as null; otherwise the other Rect's COM object is handed
        /// over as the argument to this Rect's COM object.
        /// </summary>
        public void Assign(Zendelor.AddIn.DRID.Rect pIRect)
        {
            this.m_InternalCOMObject.Assign(pIRect == null ? null : pIRect.m_InternalCOMObject);
        }

        /// <summary>
        /// A null from the COM Copy gives null; otherwise the result is a new Rect around the
        /// object that COM returns.
        /// </summary>
        public Zendelor.AddIn.DRID.Rect Copy()
        {
            Zendelor.DRID.Interop.IRect value = this.m_InternalCOMObject.Copy();
            if (value == null)
            {
                return null;
            }
            return new Zendelor.AddIn.DRID.Rect(value);
        }

        public void Clear()
        {
            this.m_InternalCOMObject.Clear();
        }
    }
}
