using System.Collections.Generic;
using System.Drawing;
using BRAROZO.X4D.CAT.Extended;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.FreeText
{
	/// <summary>
	/// Contains a part of the recognized text together with accessor methods. 
	/// </summary>
	public class SubText : ISubText
	{
		/// <summary>
		/// Beg is inclusive and End exclusive, so Length is End minus Beg.
		/// </summary>
		internal int Beg, End;
		internal FreeText _oFreeText;
		internal List<Segment> _oSegList;
		Box _oBox;

		internal SubText(FreeText oFreeText)
		{
			_oFreeText = oFreeText;
		}

		/// <summary>
		/// Create an instance of a part of recognized text.<para>
		/// Internal use only!</para>
		/// </summary>
		internal SubText(FreeText oFreeText, int iBeg, int iEnd)
		{
			// Clamps the range to the text: negatives become 0, an End past the size becomes the
			// size, and Beg past End collapses the range. Example: with size 50, (-3, 80) becomes
			// 0 to 50.
			_oFreeText = oFreeText;
			if (iBeg < 0) iBeg = 0;
			if (iEnd < 0 || iEnd > _oFtxt.Size()) iEnd = _oFtxt.Size();
			if (iBeg > iEnd) iBeg = iEnd;
			Beg = iBeg;
			End = iEnd;
		}

		internal int LocalPageIndex
		{
			get { return _oFreeText.GetLocalPageIndex(Beg); }
		}

		/// <summary>
		/// The segment list is built once and cached; later calls wrap the same list in a new
		/// collection.
		/// </summary>
		SegmentCollection GetSegments()
		{
			_oFreeText.CheckDisposed("SubText.GetSegments()");
			if (_oSegList != null) return new SegmentCollection(_oSegList);

			_oSegList = new List<Segment>();

			int iBeg = CharIndex;
			int iCnt = 0;
			int iEnd = 0;
			while (iBeg < End)
			{
				// Moves iBeg to the next segment start and iEnd to its end; the loop stops when
				// either cannot be found before End.
				if (!_oFtxt.FirstSegBeg(ref iBeg, iBeg, End)) break;
				if (!_oFtxt.FirstSegEnd(ref iEnd, iBeg, End)) break;
				var seg = _oFreeText.GetSegment(iBeg, iEnd, iCnt);
				_oSegList.Add(seg);
				iBeg = iEnd;
				iCnt++;
			}
			return new SegmentCollection(_oSegList);
		}

		SegmentCollection _GetSegments(Region oRegion)
		{
			List<Segment> _oSegs = new List<Segment>();
			int mode = oRegion.SnippingMode;
			int items = oRegion.SnippingItems;
			int pcnt = _oFtxt.PageCount();
			// Limits the range to the region's pages: Beg is raised to the first page start, End
			// lowered to the start of the end page.
			int fbeg = Beg;
			int x = _oFtxt.PageBeg(oRegion.PageBeg(pcnt));
			if (fbeg < x) fbeg = x;

			int fend = End;
			x = _oFtxt.PageBeg(oRegion.PageEnd(pcnt));
			if (fend > x) fend = x;

			int iPgNo = _oFtxt.CharToPage(fbeg);
			// A start beyond the last page yields an empty collection.
			if (iPgNo >= _oFtxt.PageCount()) return new SegmentCollection(_oSegs);
			Page oPage = _oFreeText.Pages[iPgNo];
			// The region is in percent of a page; it is scaled using the size of the page where
			// the range starts.
			oRegion = oRegion.FromPercent(oPage.Width, oPage.Height);

			IntRange[] r = _oFtxt.GetSubTxtRanges(fbeg, fend, oRegion.GetInclBoxes(), oRegion.GetExclBoxes(), mode, items);
			int iCnt = 0;
			// Segment numbers run on across all ranges, not restarting at zero per range.
			foreach (IntRange R in r)
			{
				IntRange[] s = _oFtxt.SplitIntoSegments(R.Beg, R.End);
				foreach (IntRange S in s)
				{
					var seg = _oFreeText.GetSegment(S.Beg, S.End, iCnt);
					_oSegs.Add(seg);
					iCnt++;
				}
			}
			return new SegmentCollection(_oSegs);
		}

		internal SegmentCollection SplitForkedMatch()
		{
			List<Segment> _oSegs = new List<Segment>();
			IntRange[] r = _oFtxt.SplitForkedMatch(Beg, End);
			int iCnt = 0;
			foreach (IntRange R in r)
			{
				var seg = _oFreeText.GetSegment(R.Beg, R.End, iCnt);
				_oSegs.Add(seg);
				iCnt++;
			}
			return new SegmentCollection(_oSegs);
		}

		/// <summary>
		/// With recognition aliases on, the display name is first turned into a recognition id
		/// before its index is looked up.
		/// </summary>
		internal int GetCommonLineIndex()
		{
			// Get reco name
			string sRecId = _oFreeText._sReco;
			if (_oFreeText._bUseRecoAlias) sRecId = _oFreeText._oPages.RecoIdFromDispName(PageIndex, sRecId);
			int iRecIdx = _oFreeText._oPages.RecoIndex(sRecId);
			
			// Get common line number
			return _oFreeText._oPages.CommLineIdx(iRecIdx, PageIndex, LocalLineIndex, true);
		}

		/// <summary>
		/// Get the index of the first character of the snippet segment
		/// which contains the current subtext.
		/// </summary>
		internal int GetSegBeg()
		{
			return _oFtxt.GetSegBeg(Beg, 0, End);
		}

		/// <summary>
		/// Get the index of the last character of the snippet segment
		/// which contains the current subtext.
		/// </summary>
		internal int GetSegEnd()
		{
			// Starts from the last character, End minus 1, so this only makes sense for a
			// non-empty subtext.
			return _oFtxt.GetSegEnd(End - 1, Beg, _oFtxt.Size());
		}

		internal Internal.Box GetBox()
		{
			// The box is computed once and cached, assuming Beg and End do not change afterwards.
			if (_oBox == null) _oBox = _oFreeText.GetBox(Beg, End);
			return _oBox;
		}

		internal string ToString(bool bBest)
		{
			return _oFreeText.ToString(bBest, Beg, End);
		}

		internal Ftxt _oFtxt
		{
			get{return _oFreeText._oFtxt;}
		}

		/// <summary>
		/// Gets the length of this object.
		/// </summary>
		public int Length
		{
			get{return End - Beg;}
		}

		/// <summary>
		/// Gets the value of the result column as a string.
		/// </summary>
		public virtual string Value
		{
			get{return ToString(false);}
		}

		/// <summary>
		/// Returns the string representation of the input object.
		/// </summary>
		/// <returns>The string representation of the object.</returns>
		public override string ToString()
		{
			return ToString(true);
		}

		/// <summary>
		/// Implicit conversion of SubText to string.
		/// </summary>
		/// <param name="o">The object to convert.</param>
		/// <returns>The string value of the object.</returns>
		public static implicit operator string(SubText o)
		{
			// A null SubText converts to null, not to an empty string.
			if(o!=null)return o.ToString();return null;
		}

		/// <summary>
		/// Gets the bounding rectangle coordinates in pixels.
		/// </summary>
		public virtual Rectangle BoundingBox
		{
			get{return GetBox().Rectangle;}
		}

		/// <summary>
		/// Gets the index of the page on which this object is located.
		/// </summary>
		public int PageIndex
		{
			get{return _oFreeText.GetPageIndex(Beg);}
		}

		/// <summary>
		/// Gets the number of pages over which this object occupies.
		/// </summary>
		public int PageCount
		{
			get{return _oFtxt.PageCnt(Beg, End);}
		}

		/// <summary>
		/// Gets the line index of this object.<para>
		/// The first line on the first page is index zero, the second in index one etc.</para>
		/// </summary>
		public int LineIndex
		{
			get{return _oFreeText.GetLineIndex(Beg);}
		}

		/// <summary>
		/// Gets the number of lines over which this object occupies.
		/// </summary>
		public int LineCount
		{
			get{return _oFtxt.LineCnt(Beg, End);}
		}

		/// <summary>
		/// Gets the local line index of this object.<para>
		/// Returns the line index relative to the page offset to which the line number belongs to.</para>
		/// </summary>
		public int LocalLineIndex
		{
			// The local index is the global line index minus the first line index of its page.
			get{if (_oFtxt == null) return -1;return LineIndex - _oFtxt.PageLineBeg(LocalPageIndex);}
		}

		/// <summary>
		/// Gets the common line index of this object.
		/// </summary>
		public int CommonLineIndex
		{
			get{return GetCommonLineIndex();}	
		}

		/// <summary>
		/// Gets the index of the first character of this subtext.<para>
		/// The first character in a text file is index zero, the second in index one etc.</para>
		/// </summary>
		public int CharIndex
		{
			get{return Beg;}
		}

		/// <summary>
		/// Gets one past the index of the last character of this subtext.<para>
		/// The first character in a text file is index zero, the second in index one etc.</para>
		/// </summary>
		public int CharIndexBehind
		{
			get{return End;}
		}

		/// <summary>
		/// Gets the index of the column on which this object is located.
		/// </summary>
		public int ColumnIndex
		{
			get{return _oFreeText.GetColIndex(Beg);}
		}

		/// <summary>
		/// Gets the object on which this subtext is located.
		/// </summary>
		public FreeText FreeText
		{
			get{return _oFreeText;}
		}

		/// <summary>
		/// Tests, if a snippet segment starts at this subtext.
		/// </summary>
		public bool StartsAtSegment
		{
			// An empty subtext never counts as starting or ending at a segment, which also keeps
			// End minus 1 from being used.
			get { return Beg < End && GetSegBeg() == Beg; }
		}

		/// <summary>
		/// Tests, if a snippet segment ends at this object.
		/// </summary>
		public bool EndsAtSegment
		{
			get { return Beg < End && GetSegEnd() == End; }
		}

		/// <summary>
		/// This is a User property which can be used for any purpose
		/// so long as the data doesn't change during the lifetime
		/// of the data objects.
		/// </summary>
		public object UserTag { get; set; }

		/// <summary>
		/// Gets the segments of this subtext.
		/// </summary>
		public SegmentCollection Segments
		{
			get { return GetSegments(); }
		}

		/// <summary>
		/// Gets the segments inside a rectangle.
		/// </summary>
		/// <param name="oRectangle">The rectangle to intersect.</param>
		public SegmentCollection GetSegments(Rectangle oRectangle)
		{
			return GetSegments(new Region(oRectangle));
		}

		/// <summary>
		/// Gets the segments inside a list of rectangles.
		/// </summary>
		/// <param name="oRectangles">The rectangles to intersect.</param>
		public SegmentCollection GetSegments(Rectangle[] oRectangles)
		{
			return GetSegments(new Region(oRectangles));
		}

		/// <summary>
		/// Gets the segments inside a region.<para>
		/// The region is given as percent position of the page,
		/// which is 100% width and height.
		/// Rectangles are not mirrored upon page properties like orientation.
		/// Values less than zero or more than 100 are not accepted.</para>
		/// </summary>
		/// <param name="oRegion">The region to intersect.</param>
		public SegmentCollection GetSegments(Region oRegion)
		{
			return _GetSegments(oRegion);
		}

		// Count characters by character set
		/// <summary>
		/// Count characters of the current subtext by character set.
		/// </summary>
		/// <param name="oCharSet">The character set.</param>
		/// <returns>The number of matching characters.</returns>
		public int CountCharacters(CharSet oCharSet)
		{
			return _oFtxt.CountCharSet(Beg, End, (string)oCharSet);
		}
	}
}
