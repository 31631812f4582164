/*
 * Builds and fills line-item tables from recognized text candidates. The geometric path filters
 * each column's candidates and enumerates row-offset patterns relative to a key column. It narrows
 * them through a chain of reductions and writes the first surviving pattern into Workingtable.
 * AddRowsToTarget copies Workingtable rows into Targettable and then runs the table search fields.
 * PropagateCandidates maps those fields' candidates onto the existing target rows by vertical
 * position and fills them down or up through PropagateDown or PropagateUp. The fill routines share
 * a per-candidate array of row indices, built after column-bounded filtering and line sorting,
 * which they read as the start or end of each candidate's row range.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Xml.Linq;
using System.Xml.XPath;
using static DContextEngine.Context;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DFingerprint.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using Zendelor.Verify.Interop;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.SearchField2.Interface;
using Microsoft.VisualBasic;
using Match = System.Text.RegularExpressions.Match;
using Regex = System.Text.RegularExpressions.Regex;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
namespace DContextEngine.Finders
{
	public partial class TableFinder : ITableFinder
	{
		#region  ReduceOverlappingCandidates
		/// <summary>
		/// Removes patterns in which an item of one column, on a table row implied by the pattern,
		/// has a box intersecting an item of another column on the same implied row. The dictionary
		/// is changed in place and returned, and every surviving pattern's value is set to 0; with
		/// zero or one entry it is returned untouched. Pattern parts map to Candidates columns by
		/// skipping KeyIndex, so part 1 with key index 1 reads Candidates[2].
		/// </summary>
		private Dictionary<string, int> ReduceOverlappingCandidates(int KeyIndex, List<List<IRecoItem>> Candidates, Dictionary<string, int> CandidateLines, List<List<List<IRecoItem>>> CandidateColumns)
		{
			if (CandidateLines.Count == 0) return CandidateLines;
			if (CandidateLines.Count == 1) return CandidateLines;
			//try to reject combinations which have some ovelap
			for (int i = CandidateLines.Count - 1; i >= 0; i--)
			{
				// Keys are visited by position, last first, and the current key is removed only
				// after all of its columns have been checked.
				string currentPattern = CandidateLines.Keys.ElementAt(i);
				CandidateLines[currentPattern] = 0;
				string[] parts = currentPattern.Split(new[] {';'});
				bool hasOverlap = false;
				for (int colIdx = 0; colIdx < parts.Count(); colIdx++)
				{
					var pat = parts[colIdx];
					if (string.IsNullOrEmpty(pat)) continue;
					string[] colPattern = pat.Split(new[] {':'});
					// Each non-empty part has the form "trimmedIndex:relativeLine", with one part
					// per column other than the key, in column order. Only the relative line is
					// needed to align rows here.
					int absLine = int.Parse(colPattern[1]);
					var colCandidates = Candidates[colIdx < KeyIndex ? colIdx : colIdx + 1];
					for (int i2 = 0; i2 < colCandidates.Count; i2++)
					{
						var otherCandidate = colCandidates[i2];
						List<Rectangle> combinedBbox = new List<Rectangle>();
						if (otherCandidate == null) continue;
						combinedBbox.Add(otherCandidate.BoundingBox);
						int absLine2 = otherCandidate.Line;
						//only compare to others
						for (int otherIdx = 0; otherIdx < parts.Count(); otherIdx++)
						{
							if (otherIdx == colIdx) continue;
							if (parts[otherIdx].Length == 0) continue;
							string[] otherParts = parts[otherIdx].Split(new[] {':'});
							int otherLine = int.Parse(otherParts[1]);
							
							var otherCandidates = Candidates[otherIdx < KeyIndex ? otherIdx : otherIdx + 1];
							for (int n2 = 0; n2 < otherCandidates.Count; n2++)
							{
								var dummy = otherCandidates[n2];
								// Two columns are compared only on the same table row: the line of
								// the other column's item minus its offset must equal this item's
								// line minus this column's offset.
								if (dummy.Line - otherLine != absLine2 - absLine) continue;
								foreach (var v in combinedBbox)
								{
									if (dummy.BoundingBox.IntersectsWith(v))
									{
										// One intersecting pair is enough to drop the whole
										// pattern, so the breaks below leave every enclosing loop.
										hasOverlap = true;
										break;
									}
								}
								if (hasOverlap) break;
							}
							if (hasOverlap) break;
						}
						if (hasOverlap) break;
					}
					if (hasOverlap) break;
				}
				if (hasOverlap) CandidateLines.Remove(currentPattern);
			}
			return CandidateLines;
		}
		#endregion
		/// <summary>
		/// Returns one list per column, in the same column order, holding only the items on page
		/// PageNum. A column with no items on that page gets an empty list rather than being
		/// dropped, so column indices stay aligned with Candidates.
		/// </summary>
		private List<List<IRecoItem>> GetCandidates4Page(int PageNum, List<List<IRecoItem>> Candidates)
		{
			List<List<IRecoItem>> pageCandidates = new List<List<IRecoItem>>();
			for (int colIdx = 0; colIdx < Candidates.Count; colIdx++)
			{
				
				pageCandidates.Add(new List<IRecoItem>());
				for (int rowIdx = 0; rowIdx < Candidates[colIdx].Count; rowIdx++)
				{
					if (Candidates[colIdx][rowIdx].Page == PageNum)
					{
						pageCandidates[colIdx].Add(Candidates[colIdx][rowIdx]);
					}
				}
			}
			return pageCandidates;
		}
		
		/// <summary>
		/// Fills Workingtable by geometry alone: the key column's items define the rows, and each
		/// other column is placed by the first pattern that survives the reductions. If no pattern
		/// survives, the method returns before clearing Workingtable, so its earlier rows stay.
		/// Candidates is modified in place, with each column replaced by its filtered list.
		/// </summary>
		private void ProcessTableOnlyByColumnDefinitionsAndGeometry(string KeyColumn, List<List<IRecoItem>> Candidates, List<Dictionary<string, Rectangle>> HeaderPositions)
		{
			int keyColIdx = cpTable.Name2SearchField[KeyColumn].Index;
			
			Logger.Log("Starting geometrical table search with key column " + KeyColumn);
			List<IRecoItem> trimmedKeys = Candidates[keyColIdx];
			// trimmedKeys is the same list object as Candidates[keyColIdx] here, so any change
			// KeepBestKeys makes to the list is also seen through Candidates.
			KeepBestKeys(KeyColumn, trimmedKeys);
			
			List<List<List<IRecoItem>>> trimmedCandidates = new List<List<List<IRecoItem>>>();
			// The filtered key list is written back before the other columns are filtered with the
			// same Candidates and trimmedCandidates.
			trimmedKeys = GetFilteredColumn(keyColIdx, keyColIdx, Candidates, trimmedCandidates);
			Candidates[keyColIdx] = trimmedKeys;
			
			
			for (int colIdx = 0; colIdx < cpTable.SearchFields.Count; colIdx++)
			{
				if (colIdx != keyColIdx) Candidates[colIdx] = GetFilteredColumn(keyColIdx, colIdx, Candidates, trimmedCandidates);
			}
			
			List<List<IRecoItem>> pageCandidates = GetCandidates4Page(0, Candidates);
			bool aborted = false;
			// Page 0 is enumerated first with a cap of 60 combinations. That result is the
			// fallback when the all-pages enumeration, capped at 120, aborts, and it is the only
			// result for a one-page document.
			var startCandidates = BuildPermutations(keyColIdx, pageCandidates, trimmedCandidates, 60, out aborted);
			if (aborted) Logger.Log("Table Finder: Too many page 0 candidate combinations - continuing with first 60 only!");
			var allCandidates = startCandidates;
			if (RecoText.Pages.Count > 1)
			{
				allCandidates = BuildPermutations(keyColIdx, Candidates, trimmedCandidates, 120, out aborted);
				if (aborted) allCandidates = startCandidates;
			}
			
			// Each reduction narrows the output of the one before it. When several patterns
			// remain, only the first key in the dictionary is used.
			allCandidates = ReduceKeyOverlappingCandidates(keyColIdx, Candidates, allCandidates, trimmedCandidates);
			allCandidates = ReduceOverlappingCandidates(keyColIdx, Candidates, allCandidates, trimmedCandidates);
			allCandidates = Reduce2LongestTable(keyColIdx, Candidates, allCandidates, trimmedCandidates);
			allCandidates = Reduce2MinimalLineSpan(allCandidates);
			allCandidates = Reduce2MostTopLines(allCandidates);
			allCandidates = Reduce2MinimalDistance(allCandidates);
			if (allCandidates.Count == 0) return;
			Logger.Log("Using the first of " + allCandidates.Count + " patterns:");
			
			// Each element is one non-key column's trimmedIndex:relativeLine part, or empty when
			// that column has no placement.
			string[] linePattern = allCandidates.Keys.First().Split(new[] {';'});
			
			Workingtable.Rows.Clear();
			
			//Make table with trimmedCandidates
			for (int keyIdx = 0; keyIdx < trimmedKeys.Count; keyIdx++)
			{
				IRecoItem key = trimmedKeys[keyIdx];
				// HeaderPositions is indexed by page. A key is dropped only when a header for the
				// key column exists on its page and the key's box shares no x-range with it; the
				// test region spans the header's left and width over a height of 100000 from the
				// top.
				var hpage = HeaderPositions[key.Page];
				if (hpage.ContainsKey(KeyColumn))  // Follow table definition from DCDesigner - column pos must be within key
				{
					var p = hpage[KeyColumn];
					var region = new Rectangle(p.Left, 0, p.Width, 100000);
					if (Rectangle.Intersect(region, key.BoundingBox).IsEmpty)
					{
						Logger.Log("Skiping candidates of key " + key.Value + " because it does not fit into the key column");
						continue;
					}
				}

				IRow tRow = Workingtable.Rows.Create(-1);
				tRow.SetSheetRef(key.Page, ESheetSide.SsLeft);
				for (int colIdx = 0; colIdx < Candidates.Count; colIdx++)
				{
					if (colIdx == keyColIdx) continue;

					// Pattern parts skip the key column, so columns after the key read the part
					// one position earlier; with the key at 1, column 3 reads part 2.
					string absolutePattern = linePattern[colIdx < keyColIdx ? colIdx : colIdx - 1];
					if (absolutePattern.Length == 0) continue;
					string[] pattern = absolutePattern.Split(new[] {':'});
					int relativeLine = int.Parse(pattern[1]);
					int trimmedCandidateIndex = int.Parse(pattern[0]);
					IRecoItem clCandidate = null;
					int maxHeight = 0;
					// Within the pattern's trimmed group, an item on the key's page at exactly key
					// line plus relativeLine is taken at once, but only while no geometric match
					// has been chosen. Otherwise the item whose box overlaps most with a frame
					// shifted by relativeLine row heights wins.
					for (int clIndex = 0; clIndex < trimmedCandidates[colIdx][trimmedCandidateIndex].Count; clIndex++)
					{
						IRecoItem candidate = trimmedCandidates[colIdx][trimmedCandidateIndex][clIndex];
						if (candidate.Page != key.Page) continue;
						if (candidate.Line != key.Line + relativeLine)
						{
							//new concept: if the pattern is not correct we look for the overlapping candidate, y should have significant overlap
							//(then it may also be interpreted as row offset
							int h1 = key.BoundingBox.Height;
							int h2 = candidate.BoundingBox.Height;
							int h = Math.Max(h1, h2);
							// Example: key top 500 and heights 20 and 24 give h 24. With
							// relativeLine 1 the frame starts at 524, and a candidate with top 530
							// and height 24 overlaps it by 18 pixels, from 530 to 548.
							var compareFrame = new Rectangle(candidate.Left, key.Top + h*relativeLine, candidate.BoundingBox.Width, candidate.BoundingBox.Height);
							var overlap = Rectangle.Intersect(compareFrame, candidate.BoundingBox);
							if (overlap.IsEmpty) continue;
							int overlapheight = overlap.Height;
							// Ties keep the later item, since only a strictly smaller overlap is
							// skipped. Once an overlap is recorded, a later exact line match no
							// longer replaces it.
							if (overlapheight < maxHeight) continue;
							maxHeight = overlapheight;
							clCandidate = candidate;
						}
						else if (maxHeight == 0)
						{
							clCandidate = candidate;
							break;
						}
					}
					
					// Columns with no match in the pattern's group stay empty in this row.
					if (clCandidate == null)
					{
						if (colIdx != keyColIdx) continue;
                        clCandidate = key;
					}
					
					string clName = cpTable.SearchFields[colIdx].Name;
					IField clField = (IField) tRow.Regions.get_Item(clName);
					// Every field written by this method, the key field included, gets FCI set to
					// -2.
					clField.set_Attribute("FCI", "-2");
					clField.Value.Text = clCandidate.Value;
					clField.SheetIndex = clCandidate.Page;
					clField.BoundingBox.SetCoordinates(clCandidate.Left, clCandidate.Top, clCandidate.Right, clCandidate.Bottom);
					clField.SetSheetRef(clCandidate.Page, ESheetSide.SsLeft);
				}
				IField fieldName = (IField) tRow.Regions.get_Item(KeyColumn);
				fieldName.set_Attribute("FCI", "-2");
				fieldName.Value.Text = key.Value;
				fieldName.SheetIndex = key.Page;
				fieldName.BoundingBox.SetCoordinates(key.Left, key.Top, key.Right, key.Bottom);
				fieldName.SetSheetRef(key.Page, ESheetSide.SsLeft);
			}
			// correct table BoundingBoxen
			SetRowBoundingBoxes(Workingtable);
			// Rows were created in the order of trimmedKeys; they are sorted only after the row
			// boxes have been recomputed.
			SortRows();
		}
		#region  PropagateDown,PropagateUp
		// PropagateDown - Headeroption - for General PDF Carrier/Logistics Tables
		private int PropagateDown(string ColumnName, List<IRecoItem> Candidates, int[] FoundBelow)
		{
			// Writes each candidate into rows from its FoundBelow entry downward until the next
			// candidate's entry; with FoundBelow {0,3} and five rows, rows 0-2 get candidate 0 and
			// rows 3-4 get candidate 1. Rows before the first entry keep their values and negative
			// entries are skipped. Running past the last candidate while skipping returns 0. The
			// attribute TSF:ColumnName records the candidate count.
			Targettable.set_Attribute("TSF:" + ColumnName, Candidates.Count.ToString());
			int foundIndex = 0;
			IRecoItem Candidate = null;
			for (int rowIdx = 0; rowIdx < Targettable.Rows.Count; rowIdx++)
			{
				// After the last candidate is taken, the index is clamped to the last entry, whose
				// row has already passed, so the current candidate keeps filling the remaining
				// rows.
				if (foundIndex >= FoundBelow.Count()) foundIndex = FoundBelow.Count()-1;
				
                int foundBelow = FoundBelow[foundIndex];  //new concept: first is Header (rowIdx 0)

                while (foundBelow < 0)
				{
					foundIndex += 1;
					if (foundIndex >= Candidates.Count) return 0; //no a single candidate was found yet - better add nothing!!
					foundBelow = FoundBelow[foundIndex];
				}
				
				if (foundBelow == rowIdx)
				{
					Candidate = Candidates[foundIndex];
					foundIndex += 1;
				}
				if (foundIndex < 0) continue;
				if (Candidate == null) continue;
				IRow row = Targettable.Rows[rowIdx];
				IField Field = (IField)row.Regions.get_Item(ColumnName);
				Field.Value.Text = Candidate.Value;
				Field.SetSheetRef(Candidate.Page, ESheetSide.SsLeft);
				Field.BoundingBox.SetCoordinates(Candidate.BoundingBox.Left, Candidate.BoundingBox.Top, Candidate.BoundingBox.Right, Candidate.BoundingBox.Bottom);
			}
			return FoundBelow.Length;
		}
		/// <summary>
		/// Walks rows from the bottom. Candidate i fills the rows after the previous candidate's
		/// entry up to and including its own entry. With FoundBelow {1,3} and five rows, row 4
		/// stays unchanged, rows 2-3 get candidate 1 and rows 0-1 get candidate 0. At least one
		/// candidate is expected, since the last one is read before the loop.
		/// </summary>
		private int PropagateUp(string ColumnName, List<IRecoItem> Candidates, int[] FoundBelow)
		{
			int candIdx = Candidates.Count - 1;
			int fb = FoundBelow[candIdx];
			Targettable.set_Attribute("TSF:" + ColumnName, Candidates.Count.ToString());
			IRecoItem Candidate = Candidates[Candidates.Count - 1];
			for (int rowIdx = Targettable.Rows.Count - 1; rowIdx >= 0; rowIdx--)
			{
				IRow row = Targettable.Rows[rowIdx];
				IField Field = (IField)row.Regions.get_Item(ColumnName);
				// Stepping back leaves the last candidate whose entry lies above this row; the
				// next one, the first whose entry is this row or a later one, is used.
				while (fb >= rowIdx)
				{
					candIdx -= 1;
					if (candIdx >= FoundBelow.Length) candIdx = FoundBelow.Length - 1;
					if (candIdx >= 0) fb = FoundBelow[candIdx]; else fb = -1;
				}
				candIdx += 1;
				// Rows below the last entry select an index past the array and are left unchanged.
				if (candIdx >= FoundBelow.Length) continue;
				if (candIdx >= 0) fb = FoundBelow[candIdx]; else fb = -1;
				if (candIdx < Candidates.Count)
				{
					Candidate = Candidates[candIdx];
					Field.Value.Text = Candidate.Value;
					Field.SetSheetRef(Candidate.Page, ESheetSide.SsLeft);
					Field.BoundingBox.SetCoordinates(Candidate.BoundingBox.Left, Candidate.BoundingBox.Top, Candidate.BoundingBox.Right, Candidate.BoundingBox.Bottom);
				}
			}
			return FoundBelow.Length;
		}
		#endregion
		/// <summary>
		/// IncludeAboveRow moves every start one row up, so each value also fills the row just
		/// above its first covered row. An entry of 0 becomes -1 and is skipped by the private
		/// fill.
		/// </summary>
		public int PropagateDown(string ColumnName, RecoItems Candidates, bool IncludeAboveRow)
		{
			if (Candidates.Count == 0) return 0;
            List<IRecoItem> candidates;
			int[] FoundBelow;
			PrepareSimplePropagate(Candidates, out candidates, out FoundBelow);
			if (IncludeAboveRow)
			{
				for (int i = 0; i < FoundBelow.Length; i++)
				{
					FoundBelow[i] = FoundBelow[i]-1;
				}
			}
			return PropagateDown(ColumnName, candidates, FoundBelow);
		}
		//methode should be obsolete by now: use public API PropagateDown(RecoItems Candidates, bool IncludeAboveRow)
		public int PropagateDown(string ColumnName, List<SimpleMatch> Matches, bool IncludeAboveRow)
		{
			// Each match becomes a reco item built from its value, raw text, sheet index, line
			// index, segments, box, row id and deviation, then goes through the RecoItems
			// overload; a null list returns 0.
			RecoItems Candidates = new RecoItems(RecoText);
			if (Matches == null) return 0;
			
			for (int index = 0; index < Matches.Count; index++)
			{
				SimpleMatch p_match = Matches[index];
				IRecoItem p_candidate = new RecoItemClass(p_match.Value, p_match.Value, p_match.RawText, p_match.SheetIndex, p_match.CommonLineIndex, 0, p_match.StartsAtSegment, p_match.EndsAtSegment, p_match.BoundingBox, p_match.RowId, p_match.Deviation);
				Candidates.Add(p_candidate);
			}
			return PropagateDown(ColumnName, Candidates, IncludeAboveRow);
		}
		
		
		public int PropagateDown(string ColumnName, SearchResult SearchResult, bool IncludeAboveRow)
		{
			// The search result's alternatives are the candidates; a null result writes nothing
			// and returns 0.
			if (SearchResult == null) return 0;
			return PropagateDown(ColumnName, SearchResult.Alternatives, IncludeAboveRow);
		}
        private void PrepareSimplePropagate(RecoItems Candidates, out List<IRecoItem> AllPagesCandidates, out int[] FoundBelow)
        {   //Fastest sollution - nice and clean
            // Candidates are reduced to column-bounded groups and sorted with CompFieldsLine
            // before the rows are scanned. The scan start only moves forward, so later candidates
            // find their rows only if the sort follows the row order.
            AllPagesCandidates = FindColumnBoundedCandidates(Candidates);
            FoundBelow = new int[AllPagesCandidates.Count];
            AllPagesCandidates.Sort(new CompFieldsLine());
            int targetRow = 0;
            for (int candIdx = 0; candIdx < AllPagesCandidates.Count; candIdx++)
            {
                IRecoItem Candidate = AllPagesCandidates[candIdx];
                IRow row = null;
                Rectangle rowbbox = new Rectangle();
                FoundBelow[candIdx] = -1;
                bool lastPage = false;
                // Rows on earlier pages are skipped. A row on the candidate's page is passed over
                // while its full-width band ends above the candidate's top. The first row not
                // passed over is recorded, and it may be the first row of a later page.
                for (int rowIdx = targetRow; rowIdx < Targettable.Rows.Count; rowIdx++)
                {
                    row = Targettable.Rows[rowIdx];
                    if (row.SheetIndex < Candidate.Page) continue;// not yet on relevant Page
                    rowbbox = new Rectangle(0, row.BoundingBox.Top, 20000, row.BoundingBox.Height());
                    Rectangle intersection = rowbbox;
                    intersection.Intersect(Candidate.BoundingBox);
                    int intersectPerc = intersection.Height * 100 / Candidate.BoundingBox.Height; // many columns do not have candidates on first page at 0
                    if (row.SheetIndex == Candidate.Page)
                        if (rowbbox.Bottom < Candidate.Top)
                        {
                            lastPage = rowIdx + 1 == Targettable.Rows.Count;
                            continue;
                        }
                    targetRow = rowIdx;
                    // The stored index is the first row that does not lie above the
                    // candidate.
                    FoundBelow[candIdx] = rowIdx;
                    break;
                }
                // A candidate that lies below every remaining row, when the last row examined was
                // the table's last row, maps to that last row and moves the scan start past the
                // end.
                if (lastPage)
                {
                    FoundBelow[candIdx] = Targettable.Rows.Count - 1;
                    targetRow = Targettable.Rows.Count;
                }
                if (row != null) targetRow = Math.Max(targetRow, row.Index);
            }
            // Entries that found no row take the value of the next later entry, or 9999999 when
            // none follows; for example {-1, 2, -1} becomes {2, 2, 9999999}.
            int last = 9999999;
            for (int i = FoundBelow.Length-1; i >= 0; i--)
            {
                if (FoundBelow[i] < 0) FoundBelow[i] = last;
                else last = FoundBelow[i];
            }
        }
		/// <summary>
		/// Uses the same preparation as PropagateDown, without the one-row shift, and fills upward.
		/// </summary>
		public int PropagateUp(string ColumnName, RecoItems Candidates)
		{
			if (Candidates.Count == 0) return 0;
			List<IRecoItem> candidates;
			int[] FoundBelow;
			PrepareSimplePropagate(Candidates, out candidates, out FoundBelow);
			return PropagateUp(ColumnName, candidates, FoundBelow);
		}
		//methode should be obsolete by now: use public API PropagateUp(RecoItems Candidates)
		public int PropagateUp(string ColumnName, List<SimpleMatch> Matches)
		{
			// Same conversion of matches as the PropagateDown overload, then the RecoItems path.
			RecoItems Candidates = new RecoItems(RecoText);
			if (Matches == null) return 0;
			
			for (int index = 0; index < Matches.Count; index++)
			{
				SimpleMatch p_match = Matches[index];
				IRecoItem p_candidate = new RecoItemClass(p_match.Value, p_match.Value, p_match.RawText, p_match.SheetIndex, p_match.CommonLineIndex, 0, p_match.StartsAtSegment, p_match.EndsAtSegment, p_match.BoundingBox, p_match.RowId, p_match.Deviation);
				Candidates.Add(p_candidate);
			}
			return PropagateUp(ColumnName, Candidates);
		}
		public int PropagateUp(string ColumnName, SearchResult SearchResult)
		{
			if (SearchResult == null) return 0;
			return PropagateUp(ColumnName, SearchResult.Alternatives);
		}
		#region  PropagateCandidates
		/// <summary>
		/// Places candidates onto the existing Targettable rows and chooses the fill direction from
		/// where they land. Returns the fill's result, 0 when there are no candidates, or -1 when
		/// the gap statistics give no clear direction.
		/// </summary>
		public int PropagateCandidates(string ColumnName, RecoItems Candidates)
		{
			if (Candidates.Count == 0) return 0;
			List<IRecoItem> candidates = null;
			// When _FuzzyGeometrics marks the column true, column-bounded filtering is skipped and
			// every candidate is used.
			if (_FuzzyGeometrics.ContainsKey(ColumnName))
				if (_FuzzyGeometrics[ColumnName]) candidates = Candidates.ToList(); //reset candidates to all - assumes column is most right
			if (candidates == null) 
				candidates = FindColumnBoundedCandidates(Candidates);
			List<int> FoundBelow = new List<int>();
			List<int> Heur4Idx = new List<int>();
			candidates.Sort(new CompFieldsLine());
            var FoundIndeciesBelow = new HashSet<int>();
            int targetRow = 0;
			for (int candIdx = 0; candIdx < candidates.Count; candIdx++)
			{
				IRecoItem Candidate = candidates[candIdx];
				IRow row = null;
				Rectangle rowbbox = Rectangle.Empty;
				// For each candidate, Heur4Idx keeps the row with the largest share of the
				// candidate's height inside its band, and FoundBelow keeps the first row not above
				// it; -2 means no such row was found.
				Heur4Idx.Add(-1);
				FoundBelow.Add(-2);

				int overlap = 0; bool last_page_heur = false;
                for (int rowIdx = targetRow; rowIdx < Targettable.Rows.Count; rowIdx++)
				{
					row = Targettable.Rows[rowIdx];
					if (row.SheetIndex < Candidate.Page) continue;// not yet on relevant Page
					rowbbox = new Rectangle(0, row.BoundingBox.Top, 20000, row.BoundingBox.Height());
					Rectangle intersection = rowbbox;
					intersection.Intersect(Candidate.BoundingBox);
					int intersectPerc = intersection.Height * 100 / Candidate.BoundingBox.Height;// many columns do not have candidates on first page at 0
					// Example: a candidate 20 pixels high with 15 pixels inside the row band gives
					// 75. A later row is recorded only with a strictly larger share.
					if (overlap < intersectPerc)
					{
						overlap = intersectPerc;
						Heur4Idx[candIdx] = rowIdx;
                        FoundIndeciesBelow.Add(rowIdx);
                    }
					if (row.SheetIndex == Candidate.Page)
						if (rowbbox.Bottom < Candidate.Top)
					{
						last_page_heur = rowIdx + 1 == Targettable.Rows.Count;
						continue;// try next row - candidate lees than row position
					}
					targetRow = rowIdx;
					FoundBelow[candIdx] = rowIdx;
					break;
				}
				// quick fix - for grading tables "last_page_heur
				if (last_page_heur)
				{
					targetRow = Targettable.Rows.Count;
				}

                // If any row overlapped the candidate, the next candidate's scan starts just after
                // the row where this scan stopped.
                if (Heur4Idx[candIdx] >= 0) targetRow = row.Index + 1;
                else if (row != null) targetRow = Math.Max(targetRow, row.Index);
            }
			// Scanning from the end, the last candidate that lands on row 0 is kept and every
			// candidate before it is removed; for example entries {0,0,2,4} become {0,2,4}.
			bool found_first = false;
			for (int cand_idx = FoundBelow.Count - 1; cand_idx >= 0; cand_idx--)
			{
				if (found_first)
				{
					candidates.RemoveAt(cand_idx);
					Heur4Idx.RemoveAt(cand_idx);
					FoundBelow.RemoveAt(cand_idx);
				}
				else found_first = FoundBelow[cand_idx] == 0;
			}
			// remove first candidate if it lies too far above the first row
			if (candidates.Count > 1)
			if (FoundBelow[0] <= 0)
	{
		// The largest gap between consecutive rows on the same page is the limit. With a largest
		// gap of 12, a first candidate whose bottom lies 30 above row 0's top is removed.
		int max_cand_height = 0;
		for (int row_idx = 1; row_idx < Targettable.Rows.Count; row_idx++)
		{
			IRow t_row_ob = Targettable.Rows[row_idx-1];
			IRow t_row = Targettable.Rows[row_idx];
			if (t_row_ob.SheetIndex != t_row.SheetIndex) continue;
			int cand_height = t_row.BoundingBox.Top - t_row_ob.BoundingBox.Bottom;
			max_cand_height = Math.Max(max_cand_height, cand_height);
		}
		if (max_cand_height > 0)
			if (Targettable.Rows[0].BoundingBox.Top - candidates[0].Bottom > max_cand_height)
		{
			candidates.RemoveAt(0);
			FoundBelow.RemoveAt(0);
			Heur4Idx.RemoveAt(0);
		}
	}

            // A run starting at row 0 fills downward, and a run starting below row 1 and ending on
            // the last row fills upward. When the last entry is -2, positive entries other than
            // the last move up one row and the last is set to the final row. The fill then goes
            // down for a start at row 1 or up for a start below row 1.
            if (FoundBelow[0] == 0)
                if (FoundBelow[FoundBelow.Count - 1] <= Targettable.Rows.Count - 1)
                    return PropagateDown(ColumnName, candidates, FoundBelow.ToArray());
            if (FoundBelow[0] > 1)
                if (FoundBelow[FoundBelow.Count - 1] == Targettable.Rows.Count - 1)
                    return PropagateUp(ColumnName, candidates, FoundBelow.ToArray());

            if (FoundBelow[0] == 1)     // if start found from second row downward adjust
                if (FoundBelow[FoundBelow.Count - 1] == -2)
                {
                    for (int i = 0; i < FoundBelow.Count - 1; i++)
                        if (FoundBelow[i] > 0)
                            FoundBelow[i] = FoundBelow[i] - 1;
                    FoundBelow[FoundBelow.Count - 1] = Targettable.Rows.Count - 1;
                    return PropagateDown(ColumnName, candidates, FoundBelow.ToArray());
                }
            if (FoundBelow[0] > 1)     // if start found from second row upward adjust
                if (FoundBelow[FoundBelow.Count - 1] == -2)
                {
                    for (int i = 0; i < FoundBelow.Count - 1; i++)
                        if (FoundBelow[i] > 0)
                            FoundBelow[i] = FoundBelow[i] - 1;
                    FoundBelow[FoundBelow.Count - 1] = Targettable.Rows.Count - 1;
                    return PropagateUp(ColumnName, candidates, FoundBelow.ToArray());
                }

            // The remaining cases decide by gaps. dA collects the distance from each candidate's
            // bottom to the top of its found row, and dB the distance from the previous row's
            // bottom to the candidate's top. Each is NaN when that row is missing or on another
            // page.
            double[] dA = new double[FoundBelow.Count];
			double[] dB = new double[FoundBelow.Count];
			for (int idx = 0; idx < FoundBelow.Count; idx++)
			{
				int Belowrow = FoundBelow[idx];
				int Aboverow = Belowrow - 1;
				double dAbove = double.NaN;
				double dBelow = double.NaN;
				IRecoItem Candidate = candidates[idx];
				Rectangle rectItem = Candidate.BoundingBox;
				if (Belowrow >= 0)
					if (Belowrow < Targettable.Rows.Count)
						if (Candidate.Page == Targettable.Rows[Belowrow].SheetIndex) dBelow = (Targettable.Rows[Belowrow].BoundingBox.Top - rectItem.Bottom);
				if (Aboverow >= 0)
					if (Aboverow < Targettable.Rows.Count)
						if (Candidate.Page == Targettable.Rows[Aboverow].SheetIndex) dAbove = (rectItem.Top - Targettable.Rows[Aboverow].BoundingBox.Bottom);
				dA[idx] = dBelow; dB[idx] = dAbove;
			}

			// meanA and stabwA describe the gaps above (dB), and meanB and stabwB the gaps below
			// (dA). Example: above gaps with mean 4 and deviation 1 against below gaps with mean
			// 20 and deviation 3 give 5 < 17. The candidates then sit close to the row above, so
			// the entries move up one and the fill goes down.
			double meanA = Statistics.MeanValue(dB);
			double meanB = Statistics.MeanValue(dA);
			double stabwA = Statistics.StandardDeviation(dB, meanA);
			double stabwB = Statistics.StandardDeviation(dA, meanB);
			if (meanA + stabwA < meanB - stabwB) {
				for (int i = 0; i < FoundBelow.Count; i++) if (FoundBelow[i] > 0) FoundBelow[i] = FoundBelow[i] - 1;
				return PropagateDown(ColumnName, candidates, FoundBelow.ToArray());
			} else if (meanB + stabwB < meanA - stabwA) return PropagateUp(ColumnName, candidates, FoundBelow.ToArray());
			else if (stabwB*3 < stabwA) return PropagateDown(ColumnName, candidates, FoundBelow.ToArray()); //*3 is a heur!
			else if (stabwA*3 < stabwB) return PropagateUp(ColumnName, candidates, FoundBelow.ToArray()); //*3 is a heur!        
			else return -1; //ambigous result
		}
		/// <summary>
		/// Treats the list as a single column, filters it through GetFilteredColumn and then
		/// greedily takes the largest remaining group. It stops once at least 80 percent of the
		/// input (count*4/5 in integers) is collected, or at least one item for a single input. It
		/// stops early when the largest remaining group is under half of the largest group taken.
		/// For ten inputs, groups 5, 2, 2, 1 return only the 5, while groups 6, 3, 1 return 9
		/// items. An empty input returns an empty list.
		/// </summary>
		private List<IRecoItem> FindColumnBoundedCandidatesOnPage(List<IRecoItem> Candidates)
		{
			List<IRecoItem> trimmedCandidates = null;
			List<List<IRecoItem>> tmpCandidates = new List<List<IRecoItem>>();
			tmpCandidates.Add(Candidates);
			List<List<List<IRecoItem>>> tmpTrimmedCandidates = new List<List<List<IRecoItem>>>();
			int rows=0;
			trimmedCandidates = GetFilteredColumn(0, 0, tmpCandidates, tmpTrimmedCandidates);
			int preveousCounte = Candidates.Count;
			int tmpCount = 0;
            var resultByColBounds = new List<IRecoItem>();
			while (tmpCount < (preveousCounte*4 / 5) | (tmpCount == 0 & preveousCounte == 1))
			{
				int maxIdx = 0;
				int maxI = tmpTrimmedCandidates[0][0].Count;
				for (int idx = 1; idx < tmpTrimmedCandidates[0].Count; idx++)
				{
					if (maxI < tmpTrimmedCandidates[0][idx].Count)
					{
						maxI = tmpTrimmedCandidates[0][idx].Count;
						maxIdx = idx;
					}
				}
				if ((maxI * 2) < rows)
				{
					//if "rows" continues to decrease in next try we have enough lines
					//if "rows" increases there is an better alternative now - so take that one
					break;
				}
				rows = Math.Max(rows, maxI);
				resultByColBounds.AddRange(tmpTrimmedCandidates[0][maxIdx]);
				tmpTrimmedCandidates[0].RemoveAt(maxIdx);
				tmpCount = resultByColBounds.Count;
			}
			return resultByColBounds;
		}
		/// <summary>
		/// Sorts a copy with CompFieldsRight and filters each run of consecutive items sharing a
		/// page on its own, appending the results in run order. Only the final run is sorted again
		/// before it is appended. The first page change meets an empty run, which passes through
		/// FindColumnBoundedCandidatesOnPage and adds nothing.
		/// </summary>
		private List<IRecoItem> FindColumnBoundedCandidates(RecoItems Candidates)
		{
			List<IRecoItem> src = Candidates.ToList();
			src.Sort(new CompFieldsRight());
			//dics with candids on same page
			var result = new List<IRecoItem>();
            var dic = new List<IRecoItem>();
			int lastSheet = -1;
			for (int j = 0; j < src.Count; j++)
			{
				IRecoItem candid = src[j];
				if (lastSheet != candid.Page)
				{
					dic = FindColumnBoundedCandidatesOnPage(dic);
					for (int i = 0; i < dic.Count; i++) result.Add(dic[i]);
					// dic now refers to the list the filter returned; it is cleared only after its
					// items were copied to result, and it is reused for the next run.
					dic.Clear();
					lastSheet = candid.Page;
				}
				dic.Add(candid);
			}
			dic =FindColumnBoundedCandidatesOnPage(dic);
			dic.Sort(new CompFieldsRight());
			for (int i = 0; i < dic.Count; i++) result.Add(dic[i]);
			return result;
		}
		public int PropagateCandidates(string ColumnName, List<SimpleMatch> Matches)
		{
			RecoItems Candidates = new RecoItems(RecoText);
			if (Matches == null) return 0;
			
			for (int index = 0; index < Matches.Count; index++)
			{
				SimpleMatch p_match = Matches[index];
				IRecoItem p_candidate = new RecoItemClass(p_match.Value, p_match.Value, p_match.RawText, p_match.SheetIndex, p_match.CommonLineIndex, 0, p_match.StartsAtSegment, p_match.EndsAtSegment, p_match.BoundingBox, p_match.RowId, p_match.Deviation);
				Candidates.Add(p_candidate);
			}
			return PropagateCandidates(ColumnName, Candidates);
		}
		public int PropagateCandidates(string ColumnName, SearchResult SearchResult)
		{
			if (SearchResult == null) return 0;
			return PropagateCandidates(ColumnName, SearchResult.Alternatives);
		}
		#endregion
		/// <summary>
		/// For each table search field whose region template exists and is marked as searched,
		/// finds its candidates and propagates them onto Targettable. The fill result, including -1
		/// for an ambiguous layout, is not checked.
		/// </summary>
		public void DoTableSearchFields()
		{
			foreach ( string FieldName in TableSearchFields)
			{
				IRegionTemplate Template = Externals.CIDRegionTemplate(FieldName);
				if (Template == null) continue;
				if (BRAROZO.X4D.Context.Internal.SearchField.IsSearched(Template))
				{
					RecoItems Candidates = FieldFinder.FindSF2Field(_SuperDoc, Target, -1, FieldName);
					PropagateCandidates(FieldName, Candidates);
				}
			}
		}
		public void AddRowsToTarget(int Mode)
		{
			// Same as the two-argument overload, without verify notifications.
			AddRowsToTarget(Mode, false);
		}
		public void AddRowsToTarget(int Mode, bool UpdateVerify)
		{
			if (Targettable == null) return;
			
			
			// Without an external or internal line-item license, a LicenseException is thrown
			// unless the current stack trace contains the SPAPCore type name.
			if (!(Externals.LicensedLineItems))
				if (!LicensedInternaly)
					if (!Environment.StackTrace.Contains("BRAROZO.X4D.SPAP.SPAPCore")) //Special case SPAPCore
						throw new LicenseException(GetType(), this, "The extraction of LineItems is not licensed!");
			
			// set attributes used by verify...
			if (Mode == 0 | Mode == 4)
			{
				// Modes 0 and 4 start from an empty target and store the above-region names joined
				// with trailing semicolons, so regions A and B give A;B;.
				Targettable.Rows.Clear();
				string above = "";
				foreach (string s in AboveRegions) above += s + ";";
				Targettable.set_Attribute("CtxAboveRegions", above);
				if (UpdateVerify)
					Externals.VerifyCore.NotifyTableContentDeleted(Targettable);
			}
			// Tag holds the mode of the previous call, set at the end of this method, so calling
			// again with the same mode replaces the earlier rows instead of appending to them.
			if (Mode.ToString() == Targettable.Tag)
				Targettable.Rows.Clear();
			string lastReg = "ZZZZZ";
			foreach (IRow row in Workingtable.Rows)
			{
				IRow RowToAdd = Targettable.Rows.Create(-1); // Add and Assign correct number
				foreach (IField fieldToAdd in row.Regions)
				{
					string RegionName = fieldToAdd.Name;
					if (!(Targettable.Columns.get_ItemExists(RegionName))) continue; //Column has been renamed in DCID
					string newReg = RegionName;
					if (string.IsNullOrEmpty(newReg)) newReg = "";
					if (newReg.Length > 5) newReg = newReg.Substring(0, 5);
					if (newReg != lastReg) ContextGlobals.CopyField(row, RegionName, RowToAdd, RegionName);
				}
				// An empty row box is not copied; SetRowBoundingBoxes recomputes the target's row
				// boxes once all rows are added.
				if (!(row.BoundingBox.IsEmpty)) RowToAdd.BoundingBox.SetCoordinates(row.BoundingBox.Left, row.BoundingBox.Top, row.BoundingBox.Right, row.BoundingBox.Bottom);
				RowToAdd.SetSheetRef(row.SheetIndex, (ESheetSide) row.SheetSide);
				if (UpdateVerify)
					Externals.VerifyCore.NotifyTableRowAdded(Targettable);
			}
			SetRowBoundingBoxes(Targettable);
			// Table search fields run after the rows exist, because propagation writes into
			// Targettable rows by position.
			DoTableSearchFields();
			Targettable.Tag = Mode.ToString();
		}
		private bool IsSearchable(IRegionTemplate Template)
		{
			// Templates marked as searched, and the rectangle, integer and date line-item region
			// types, count as searchable.
			if (BRAROZO.X4D.Context.Internal.SearchField.IsSearched(Template)) return true;
			if (Template.RegionType == ERegionType.RectLineItemRect) return true;
			if (Template.RegionType == ERegionType.IntegerLineItem) return true;
			if (Template.RegionType == ERegionType.DateLineItemRect) return true;
			
			return false;
		}
		internal virtual ContextParameters FillTableParameters(int m_TableSearchMode)
		{
			// Starts from an empty search field list and an empty name map, and replaces the
			// SearchOrder list before handing the parameters object to the overload that takes it.
			ContextParameters cpTable = new ContextParameters();
			cpTable.SearchFields = new List<RegionDefinition>();
			cpTable.Name2SearchField = new CDictionary<string, RegionDefinition>();
			SearchOrder = new List<List<int>>();
			return FillTableParameters(cpTable);
		}
	}
}
