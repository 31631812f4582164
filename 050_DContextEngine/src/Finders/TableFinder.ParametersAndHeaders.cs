/*
 * Turns configured search sequences into column search fields for one table, and finds where that
 * table's column headers sit on a page. FillTableParameters reads the "Sequences" context
 * configuration and splits each rule into region names. For each rule it appends a set of field
 * indexes to SearchOrder, and it adds a RegionDefinition for every new, supported region. The two
 * header finders take candidate header texts for the columns in cpTable.SearchFields from the
 * cxkTableHeader table, either through an external search or an internal fuzzy lookup. They widen
 * "open" headers up to their neighbouring characters, pick the text line that most columns share,
 * clip each box against the other columns and return one rectangle per column. Both finders set
 * RecoText.CurrentRecoName to the first recognition before any GetFuzzyChar call reads
 * neighbouring characters.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.Context.Internal;
using System.Text.RegularExpressions;
using IRecoItem = DContextEngine.Finders.IRecoItem;
using System.Drawing;
using Zendelor.DRecoResult.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;
using Zendelor.DFingerprint.Interop;
using System.Xml.Linq;
using Microsoft.VisualBasic;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using FreeText = BRAROZO.X4D.CAT.FreeText;

namespace DContextEngine.Finders
{
    /// <summary>
    /// This class enables searching for tables in page recognition results
    /// </summary>
    public partial class TableFinder : ITableFinder
    {
        #region Methods
        #region virtual: ContextParameters FillTableParameters(ContextParameters)
        /// <summary>
        /// Extends ReturnValue with the table's column fields and appends one index set per
        /// sequence rule to SearchOrder, then returns the same ReturnValue instance. If the
        /// "Sequences" node is missing, ReturnValue comes back unchanged and SearchOrder is
        /// untouched.
        /// </summary>
        internal virtual ContextParameters FillTableParameters(ContextParameters ReturnValue)
        {
            #region Used SearchFieldNames
            // Distinct names of the fields already present, in first-seen order, so the position
            // of a name here is the index recorded in SearchOrder.
            List<string> SearchFieldNames = new List<string>();
            for (int i = 0; i < ReturnValue.SearchFields.Count; i++)
            {
                string sfName = ReturnValue.SearchFields[i].Name;
                if (!SearchFieldNames.Contains(sfName)) SearchFieldNames.Add(sfName);
            }
            #endregion

            // Each child of this node is one sequence: its value is a comma-separated rule of
            // region names and its "Table" attribute names the table it belongs to.
            DNode ContextNode = Externals.CIDContextConfig("Sequences");
            List<string> TableFields = new List<string>();
            if (ContextNode == null) return ReturnValue;

            // With a search configuration active, rules of the plain table come first, matched on
            // the bare table name. Unlike the second pass, this pass does not skip the value "@".
            if (!String.IsNullOrEmpty(_SearchConfig))
            {
                for (int i = 0; i < ContextNode.Children.Count; i++)
                {
                    DNode SequenceNode = (DNode)ContextNode.Children[i];
                    if (SequenceNode == null) continue;

                    if (SequenceNode.Value == null) continue;
                    string SequenceValue = SequenceNode.Value.ToString();
                    if (SequenceValue.Length == 0) continue;

                    // Trailing dots are stripped before comparing, so "Items.." and "Items" both
                    // match a table named "Items".
                    string SequenceTableName = SequenceNode.get_Attribute("Table");
                    while (SequenceTableName.EndsWith(".")) SequenceTableName = SequenceTableName.Remove(SequenceTableName.Length - 1);
                    if (SequenceTableName != __TableName) continue;
                    TableFields.Add(SequenceValue);
                }
            }

            // Second pass: rules belonging to the table combined with the active search
            // configuration, or to the plain table when no configuration is set. These are
            // appended after the first pass, so their order sets come later in SearchOrder.
            for (int i = 0; i < ContextNode.Children.Count; i++)
            {
                DNode SequenceNode = (DNode)ContextNode.Children[i];
                if (SequenceNode == null) continue;

                if (SequenceNode.Value == null) continue;
                string SequenceValue = SequenceNode.Value.ToString();
                if (SequenceValue.Length == 0) continue;

                string SequenceTable = SequenceNode.get_Attribute("Table");
                while (SequenceTable.EndsWith(".")) SequenceTable = SequenceTable.Remove(SequenceTable.Length - 1);
                // Example: table "Items" with configuration "B" needs a sequence whose Table
                // attribute is "Items.B" (trailing dots stripped).
                string TableWithConfig = __TableName;
                if (!String.IsNullOrEmpty(_SearchConfig)) TableWithConfig += "." + _SearchConfig;
                
                if (SequenceTable != TableWithConfig ) continue;

                // A rule of just "@" adds no fields in this pass.
                if (SequenceValue == "@") continue;
                TableFields.Add(SequenceValue);
            }
            string[] SearchRules = TableFields.ToArray();

            // Each rule yields exactly one new set in SearchOrder, even when none of its regions
            // turns out to be usable, in which case the set stays empty.
            foreach (string RuleUnTrimmed in SearchRules)
            {
                string Rule = RuleUnTrimmed.Trim();

                int SortedSearchFieldsCount = ReturnValue.SearchFields.Count;
                int SearchOrderCount = SearchOrder.Count;
                List<int> NewSearchOrderSet = new List<int>();
                SearchOrder.Add(NewSearchOrderSet);
                // Example: rule " Amount , Qty " trims to "Amount , Qty" and splits into "Amount"
                // and "Qty", each trimmed again below.
                string[] RuleRegions = Rule.Split(',');
                foreach (string FieldUnTrimmed in RuleRegions)
                {
                    string FullName = FieldUnTrimmed.Trim();
                    // Unknown regions are only logged and contribute no index to the order set.
                    if (!Externals.CIDRegionExists(FullName))
                    {
                        Logger.Log("Region " + FullName + " does not exist!");
                        continue;
                    }

                    // A region already known only adds its existing index. No second
                    // RegionDefinition is created.
                    if (SearchFieldNames.Contains(FullName))
                    {
                        NewSearchOrderSet.Add(SearchFieldNames.IndexOf(FullName));
                        continue;
                    }
                    // Records the index the new field is about to get. Example: with three
                    // distinct names already present, a new "Qty" is recorded as 3 and, when names
                    // were unique, also gets Index 3 below.
                    NewSearchOrderSet.Add(SearchFieldNames.Count);

                    // The index recorded above stays in the order set, but no field is added, and
                    // the name is not added to SearchFieldNames.
                    if (ReturnValue.Name2SearchField.Keys.Contains(FullName))
                    {
                        Logger.Log("Region " + FullName + " already exists in ReturnValue.Name2SearchField!");
                        continue;
                    }

                    SearchFieldNames.Add(FullName);

                    RegionDefinition NewSearchField;

                    IRegionTemplate Rt = Externals.CIDRegionTemplate(FullName);

                    // Index is the field's position in SearchFields, matching where it is appended
                    // at the end of this loop. A field is required unless its template is marked
                    // optional.
                    NewSearchField = new RegionDefinition(FullName, "");
                    NewSearchField.Index = ReturnValue.SearchFields.Count;
                    NewSearchField.Required = Rt.RegionKind != ERegionKind.ciOptional;

                    // An explicit entry in _Required overrides the template's optional or required
                    // kind.
                    if (_Required.ContainsKey(FullName))
                        NewSearchField.Required = _Required[FullName];


                    ERegionType RegionLDType = Rt.RegionType;

                    // The default value marks a missing value. Required numeric types and dates
                    // get negative infinity. Optional numbers get 0.0, optional dates get null,
                    // required lines get null and optional lines get an empty string.
                    switch (RegionLDType)
                    {
                        case ERegionType.ciAmount:
                            if (NewSearchField.Required)
                                NewSearchField.DefaultValue = double.NegativeInfinity;
                            else
                                NewSearchField.DefaultValue = 0.0;
                            break;
                        case ERegionType.ciQuantity:
                            if (NewSearchField.Required)
                                NewSearchField.DefaultValue = double.NegativeInfinity;
                            else
                                NewSearchField.DefaultValue = 0.0;
                            break;
                        case ERegionType.ciDate:
                            if (NewSearchField.Required)
                                NewSearchField.DefaultValue = double.NegativeInfinity;
                            else
                                NewSearchField.DefaultValue = null;
                            break;
                        case ERegionType.ciLine:
                            if (NewSearchField.Required)
                                NewSearchField.DefaultValue = null;
                            else
                                NewSearchField.DefaultValue = "";
                            break;
                        case ERegionType.ciPercentRate:
                            if (NewSearchField.Required)
                                NewSearchField.DefaultValue = double.NegativeInfinity;
                            else
                                NewSearchField.DefaultValue = 0.0;
                            break;
                        // Any other region type is not supported as a column, so the index and
                        // name just recorded are taken back and the region is dropped from this
                        // rule.
                        default:
                            NewSearchOrderSet.RemoveAt(NewSearchOrderSet.Count - 1);
                            SearchFieldNames.RemoveAt(SearchFieldNames.Count - 1);
                            continue;
                    }
                    // SF2 is the base type. ciLine fields keep it, and the numeric and date types
                    // are replaced just below.
                    NewSearchField.RegionType = CRegionType.SF2;

                    switch (RegionLDType)
                    {
                        case ERegionType.ciAmount:
                            NewSearchField.RegionType = CRegionType.Amount;
                            break;
                        case ERegionType.ciQuantity:
                            NewSearchField.RegionType = CRegionType.Quantity;
                            break;
                        case ERegionType.ciDate:
                            NewSearchField.RegionType = CRegionType.Date;
                            break;
                        case ERegionType.ciLine:
                            // Lines are only accepted when the template is set up for the separate
                            // search; otherwise the exception ends the whole call.
                            if (!SearchField.IsSearched(Rt))
                                throw new NotSupportedException("The table column " + NewSearchField.Name + " is of type ciLine and cannot be searched without a search configuration!");
                            break;
                        case ERegionType.ciPercentRate:
                            NewSearchField.RegionType = CRegionType.Percentrate;
                            break;
                        default:
                            continue;
                    }

                    // ForceRegionType overrides the type derived from the template, and the type
                    // handler below is chosen from this final type.
                    if (ForceRegionType.ContainsKey(FullName))
                        NewSearchField.RegionType = ForceRegionType[FullName];

                    NewSearchField.TypeHandler = CFTH.Handler(NewSearchField.RegionType);
                    switch (NewSearchField.RegionType)
                    {
                        case CRegionType.DBLookup:
                            {

                                string ValueFieldName = null;
                                // DB lookup columns take their lookup table, value column, key
                                // columns and check columns from the CAT configuration for the
                                // region name.
                                DBValues.GetCATConfig(FullName, out NewSearchField.Tabelle, out ValueFieldName, NewSearchField.KeyColumns, NewSearchField.CheckColumns);
                                NewSearchField.ValueColumn = ValueFieldName;

                            }
                            break;
                        case CRegionType.Formatted:
                            {
                                // The pattern starts as the template's format. A named pattern
                                // known to Externals.CIDRegExp replaces it, the name "num" becomes
                                // "[0-9]+", and an empty result becomes ".+" further down.
                                NewSearchField.RegExp =  Rt.ValidationScheme.Format;
                                string RegExpFromSCM = Externals.CIDRegExp( NewSearchField.RegExp );
                                if (RegExpFromSCM != null) NewSearchField.RegExp = RegExpFromSCM;
                                if( NewSearchField.RegExp == "num") NewSearchField.RegExp = "[0-9]+";

                                // The optional XCONTEXT node can relax segment borders. Only the
                                // exact text "True" turns each flag on.
                                DGraph SearchSpecification = Rt.get_CustomNode("XCONTEXT");
                                if (SearchSpecification != null)
                                {
                                    string IgnoreLeft = SearchSpecification.Root.get_Attribute("IgnoreLeftSegmentBorders");
                                    string IgnoreRight = SearchSpecification.Root.get_Attribute("IgnoreRightSegmentBorders");
                                    NewSearchField.IgnoreLeft = (IgnoreLeft == "True");
                                    NewSearchField.IgnoreRight = (IgnoreRight == "True");
                                }
                                if (NewSearchField.RegExp.Length == 0) NewSearchField.RegExp = ".+";
                            }
                            break;
                    }




                    // The field is added to both the list and the name map, so
                    // Name2SearchField.Add cannot meet this name twice within this loop.
                    ReturnValue.SearchFields.Add(NewSearchField);
                    ReturnValue.Name2SearchField.Add(NewSearchField.Name, NewSearchField);
                }
            }

            return ReturnValue;
        }
        #endregion
        /// <summary>
        /// Locates the header box of each column on page PageNum using header candidates from an
        /// external search. Returns column name to rectangle, and a column whose header is not
        /// found on or next to the winning line gets no entry.
        /// </summary>
        internal Dictionary<string, Rectangle> FindHeaderPositionsWithExternalSearch(SuperDoc DocSD, int PageNum)
        {
            Dictionary<string, Rectangle> ValueLocations = new Dictionary<string, Rectangle>();
            // With no header table, or no header rows for this table, the result is empty.
            if (!CatDB4Context.TableExists("cxkTableHeader")) return ValueLocations;

            object[] AllHeader = (object[])CatDB4Context.FullMatch("cxkTableHeader", "TableName", TableName, 0, 100);
            if (AllHeader == null) return ValueLocations;
            // A bound below zero means the returned array has no elements.
            if (AllHeader.GetUpperBound(0) < 0) return ValueLocations;

            #region Columns
            // Per column, Found, FoundOriginal and FoundLines are parallel lists: entry n of each
            // describes the same candidate. They hold the widened box, the raw box and the text
            // line. Columns come from cpTable.SearchFields, so a repeated name would make Add
            // throw.
            Dictionary<string, bool> Columns = new Dictionary<string, bool>();
            Dictionary<string, List<Rectangle>> Found = new Dictionary<string, List<Rectangle>>();
            Dictionary<string, List<Rectangle>> FoundOriginal = new Dictionary<string, List<Rectangle>>();
            Dictionary<string, List<int>> FoundLines = new Dictionary<string, List<int>>();

            foreach (RegionDefinition Rd in cpTable.SearchFields)
            {
                Columns.Add(Rd.Name, Rd.Required);
                Found.Add(Rd.Name, new List<Rectangle>());
                FoundOriginal.Add(Rd.Name, new List<Rectangle>());
                FoundLines.Add(Rd.Name, new List<int>());
            }
            #endregion Columns

            // The header table is loaded from the CAT base directory so that each candidate's Row
            // can be read back as a cxkTableHeader row.
            DataSet BaseHeader = new DataSet();
            string HeaderDatasetStoragePath = CatDB4Context.BaseDirectory;
            BaseHeader.LoadFromDirectory(HeaderDatasetStoragePath);

            // GetFuzzyChar calls below read characters of this first recognition result.
            RecoText.CurrentRecoName = RecoText.RecoNames[0];

            // Candidates are searched across all pages (-1) here; the page is filtered per item
            // below.
            List<IRecoItem> HeaderItems = FieldFinder.FindSF2Field(DocSD, -1, "CtxIntTableHeader").ToList();

            // No candidates: the loaded data set is released before returning the empty result.
            if (HeaderItems.Count == 0)
            {
                BaseHeader.Dispose();
                return ValueLocations;
            }

            foreach (IRecoItem HeaderItem in HeaderItems)
            {
                int i = HeaderItem.Row;
                string hLeft = "";
                string hRight = "";
                string hStartAtSegment = "";
                string hEndAtSegment = "";

                // Row is an index into the cxkTableHeader rows; rows of other tables are skipped.
                if (BaseHeader["cxkTableHeader"].Rows[HeaderItem.Row]["TableName"].ToString() != __TableName)
                    continue;

                // Each flag column is optional in the header table; when it is absent, the flag
                // stays empty and so reads as 0.
                if (CatDB4Context.ColumnExists("cxkTableHeader", "LeftOpen")) hLeft = BaseHeader["cxkTableHeader"].Rows[HeaderItem.Row]["LeftOpen"].ToString();
                if (CatDB4Context.ColumnExists("cxkTableHeader", "RightOpen")) hRight = BaseHeader["cxkTableHeader"].Rows[HeaderItem.Row]["RightOpen"].ToString();
                if (CatDB4Context.ColumnExists("cxkTableHeader", "StartAtSegmentBorder")) hStartAtSegment = BaseHeader["cxkTableHeader"].Rows[HeaderItem.Row]["StartAtSegmentBorder"].ToString();
                if (CatDB4Context.ColumnExists("cxkTableHeader", "EndAtSegmentBorder")) hEndAtSegment = BaseHeader["cxkTableHeader"].Rows[HeaderItem.Row]["EndAtSegmentBorder"].ToString();
                int Left = 0;
                int Right = 0;
                int StartAtSeg = 0;
                int EndAtSeg = 0;
                // Empty or non-numeric flag values leave 0, because TryParse writes 0 when it
                // fails.
                if (!String.IsNullOrEmpty(hLeft)) int.TryParse(hLeft, out Left);
                if (!String.IsNullOrEmpty(hRight)) int.TryParse(hRight, out Right);
                if (!String.IsNullOrEmpty(hStartAtSegment)) int.TryParse(hStartAtSegment, out StartAtSeg);
                if (!String.IsNullOrEmpty(hEndAtSegment)) int.TryParse(hEndAtSegment, out EndAtSeg);

                // Only candidates on the requested page count.
                if (HeaderItem.Page != PageNum) continue;

                // A flag value of exactly 1 demands that the header text begin or end at a segment
                // border; other values impose nothing.
                if (StartAtSeg == 1)
                    if (!HeaderItem.IsSegmentStart)
                        continue;

                if (EndAtSeg == 1)
                    if (!HeaderItem.IsSegmentEnd)
                        continue;

                string HeaderValue = HeaderItem.Value;
                string ExpectedHeader = HeaderItem.DBValue;
                double Dist = ContextGlobals.LevenshteinValue(HeaderValue, ExpectedHeader);
                Dist = HeaderItem.MatchQuality;

                // Candidates without an expected header text are ignored.
                if (ExpectedHeader.Length < 1)
                    continue;

                Rectangle HeaderBox = HeaderItem.BoundingBox;
                // A box whose origin is exactly (0,0) is treated as having no position.
                if (HeaderBox.X == 0)
                    if (HeaderBox.Y == 0)
                        continue;

                string ColumnName = BaseHeader["cxkTableHeader"].Rows[HeaderItem.Row]["ColumnName"].ToString();

                // Header rows for columns that are not search fields of this table are ignored.
                if (!Found.ContainsKey(ColumnName))
                    continue;
                List<Rectangle> p_ValueBoxes = Found[ColumnName];
                List<Rectangle> p_ValueBoxesOriginal = FoundOriginal[ColumnName];
                // The raw box is stored before any widening, and the widened box is appended to
                // Found further down in the same pass with no skip in between, so the lists stay
                // index-aligned.
                p_ValueBoxesOriginal.Add(HeaderBox);
                List<int> p_Lines = FoundLines[ColumnName];

                // LeftOpen widens the box leftwards up to one pixel past the preceding character
                // on the same line. If the header starts the text, or that character is on another
                // line, the left edge becomes 1. At a segment start, the character two positions
                // back is used. The right edge is kept.
                if (Left > 0)
                {
                    int NewLeft = 1;
                    if (HeaderItem.Index > 1)
                    {
                        FreeText.FuzzyChar f;
                        if (HeaderItem.IsSegmentStart) f = RecoText.GetFuzzyChar(HeaderItem.Index - 2);
                        else f = RecoText.GetFuzzyChar(HeaderItem.Index - 1);
                        if (HeaderItem.Line == f.LineIndex) NewLeft = f.BoundingBox.Right + 1;
                    }
                    HeaderBox = new Rectangle(NewLeft, HeaderBox.Top, HeaderBox.Right - NewLeft, HeaderBox.Height);
                }
                // RightOpen widens the box rightwards to the left edge of the character after the
                // header when it is on the same line, otherwise to x = 1000000. Example: box X=100
                // and next character Left=250 give width 150, so the right edge is 250.
                if (Right > 0)
                {
                    int RightDistance = 1000000;
                    int ValueAfterColumnIndex = HeaderItem.Index + HeaderItem.RecoValue.Length;
                    FreeText.FuzzyChar f;
                    if (HeaderItem.IsSegmentEnd) f = RecoText.GetFuzzyChar(ValueAfterColumnIndex + 1);
                    else f = RecoText.GetFuzzyChar(ValueAfterColumnIndex);

                    if (f.LineIndex == HeaderItem.Line) RightDistance = f.BoundingBox.Left;
                    HeaderBox = new Rectangle(HeaderBox.X, HeaderBox.Y, RightDistance - HeaderBox.Left, HeaderBox.Height);
                }

                Logger.Log("Found Header value " + HeaderItem.Value + " as candidate for column " + ColumnName + " at line " + HeaderItem.Line + " with left " + HeaderBox.Left + " and right " + HeaderBox.Right);

                // Every accepted candidate adds one widened box and one line number, keeping the
                // parallel lists aligned.
                p_ValueBoxes.Add(HeaderBox);
                p_Lines.Add(HeaderItem.Line);
            }
            BaseHeader.Dispose();


            Dictionary<string, HashSet<int>> FoundLineUniques = new Dictionary<string, HashSet<int>>();
            Dictionary<int, int> FoundLineCounters = new Dictionary<int, int>();
            foreach (string key in FoundLines.Keys)
            {
                FoundLineUniques.Add(key, new HashSet<int>());
                foreach (int Line in FoundLines[key])
                {
                    if (FoundLineUniques[key].Contains(Line))
                        continue;

                    FoundLineUniques[key].Add(Line);
                    if (!FoundLineCounters.ContainsKey(Line))
                        FoundLineCounters.Add(Line, 0);
                    FoundLineCounters[Line]++;
                }
            }
            // Top vote count, left at 0 when no candidate was found.
            int HighestIndex = 0;
            if (FoundLineCounters.Values.Count > 0)
                HighestIndex = FoundLineCounters.Values.Max();

            // The winning line is the first key in the dictionary's enumeration that reaches the
            // top count. With no candidates the loop does not run and the line stays 0.
            int HighestLine = 0;
            foreach (int TableLine in FoundLineCounters.Keys)
            {
                HighestLine = TableLine;
                if (FoundLineCounters[HighestLine] == HighestIndex)
                    break;
            }

            Dictionary<string, int> FoundColumns = new Dictionary<string, int>();
            foreach (string key in FoundLines.Keys)
            {
                FoundColumns.Add(key, -1);
                int Chopper = FoundLines[key].IndexOf(HighestLine);

                if (Chopper < 0)
                    Chopper = FoundLines[key].IndexOf(HighestLine - 1);
                if (Chopper < 0)
                    Chopper = FoundLines[key].IndexOf(HighestLine + 1);
                if (Chopper < 0)
                    continue;
                FoundColumns[key] = Chopper;
            }

            // Clips each chosen widened box so it does not run into another column's raw header
            // box. Only raw boxes of other columns are compared, so the order of columns does not
            // change the result.
            foreach (string key in FoundLines.Keys)
            {
                int p_Chopper = FoundColumns[key];
                if (p_Chopper < 0)
                    continue;
                Rectangle p_Rect = Found[key][p_Chopper];
                Rectangle p_RectOriginal = FoundOriginal[key][p_Chopper];


                foreach (string KeyToCheck in FoundLines.Keys)
                {
                    if (KeyToCheck == key)
                        continue;

                    int p_ToCheckChopper = FoundColumns[KeyToCheck];
                    if (p_ToCheckChopper < 0)
                        continue;
                    Rectangle p_ToCheck = FoundOriginal[KeyToCheck][p_ToCheckChopper];

                    // A neighbour starting right of this header's raw box but inside its widened
                    // box cuts the right edge to the neighbour's left. Example: raw 100–150
                    // widened to 1–400, neighbour raw 300–360, so the right edge becomes 300.
                    if (p_ToCheck.Left > p_RectOriginal.Right)
                        if (p_ToCheck.Left <= p_Rect.Right)
                            p_Rect = new Rectangle(p_Rect.Left, p_Rect.Top, p_ToCheck.Left - p_Rect.Left, p_Rect.Height);

                    // Likewise, a neighbour ending left of the raw box but inside the widened box
                    // moves the left edge to one past the neighbour's right edge.
                    if (p_ToCheck.Right < p_RectOriginal.Left)
                        if (p_ToCheck.Right >= p_Rect.Left)
                            p_Rect = new Rectangle(p_ToCheck.Right + 1, p_Rect.Top, p_Rect.Right - p_ToCheck.Right, p_Rect.Height);
                }
                Found[key][p_Chopper] = p_Rect;
            }

            // The final box is the clipped choice joined with every candidate of the same column
            // lying exactly on the winning line. Columns chosen from an adjacent line add only
            // their own box.
            foreach (string key in FoundLines.Keys)
            {
                int p_Chopper = FoundColumns[key];
                if (p_Chopper < 0)
                    continue;
                Rectangle p_Rect = Found[key][p_Chopper];
                Rectangle p_RectOriginal = FoundOriginal[key][p_Chopper];

                int i = 0;
                while (i < FoundLines[key].Count)
                {
                    if (FoundLines[key][i] != HighestLine)
                    {
                        i++;
                        continue;
                    }

                    p_Rect = Rectangle.Union(p_Rect, Found[key][i]);
                    i++;
                }
                ValueLocations.Add(key, p_Rect);
            }
            return ValueLocations;
        }
        /// <summary>
        /// Same result as FindHeaderPositionsWithExternalSearch, but finds header candidates itself
        /// by fuzzy matching the cxkTableHeader rows against the recognized free text. That method
        /// is used instead when "CtxIntTableHeader" is handled by the external search.
        /// </summary>
        internal Dictionary<string, Rectangle> FindHeaderPositions(SuperDoc DocSD, int PageNum)
        {

            Dictionary<string, Rectangle> ValueLocations = new Dictionary<string, Rectangle>();
            if (!CatDB4Context.TableExists("cxkTableHeader")) return ValueLocations;

            if (BRAROZO.X4D.Context.Internal.SearchField.IsSearched("CtxIntTableHeader"))
                return FindHeaderPositionsWithExternalSearch(DocSD, PageNum);

            // Same gate as in the external variant: no header rows for this table means an empty
            // result.
            object[] AllHeader = (object[])CatDB4Context.FullMatch("cxkTableHeader", "TableName", TableName, 0, 100);
            if (AllHeader == null) return ValueLocations;
            if (AllHeader.GetUpperBound(0) < 0) return ValueLocations;

            #region Columns
            // Parallel per-column lists, index-aligned as in the external variant: widened box,
            // raw box and text line of each candidate.
            Dictionary<string, bool> Columns = new Dictionary<string, bool>();
            Dictionary<string, List<Rectangle>> Found = new Dictionary<string, List<Rectangle>>();
            Dictionary<string, List<Rectangle>> FoundOriginal = new Dictionary<string, List<Rectangle>>();
            Dictionary<string, List<int>> FoundLines = new Dictionary<string, List<int>>();

            foreach (RegionDefinition Rd in cpTable.SearchFields)
            {
                Columns.Add(Rd.Name, Rd.Required);
                Found.Add(Rd.Name, new List<Rectangle>());
                FoundOriginal.Add(Rd.Name, new List<Rectangle>());
                FoundLines.Add(Rd.Name, new List<int>());
            }
            #endregion Columns


            DataSet BaseHeader = new DataSet();
            string HeaderDatasetStoragePath = CatDB4Context.BaseDirectory;
            BaseHeader.LoadFromDirectory(HeaderDatasetStoragePath);

            // GetFuzzyChar below reads the same first recognition that the lookup's free text
            // comes from.
            RecoText.CurrentRecoName = RecoText.RecoNames[0];

            // Matches the ColumnHeader texts against the recognized text, ignoring whitespace and
            // case and expanding umlauts. A match must begin and end at recognized boundaries and
            // stay within one line.
            Lookup HeaderLookup = new Lookup(BaseHeader["cxkTableHeader"], RecoText.FreeText);
            LookupColumn ColumnHeader = HeaderLookup.AddMatchColumn("ColumnHeader");
            ColumnHeader.Options.IgnoreInputWhitespace = true;
            ColumnHeader.Options.IgnoreCase = true;
            ColumnHeader.Options.ExpandUmlauts = true;
            // A match may deviate by at most one character in total and at most 20 percent; the
            // per-capture check below applies the 20 percent limit again against the expected
            // header length.
            ColumnHeader.Options.MaxDeviation.Total = 1;
            ColumnHeader.Options.MaxDeviation.Percent = 20;
            ColumnHeader.Options.Boundaries.Start = BRAROZO.X4D.CAT.FreeText.Boundary.Recognized;
            ColumnHeader.Options.Boundaries.Stop = BRAROZO.X4D.CAT.FreeText.Boundary.Recognized;
            ColumnHeader.Options.WithinLine = true;
            // Only rows whose TableName equals this table take part.
            HeaderLookup.AddMatchColumn("TableName", __TableName);

            RowMatchCollection MatchedHeader = HeaderLookup.Matches();

            if (MatchedHeader.Count == 0)
            {
                BaseHeader.Dispose();
                return ValueLocations;
            }

            foreach (RowMatch HeaderMatch in MatchedHeader)
            {
                int i = HeaderMatch.Row.Index;
                string hLeft = "";
                string hRight = "";
                string hStartAtSegment = "";
                string hEndAtSegment = "";

                if (CatDB4Context.ColumnExists("cxkTableHeader", "LeftOpen")) hLeft = HeaderMatch.Row["LeftOpen"].ToString();
                if (CatDB4Context.ColumnExists("cxkTableHeader", "RightOpen")) hRight = HeaderMatch.Row["RightOpen"].ToString();
                if (CatDB4Context.ColumnExists("cxkTableHeader", "StartAtSegmentBorder")) hStartAtSegment = HeaderMatch.Row["StartAtSegmentBorder"].ToString();
                if (CatDB4Context.ColumnExists("cxkTableHeader", "EndAtSegmentBorder")) hEndAtSegment = HeaderMatch.Row["EndAtSegmentBorder"].ToString();
                int Left = 0;
                int Right = 0;
                int StartAtSeg = 0;
                int EndAtSeg = 0;
                if (!String.IsNullOrEmpty(hLeft)) int.TryParse(hLeft, out Left);
                if (!String.IsNullOrEmpty(hRight)) int.TryParse(hRight, out Right);
                if (!String.IsNullOrEmpty(hStartAtSegment)) int.TryParse(hStartAtSegment, out StartAtSeg);
                if (!String.IsNullOrEmpty(hEndAtSegment)) int.TryParse(hEndAtSegment, out EndAtSeg);

                // Each match combination is a separate placement of the header text; only its
                // first capture is used.
                foreach (BRAROZO.X4D.CAT.Database.CaptureCombination CapComb in HeaderMatch.CaptureCombinations)
                {
                    BRAROZO.X4D.CAT.Database.Capture ActualCapture = CapComb.Captures[0];

                    // Captures from other pages are skipped, as are captures violating the segment
                    // border flags that are set to 1.
                    if (ActualCapture.PageIndex != PageNum) continue;
                    int Index = ActualCapture.CharIndex;
                    if (StartAtSeg == 1)
                        if (!ActualCapture.StartsAtSegment) continue;

                    if (EndAtSeg == 1)
                        if (!ActualCapture.EndsAtSegment)
                            continue;

                    string HeaderValue = ActualCapture.Value;
                    string ExpectedHeader = HeaderMatch.Row["ColumnHeader"].ToString();
                    double Dist = ContextGlobals.LevenshteinValue(HeaderValue, ExpectedHeader);
                    // The capture's deviation is taken as the distance, and the empty header check
                    // comes before it is divided by the header length. Example: deviation 1 on
                    // "Menge" (5 characters) gives 0.2 and is kept, while 1 on "Pos." (4) gives
                    // 0.25 and is dropped.
                    Dist = ActualCapture.Deviation;

                    if (ExpectedHeader.Length < 1)
                        continue;
                    Dist /= ExpectedHeader.Length;

                    Rectangle HeaderBox = ActualCapture.BoundingBox;
                    if (Dist > 0.20)
                        continue;

                    // A box with origin (0,0) is taken to have no position.
                    if (HeaderBox.X == 0)
                        if (HeaderBox.Y == 0)
                            continue;

                    string ColumnName = HeaderMatch.Row["ColumnName"].ToString();

                    if (!Found.ContainsKey(ColumnName))
                        continue;
                    List<Rectangle> p_ValueBoxes = Found[ColumnName];
                    List<Rectangle> p_ValueBoxesOriginal = FoundOriginal[ColumnName];
                    p_ValueBoxesOriginal.Add(HeaderBox);
                    List<int> p_Lines = FoundLines[ColumnName];

                    // Open left side: extend to one past the previous character on the same line,
                    // or to x = 1, keeping the right edge; at a segment start the character two
                    // back is used.
                    if (Left > 0)
                    {
                        int NewLeft = 1;
                        if (ActualCapture.CharIndex > 1)
                        {
                            FreeText.FuzzyChar f;
                            if (ActualCapture.StartsAtSegment) f = RecoText.GetFuzzyChar(ActualCapture.CharIndex - 2);
                            else f = RecoText.GetFuzzyChar(ActualCapture.CharIndex - 1);
                            if (ActualCapture.LineIndex == f.LineIndex) NewLeft = f.BoundingBox.Right + 1;
                        }
                        HeaderBox = new Rectangle(NewLeft, HeaderBox.Top, HeaderBox.Right - NewLeft, HeaderBox.Height);
                    }
                    // Open right side: extend to the next character's left edge on the same line,
                    // or to 1000000 when the header ends its line.
                    if (Right > 0)
                    {
                        int RightDistance = 1000000;
                        int ValueAfterColumnIndex = ActualCapture.CharIndex + ActualCapture.Length;
                        FreeText.FuzzyChar f;
                        if (ActualCapture.EndsAtSegment) f = RecoText.GetFuzzyChar(ValueAfterColumnIndex + 1);
                        else f = RecoText.GetFuzzyChar(ValueAfterColumnIndex);

                        if (f.LineIndex == ActualCapture.LineIndex) RightDistance = f.BoundingBox.Left;
                        HeaderBox = new Rectangle(HeaderBox.X, HeaderBox.Y, RightDistance - HeaderBox.Left, HeaderBox.Height);
                    }

                    // The log shows LocalLineIndex, while LineIndex is what is stored and voted on
                    // below.
                    Logger.Log("Found Header value " + ActualCapture.Value + " as candidate for column " + ColumnName + " at line " + ActualCapture.LocalLineIndex + " with left " + HeaderBox.Left + " and right " + HeaderBox.Right);

                    p_ValueBoxes.Add(HeaderBox);
                    p_Lines.Add(ActualCapture.LineIndex);
                }
            }
            BaseHeader.Dispose();


            // From here the steps match the external variant: vote on the line shared by most
            // columns, choose each column's candidate on or next to it, clip against neighbours,
            // then join same-line candidates.
            Dictionary<string, HashSet<int>> FoundLineUniques = new Dictionary<string, HashSet<int>>();
            Dictionary<int, int> FoundLineCounters = new Dictionary<int, int>();
            foreach (string key in FoundLines.Keys)
            {
                FoundLineUniques.Add(key, new HashSet<int>());
                foreach (int Line in FoundLines[key])
                {
                    if (FoundLineUniques[key].Contains(Line))
                        continue;

                    FoundLineUniques[key].Add(Line);
                    if (!FoundLineCounters.ContainsKey(Line))
                        FoundLineCounters.Add(Line, 0);
                    FoundLineCounters[Line]++;
                }
            }
            // Zero when nothing was found; then the loop below leaves the winning line at 0.
            int HighestIndex = 0;
            if (FoundLineCounters.Values.Count > 0)
                HighestIndex = FoundLineCounters.Values.Max();

            int HighestLine = 0;
            foreach (int TableLine in FoundLineCounters.Keys)
            {
                HighestLine = TableLine;
                if (FoundLineCounters[HighestLine] == HighestIndex)
                    break;
            }

            // First candidate on the winning line, else on the line above, else the line below; -1
            // leaves the column out of the result.
            Dictionary<string, int> FoundColumns = new Dictionary<string, int>();
            foreach (string key in FoundLines.Keys)
            {
                FoundColumns.Add(key, -1);
                int Chopper = FoundLines[key].IndexOf(HighestLine);

                if (Chopper < 0)
                    Chopper = FoundLines[key].IndexOf(HighestLine - 1);
                if (Chopper < 0)
                    Chopper = FoundLines[key].IndexOf(HighestLine + 1);
                if (Chopper < 0)
                    continue;
                FoundColumns[key] = Chopper;
            }

            // Only the other columns' raw boxes limit a widened box, so the order in which columns
            // are processed does not change the result.
            foreach (string key in FoundLines.Keys)
            {
                int p_Chopper = FoundColumns[key];
                if (p_Chopper < 0)
                    continue;
                Rectangle p_Rect = Found[key][p_Chopper];
                Rectangle p_RectOriginal = FoundOriginal[key][p_Chopper];


                foreach (string KeyToCheck in FoundLines.Keys)
                {
                    if (KeyToCheck == key)
                        continue;

                    int p_ToCheckChopper = FoundColumns[KeyToCheck];
                    if (p_ToCheckChopper < 0)
                        continue;
                    Rectangle p_ToCheck = FoundOriginal[KeyToCheck][p_ToCheckChopper];

                    if (p_ToCheck.Left > p_RectOriginal.Right)
                        if (p_ToCheck.Left <= p_Rect.Right)
                            p_Rect = new Rectangle(p_Rect.Left, p_Rect.Top, p_ToCheck.Left - p_Rect.Left, p_Rect.Height);

                    if (p_ToCheck.Right < p_RectOriginal.Left)
                        if (p_ToCheck.Right >= p_Rect.Left)
                            p_Rect = new Rectangle(p_ToCheck.Right + 1, p_Rect.Top, p_Rect.Right - p_ToCheck.Right, p_Rect.Height);
                }
                Found[key][p_Chopper] = p_Rect;
            }

            // Joins the clipped choice with this column's candidates lying exactly on the winning
            // line.
            foreach (string key in FoundLines.Keys)
            {
                int p_Chopper = FoundColumns[key];
                if (p_Chopper < 0)
                    continue;
                Rectangle p_Rect = Found[key][p_Chopper];
                Rectangle p_RectOriginal = FoundOriginal[key][p_Chopper];

                int i = 0;
                while (i < FoundLines[key].Count)
                {
                    if (FoundLines[key][i] != HighestLine)
                    {
                        i++;
                        continue;
                    }

                    p_Rect = Rectangle.Union(p_Rect, Found[key][i]);
                    i++;
                }
                ValueLocations.Add(key, p_Rect);
            }
            return ValueLocations;

        }
        /// <summary>
        /// Collects every item of CurrentValues whose Value contains a dot or a comma into
        /// GroupingsField; items with neither separator are passed over.
        /// </summary>
        private void FormatNumbers(RecoItems CurrentValues, IFieldType TypeHandler)
        {
            #region Get All FieldReco
            List<IRecoItem> GroupingsField = new List<IRecoItem>();
            foreach (IRecoItem DataToFix in CurrentValues)
            {
                if (!DataToFix.Value.Contains('.'))
                    if (!DataToFix.Value.Contains(','))
                        continue;
                GroupingsField.Add(DataToFix);
            }
            #endregion
        }
        #endregion Methods
    }
}
