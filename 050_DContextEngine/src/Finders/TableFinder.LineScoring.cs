/*
 * Ranks table candidates and picks which recognized items fill a line's search fields.
 * CompItemTable orders whole ItemTable results through a cascade of tests. IsGoodLine_Fast drives
 * HasMoreFieldCombinations through each search order, sharing the InitCombinations flag and an
 * index list between calls. It filters every combination by duplicates, relative geometry, average
 * quality, overlaps and rule constraints, then scores the survivors with CalculateLineScore and
 * GetMisalignmentCount. PMatchToRefLine maps a line onto a reference line's geometry,
 * FillTableField writes a line's item or a rebuilt default into an output field, and
 * SetRowBoundingBoxes derives row boxes from field boxes.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Linq;
using BRAROZO.X4D.CAT.FreeText;

using Segment = BRAROZO.X4D.CAT.FreeText.Segment;
using Page = BRAROZO.X4D.CAT.FreeText.Page;

using VB = Microsoft.VisualBasic;
using BRAROZO.X4D.Context.Internal;

namespace DContextEngine.Finders
{
    /// <summary>
    /// Searches tables within the recognized text.
    /// </summary>
    public partial class TableFinder : ITableFinder
    {
        #region Class Fields and Members
        /// <summary>
        /// Static, so one map is shared by every TableFinder instance.
        /// </summary>
        private static Dictionary<string, CRegionType> ForceRegionType
            = new Dictionary<string, CRegionType>();

        /// <summary>
        /// Orders ItemTable results for sorting. Compare returns -1 when x should come first and 1
        /// when y should, and it tests criteria in a fixed cascade where the first test that
        /// separates the two decides. It returns 0 only after every test ties, which leaves their
        /// relative order to the sort.
        /// </summary>
        internal class CompItemTable : ICompFunc<ItemTable>
        {
            /// <summary>
            /// Supplies SearchFields, whose Required flags drive the required and optional counts
            /// below.
            /// </summary>
            ContextParameters cpTable;
            /// <summary>
            /// Used for misalignment counts and for page geometry when two single-line tables tie.
            /// </summary>
            TableFinder TabFinder;

            public CompItemTable(TableFinder Finder, ContextParameters TableSearchParameter)
            {
                cpTable = TableSearchParameter;
                TabFinder = Finder;
            }

            public int
            Compare(ItemTable x, ItemTable y)
            {
                try
                {
                    // Required and optional counts are recomputed on every call from the same
                    // cpTable the comparer was built with.
                    int ReqFieldCount = 0;

                    for (int i = 0; i < cpTable.SearchFields.Count; i++)
                        if (cpTable.SearchFields[i].Required)
                            ReqFieldCount++;
                    int OptionalFieldCount = cpTable.SearchFields.Count - ReqFieldCount;

                    TableItems xReference = x[x.RefLine];
                    TableItems yReference = y[y.RefLine];

                    // Reference lines whose Guete lies within 0.1 of 3.0 + 0.2 per optional field
                    // are flagged. With two optional fields that value is 3.4, so a Guete of 3.35
                    // is flagged and 3.2 is not. A flag stays set only when GetMisalignmentCount
                    // then returns 0, and a flagged reference line is preferred further down.
                    double OptBadCount = 3.0 + (double)0.2 * OptionalFieldCount;
                    bool xReferenceMisaligned = Math.Abs(OptBadCount - xReference.Guete) < 0.1;
                    bool yReferenceMisaligned = Math.Abs(OptBadCount - yReference.Guete) < 0.1;

                    double xMisalignment = 0;
                    double yMisalignment = 0;

                    // GetMisalignmentCount also fills xMisalignment here. For an unflagged line it
                    // stays 0, and the movement tie-break near the end compares against that 0.
                    if (xReferenceMisaligned)
                    {
                        double d = TabFinder.GetMisalignmentCount(x[x.RefLine], out xMisalignment);
                        // movement penalty is included in OptBadCount
                        xReferenceMisaligned = d == 0;
                    }
                    if (yReferenceMisaligned)
                    {
                        double d = TabFinder.GetMisalignmentCount(y[y.RefLine], out yMisalignment);
                        // movement penalty is included in OptBadCount
                        yReferenceMisaligned = d == 0;
                    }

                    // Quality weighted by good line count. A zero product on one side makes the
                    // other side win, and zero on both sides ends the comparison as a tie.
                    double xQGL = x.guete * x.goodlines;
                    double yQGL = y.guete * y.goodlines;

                    // Use quality * good line count instead quality only in first place
                    if (yQGL == 0 && xQGL == 0)
                        return 0;

                    if (yQGL == 0)
                        return -1;

                    if (xQGL == 0)
                        return 1;

                    // test, if one result is much more exact
                    // then we always chose this one
                    if (xQGL / yQGL > 4)
                        return -1;

                    if (yQGL / xQGL > 4)
                        return 1;

                    //some settings will cause xReference and,
                    //or yReference to have a score of 0
                    // guete should be enough...

                    // line without misalignment preferred
                    if (xReferenceMisaligned && !yReferenceMisaligned)
                        return -1;

                    if (!xReferenceMisaligned && yReferenceMisaligned)
                        return 1;

                    // Guete of each reference line, used by the single-line and line-count tests
                    // below.
                    double xrlQ = x[x.RefLine].Guete;
                    double yrlQ = y[y.RefLine].Guete;

                    if (x.goodlines == 0)
						if(y.goodlines > 0)
							return 1;
                    if (y.goodlines == 0)
						if (x.goodlines > 0)
							return -1;

					// When both tables use one text line, the higher reference Guete wins first.
					// Next, the reference line whose vertical middle is nearer the page middle
					// wins, but only by more than a fifth of half the page height. With a page
					// 1000 high, YCenter is 500 and Dist 100, so middles at 450 and 700 give 50 +
					// 100 < 200 and x wins. Failing that, the line whose Top is greater than the
					// other's Bottom goes second. The page box comes from the page of x's first
					// reference item and serves both tables.
					if (x.UsedTextLines == 1)
					{
						if (y.UsedTextLines == 1)
						{
							if (xrlQ > yrlQ)
								return -1;
							if (yrlQ > xrlQ)
								return 1;
                            //Special case: Two tables have been found in the same line.
                            //=> Take the one which dips lower in center.
                            var p = ((SubText)TabFinder.RecoText.Pages[ xReference[0].Page ]).BoundingBox;
							double YCenter = p.Height / 2;
							var Dist = YCenter / 5; // Allow some distance
                            var xd = Math.Abs(YCenter - (xReference.Bottom + xReference.Top) / 2);
                            var yd = Math.Abs(YCenter - (yReference.Bottom + yReference.Top) / 2);
                            if (xd + Dist < yd)
								return -1;
                            else if (yd + Dist < xd)
								return 1;
                            //One line is completely above the other line
                            //This means, it's the first line
							if (xReference.Top > yReference.Bottom)
								return 1;
							if (yReference.Top > xReference.Bottom)
								return -1;
                        }
					}

					//Now, let's count the "good lines" we have. Prefer tables
					//with more good lines. This is a bit dangerous behaviour,
					//because complicated tables with many misinterpated lines
					//might come out very high (and thereby a simple line-based
					//template wins the competition. Setting the ignorecount
					//parameter to an appropriate level will help here).
                    if (xrlQ > yrlQ)
						if(x.UsedTextLines > y.UsedTextLines)
							return -1;
                    // Together with the test just above, a higher reference Guete decides only
                    // when it comes with more used text lines. x wins with both higher, y wins
                    // with both higher, and mixed cases fall through.
                    if (xrlQ < yrlQ)
						if(x.UsedTextLines < y.UsedTextLines)
							return 1;

					// Next the table with more good lines wins, regardless of reference quality.
					if (x.goodlines > y.goodlines)
						return -1;
					if (x.goodlines < y.goodlines)
						return 1;

					//Prefer good results for the reference lines
					if (xrlQ > yrlQ)
						return -1;
					if (xrlQ < yrlQ)
						return 1;

					// Overall guete is the next tie-break.
					if (x.guete > y.guete)
						return -1;
					if (x.guete < y.guete)
						return 1;

					//Prefer the better movement score of the reference line
					if (xMisalignment > yMisalignment)
						return -1;
					// A larger movement value from GetMisalignmentCount ranks first. Both values
					// are 0 unless the matching reference line was flagged above.
					if (xMisalignment < yMisalignment)
						return 1;

					//Check Number of required field matches
					//That's important, because we sort by all fields, not 
					//just those which are required. If a template has more
					//optional and fewer required fields, we might get bad
					//results under some circumstances
					int xcount = 0;
					int ycount = 0;
                    int xNonReqCount = 0;
                    int yNonReqCount = 0;

					// Counts, over every line of each table, the fields that hold a candidate
					// index of 0 or more, split by the Required flag. Only the required counts are
					// compared below.
					foreach (TableItems c in x.Values)
					{
						for (int i = 0; i < cpTable.SearchFields.Count; i++)
						{
							if(c.FieldCandIndex[i] >= 0)
							{
								if (cpTable.SearchFields[i].Required)
									xcount++; else
									xNonReqCount++;
							}
						}
					}
					foreach (TableItems c in y.Values)
					{
						for (int i = 0; i < cpTable.SearchFields.Count; i++)
						{
							if(c.FieldCandIndex[i] >= 0)
							{
								if (cpTable.SearchFields[i].Required)
									ycount++; else
									yNonReqCount++;
							}
						}
					}
					// More required matches rank first; equal counts end with 0.
					if (xcount > ycount)
						return -1;
					if (xcount < ycount)
						return 1;

					// original sorting
					return 0;
                 }
                catch (Exception ex)
                {
                    // The bare throw rethrows the caught exception with its stack trace intact.
                    string s = ex.StackTrace;
                    throw;
                }
            }
        }
        #endregion

        #region class properties and indexers

        static int pTableFrom = 1; // used to from number of looking rows

        static int pTableTo = 3; // To number of looking rows

        /// <summary>
        /// Static, so both values are shared by all TableFinder instances; they start out null.
        /// </summary>
        private static Zendelor.DRID.Interop.RID _StaticRID = null;
        private static string _StaticSuperDocId = null;

        /// <summary>
        /// Holds indices into CurrentLine.FieldCand and sorts them by the page position of the
        /// items they point to.
        /// </summary>
        private class IndexList : List<int>
        {
            private TableItems CurrentLine;

            public IndexList (TableItems Line)
            {
                CurrentLine = Line;
            }

            /// <summary>
            /// Looks up both indices in FieldCand and delegates to RecoItemClass.ComparePosition,
            /// so every stored index must be valid for that line.
            /// </summary>
            public int Compare (int Item1, int Item2)
            {
                IRecoItem FirstItem = CurrentLine.FieldCand[Item1];
                IRecoItem SecondItem = CurrentLine.FieldCand[Item2];
                return RecoItemClass.ComparePosition (FirstItem, SecondItem);
            }

            /// <summary>
            /// Hides List&lt;int&gt;.Sort with new, so this comparer runs only when the call is
            /// made through an IndexList reference. A call through a List&lt;int&gt; reference uses
            /// the default integer order.
            /// </summary>
            public new void Sort ()
            {
                base.Sort (new Comparison<int> (Compare));
            }
        }

        #endregion

        #region interface methods
        /// <summary>
        /// Advances to the next combination of line items for the given search sequence.
        /// Returns true, if a combination containing all required fields has been found.
        /// </summary>
        private bool
        HasMoreFieldCombinations (TableItems CurrentLine, int Sequence,
                                    List<RegionDefinition> CurrentSearches, List<int> CurrentOrderIdx)
        {
            // Each call yields the next assignment of line items to the fields of
            // SearchOrder[Sequence], and the state in CurrentOrderIdx carries over between calls.
            // CurrentOrderIdx holds, for each sequence position, the chosen item index or -1.
            // Chosen indices strictly increase along the sequence, and each position takes the
            // first item at or after its start whose Users contain the field's Name. The call
            // returns true when the assigned positions hold exactly RequiredCount required fields,
            // and false once no position remains assigned.
            if (RequiredCount > CurrentLine.Count)
                return false;

            bool bHasMoreCombinations = false;
            bool bExitSub = false;

            while (!bExitSub)
            {
                //Is there already a set, where we could search for more combinations?
                bool CheckAllCombis = false;
                // The caller fills CurrentOrderIdx with one -1 per search field, so the first call
                // finds equal counts and appends an extra entry that marks the list as started.
                // Every later call takes the other branch and resumes.
                if (CurrentOrderIdx.Count == cpTable.SearchFields.Count)
                    CurrentOrderIdx.Add (0);
                else
                    CheckAllCombis = true;

                //We don't have a sequence yet, so add a new element to the search queue
                int LBound = 0;
                bool arridxvalid = true;
                // Resuming starts at the last assigned position, which is advanced past its
                // current item while every later position is recomputed. If no position is
                // assigned, arridxvalid stays true, and the enumeration ends unless
                // InitCombinations is still set.
                if (CheckAllCombis)
                {
                    for (int i = cpTable.SearchFields.Count-1; i >= 0; i--)
                    {
                        if (CurrentOrderIdx[i] >= 0)
                        {
                            LBound = i;
                            arridxvalid = false;
                            break;
                        }
                    }
                }

                //Find a valid combination
                if (arridxvalid)
                {
                    if (!InitCombinations)
                        return false;
                }

                //Find a combination within the combination queue
                for (int i = LBound; i < SearchOrder[Sequence].Count; i++)
                {
                    // The start index is one past the largest index chosen at this or any earlier
                    // position, which keeps indices increasing and never reuses an item. Example
                    // with three items, sequence A then B, A matching items 0 and 2, and B
                    // matching 1 and 2: the calls return A0/B1, then A0/B2, and the third call
                    // finds no further complete pair and returns false.
                    int UBound = -1;
                    for (int j = 0; j <= i; j++)
                        UBound = Math.Max (UBound, CurrentOrderIdx[j]);
                    UBound++;
                    if (UBound >= CurrentLine.Count)
                        UBound = -1;
                    CurrentOrderIdx[i] = UBound;
                    if (CurrentOrderIdx[i] < 0)
                        continue;

                    while (CurrentOrderIdx[i] < CurrentLine.Count)
                    {
                        // CurrentSearches is indexed by sequence position and keeps the field
                        // definition only when a matching item is found. A miss leaves null, and
                        // running past the last item sets the position to -1.
                        CurrentSearches[i] = cpTable.SearchFields[SearchOrder[Sequence][i]];
                        int CurrentIndex = CurrentOrderIdx[i];
                        if (CurrentLine[CurrentIndex].Users.Contains (CurrentSearches[i].Name))
                            break;
                        CurrentSearches[i] = null;
                        CurrentOrderIdx[i]++;
                        if (CurrentOrderIdx[i] >= CurrentLine.Count)
                        {
                            CurrentOrderIdx[i] = -1;
                            break;
                        }
                    }
                }
                // Counts required fields among assigned positions. ArrayIdxDef records whether any
                // position is still assigned; while some are but the required count falls short,
                // the outer loop advances again.
                bool ArrayIdxDef = false;
                int RequiredCount2 = 0;
                for (int i = 0; i < CurrentSearches.Count; i++)
                {
                    if (CurrentOrderIdx[i] < 0)
                        continue;// 'Belanglos
                    if (CurrentSearches[i].Required)
                        RequiredCount2++;
                    if(CurrentOrderIdx[i] >= CurrentLine.Count) 
                    {
                        CurrentOrderIdx[i] = -1;
                        for (int j = i + 1; j < cpTable.SearchFields.Count; j++)
                            CurrentOrderIdx[j] = -1;
                    }
                    ArrayIdxDef = true;
                }

                bHasMoreCombinations = (RequiredCount == RequiredCount2);
                bExitSub = bHasMoreCombinations || (!ArrayIdxDef);
            }
            return bHasMoreCombinations;
        }


        /// <summary>
        /// Builds the search box from the field's GeoRelative offsets around Base. Horizontal
        /// offsets are added to Base's left edge for "L", its right edge for "R" and its middle for
        /// "C"; any other string adds them to 0. The top offset is added to Base.Top and the bottom
        /// offset to Base.Bottom. Example: Base spanning 100 to 200 with "C" anchors at 150, so
        /// offsets -20 and 40 give 130 to 190. The method returns whether that box intersects
        /// Field's bounding box.
        /// </summary>
        private bool
        FieldMatchesRelative (RegionDefinition FieldDef, IRecoItem Field, IRecoItem Base, string Orientation)
        {
            int Left = 0;

            switch (Orientation)
            {
                case "L":
                    Left = Base.Left;
                    break;
                case "R":
                    Left = Base.Right;
                    break;
                case "C":
                    Left = (Base.Left + Base.Right) / 2;
                    break;
            }
            var Search = FieldDef.GeoRelative;
            int SearchLeft = Search.Left + Left;
            int SearchTop = Search.Top + Base.Top;
            int SearchRight = Search.Right + Left;
            int SearchBottom = Search.Bottom + Base.Bottom;

            var r = new Rectangle (SearchLeft, SearchTop, SearchRight - SearchLeft, SearchBottom - SearchTop);
            return r.IntersectsWith (Field.BoundingBox);
        }

        /// <summary>
        /// Tries every search order and field combination for CurrentLine and leaves the chosen one
        /// in CurrentLine.FieldCandIndex. A combination with zero misalignment is scored, and the
        /// best is kept. One that passes the checks but is misaligned is kept as a fallback when it
        /// has the lowest misalignment so far. The perfect best is preferred, then the fallback;
        /// otherwise the result is false. Each DesignerBreak stage returns true as soon as a
        /// combination reaches it.
        /// </summary>
        private bool
        IsGoodLine_Fast (TableItems CurrentLine, DesignerSupport.TableBreakPoints DesignerBreak, int SearchMode)
        {
            // Each ceiling is lowered to the arithmetic score of every accepted combination. A
            // later combination with equal quality or equal misalignment is accepted only below
            // that ceiling. With GetArithmeticScore returning 0, the first acceptance drops the
            // ceiling to 0, so later ties keep the earlier combination.
            const int SubOptimalLineMaxSummedPhysicalCeilingFactor = 100000;
            const int OptimalLineMaxSummedPhysicalCeilingFactor = 10000;
            int SubOptimalLineMaxSummedPhysicalCeiling = SubOptimalLineMaxSummedPhysicalCeilingFactor;
            int OptimalLineMaxSummedPhysicalCeiling = OptimalLineMaxSummedPhysicalCeilingFactor;

            bool printDebugLines = true;
            int reqFieldCount = 0;
            foreach (RegionDefinition c in cpTable.SearchFields)
            {
                if (c.Required)
                {
                    reqFieldCount++;
                }
            }
            // A line with fewer items than required fields cannot fill them all.
            if (CurrentLine.Count < reqFieldCount)
                return false;

            TableItems maxTableItems = null;
            // 999 marks that no fallback line has been stored; the check near the end relies on
            // it.
            double minMisalignmentCount = 999;

            var SearchFields = cpTable.SearchFields;

            // The line fails when TableSearchTrainedFields does. Its SpecialSearchTypes output
            // feeds PrepareTableSearchFields.
            if (!TableSearchTrainedFields (CurrentLine, out var SpecialSearchTypes))
                return false;

            int MaxFieldCount = CurrentLine.Count;

            var PreparedRegionDefinitions
                = new CTableCandidates (SearchFields);

            // PrepareTableSearchFields returns the minimum number of items a line needs, and the
            // item count must reach it.
            int MinFieldCount = PrepareTableSearchFields (PreparedRegionDefinitions, SpecialSearchTypes);

            if (MaxFieldCount < MinFieldCount)
                return false;

            AddCandidates (CurrentLine, PreparedRegionDefinitions);

            //Every required field needs at least one candidate
            bool Candidates = true;
            // UBound is Count - 1, so a required definition with no candidates after AddCandidates
            // gives -1 and rejects the whole line.
            for (int i = 0; i < PreparedRegionDefinitions.Count; i++)
            {
                if (!PreparedRegionDefinitions[i].IsRequired)
                    continue;
                if (PreparedRegionDefinitions[i] == null)
                    Candidates = false;
                else if (PreparedRegionDefinitions[i].UBound < 0)
                    Candidates = false;
            }
            if (!Candidates)
                return false;

            double bestQualityScore = 0;
            CFieldCandIndex bestCFieldCandIndex = null;
            // Each search order gets fresh CurrentSearches and CurrentOrderIdx lists filled with
            // null and -1. Setting InitCombinations lets the first HasMoreFieldCombinations call
            // start. Clearing it after the first combination makes a fully reset enumeration end
            // instead of restarting.
            for (int s = 0; s < SearchOrder.Count; s++)
            {
                List<RegionDefinition> CurrentSearches = new List<RegionDefinition> ();
                string sTypes = "";

                List<int> TypeSequence = SearchOrder [s];
                for (int i = 0; i < TypeSequence.Count; i++)
                {
                    sTypes += SearchFields[TypeSequence[i]].Name + " ";
                }

                Logger.Log ("Trying sequence " + sTypes);

                var CurrentOrderIdx = new List<int>();
                for (int i = 0; i < SearchFields.Count; i++)
                {
                    CurrentSearches.Add (null);
                    CurrentOrderIdx.Add (-1);
                }
                InitCombinations = true;
                while (HasMoreFieldCombinations (CurrentLine, s, CurrentSearches, CurrentOrderIdx))
                {
                    InitCombinations = false;
                    bool bDoubles = true;

                    //Check for doubled fields

                    //Start at first valid type
                    //Compare current with previous to see, if doubled
                    //Check next, etc.
                    //If this fails, the combination is not valid
                    CFieldCandIndex FieldCandIndex = new CFieldCandIndex();
                    // Converts sequence positions into an index per search field. Field i takes
                    // the item chosen at its position in TypeSequence, and fields absent from the
                    // sequence get -1.
                    for (int i = 0; i < SearchFields.Count; i++)
                    {
                        FieldCandIndex[i] = -1;
                        int ui = TypeSequence.IndexOf (i);
                        if (ui < 0) 
                            continue;
                        ui = CurrentOrderIdx[ui];
                        FieldCandIndex[i] = ui;
                    }

                    // Rejects the combination when two consecutively assigned fields, in field
                    // index order, point to items with the same Line and Left. Only neighbouring
                    // assigned fields are compared.
                    int j = 0;
                    IRecoItem Previous = null;
                    for (int i = 0; i <= FieldCandIndex.Ubound; i++)
                    {
                        if (FieldCandIndex[i] < 0)
                            continue;
                        j = i + 1;
                        Previous = CurrentLine[FieldCandIndex[i]];
                        break;
                    }
                    for (int i = j; i <= FieldCandIndex.Ubound; i++)
                    {
                        if (FieldCandIndex[i] < 0)
                            continue;
                        IRecoItem Current = CurrentLine[FieldCandIndex[i]];
                        if (Previous.Line == Current.Line)
                            if (Previous.Left == Current.Left)
                            {
                                bDoubles = false;
                                break;
                            }
                        Previous = Current;
                    }
                    if (!bDoubles)
                        continue;
                    // Returns before the combination is written to CurrentLine.FieldCandIndex.
                    if (DesignerBreak == DesignerSupport.TableBreakPoints.LinesComplete)
                        return true;

                    #region FieldCandIndex assignment
                    // Written to the line so the FieldCand lookups in the checks below see this
                    // combination. Each later combination overwrites it.
                    CurrentLine.FieldCandIndex = FieldCandIndex;
                    string CurrentLineContent = CurrentLine.PrintLineContent (cpTable);
                    #endregion FieldCandIndex assignment

                    #region Check out fields with relative geometry base
                    // GeoBase has the form Name or Name|Orientation, with R as the default
                    // orientation. This applies to trained fields with a GeoBase whose own item
                    // and base item are both present. A single box miss rejects the combination.
                    bool NoMatch = false;
                    for (int i = 0; i < cpTable.SearchFields.Count; i++)
                    {
                        RegionDefinition ToSearch = cpTable.SearchFields[i];
                        if (!ToSearch.IsTrained)
                            continue; //Was already done
                        if (string.IsNullOrEmpty(ToSearch.GeoBase))
                            continue;

                        string[] Splitted = ToSearch.GeoBase.Split('|');
                        string Orientation = "R"; //Default
                        if (Splitted.Count () > 1)
                            Orientation = Splitted[1];
                        RegionDefinition Other = cpTable.Name2SearchField[Splitted[0]];
                        int OtherIdx = Other.Index;
                        IRecoItem TheOtherField = CurrentLine.FieldCand[OtherIdx];
                        if (TheOtherField == null)
                            continue;
                        IRecoItem ThisField = CurrentLine.FieldCand[i];
                        if (ThisField == null)
                            continue;
                        if (!FieldMatchesRelative(ToSearch, ThisField, TheOtherField, Orientation))
                        {
                            NoMatch = true;
                            break;
                        }
                    }
                    if (NoMatch)
                        continue;
                    #endregion Check out fields with relative geometry base

                    #region Check Sum of physical misalignments

                    // Average MatchQuality over the fields that have an item; below 0.5 the
                    // combination is dropped.
                    double summedQualityScore = 0;
                    int usedFieldCount = 0;

                    for (int i = 0; i < SearchFields.Count; i++)
                    {
                        var v = CurrentLine.FieldCand[i];
                        if (v == null)
                            continue;
                        usedFieldCount++;
                        summedQualityScore += v.MatchQuality;

                    }

                    #endregion Check Sum of physical misalignments

                    double avgQualityScore= summedQualityScore / usedFieldCount;

                    CurrentLineContent = CurrentLine.PrintLineContent (cpTable);

                    if (avgQualityScore < 0.5)
                        continue; //Most probably not a good line, skip

                    if (DesignerBreak == DesignerSupport.TableBreakPoints.LinesWithoutBadScore)
                        return true;

                    // Combinations whose items overlap are dropped before rule substitution and
                    // constraint checking.
                    if (HasOverlappingItems (CurrentLine))
                        continue;

                    if (DesignerBreak == DesignerSupport.TableBreakPoints.LinesWithNoOverlaps)
                        return true;

                    if (printDebugLines)
                        modDebug.log_debug3 ("IsGoodLine", "Check: " + CurrentLineContent);

                    #region RuleEngine substitutions

                    // Maps each field name to its found value, or to DefaultExport when the field
                    // has no item. Each constraint Pair value keeps only its text before the first
                    // dot, read as a field name. It then gets "." and that field's value appended,
                    // or a bare dot for an unknown name. Example: "Amount.3" with Amount found as
                    // "12.50" becomes "Amount.12.50", and the next combination first cuts it back
                    // to "Amount".
                    Dictionary<string, string> replacers = new Dictionary<string, string> ();

                    for (int i = 0; i < cpTable.SearchFields.Count; i++)
                    {
                        string fieldName = cpTable.SearchFields[i].Name;
                        string fieldValue = cpTable.SearchFields[i].DefaultExport;

                        if (CurrentLine.FieldCandIndex[i] >= 0)
                            fieldValue = CurrentLine.FieldCand[i].Value;
                        replacers[fieldName] = fieldValue;
                    }

                    foreach (string Identifier in RuleHelpers.Constraints.Keys)
                    {
                        List<Pair> Vals = RuleHelpers.Constraints[Identifier];
                        for (int i = 0; i < Vals.Count; i++)
                        {
                            Pair pval = Vals[i];
                            string r = pval.Value.Split('.')[0];

                            if (replacers.ContainsKey(r))
                                r = r + "." + replacers[r];
                            else
                                r += ".";

                            pval.Value = r;
                        }
                    }
                    #endregion RuleEngine Substitutions

                    //Now, we have located the fields. The next step is to check, if they have the correct
                    //physical orientation. We don't like that fields physically overlap or are misaligned
                    if (CheckConstraints(CurrentLine, SearchMode))
                    {
                        try
                        {
                            // A misalignment count of exactly 0 counts as a perfect match, and
                            // only those are scored with CalculateLineScore.
                            double totalMisalingmentCount  = GetMisalignmentCount(CurrentLine, out var _);
                            bool perfectMatch = (totalMisalingmentCount == 0);
                            if (perfectMatch)
                            {
                                CalculateLineScore(CurrentLine);
                                double CurrentLineQuality = CurrentLine.Guete;
                                Logger.Log ("Check OK " + CurrentLineContent + " Perfect sequence with score " + CurrentLineQuality);
                                // A perfect combination is accepted when it is at least as good as
                                // the best so far and, for equal quality, below the arithmetic
                                // ceiling. The index set is cloned because the next combination
                                // replaces CurrentLine.FieldCandIndex.
                                if (CurrentLineQuality >= bestQualityScore)
                                {
                                    int CurrentArithmeticScore = GetArithmeticScore(CurrentLine);
                                    if (CurrentArithmeticScore < OptimalLineMaxSummedPhysicalCeiling || CurrentLineQuality > bestQualityScore)
                                    {
                                        bestQualityScore = CurrentLineQuality;
                                        bestCFieldCandIndex = CurrentLine.FieldCandIndex.Clone();
                                        OptimalLineMaxSummedPhysicalCeiling = CurrentArithmeticScore;
                                        Logger.Log ("New BestScore " + CurrentLineQuality);
                                    }
                                }
                                // Once the best score reaches the number of search fields, the
                                // search stops early unless ForceCompleteCheck is set. The line
                                // then keeps the index set and Guete of the combination just
                                // scored.
                                if (bestQualityScore >= cpTable.SearchFields.Count)
                                    if (!ForceCompleteCheck)
                                        return true;
                            }
                            else
                            {
                                Logger.Log ($"Check OK but a misalignment count of {totalMisalingmentCount:F}for line: {CurrentLineContent}");
                                // Fallback candidates are ranked by lowest misalignment count. The
                                // whole line is cloned so its index set survives later
                                // combinations.
                                if (totalMisalingmentCount <= minMisalignmentCount)
                                {
                                    int CurrentArithmeticScore = GetArithmeticScore(CurrentLine);    
                                    if (CurrentArithmeticScore < SubOptimalLineMaxSummedPhysicalCeiling || totalMisalingmentCount < minMisalignmentCount)
                                    {
                                        maxTableItems = CurrentLine.Clone();
                                        minMisalignmentCount = totalMisalingmentCount;
                                        modDebug.log_debug2("IsGoodLine", "Found suboptimal line, continue search: " + maxTableItems.PrintLineContent(cpTable));
                                        SubOptimalLineMaxSummedPhysicalCeiling = CurrentArithmeticScore;
                                    }
                                }

                            }
                        }
                        catch (Exception ex)
                        {
                            // An exception while scoring is logged, and only that combination is
                            // dropped.
                            modDebug.log_error (ex.Message, ex.StackTrace);
                        }
                    }
                    else
                        Logger.Log ("Check failed " + CurrentLineContent);
                }
            }
            // A perfect combination wins over any fallback, but only with a score above 0. The
            // fallback branch copies only the index set and does not set Guete.
            if (bestQualityScore > 0)
            {
                CurrentLine.FieldCandIndex = bestCFieldCandIndex;
                CurrentLine.Guete = bestQualityScore;
                return true;
            }
            if (minMisalignmentCount < 999)
            {
                CurrentLine.FieldCandIndex = maxTableItems.FieldCandIndex;
                modDebug.log_debug2("IsGoodLine", "No better line than suboptimal line found, so use line: " + maxTableItems.PrintLineContent(cpTable));
                return true;
            }
            return false;
        }

        /// <summary>
        /// Simple quality score that can be used for all kind of geometric based line results any result 0..cgFieldCount
        /// </summary>
        /// <param name="Line"></param>
        private void
        CalculateLineScore(TableItems Line)
        {
			// Guete is the sum of MatchQuality over items with a non-empty value, weighted 1 for
			// required and 0.2 for optional fields. The misalignment count and 0.3 times (1 -
			// movement score) are then subtracted. Example: two required items at 0.9 and one
			// optional at 1.0, no misalignment and movement 1 give 1.8 + 0.2 = 2.0; movement 0
			// gives 1.7. The loop indexes Searches with FieldCandIndex positions, so
			// FieldCandIndex.Ubound must stay below the search field count.
			try {
            Line.Guete = 0;
             List<RegionDefinition> Searches = cpTable.SearchFields;
            CFieldCand FieldCandidates = Line.FieldCand;
            for (int i = 0; i <= Line.FieldCandIndex.Ubound; i++)
            {
                double factor = 1.0;
                if (!Searches[i].Required)
                    factor = 0.2;
                IRecoItem rif = Line.FieldCand[i];
                if (rif != null)
                {
                    if (rif.Value.Length > 0)
                        Line.Guete += factor * rif.MatchQuality;
                }
            }
            Line.Guete -= GetMisalignmentCount(Line, out var MisAlignmentMovementScore);
                Line.Guete -= 0.3 * (1 - MisAlignmentMovementScore);
            }
            catch (Exception ex)
            {
                string s = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns an arithmetic score that can be compared with other results to select the most suitable. This is as complex as required.
        /// Will be double - force integer
        /// </summary>
        internal virtual int GetArithmeticScore (TableItems CurrentLine)
        {
            // The base score is always 0. IsGoodLine_Fast compares it against its ceilings, so an
            // override changes which of two equally rated combinations is kept.
            return 0;
        }

        /// <summary>
        /// Check, if the Left and Right-x-values of all trained fields match
        /// </summary>
        /// <param name="refline"></param>
        /// <param name="cline"></param>
        /// <returns></returns>
        private bool
        MatchToRefLine(TableItems refline, TableItems cline)
        {
            // Forwards to PMatchToRefLine unchanged.
            return PMatchToRefLine(refline, cline);
        }

        private bool
        PMatchToRefLine(TableItems refline, TableItems cline)
        {
			// Rebuilds cline.FieldCandIndex and cline.Guete from scratch, looking for each
			// reference field in cline at the reference item's geometry. A field counts only when
			// its geometric match is not used by another column and lists the field name among its
			// Users; its MatchQuality is then added to Guete. The method returns true when every
			// search field matched, or when the share of required fields matched reaches
			// gMatchRefLineQuality.
			try {
             List<RegionDefinition> Searches = cpTable.SearchFields;

            bool[] Checks = new bool[Searches.Count];
            int i;
            for (i = 0; i < Searches.Count; i++)
            {
                cline.FieldCandIndex[i] = -1;
                Checks[i] = false;
            }

            cline.Guete = 0;

            for (i = 0; i < Searches.Count; i++)
            {
                IRecoItem RefCand = refline.FieldCand[i];
                if (RefCand == null)
                    continue;
                if (RefCand.Value == "")
                    continue;
                string Reffieldname = Searches[i].Name;
                // Geometric match comes first. The fuzzy search is tried only for untrained fields
                // listed in _FuzzyGeometrics, and -1 from either means the field is skipped.
                int matchIndex = SearchFieldGeo(RefCand, Searches[i], refline, cline);
                if (matchIndex < 0 && !Searches[i].IsTrained && _FuzzyGeometrics.ContainsKey (Reffieldname))
                    matchIndex = SearchFieldFuzzyGeo(RefCand, Searches[i], refline, cline);
                if (matchIndex == -1)
                    continue;

                //Already used in another column
                if (IsTableField(cline, matchIndex, Checks, true))
                    continue;

                //Check, if this (geometrically) existing field has the right content
                //Take RegionDef instead of type-string
                var CurrentRegionDef = Searches[i];
                var CanidField = cline[matchIndex];
                if (CanidField.Users.Contains (CurrentRegionDef.Name))
                {
                    //Right, correct match regarding user and geo location
                    Checks[i] = true;
                    cline.FieldCandIndex[i] = matchIndex;
                    cline.Guete += cline.FieldCand[i].MatchQuality;
                }
                else
                {
                    //Not ok, try different approach
                    //Recognition may have missed the fields
                    var CharWidth = RefCand.Right - RefCand.Left;
                    // Average character width of the reference value, in integer arithmetic. Empty
                    // values were skipped above, so the divisor is at least 1. Example: a
                    // reference "12345" that is 60 wide gives 12.
                    CharWidth = CharWidth / RefCand.Value.Length;
                    var Protocol = CanidField;
                    var NextCandIdx = 1;

                    // Scans the items after the match until one ends more than one character width
                    // right of the reference field or is already used by a column.
                    for (; matchIndex + NextCandIdx < cline.Count; NextCandIdx++)
                    {
                        if (cline[matchIndex + NextCandIdx].Right > RefCand.Right + CharWidth)
                            break; // Line is too short

                        if(IsTableField(cline, matchIndex + NextCandIdx, Checks, true))
                            break;
                    }

                    //Delete, if not valid
                    if (Checks[i])
						while(NextCandIdx > 0)
						{
							cline.Remove (matchIndex + NextCandIdx);
							NextCandIdx--;
						}
                }
            }

            // Optional fields count here too, so a complete line needs every search field matched.
            bool LineComplete = true;
            //Are all fields from refline available?
            for (i = 0; i < Searches.Count; i++)
            {
                if (!Checks[i])
                {
                    LineComplete = false;
                    break;
                }
            }

            if (LineComplete)
                return true;

            //now, check, if we have at least gMatchRefLineQuality percent fields at all
            int iFound = 0;
            int iSearched = 0;
            for (i = 0; i < Searches.Count; i++)
            {
                if (Checks[i] && Searches[i].Required)
                    iFound++;
                if (Searches[i].Required)
                    iSearched++;
            }

            // Example: three of four required fields matched gives 0.75, which must reach
            // gMatchRefLineQuality. With no required fields at all, any single matched field is
            // enough.
            if (iSearched > 0)
            {
                if ((double)iFound / iSearched >= gMatchRefLineQuality)
                    return true;
            }
            else
            {
                for (i = 0; i < Searches.Count; i++)
                    if (Checks[i])
                        return true;
            }

            return false;
			} catch (Exception ex) {
				string s = ex.StackTrace;
				throw;
			}
        }
        #endregion

        /// <summary>
        /// Writes the result for one search field of row Line of Tabelle into objField. The FCI
        /// attribute records the item index used, which may be negative. A negative or out-of-range
        /// index yields DefaultExport text with the printed state. Otherwise the field gets the
        /// item's value, box and the trained state.
        /// </summary>
        private void FillTableField (Zendelor.DRID.Interop.IField objField, ItemTable Tabelle,
                                    TableItems RefLine, int Line, int Candindex, int SheetCounter, int TableSearchMode)
        {
            try
            {
                int TableFieldIndex = Candindex;
                IRecoItem FieldCand;

                var cLine = Tabelle[Line];

                // Outside SearchLikeProduction mode, an unmatched field is redirected to the field
                // index stored in its DienstRedirectField.
                if (TableSearchMode != (int)DesignerSupport.TableSearchMode.SearchLikeProduction)
                {
                    if (cLine.FieldCandIndex[TableFieldIndex] < 0)
                    {
                        TableFieldIndex = cpTable.SearchFields[TableFieldIndex].DienstRedirectField;
                    }
                }

                RegionDefinition RegionDef = cpTable.SearchFields[TableFieldIndex];
                int TableFieldIdx = cLine.FieldCandIndex[TableFieldIndex];
                objField.set_Attribute("FCI", TableFieldIdx.ToString());
                if (TableFieldIdx < 0 || !(TableFieldIdx < cLine.Count))
                {
                    //No field found, use default value, so the user can manually complete it
                    objField.Value.Text = RegionDef.DefaultExport;
                    objField.Value.BoundingBox.Clear ();
                    objField.SheetIndex = SheetCounter;
                    objField.SheetSide = 0;
                    objField.State = Zendelor.DRID.Interop.EState.ValuationStatePrinted;

                    //Reconstruct Position of field
                    if (RefLine.FieldCandIndex[TableFieldIndex] >= 0)
                    {
                        // When the reference line had this field, its position is rebuilt. The
                        // item in cLine with the same line offset from its row supplies top and
                        // bottom, and the reference item supplies left and right.
                        FieldCand = RefLine.FieldCand[TableFieldIndex];
                        int offset = FieldCand.Line - RefLine.Line;
                        int index = -1;
                        for (int i = 0; i < cLine.Count; i++)
                            if (cLine[i].Line - cLine.Line == offset)
                            {
                                index = i;
                                break;
                            }
                        if (index >= 0)
                        {
                            objField.Value.BoundingBox.Top = cLine[index].Top;
                            objField.Value.BoundingBox.Bottom = cLine[index].Bottom;
                        }
                        else
                        {
                            // Without such an item, the field keeps its offsets from the reference
                            // line's top band. MinTop is the smallest top among reference fields,
                            // and MaxBottom is the largest bottom among those sharing that top.
                            // Example: tops 100, 100 and 130 with bottoms 120, 125 and 150 give
                            // 100 and 125, so a field at 130..150 on a row at 400..420 lands at
                            // 430..445.
                            int MinTop = 10000;
                            int MaxBottom = 0;
                            //Get Vertical geometries of ref line via max bounding limits
                            for (int i = 0; i < cpTable.SearchFields.Count; i++)
                                if (RefLine.FieldCandIndex[i] >= 0)
                                    MinTop = Math.Min (MinTop, RefLine.FieldCand[i].Top);
                            for (int i = 0; i < cpTable.SearchFields.Count; i++)
                                if (RefLine.FieldCandIndex[i] >= 0)
                                    if (RefLine.FieldCand[i].Top <= MinTop)
                                        MaxBottom = Math.Max (MaxBottom, RefLine.FieldCand[i].Bottom);

                            objField.Value.BoundingBox.Top = cLine.Top + (FieldCand.Top - MinTop);
                            objField.Value.BoundingBox.Bottom = cLine.Bottom + (FieldCand.Bottom - MaxBottom);
                        }
                        objField.Value.BoundingBox.Left = FieldCand.Left;
                        objField.Value.BoundingBox.Right = FieldCand.Right;

                        #region Replace Value if applicable
                        IEnumerable<Segment> segments = null;

                        // The classifier prefix comes from the field name, or else from the first
                        // key column. Segments in the rebuilt box are read with it, and if none
                        // are found each recognition alias of the page is tried in turn. RecoText
                        // stays set to the last prefix or alias tried.
                        if (_ReplaceDefault)
                        {
                            string Prefix = SearchField.GetClassifierPrefix (RegionDef.Name);
                            if (string.IsNullOrEmpty (Prefix))
                                if (RegionDef.KeyColumns.Count > 0)
                                    Prefix = RegionDef.KeyColumns[0].ClassifierPrefix;

                            RecoText.SetRecoFromPrefix (Prefix);
                            var r4 = new BRAROZO.X4D.CAT.FreeText.Region
                                (ConvertTo.Rectangle (objField.Value.BoundingBox));
                            
                            segments = RecoText.FreeText.Pages[SheetCounter].GetSegments (r4);
                            if (segments == null || segments.Count () == 0)
                            {
                                foreach (string Alias in RecoText.FreeText.Pages[SheetCounter].GetRecoAliases ())
                                {
                                    RecoText.SetRecoFromPrefix (Alias);
                                    segments = RecoText.FreeText.Pages[ SheetCounter ].GetSegments (r4);

                                    if (segments != null && segments.Count () > 0)
                                        break;
                                }
                            }
                        }

                        if (segments != null)
                        {
                            var boundingBoxRect = new Rectangle( 
                                    objField.Value.BoundingBox.Left, 
                                    objField.Value.BoundingBox.Top,                            
                                    objField.Value.BoundingBox.Width (),
                                    objField.Value.BoundingBox.Height ()
                                    );

                            double boundingBoxRectArea = boundingBoxRect.Width * boundingBoxRect.Height;

                            var segmentsBoundingBox = new Rectangle ();
                            string s = "";
                            foreach (Segment Segment in segments)
                            {
                                var r2 = Segment.BoundingBox;
                                double a = r2.Width * r2.Height;
                                var r3 = Rectangle.Intersect (r2, boundingBoxRect);
                                if (r3.IsEmpty)
                                    continue;
                                // A segment is taken when its overlap with the box covers at least
                                // half of the segment or at least half of the box. Example: a box
                                // 100 by 20 with area 2000 and a 40 by 20 segment overlapping 300
                                // give 0.375 and 0.15, so that segment is skipped.
                                double b2 = r3.Width * r3.Height;
								if (b2/a < 0.5)
									if (b2/boundingBoxRectArea < 0.5)
									continue;

                                // Rectangle.Union with the empty rectangle would stretch to the
                                // origin, so the first taken segment seeds the union.
                                if (segmentsBoundingBox.IsEmpty)
                                    segmentsBoundingBox = r2;
                                segmentsBoundingBox = Rectangle.Union (segmentsBoundingBox, r2);

                                s += Segment.Value;
                            }

                            // Values of taken segments are joined without a separator, and their
                            // union replaces the rebuilt box.
                            if (!segmentsBoundingBox.IsEmpty)
                            {
                                objField.Value.Text = s;
                                objField.Value.BoundingBox.Left = segmentsBoundingBox.Left;
                                objField.Value.BoundingBox.Top = segmentsBoundingBox.Top;
                                objField.Value.BoundingBox.Right = segmentsBoundingBox.Right;
                                objField.Value.BoundingBox.Bottom = segmentsBoundingBox.Bottom;
                            }
                        }
                        #endregion
                    }
                }
                else
                {
                    // Matched field: text, box and sheet come straight from the line's item.
                    FieldCand = cLine.FieldCand[TableFieldIndex];
                    var shouldUseRawNumber = false;
                    // The unformatted value is used only for the field named by
                    // gFieldMapping.PosSinglePrice, and only when a mapping exists and
                    // gPosPriceOutputMode is not 1. Every other field goes through
                    // FormatForExport.
                    if (ContextGlobals.gPosPriceOutputMode != 1)
                        if (ContextBase.gFieldMapping != null)
                            if (objField.Name == ContextBase.gFieldMapping.PosSinglePrice)
                                shouldUseRawNumber = true;
                    if (shouldUseRawNumber)
                    {
                        modDebug.log_debug3 (nameof(FillTableField), $"Use raw amount for {FieldCand.Value}: {FieldCand.Value}");
                        objField.Value.Text = FieldCand.Value;
                    }
                    else
                        objField.Value.Text = RegionDef.FormatForExport(FieldCand);
                    objField.Value.BoundingBox.Top = FieldCand.Top;
                    objField.Value.BoundingBox.Bottom = FieldCand.Bottom;
                    objField.Value.BoundingBox.Left = FieldCand.Left;
                    objField.Value.BoundingBox.Right = FieldCand.Right;
                    objField.SheetIndex = SheetCounter;
                    objField.SheetSide = 0;
                    objField.State = Zendelor.DRID.Interop.EState.ValuationStateTrained;
                }
            }
            catch (Exception ex)
            {
                string s = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// In TargetTable werden die Boundingboxes der Zeilen nach der maximalen Ausdehnung
        /// der Felder berechnet.
        /// </summary>
        /// <param name="TargetTable"></param>
        public static void SetRowBoundingBoxes (Zendelor.DRID.Interop.ITable TargetTable)
        {
            // Sets each row's box to the union of its field boxes after dropping a lone field that
            // lies far from the others. Fields are bucketed by Bottom divided by the average field
            // height. Among buckets holding a single field, the one farthest from another bucket
            // is found, and its field is ignored when its nearest other bucket is more than 4
            // away. Example: average height 20 and bottoms 100, 105, 110 and 300 give buckets 5,
            // 5, 5 and 15, so the field at 300 is dropped. Rows with no positioned field are
            // skipped.
            try
            {
				// Declared outside the row loop, so each row receives the largest sheet index and
				// side seen in its own fields and in all earlier rows.
				int MaxSheetIndex = 0;
				int MaxSheetSide = 0;
				int l, r;
                int b, t;
                l = Int32.MaxValue;
                t = Int32.MaxValue;
                r = 0;
                b = 0;
                var InvalidRows = new List<int>();
                foreach (Zendelor.DRID.Interop.IRow Row in TargetTable.Rows)
                {
                    bool IsInvalidRow = true;
                    l = Int32.MaxValue;
                    t = Int32.MaxValue;
                    r = 0;
                    b = 0;

					//Step 1: Calculate average line height so we get a value for 
                    //uncertainty, when we calculate error for rows with missing fields
                    var LineHeights = new Dictionary<int, int> ();
                    int AvgLineHeight = 0; int n = 0;
                    foreach (Zendelor.DRID.Interop.IField Region in Row.Regions)
                    {
                        if (Region.BoundingBox.IsEmpty)
                            continue;
                        n++;

                        AvgLineHeight += Region.BoundingBox.Height ();
                    }

                    //Row without any positioned field
                    if (n == 0)
                        continue;

                    // Integer division, so the average height is rounded down.
                    AvgLineHeight = AvgLineHeight / n;

                    //Step 2: Create list of lines
                    //A heuristic is used to locate fields,
                    //which are probably within one line
                    foreach (Zendelor.DRID.Interop.IField Region in Row.Regions)
                    {
                        if (Region.BoundingBox.IsEmpty)
                            continue;
                        // Fields whose bottoms fall in the same multiple of the average height
                        // share a bucket key.
                        int Line = Region.BoundingBox.Bottom / AvgLineHeight;
                        if (!LineHeights.ContainsKey (Line))
                            LineHeights.Add (Line, 0);
                        LineHeights[Line]++;
                    }

                    //Step 3: Find the line, which includes the most fields
                    //This is not perfect, but it works really well with downwards 
                    //misaligned fields, which are bad. dive lines are more frequent
                    //than elevator lines
                    int MaxLines = 0;
                    // MaxKey stays -1 and MaxLines 0 when no single-field bucket has another
                    // bucket to measure against, so no field is dropped.
                    int MaxKey = -1;
                    //By counting the fields which are in this line in downwards direction
                    foreach (int Key in LineHeights.Keys)
                        foreach (int Val in LineHeights.Keys)
                            if (Key != Val)
                                if (LineHeights[Key] == 1)
                                {
                                    int d = Math.Abs (Key - Val);
                                    if (d > MaxLines)
                                    {
                                        MaxKey = Key;
                                        MaxLines = d;
                                    }
                                }

                    int LineSpacing = MaxLines;
                    if (MaxLines > 0)
                    {
                        foreach (int Key in LineHeights.Keys)
                        {
                            if (Key != MaxKey)
                                LineSpacing = Math.Min (LineSpacing, Math.Abs (Key - MaxKey));
                        }
                    }

                    //Step 3: Take lines within the spacing
                    foreach (Zendelor.DRID.Interop.IField Region in Row.Regions)
                    {
                        if (Region.BoundingBox.IsEmpty)
                            continue;
                        // A field in the lone bucket is left out only when the spacing exceeds 4;
                        // every other positioned field widens the row box.
                        int l2 = Region.BoundingBox.Bottom / AvgLineHeight;
                        if (l2 == MaxKey)
                            if (LineSpacing > 4)
                                continue;
                        IsInvalidRow = false;
                        if (Region.SheetIndex > MaxSheetIndex)
                            MaxSheetIndex = Region.SheetIndex;
                        if (Region.SheetSide > MaxSheetSide)
                            MaxSheetSide = Region.SheetSide;
                        if (Region.BoundingBox.Left < l)
                            l = Region.BoundingBox.Left;
                        if (Region.BoundingBox.Top < t)
                            t = Region.BoundingBox.Top;
                        if (Region.BoundingBox.Right > r)
                            r = Region.BoundingBox.Right;
                        if (Region.BoundingBox.Bottom > b)
                            b = Region.BoundingBox.Bottom;
                    }

                    Row.SheetIndex = MaxSheetIndex;
                    Row.SheetSide = MaxSheetSide;
                    Row.BoundingBox.Left = l;
                    Row.BoundingBox.Top = t;
                    Row.BoundingBox.Right = r;
                    Row.BoundingBox.Bottom = b;
                    if (IsInvalidRow)
                        InvalidRows.Add(Row.Index);
                }
                InvalidRows.Sort ();
            }
            catch (Exception ex)
            {
                string s = ex.StackTrace;
                throw;
            }
        }
    }

    /// <summary>
    /// Candidate item indices for one RegionDefinition. UBound is Count - 1, so it is -1 when the
    /// list is empty.
    /// </summary>
    internal class CTableCandidate : List<int>
    {
        private RegionDefinition CandType;

        public int UBound
        {
            get
            {
                return Count - 1;
            }
        }

        public CTableCandidate (RegionDefinition CandidateType)
        {
            CandType = CandidateType;
        }

        /// <summary>
        /// Clears Required on the RegionDefinition object itself, so every holder of that same
        /// object sees the change. IsSearchField and IsRequired both read that flag.
        /// </summary>
        public void Delete ()
        {
            CandType.Required = false;
        }

        public bool IsSearchField
        {
            get { return CandType.Required; }
        }

        public bool IsRequired
        {
            get { return CandType.Required; }
        }

        public RegionDefinition Type
        {
            get
            {
                return CandType;
            }
        }
    }
}
