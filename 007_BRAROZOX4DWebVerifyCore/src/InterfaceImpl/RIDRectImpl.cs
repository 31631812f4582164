/*
 * A mutable rectangle behind the IRect interface that stores its four edges exactly as given and
 * derives width and height from them; the edges are never reordered, so swapped edges give
 * negative sizes.
 */
using Zendelor.DRID.Interop;
using System;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    //---------------------------------------------------------------------------
    [ComVisible(true)]
    public partial class RIDRectImpl : System.MarshalByRefObject, IRect
    {
        internal RIDRectImpl(int left, int top, int right, int bottom)
        {
            SetCoordinates(left, top, right, bottom);
        }

        //---------------------------------------------------------------------------
        public int Bottom { get; set; }
        //---------------------------------------------------------------------------
        public void Clear()
        {
            SetCoordinates(0, 0, 0, 0);
        }
        //---------------------------------------------------------------------------
        public IRect Copy()
        {
            // Returns a new, separate rectangle, so later changes to one do not affect the other.
            IRect copyRect = new RIDRectImpl(Left, Top, Right, Bottom);

            return copyRect;
        }
        //---------------------------------------------------------------------------
        public void GetCoordinates(ref int pLeft, ref int pTop, ref int pRight, ref int pBottom)
        {
            // Hands the four edges back through the ref arguments and leaves the rectangle
            // unchanged.
            pLeft = Left;
            pTop = Top;
            pRight = Right;
            pBottom = Bottom;
        }
        //---------------------------------------------------------------------------
        public int Height()
        {
            // Top 20 and Bottom 30 give a height of 10; a Bottom smaller than Top gives a negative
            // height.
            return Bottom - Top;
        }
        //---------------------------------------------------------------------------
        public bool IsEmpty
        {
            get
            {
                // Only a zero height or width counts as empty: Left 10 and Right 5 give width -5,
                // and that rectangle is not empty.
                return (Height() == 0) || (Width() == 0);
            }
        }
        //---------------------------------------------------------------------------
        public int Left { get; set; }
        //---------------------------------------------------------------------------
        public int Right { get; set; }
        //---------------------------------------------------------------------------
        public void SetCoordinates(int lLeft, int lTop, int lRight, int lBottom)
        {
            Left = lLeft;
            Top = lTop;
            Right = lRight;
            Bottom = lBottom;
        }
        //---------------------------------------------------------------------------
        public int Top { get; set; }
        //---------------------------------------------------------------------------
        public int Width()
        {
            return Right - Left;
        }
    }
}
