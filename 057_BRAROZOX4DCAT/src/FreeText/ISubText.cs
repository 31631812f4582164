/*
 * Internal contract for a span of a FreeText: its character, line, column and page indices, its
 * bounding box, its segments and its text, plus the FreeText it comes from.
 */
using System.Drawing;

namespace BRAROZO.X4D.CAT.FreeText
{
	internal interface ISubText
	{
		Rectangle BoundingBox { get; }
		int CharIndex { get; }
		int CharIndexBehind { get; }
		int ColumnIndex { get; }
		int CommonLineIndex { get; }
		int CountCharacters(CharSet oCharSet);
		bool EndsAtSegment { get; }
		FreeText FreeText { get; }
		/// <summary>
		/// The three overloads pick segments by one rectangle, by a Region or by several
		/// rectangles.
		/// </summary>
		SegmentCollection GetSegments(Rectangle oRectangle);
		SegmentCollection GetSegments(Region oRegion);
		SegmentCollection GetSegments(Rectangle[] oRectangles);
		int Length { get; }
		int LineCount { get; }
		int LineIndex { get; }
		int LocalLineIndex { get; }
		int PageCount { get; }
		int PageIndex { get; }
		SegmentCollection Segments { get; }
		bool StartsAtSegment { get; }
		/// <summary>
		/// Every class already meets this through object.ToString.
		/// </summary>
		string ToString();
		object UserTag { get; set; }
		string Value { get; }
	}
}
