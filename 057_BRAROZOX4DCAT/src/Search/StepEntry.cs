/*
 * Records search steps as a backward-linked chain: each StepEntry holds the capture found in its
 * step, that step's distance and a link to the step before it. A StepResult collects the chain
 * tips, each standing for one complete solution; SimpleSearchResult.Init turns each tip into a
 * CaptureStack by following the parent links from the root. Entries are shared by reference, so a
 * parent may be part of several chains.
 */
using BRAROZO.X4D.CAT.Extended;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.Search;
using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Search
{
	//-----------------------------------------------------------------------------
	//intermediate result of one step
	//-----------------------------------------------------------------------------
	internal class StepEntry
	{
		/// <summary>
		/// Distance added for this step alone; CaptureStack.Add sums it along the chain.
		/// </summary>
		internal int _iDist;
		internal Capture _oEntry;
		/// <summary>
		/// Null at the root of a chain.
		/// </summary>
		internal StepEntry _oParent;

		internal int Idx
		{
			get;
			set;
		}

		//-----------------------------------------------------------------------------
		//console dump for debugging, parents first
		//-----------------------------------------------------------------------------
		internal void Prt ()
		{
			// Recursion prints the root step first, so the output runs from the first capture to
			// the last.
			if (_oParent != null)
			{
				_oParent.Prt ();
			}
			if (_oEntry != null)
			{
				_oEntry.Prt ();
			}
		}
	}

	internal class StepResult
	{
		internal List<StepEntry> _oEntries = new List<StepEntry>();
		//-----------------------------------------------------------------------------
		//append all entries of another result
		//-----------------------------------------------------------------------------
		internal void Add (StepResult oSearchResult)
		{
			if (oSearchResult == null)
			{
				return;
			}

			// Copies references only, so both results hold the same StepEntry objects.
			foreach (StepEntry oEntry in oSearchResult._oEntries)
			{
				_oEntries.Add (oEntry);
			}
		}

		//-----------------------------------------------------------------------------
		//number of results
		//-----------------------------------------------------------------------------
		internal int Count
		{
			get
			{
				return _oEntries.Count;
			}
		}
	}
}
