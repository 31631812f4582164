using System;
using System.Collections.Generic;
using System.Drawing;

namespace BRAROZO.X4D.CAT.FreeText
{
    /// <summary>
    /// Object-oriented representation of a line of <see cref="Segment"/>s 
    /// in the <see cref="FreeText"/> object. The <see cref="Line"/> holds all information
    /// relevant to the line it represents.
    /// </summary>
    public class Line : SubText
    {
        /// <summary>
        /// A reference to the page this line lies on.
        /// </summary>
        internal Page   _oPage;

        /// <summary>
        /// Local (page-wise) line position in line-list.
        /// </summary>
        internal int    _iLocLine;

        /// <summary>
        /// Creates and initializes a <see cref="Line"/> instance.
        /// Must not be called from user code!
        /// </summary>
        internal Line(Page oPage, int iLocLine)
            : base(oPage._oFreeText)
        {
            // _oPage and _iLocLine must be set before Init, because Init uses both of them.
            _oPage      = oPage;
            _iLocLine   = iLocLine;
            Init();
        }

        /// <summary>
        /// Initializes internal components of the <see cref="FreeText.Line"/>.
        /// </summary>
        private void Init()
        {
            _oFreeText.CheckDisposed("Line.Init()");
            // The local line number is turned into a global one by adding the page's first global
            // line index. For example, page start 40 plus local 2 gives global line 42.
            int iGlobLine = _oFtxt.PageLineBeg(_oPage._iPage) + _iLocLine;
            // Beg and End are read once at construction. Later edits to the page do not update an
            // existing Line.
            Beg = _oFtxt.LineCharBeg(iGlobLine);
            End = _oFtxt.LineCharEnd(iGlobLine);
        }

        /// <summary>
        /// List of values of the property Rectangles in the current line.
        /// </summary>
        private Rectangle[] GetRectangles()
        {
            // The boxes of the line's segments are collected in order.
            List<Rectangle> oRectList = new List<Rectangle>();
            foreach (Segment oSegment in this.Segments)
            {
                oRectList.Add(oSegment.BoundingBox);
            }
            Rectangle[] oRectArray = new Rectangle[oRectList.Count];
            oRectList.CopyTo(oRectArray);
            return oRectArray;
        }

        /// <summary>
        /// Line index in the current <see cref="Page"/>.
        /// </summary>
        public int Index { get { return _iLocLine; } }

        /// <summary>
        /// Page the current line resides on.
        /// </summary>
        public Page Page { get { return _oPage; } }

        /// <summary>
        /// Bounding rectangles of the current <see cref="Line"/>.
        /// </summary>
        public Rectangle[] Rectangles { get { return GetRectangles(); } }
    }
}
