/*
 * Groups captures into solutions and filters them. A CaptureList holds the alternative captures
 * for one search item, ranks lists by score and error, and can mark one capture as best according
 * to a selection mode. A CaptureStack is one solution made of several captures; it carries their
 * summed distance, a strategy index and a row index, and it has geometric and distance comparers
 * used by Filter. SimpleSearchResult builds stacks either from CaptureLists or from StepEntry
 * chains, merges other results while renumbering their indices, and replaces its list with the
 * filtered one. The public collections are read-only wrappers around the internal lists.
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
	public class CaptureCollection : System.Collections.ObjectModel.ReadOnlyCollection<Search.Capture>
	{
		internal CaptureCollection (System.Collections.Generic.IList<Search.Capture> oList) : base (oList)
		{
		}
	}

	public class SimpleSearchResult
	{
		/// <summary>
		/// Replaced wholesale by Init and Filter, so earlier references to the list stay on the old
		/// one.
		/// </summary>
		internal List<CaptureStack> _oEntries = new List<CaptureStack>();

		// For debugging purposes
		internal void Prt ()
		{
			foreach (CaptureStack oStack in _oEntries)
			{
				oStack.Prt ();
				Console.WriteLine ("----------");
			}
		}

		//-----------------------------------------------------------------------------
		//create singles captureStacks from multiple Capture lists
		//-----------------------------------------------------------------------------
		internal void Init (List<CaptureList> oSearchResult)
		{
			// Each CaptureList becomes one stack that references the list's own List of captures;
			// its distance is the sum of the capture distances and its index is its position.
			// Strategy and row stay at −1.
			_oEntries = new List<CaptureStack> ();
			CaptureStack oStack;
			foreach (CaptureList oList in oSearchResult)
			{
				oStack = new CaptureStack ();
				oStack._oStack = oList._oEntries;
				foreach (Capture oCapture in oList._oEntries)
				{
					oStack._iDist += oCapture._iDist;
				}
				oStack._iIdx = _oEntries.Count;
				_oEntries.Add (oStack);
			}
		}
		//-----------------------------------------------------------------------------
		//create singles captureStacks from multiple Single Entries
		//-----------------------------------------------------------------------------
		internal void Init (StepResult oStepResult)
		{
			// Each StepEntry is the tip of a parent chain; CaptureStack.Add walks that chain so
			// the stack lists the captures from the root step to the tip.
			_oEntries = new List<CaptureStack> ();
			CaptureStack oStack;
			//each entry represent a unique solution
			foreach (StepEntry oEntry in oStepResult._oEntries)
			{
				oStack = new CaptureStack ();
				oStack.Add (oEntry);
				oStack._iIdx = _oEntries.Count;
				_oEntries.Add (oStack);
			}
		}


		/// <summary>
		/// Renumbers the incoming stacks by the current count so indices stay unique, e.g. with 3
		/// entries here, incoming indices 0 and 1 become 3 and 4. This changes the other result's
		/// stack objects themselves.
		/// </summary>
		internal void Add (SimpleSearchResult oSimpleResult)
		{
			if (oSimpleResult == null)
			{
				return;
			}
			int iOffset = _oEntries.Count;
			foreach (CaptureStack oStack in oSimpleResult._oEntries)
			{
				if (oStack != null)
				{
					oStack._iIdx += iOffset;
					_oEntries.Add (oStack);
				}
			}
		}

		/// <summary>
		/// Unlike the other Add, the stack's _iIdx is left unchanged.
		/// </summary>
		internal void Add (CaptureStack oCaptureStack)
		{
			if (oCaptureStack == null)
			{
				return;
			}
			_oEntries.Add (oCaptureStack);
		}

		internal int Count
		{
			get
			{
				return _oEntries.Count;
			}
		}

		internal void Filter (bool bSame, bool bStrongly, bool bPreferStrategy, bool bAllRows)
		{
			_oEntries = CaptureStack.Filter (_oEntries, bSame, bStrongly, bPreferStrategy, bAllRows);
		}

		public CaptureStackCollection CaptureStacks
		{
			get
			{
				// A new read-only wrapper on each call; it reflects _oEntries as it is at that
				// moment.
				return new CaptureStackCollection (_oEntries);
			}
		}
	}

	public class CaptureStackCollection : System.Collections.ObjectModel.ReadOnlyCollection<CaptureStack>
	{
		internal CaptureStackCollection (System.Collections.Generic.IList<CaptureStack> oList) : base (oList)
		{
		}
	}

	internal class CaptureStackCmp : System.Collections.Generic.IComparer<CaptureStack>
	{
		/// <summary>
		/// Orders by summed distance, then by creation index, e.g. Doubt 40 sorts before 55
		/// regardless of index.
		/// </summary>
		public int Compare (CaptureStack x, CaptureStack y)
		{
			int iRslt = x.Doubt - y.Doubt;
			if (iRslt != 0)
			{
				return iRslt;
			}
			return x._iIdx - y._iIdx;
		}
	}

	[StructLayout (LayoutKind.Sequential), Guid ("8A5FC56D-C138-437B-BE92-D16690C67CAE"), ComVisible (false)]
	public class CaptureStack
	{

		/// <summary>
		/// Sum of capture or step distances, lower is better; exposed as Doubt.
		/// </summary>
		internal int _iDist;
		/// <summary>
		/// Exposed as Quality; nothing in this class assigns it.
		/// </summary>
		internal int _iQual;
		/// <summary>
		/// Position at creation; SimpleSearchResult.Add shifts it when results are merged.
		/// </summary>
		internal int _iIdx;
		/// <summary>
		/// Last tie-breaker in CmpRow.
		/// </summary>
		internal int _iSortIdx;
		internal List<Capture> _oStack = new List<Capture>();
		/// <summary>
		/// −1 until assigned; lower values win in CmpRow and Better.
		/// </summary>
		internal int _iStrategy = -1;
		/// <summary>
		/// −1 until assigned; with bAllRows, Filter only merges stacks that have the same row.
		/// </summary>
		internal int _iRow = -1;

		private int _GetCommonLine ()
		{
			// An empty or null stack reports −1.
			if (_oStack == null || _oStack.Count == 0)
			{
				return -1;
			}

			// Takes the smallest CommonLineIndex over all captures, e.g. 7, 4 and 9 give 4.
			int iShared = _oStack[0].CommonLineIndex;
			for (int i = 1 ; i < _oStack.Count ; i++)
			{
				iShared = Math.Min (iShared, _oStack[i].CommonLineIndex);
			}
			return iShared;
		}

		private System.Collections.Generic.HashSet<int> _Lines ()
		{
			// Builds a new set of distinct local line indices on each call, so changing it does
			// not affect the stack.
			System.Collections.Generic.HashSet<int> oRslt = new HashSet<int> ();

			foreach (Capture oCapture in Captures)
			{
				oRslt.Add (oCapture.LocalLineIndex);
			}

			return oRslt;
		}

		//-----------------------------------------------------------------------------
		//console dump for debugging
		//-----------------------------------------------------------------------------
		internal void Prt ()
		{
			for (int i = 0 ; i < _oStack.Count ; i++)
			{
				_oStack[i].Prt ();
			}
		}

		//-----------------------------------------------------------------------------
		//total length of capture stack
		//-----------------------------------------------------------------------------
		internal int Len ()
		{
			int iRslt = 0;
			for (int i = 0 ; i < _oStack.Count ; i++)
			{
				iRslt += _oStack[i].Length;
			}
			return iRslt;
		}

		/// <summary>
		/// Null is ignored; otherwise the capture's distance is added to the total.
		/// </summary>
		internal void Add (Capture oCapture)
		{
			if (oCapture == null)
			{
				return;
			}
			_oStack.Add (oCapture);
			_iDist += oCapture._iDist;
		}

		/// <summary>
		/// Recursing into the parent first puts the captures in order from the root step to this
		/// one. The step's own _iDist is added, not the capture's. A step without a capture adds
		/// nothing, not even its distance.
		/// </summary>
		internal void Add (StepEntry oStepEntry)
		{
			if (oStepEntry == null)
			{
				return;
			}
			Add (oStepEntry._oParent);
			if (oStepEntry._oEntry == null)
			{
				return;
			}
			_oStack.Add (oStepEntry._oEntry);
			_iDist += oStepEntry._iDist;
		}

		//-----------------------------------------------------------------------------
		//compare geometrically lower to higher index, vertically first
		//-----------------------------------------------------------------------------
		private static int CmpGeomDiff (CaptureStack x, CaptureStack y)
		{
			// Compares captures pairwise by line index, then by the left edge of the bounding box,
			// up to the shorter stack's length, so stacks that differ only by extra trailing
			// captures compare equal here.
			int i, iRslt;
			Rectangle oRct;
			for (i = 0 ; i < x._oStack.Count ; i++)
			{
				if (i >= y._oStack.Count)
				{
					break;
				}
				iRslt = x._oStack[i].LineIndex - y._oStack[i].LineIndex;
				if (iRslt != 0)
				{
					return iRslt;
				}
				oRct = x._oStack[i].BoundingBox;
				iRslt = oRct.Left - y._oStack[i].BoundingBox.Left;
				if (iRslt != 0)
				{
					return iRslt;
				}
			}
			return 0;
		}

		/// <summary>
		/// Like CmpGeomDiff, but compares the text offsets of each capture pair through
		/// Capture.CmpGeom.
		/// </summary>
		private static int CmpGeomSame (CaptureStack x, CaptureStack y)
		{
			int i, iRslt;
			for (i = 0 ; i < x._oStack.Count ; i++)
			{
				if (i >= y._oStack.Count)
				{
					break;
				}
				iRslt = Capture.CmpGeom (x._oStack[i], y._oStack[i]);
				if (iRslt != 0)
				{
					return iRslt;
				}
			}
			return 0;
		}

		private static int CmpRow (CaptureStack x, CaptureStack y)
		{
			//examine row and then strategy index
			int iRslt = x._iRow - y._iRow;
			if (iRslt != 0)
			{
				return iRslt;
			}
			iRslt = x._iStrategy - y._iStrategy;
			if (iRslt != 0)
			{
				return iRslt;
			}
			return x._iSortIdx - y._iSortIdx;
		}


		private static int CmpDist (CaptureStack x, CaptureStack y)
		{
			// A lower summed distance sorts first; equal sums fall back to row, strategy and sort
			// index.
			int iRslt = x._iDist - y._iDist;
			if (iRslt == 0)
			{
				return CmpRow (x, y);
			}
			return iRslt;
		}

		internal static int CmpDistDiff (CaptureStack x, CaptureStack y)
		{
			// Position first, so stacks at the same place end up next to each other, with the best
			// distance first, for Filter.
			int iRslt = CmpGeomDiff (x, y);
			if (iRslt == 0)
			{
				return CmpDist (x, y);
			}
			return iRslt;
		}

		internal static int CmpDistSame (CaptureStack x, CaptureStack y)
		{
			int iRslt = CmpGeomSame (x, y);
			if (iRslt == 0)
			{
				return CmpDist (x, y);
			}
			return iRslt;
		}

		internal static int CmpRowDiff (CaptureStack x, CaptureStack y)
		{
			//different rows else same rows
			int iRslt = CmpGeomDiff (x, y);
			if (iRslt == 0)
			{
				return CmpRow (x, y);
			}
			return iRslt;
		}

		internal static int CmpRowSame (CaptureStack x, CaptureStack y)
		{
			int iRslt = CmpGeomSame (x, y);
			if (iRslt == 0)
			{
				return CmpRow (x, y);
			}
			return iRslt;
		}

		//-----------------------------------------------------------------------------
		//one element intersects otherone
		//-----------------------------------------------------------------------------
		internal bool Intersect (CaptureStack x)
		{
			// Tests every pair of captures, so the cost is the product of the two stack sizes.
			foreach (Capture oCapture in _oStack)
			{
				foreach (Capture oRight in x._oStack)
				{
					if (oCapture.Intersect (oRight))
					{
						return true;
					}
				}
			}
			return false;
		}

		//-----------------------------------------------------------------------------
		//all memeber of one list are found in the other one
		//-----------------------------------------------------------------------------
		internal bool Same (CaptureStack x)
		{
			// Different sizes never match; otherwise each capture here needs a capture in x with
			// the same start and end.
			if (_oStack.Count != x._oStack.Count)
			{
				return false;
			}
			bool bFound;
			foreach (Capture L in _oStack)
			{
				bFound = false;
				foreach (Capture R in x._oStack)
				{
					//sloppy check result
					if (L.Same (R))
					{
						bFound = true;
						break;
					}
				}
				if (!bFound)
				{
					return false;
				}
			}
			//all members of left are part of right
			return true;
		}

		internal bool PartOf (CaptureStack x)
		{
			// Swapping the roles makes the test symmetric: the smaller stack is always checked
			// against the larger one.
			if (_oStack.Count > x._oStack.Count)
			{
				return x.PartOf (this);
			}
			bool bFound;
			foreach (Capture L in _oStack)
			{
				bFound = false;
				foreach (Capture R in x._oStack)
				{
					//sloppy check result
					if (L.Same (R))
					{
						bFound = true;
						break;
					}
				}
				if (!bFound)
				{
					return false;
				}
			}
			//all members of left are part of right
			return true;
		}

		internal bool Better (CaptureStack y, bool bPreferStrategy)
		{
			// The lower total distance wins outright, e.g. 30 beats 45 regardless of strategy or
			// length.
			int iRslt = _iDist - y._iDist;
			if (iRslt != 0)
			{
				return iRslt < 0;
			}
			//same sum of the distance
			if (bPreferStrategy)
			{
				// With bPreferStrategy, the lower strategy index wins before length is considered;
				// otherwise the greater total length wins first and the strategy index only breaks
				// the tie.
				iRslt = _iStrategy - y._iStrategy;
				if (iRslt != 0)
				{
					return iRslt < 0;
				}
				return Len () > y.Len ();
			}
			else
			{
				iRslt = Len () - y.Len ();
				if (iRslt != 0)
				{
					return iRslt > 0;
				}
				return _iStrategy < y._iStrategy;
			}
		}

		internal static List<CaptureStack> Filter (List<CaptureStack> o, bool bSame, bool bStrongly, bool bPreferStrategy, bool bAllRows)
		{
			// The sort puts candidates for merging next to each other: row first when bAllRows is
			// set, and offset or line position depending on bSame. The caller's list is sorted in
			// place.
			if (bAllRows)
			{
				if (bSame)
				{
					o.Sort (CmpRowSame);
				}
				else
				{
					o.Sort (CmpRowDiff);
				}
			}
			else if (bSame)
			{
				o.Sort (CmpDistSame);
			}
			else
			{
				o.Sort (CmpDistDiff);
			}
			List<CaptureStack> oFilterd = new List<CaptureStack> ();
			int iCount;
			foreach (CaptureStack oCapture in o)
			{
				iCount = oFilterd.Count;
				// A stack starts a new group when nothing is kept yet, when its row differs under
				// bAllRows, or when it neither overlaps (bStrongly) nor has the same spans as the
				// last kept stack.
				if (iCount == 0 || (bAllRows && oCapture._iRow != oFilterd[iCount - 1]._iRow) || (bStrongly ? !oCapture.Intersect (oFilterd[iCount - 1]) : !oCapture.Same (oFilterd[iCount - 1])))
				{
					oFilterd.Add (oCapture);
				}
				else
				{
					// Otherwise it takes the last slot only if Better prefers it; the stack kept
					// there becomes the reference for the following stacks.
					if (oCapture.Better (oFilterd[iCount - 1], bPreferStrategy))
					{
						oFilterd[iCount - 1] = oCapture;
					}
				}
			}
			return oFilterd;
		}

		private bool IsBest ()
		{
			// A null stack counts as best; otherwise the flag comes from the last capture alone.
			if (_oStack == null)
			{
				return true;
			}
			return AuxFct.Last (_oStack)._bBest;
		}

		//-----------------------------------------------------------------------------
		//sum oF all Distances
		//-----------------------------------------------------------------------------
		public int Doubt
		{
			get
			{
				return _iDist;
			}
		}

		//-----------------------------------------------------------------------------
		//product of all qualities
		//-----------------------------------------------------------------------------
		public int Quality
		{
			get
			{
				return _iQual;
			}
		}

		//-----------------------------------------------------------------------------
		//provide all captures
		//-----------------------------------------------------------------------------
		public CaptureCollection Captures
		{
			get
			{
				return new CaptureCollection (_oStack);
			}
		}

		//-----------------------------------------------------------------------------
		//which strategy created the stack
		//-----------------------------------------------------------------------------
		public int StrategyIndex
		{
			get
			{
				return _iStrategy;
			}
		}

		//-----------------------------------------------------------------------------
		//which row the stack belongs to
		//-----------------------------------------------------------------------------
		public int RowIndex
		{
			get
			{
				return _iRow;
			}
		}

		//-----------------------------------------------------------------------------
		//find first common line
		//-----------------------------------------------------------------------------
		public int FirstLine
		{
			get
			{
				return _GetCommonLine ();
			}
		}

		public System.Collections.Generic.HashSet<int> Lines
		{
			get
			{
				return _Lines ();
			}
		}

		//-----------------------------------------------------------------------------
		//was this the best alternative
		//-----------------------------------------------------------------------------
		public bool Best
		{
			get
			{
				return IsBest ();
			}
		}

		//mark alternatives that contradict other alternative with higher probability
		public bool Rejected
		{
			get;
			set;
		}
	}

	/// <summary>
	/// Holds the alternative captures for one search item, with the score and error that CmpNLIST
	/// ranks by.
	/// </summary>
	internal class CaptureList
	{
		internal int _iDist;
		internal int _iIdx;
		internal int _iRow;
		internal int _iLev;
		internal int _iY;
		internal int _iScore;
		internal int _iError;
		internal bool _bLast;
		internal List<Capture> _oEntries = new List<Capture>();

		//-----------------------------------------------------------------------------
		//number of captures
		//-----------------------------------------------------------------------------
		internal int Count
		{
			get
			{
				return _oEntries.Count;
			}
		}

		internal void Add (Capture oCapture)
		{
			// Null captures are ignored.
			if (oCapture != null)
			{
				_oEntries.Add (oCapture);
			}
		}

		internal Capture this[int i]
		{
			get
			{
				return _oEntries[i];
			}
		}

		//-----------------------------------------------------------------------------
		//boxes of all captures on a page
		//-----------------------------------------------------------------------------
		internal Box[] GetBoxArr (int iPage)
		{
			List<Box> oBoxes = new List<Box> ();
			for (int i = 0 ; i < _oEntries.Count ; i++)
			{
				Capture oCapture = _oEntries[i];
				if (oCapture.PageIndex == iPage)
				{
					oBoxes.Add (oCapture.Box);
				}
			}
			return oBoxes.ToArray ();
		}

		//-----------------------------------------------------------------------------
		//boxes of all captures on a page together with their list positions
		//-----------------------------------------------------------------------------
		internal Box[] GetBoxArr (int iPage, out int[] oIdx)
		{
			// Fills two parallel arrays: oIdx[k] is the position in _oEntries of the capture whose
			// box is returned at k.
			List<int> oIndices = new List<int> ();
			List<Box> oBoxes = new List<Box> ();
			for (int i = 0 ; i < _oEntries.Count ; i++)
			{
				Capture oCapture = _oEntries[i];
				if (oCapture.PageIndex == iPage)
				{
					oIndices.Add (i);
					oBoxes.Add (oCapture.Box);
				}
			}
			oIdx = oIndices.ToArray ();
			return oBoxes.ToArray ();
		}

		//-----------------------------------------------------------------------------
		//united box of the captures on a page, only the last one unless all are wanted
		//-----------------------------------------------------------------------------
		internal Box GetBox (int iPage, bool bAll)
		{
			Box oBox = new Box ();
			// Walks from the end; with bAll false only the last capture is examined, so if it lies
			// on another page the result is an empty Box.
			int i = _oEntries.Count;
			while (i-- > 0)
			{
				Capture oCapture = _oEntries[i];
				if (oCapture.PageIndex == iPage)
				{
					oBox.Swallow (oCapture.Box);
				}
				if (!bAll)
				{
					break;
				}
			}
			return oBox;
		}

		//-----------------------------------------------------------------------------
		//captures located on a page
		//-----------------------------------------------------------------------------
		internal CaptureList Select (int iPage)
		{
			// The new list shares the same Capture objects.
			CaptureList oList = new CaptureList ();
			foreach (Capture oCapture in _oEntries)
			{
				if (oCapture.PageIndex == iPage)
				{
					oList.Add (oCapture);
				}
			}
			return oList;
		}

		internal int PageIndex
		{
			get
			{
				// Needs at least one capture; an empty list makes the indexer throw.
				return _oEntries[0].PageIndex;
			}
		}

		internal Capture First
		{
			get
			{
				return _oEntries[0];
			}
		}

		internal Capture Last
		{
			get
			{
				return AuxFct.Last (_oEntries);
			}
		}

		internal void FilterSame (bool bSloppy)
		{
			_oEntries = Capture.FilterSame (_oEntries, bSloppy);
		}

		//-----------------------------------------------------------------------------
		//compare by score, then error, then index
		//-----------------------------------------------------------------------------
		internal static int CmpNLIST (CaptureList x, CaptureList y)
		{
			// Higher score first (note the reversed operands), then lower error, then lower index,
			// e.g. scores 8 and 5 give −3, so x comes first.
			int iRslt = y._iScore - x._iScore;
			if (iRslt != 0)
			{
				return iRslt;
			}
			iRslt = x._iError - y._iError;
			if (iRslt != 0)
			{
				return iRslt;
			}
			return x._iIdx - y._iIdx;
		}

		private void MarkGeometricalFirst ()
		{
			if (AuxFct.IsEmpty (_oEntries))
			{
				return;
			}
			// The strict comparison keeps the earlier entry on ties, so the smallest position
			// wins.
			Capture oBest = _oEntries[0];
			for (int i = 1 ; i < _oEntries.Count ; i++)
			{
				if (Capture.CmpIdx (oBest, _oEntries[i]) > 0)
				{
					oBest = _oEntries[i];
				}
			}
			oBest._bBest = true;
		}

		private void MarkGeometricalLast ()
		{
			if (AuxFct.IsEmpty (_oEntries))
			{
				return;
			}
			Capture oBest = _oEntries[0];
			for (int i = 1 ; i < _oEntries.Count ; i++)
			{
				// With <=, a later entry replaces an equal one, so the greatest position wins and
				// the last of equal captures is marked.
				if (Capture.CmpIdx (oBest, _oEntries[i]) <= 0)
				{
					oBest = _oEntries[i];
				}
			}
			oBest._bBest = true;
		}

		private void MarkMinimalIndex ()
		{
			if (AuxFct.IsEmpty (_oEntries))
			{
				return;
			}
			// Picks the lowest hit index, then the lowest distance, then the earliest position.
			Capture oBest = _oEntries[0];
			for (int i = 1 ; i < _oEntries.Count ; i++)
			{
				if (Capture.CmpNLIST (oBest, _oEntries[i]) > 0)
				{
					oBest = _oEntries[i];
				}
			}
			oBest._bBest = true;
		}

		//-----------------------------------------------------------------------------
		//mark the most recent or the oldest date
		//-----------------------------------------------------------------------------
		private void MarkBestDate (ESelection eMode)
		{
			if (AuxFct.IsEmpty (_oEntries))
			{
				return;
			}
			Capture oBest = _oEntries[0];
			// Each result is read in the search's "yyyy-MM-dd" form, whatever the current culture.
			DateTime dtBest = DateTime.Parse (oBest._sResult, System.Globalization.CultureInfo.InvariantCulture);
			for (int i = 1 ; i < _oEntries.Count ; i++)
			{
				DateTime dtCur = DateTime.Parse (_oEntries[i]._sResult, System.Globalization.CultureInfo.InvariantCulture);
				// The strict comparison keeps the first of several equal dates.
				if (eMode == ESelection.MostRecent ? dtCur > dtBest : dtCur < dtBest)
				{
					dtBest = dtCur;
					oBest = _oEntries[i];
				}
			}
			oBest._bBest = true;
		}

		//-----------------------------------------------------------------------------
		//mark the best alternative according to the selection mode
		//-----------------------------------------------------------------------------
		internal void MarkBest (ESelection eMode)
		{
			// Each mode sets the flag on at most one capture; Undefined and unknown modes mark
			// nothing.
			switch (eMode)
			{
				case ESelection.GeometricalFirst:
					MarkGeometricalFirst ();
					break;
				case ESelection.GeometricalLast:
					MarkGeometricalLast ();
					break;
				case ESelection.FirstInDatabase:
					MarkMinimalIndex ();
					break;
				case ESelection.MostRecent:
				case ESelection.Oldest:
					MarkBestDate (eMode);
					break;
				case ESelection.Undefined:
				default:
					break;
			}
		}
	}
}
