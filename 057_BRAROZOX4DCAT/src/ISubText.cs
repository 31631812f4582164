/*
 * Root-namespace copy of the FreeText ISubText members, with FreeText types spelled out by full
 * namespace path. It is a separate interface, so implementing one does not satisfy the other.
 */
using System.Drawing;

namespace BRAROZO.X4D.CAT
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
		BRAROZO.X4D.CAT.FreeText.FreeText FreeText { get; }
		BRAROZO.X4D.CAT.FreeText.SegmentCollection GetSegments(Rectangle oRectangle);
		BRAROZO.X4D.CAT.FreeText.SegmentCollection GetSegments(BRAROZO.X4D.CAT.FreeText.Region oRegion);
		BRAROZO.X4D.CAT.FreeText.SegmentCollection GetSegments(Rectangle[] oRectangles);
		int Length { get; }
		int LineCount { get; }
		int LineIndex { get; }
		int LocalLineIndex { get; }
		int PageCount { get; }
		int PageIndex { get; }
		BRAROZO.X4D.CAT.FreeText.SegmentCollection Segments { get; }
		bool StartsAtSegment { get; }
		/// <summary>
		/// Any class already fulfils this through object.ToString, so the member only restates it
		/// as part of the contract.
		/// </summary>
		string ToString();
		object UserTag { get; set; }
		string Value { get; }
	}
}
