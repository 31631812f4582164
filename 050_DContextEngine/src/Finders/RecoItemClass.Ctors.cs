using System.Drawing;

namespace DContextEngine.Finders
{
    partial class RecoItemClass
    {
        /// <summary>
        /// A value without a place on the page (no line, index, row or box); quality from the
        /// edit distance of DBValue and RecoValue.
        /// </summary>
        public RecoItemClass(string Value, string DBValue, string RecoValue, int PageNo)
            : this(Value, DBValue, RecoValue, PageNo, -1, -1, true, true, System.Drawing.Rectangle.Empty, -1, -1) { }

        /// <summary>
        /// A value at a place on the page, in no table row; quality from the edit distance of
        /// DBValue and RecoValue.
        /// </summary>
        public RecoItemClass(string Value, string DBValue, string RecoValue, int PageNo, int LineNo, int Index, bool IsSegmentStart, bool IsSegmentEnd, Rectangle BoundingBox)
            : this(Value, DBValue, RecoValue, PageNo, LineNo, Index, IsSegmentStart, IsSegmentEnd, BoundingBox, -1, -1) { }
    }
}
