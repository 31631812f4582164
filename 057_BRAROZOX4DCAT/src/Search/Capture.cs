/*
 * Holds one matched span of a free text (Beg to End) together with its search result string, an
 * integer distance in hundredths, a hit index, a probability in hundredths and a best flag. Static
 * comparers order captures by position, by hit index or by distance. FilterSame relies on that
 * order to collapse overlapping or identical captures into the better one. When a visualization is
 * attached, it supplies the box, bounding rectangle, value and string in place of the underlying
 * text span.
 */
using BRAROZO.X4D.CAT.Extended;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.Search;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace BRAROZO.X4D.CAT.Search
{
	[StructLayout (LayoutKind.Sequential), Guid ("0FAC1D7B-F279-461A-89F7-672EFF5D6422"), ComVisible (false)]
	public class Capture : SubText, IMatch
	{
		/// <summary>
		/// When set, this overrides Box, BoundingBox, Value and ToString.
		/// </summary>
		internal Visualization _oVisual;
		/// <summary>
		/// Exposed as Result; CaptureList.MarkBestDate parses it as a date.
		/// </summary>
		internal string _sResult;
		/// <summary>
		/// Distance in hundredths, lower is better; Deviation divides it by 100 and CaptureStack
		/// sums it into its own _iDist.
		/// </summary>
		internal int _iDist;
		/// <summary>
		/// Hit number in the search index; CmpIdx uses it as a tie-breaker and CmpNLIST uses it as
		/// the leading key.
		/// </summary>
		internal int _iIdx;
		/// <summary>
		/// Set by the CaptureList.Mark* methods; CaptureStack.Best reads it from the stack's last
		/// capture.
		/// </summary>
		internal bool _bBest;
		/// <summary>
		/// Starts at 100, so Probability reads 1.0 unless this is changed.
		/// </summary>
		internal int _iProb = 100;

		//-----------------------------------------------------------------------------
		//constructor
		//-----------------------------------------------------------------------------
		internal Capture (FreeText.FreeText oFreeText, int iBeg, int iEnd) : base (oFreeText, iBeg, iEnd)
		{
		}


		//-----------------------------------------------------------------------------
		//write to console
		//-----------------------------------------------------------------------------
		internal void Prt ()
		{
			Console.WriteLine ("Page {0}, Line {1}: {2} ({3}:{4}) {5}", PageIndex, LocalLineIndex, ToString (), _iDist, Result, GetBox ().ToString ());
		}

		#region Static Methods

		//compare two Capture geometrically
		//------------------------------------------------------------------------------
		internal static int CmpGeom (Capture x, Capture y)
		{
			// Orders by start offset, then by end offset, e.g. spans 5–9 and 5–12 give 9 − 12 =
			// −3, so the shorter span sorts first.
			int iRslt = x.Beg - y.Beg;
			if (iRslt == 0)
			{
				return x.End - y.End;
			}
			return iRslt;
		}

		/// <summary>
		/// Equal spans found by different hits are ordered by ascending hit index, so FilterSame
		/// meets them next to each other.
		/// </summary>
		internal static int CmpIdx (Capture x, Capture y)
		{
			int iRslt = CmpGeom (x, y);
			if (iRslt == 0)
			{
				return x._iIdx - y._iIdx;
			}
			return iRslt;
		}

		//-----------------------------------------------------------------------------
		//compare led by index
		//-----------------------------------------------------------------------------
		internal static int CmpNLIST (Capture x, Capture y)
		{
			// Hit index leads, then lower distance, then position, so all alternatives of one hit
			// stay together with the closest match first.
			int iRslt = x._iIdx - y._iIdx;
			if (iRslt != 0)
			{
				return iRslt;
			}
			iRslt = x._iDist - y._iDist;
			if (iRslt == 0)
			{
				return CmpGeom (x, y);
			}
			return iRslt;
		}

		//-----------------------------------------------------------------------------
		//check whether a capture intersects with another one
		//-----------------------------------------------------------------------------
		internal bool Intersect (Capture x)
		{
			// Captures whose text was built from a string never count as overlapping, so
			// FilterSame keeps all of them.
			if (_oFreeText._oFtxt.IsFromString)
			{
				return false;
			}
			if (x._oFreeText._oFtxt.IsFromString)
			{
				return false;
			}
			// A strict overlap test: spans that only touch, such as 0–5 and 5–8, do not intersect.
			return x.End > Beg && End > x.Beg;
		}

		//-----------------------------------------------------------------------------
		//simple check whether two captures have the same location and length 
		//-----------------------------------------------------------------------------
		internal bool Same (Capture x)
		{
			// As in Intersect, captures from string-built text never match, so they survive
			// filtering.
			if (_oFreeText._oFtxt.IsFromString)
			{
				return false;
			}
			if (x._oFreeText._oFtxt.IsFromString)
			{
				return false;
			}
			return x.Beg == Beg && x.End == End;
		}

		//-----------------------------------------------------------------------------
		//return best of two alternatives
		//-----------------------------------------------------------------------------
		internal bool Better (Capture x)
		{
			// The lower distance wins; on equal distance the longer span wins; a full tie returns
			// false, so the capture already kept stays.
			int iRslt = _iDist - x._iDist;
			if (iRslt != 0)
			{
				return iRslt < 0;
			}
			return Length > x.Length;
		}

		//-----------------------------------------------------------------------------
		//filter based on intersection
		//-----------------------------------------------------------------------------
		internal static List<Capture> FilterSame (List<Capture> o, bool bStrongly)
		{
			// Sorts the caller's list in place; the single pass below compares each capture only
			// with the last one kept, which is only enough because of this ordering.
			o.Sort (CmpIdx);
			List<Capture> oFilterd = new List<Capture> ();
			int iCount;
			foreach (Capture oCapture in o)
			{
				iCount = oFilterd.Count;
				if (iCount == 0)
				{
					oFilterd.Add (oCapture);
					continue;
				}
				// True merges any overlapping captures, false merges only those with identical
				// start and end.
				if (bStrongly)
				{
					if (!oCapture.Intersect (oFilterd[iCount - 1]))
					{
						oFilterd.Add (oCapture);
						continue;
					}
				}
				else
				{
					if (!oCapture.Same (oFilterd[iCount - 1]))
					{
						oFilterd.Add (oCapture);
						continue;
					}
				}
				// The winner takes the last slot and becomes the reference for the next capture,
				// e.g. 0–5 (dist 30), then 3–8 (dist 10), then 7–9 (dist 20) with overlap merging
				// leave only 3–8.
				if (oCapture.Better (oFilterd[iCount - 1]))
				{
					oFilterd[iCount - 1] = oCapture;
				}
			}
			return oFilterd;
		}

		//-----------------------------------------------------------------------------
		//geometrically sort a capture list
		//-----------------------------------------------------------------------------
		internal static void SortNLIST (List<Capture> o)
		{
			o.Sort (CmpNLIST);
		}

		#endregion Static Methods

		#region Properties
		//-----------------------------------------------------------------------------
		//internal bounding box
		//-----------------------------------------------------------------------------
		internal Box Box
		{
			get
			{
				// The visualization's box takes precedence over the box computed from the text
				// span.
				if (_oVisual != null)
				{
					return _oVisual.Box;
				}
				return GetBox ();
			}
		}

		public string Result
		{
			get
			{
				return _sResult;
			}
		}

		//-----------------------------------------------------------------------------
		//geometrical distance from specimen
		//-----------------------------------------------------------------------------
		public double Deviation
		{
			get
			{
				// For example, _iDist 250 reads as 2.5.
				return _iDist / 100.0;
			}
		}
		//-----------------------------------------------------------------------------
		//probability/quality of the match
		//-----------------------------------------------------------------------------
		public double Probability
		{
			get
			{
				return _iProb / 100.0;
			}
		}

		//-----------------------------------------------------------------------------
		//number of hit in search index
		//-----------------------------------------------------------------------------
		public int Index
		{
			get
			{
				return _iIdx;
			}
		}

		//-----------------------------------------------------------------------------
		//is this the best alternative?
		//-----------------------------------------------------------------------------
		public bool Best
		{
			get
			{
				return _bBest;
			}
		}

		public override Rectangle BoundingBox
		{
			get
			{
				if (_oVisual != null)
				{
					return _oVisual.Box.Rectangle;
				}
				return base.BoundingBox;
			}
		}

		public override string Value
		{
			get
			{
				if (_oVisual != null)
				{
					return _oVisual.Value;
				}
				return base.Value;
			}
		}

		public override string ToString ()
		{
			if (_oVisual != null)
			{
				return _oVisual.String;
			}
			return base.ToString ();
		}

		//-----------------------------------------------------------------------------
		//corresponding subtext without result
		//-----------------------------------------------------------------------------
		public SubText SubText
		{
			get
			{
				// Builds a new SubText over the same range on each call, without the result or the
				// visualization.
				return new SubText (_oFreeText, Beg, End);
			}
		}
		#endregion Properties
	}
}
