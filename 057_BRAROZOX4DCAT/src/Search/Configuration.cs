/*
 * Holds one search setup and runs it against recognized text. The setup can have a list of simple
 * search steps, an optional multi-column table lookup, an optional barcode search, a page scan
 * mode, an optional search area and an optional layout model. The setup is written to and read
 * from a Data node tree by walking its cursor into child nodes and back out. ExecSimple picks
 * pages according to DocSearchMode and runs one of two paths. The first path is a cascade of steps
 * (ExecSimplePageRange to ExecBasic to the per-type Exec methods), where each later step is
 * searched next to the boxes of the hits before it. The second path is a table lookup
 * (ExecSimpleLookup), which hands off to the line-layout pass ExecGalsaVel when a layout model is
 * set. ExecBarcode uses the same page selection, but it swaps the barcode options' region for the
 * duration of the search.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Drawing;

using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.CAT.Extended;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT.RegularExpressions;
using Region = BRAROZO.X4D.CAT.FreeText.Region;


namespace BRAROZO.X4D.CAT.Search
{
    /// <summary>
    ///   <para>Contains configuration of search procedures <see cref="SearchStep" /> (subclasses <see cref="ColumnSearch" />, <see cref="RexpSearch" />, <see cref="DateSearch" /> and <see cref="NumberSearch" />),
    /// <see cref="TableSearch" /> and <see cref="BarcodeSearch" />. The search type is defined by the occupied members on the top level and the range of pages is set by <see cref="DocSearchMode" />.
    /// This configuration can be written to an XML-file by <see cref="GetConfiguration"/> or read from an according XML-configuration file (ASCII) by the methode <see cref="SetConfiguration"/>.
    /// If a specified range of pages shall be searched and will return a hit on the first page before all pages are visited, the respective pages can be specified by <see cref="SearchArea"/>.</para>
    ///   <para>Optionally the matched results may be improved by knowledge according to the physical layout of the recognized document retrieved by <see cref="GetLineFlags"/></para>
    /// </summary>
    public class Configuration
    {
        #region Public Properties

        /// <summary>
        /// List of simple searches
        /// </summary>
        public List<SearchStep> SimpleSearchList { get; set; }
        /// <summary>
        /// Configuration of multitable matching, or null if undefined
        /// </summary>
        public TableSearch SimpleLookup { get; set; }
        /// <summary>
        /// Configuration of bar code search in document, or null if undefined
        /// </summary>
        public BarcodeSearch SimpleBarcodeSearch { get; set; }
        /// <summary>
        /// Range of document pages to be searched (all, first only, last only)
        /// </summary>
        public ScanMode DocSearchMode { get; set; }
        /// <summary>
        /// Specifies additional area (bounding box and/or page range) in the given document to restrict bounding box coordinates and the page range of searched locations
        /// </summary>
        public Region SearchArea { get; set; }
        #endregion
        #region XML Methods
        #region Constructor
        /// <summary>
        ///   <para>Constructor resets all subsequently configurable members in this class to default:</para>
        /// </summary>
        public Configuration() { Reset(); }

        #endregion
        #region Debugging
        /// <summary>
        /// If true, prints debugging information if the line profile model is applied (starting with "[GalsaVel].")
        /// </summary>
        internal bool DebugMatch { get; set; }
        /// <summary>
        /// If true, prints configuration of STL parameters (starting with "[Config].")
        /// </summary>
        internal bool DebugCfg { get; set; }
        /// <summary>
        /// Printing results for byte flags 1(Caps), 2(Txt), 4(Lines) - independently switchable - see <see cref="O:FreeText.BatchPrt"/>.
        /// </summary>
        internal int DebugTxt { get; set; }
        #endregion
        /// <summary>
        /// Layout model settings. When not null, they are written as a nested "GalsaVelCfg" node,
        /// they are read back only if that node exists, and they make ExecSimpleLookup return the
        /// result of ExecGalsaVel instead of running its strategy loop.
        /// </summary>
        internal GalsaVelCfg _oGalsaVelCfg;
        /// <summary>
        /// Resets this configuration object to default values
        /// </summary>
        private void Reset()
        {
            // A fresh list is created so that LoadFromXML appends steps to an empty cascade and
            // not to the steps of a previous load.
            SimpleSearchList = new List<SearchStep>();
            SearchArea = null;
            // This default matches WriteToXML, which omits DocSearchMode when it equals
            // FirstPageOnly. A configuration without that element therefore loads back with the
            // same mode.
            DocSearchMode = ScanMode.FirstPageOnly;
            SimpleLookup = null;
            SimpleBarcodeSearch = null;
            DebugMatch = false;
            DebugCfg = false;

        }
        /// <summary>
        /// Serializes this object as a "Search" <see cref="Data"/> node
        /// </summary>
        /// <param name="oData">data object that represents the node where the serialization exepcted to be added</param>
        /// <returns>serialized object of same type</returns>
        private string WriteToXML(Data oData)
        {
            // If the cursor is not on a node, it is moved to the root so that the "Search" element
            // has a parent.
            if (!oData.IsNode()) { oData.SetToRoot(); }
            // SetToNewSucc creates a child and moves the cursor into it. Each such call below is
            // paired with a SetToPred that moves back to the parent, so later siblings land at the
            // right level.
            oData.SetToNewSucc("Search");
            // The default mode is left out. LoadFromXML substitutes the Reset default when the
            // child is missing.
            if (DocSearchMode != ScanMode.FirstPageOnly) { oData.CreateChildStr("DocSearchMode", DocSearchMode.ToString()); }
            // The region writes its own child elements under "Search". LoadFromXML reads them back
            // through Region.LoadFromXML and treats a trivial region as no area.
            if (SearchArea != null) { SearchArea.WriteToXML(oData); }
            // Each step becomes its own "SimpleSearch" node. Order is kept because the cascade in
            // ExecSimplePageRange runs the steps in list order.
            foreach (var sstep in SimpleSearchList)
            {
                oData.SetToNewSucc("SimpleSearch");
                // Type is written first because LoadFromXML reads it to choose which subclass to
                // construct before that subclass parses the rest of the node.
                oData.CreateChildStr("Type", sstep.Type.ToString());
                // Only the four known step types serialize their settings. A step of any other
                // type produces a node that holds just its Type.
                switch (sstep.Type)
                {
                    case SearchType.Rexp: ((RexpSearch)sstep).WriteToXML(oData); break;
                    case SearchType.Column: ((ColumnSearch)sstep).WriteToXML(oData); break;
                    case SearchType.Date: ((DateSearch)sstep).WriteToXML(oData); break;
                    case SearchType.Number: ((NumberSearch)sstep).WriteToXML(oData); break;
                }
                // Returns from the "SimpleSearch" node to "Search" before the next step is
                // written.
                oData.SetToPred();
            }
            if (SimpleLookup != null) { SimpleLookup.WriteToXML(oData); }
            if (SimpleBarcodeSearch != null) { SimpleBarcodeSearch.WriteToXML(oData); }
            // The layout model is wrapped in its own node, which LoadFromXML enters with
            // SetToSucc("GalsaVelCfg").
            if (_oGalsaVelCfg != null) { oData.SetToNewSucc("GalsaVelCfg"); _oGalsaVelCfg.WriteToXML(oData); oData.SetToPred(); }

            // Leaves "Search" so that the cursor is back where the caller had it before the string
            // form of the Data object is returned.
            oData.SetToPred();
            return oData.ToString();
        }
        /// <summary>
        /// Serializes this object as XML-string
        /// </summary>
        /// <returns>serialized object of same type</returns>
        private string WriteToXML()
        {
            // The temporary Data tree is disposed only after WriteToXML has turned it into the
            // returned string.
            using (Data oData = new Data())
            {
                return WriteToXML(oData);
            }
        }
        /// <summary>
        /// Transforms the data node to an instance of this class
        /// </summary>
        /// <param name="oData"></param>
        internal void LoadFromXML(Data oData)
        {
            // Resetting first makes every element missing from the data fall back to its default,
            // and clears the steps of any earlier load.
            Reset();
            // A null or non-node input leaves the object at its Reset defaults without raising an
            // error.
            if (oData == null || !oData.IsNode()) { return; }
            // If there is no "Search" child, nothing is loaded. Otherwise the cursor is now inside
            // "Search", and the closing SetToPred at the end returns from it.
            if (!oData.SetToSucc("Search")) { return; }
            // A missing child yields the current value (FirstPageOnly after Reset). Enum.Parse
            // ignores case but throws on a name that ScanMode does not define.
            string sTmp = oData.GetChildValStr("DocSearchMode", DocSearchMode.ToString());
            DocSearchMode = (ScanMode)Enum.Parse(typeof(ScanMode), sTmp, true);
            //set predecessor inside method if area found
            Region oRegion = new Region();
            // A Region is always built and asked to load, and it is kept only when it is not
            // trivial. SearchArea therefore stays null when no area elements are present.
            oRegion.LoadFromXML(oData);
            if (!oRegion.IsTrivial()) { SearchArea = oRegion; }

            // Indices of all "SimpleSearch" children. The steps are appended in this order, which
            // becomes the cascade order.
            int[] iSimpleArr = oData.GetNamedSuccArr("SimpleSearch");
            if (iSimpleArr != null)
            {
                foreach (int i in iSimpleArr)
                {
                    // The cursor jumps to the step node so that the step's LoadFromXML reads its
                    // own children. The SetToPred after the switch returns to "Search".
                    oData.SetToNode(i);
                    // A missing Type gives Nothing, which matches no case, so such a node adds no
                    // step. An unknown type name makes Enum.Parse throw.
                    sTmp = oData.GetChildValStr("Type", SearchType.Nothing.ToString());
                    SearchType eType = (SearchType)Enum.Parse(typeof(SearchType), sTmp, true);
                    switch (eType)
                    {
                        case SearchType.Rexp:
                            RexpSearch oRexp = new RexpSearch();
                            oRexp.LoadFromXML(oData);
                            SimpleSearchList.Add(oRexp);
                            break;
                        case SearchType.Column:
                            ColumnSearch oCol = new ColumnSearch();
                            oCol.LoadFromXML(oData);
                            SimpleSearchList.Add(oCol);
                            break;
                        case SearchType.Date:
                            DateSearch oDate = new DateSearch();
                            oDate.LoadFromXML(oData);
                            SimpleSearchList.Add(oDate);
                            break;
                        case SearchType.Number:
                            NumberSearch oNumber = new NumberSearch();
                            oNumber.LoadFromXML(oData);
                            SimpleSearchList.Add(oNumber);
                            break;
                    }
                    oData.SetToPred();
                }
            }
            // A TableSearch is created only when a "TableSearch" child exists. The object then
            // reads itself starting from the "Search" node.
            if (oData.GetNamedSuccArr("TableSearch").Length > 0)
            {
                SimpleLookup = new TableSearch();
                SimpleLookup.LoadFromXML(oData);
            }
            if (oData.GetNamedSuccArr("BarcodeSearch").Length > 0)
            {
                SimpleBarcodeSearch = new BarcodeSearch();
                SimpleBarcodeSearch.LoadFromXML(oData);
            }
            // The nested model is entered, loaded and left again. If no such child exists,
            // _oGalsaVelCfg is left as it was before the call.
            if (oData.SetToSucc("GalsaVelCfg")) { _oGalsaVelCfg = new GalsaVelCfg(); _oGalsaVelCfg.LoadFromXML(oData); oData.SetToPred(); }
            // Leaves the "Search" node entered at the start.
            oData.SetToPred();
        }
        /// <summary>
        /// Fills this object by an instance of the same type that has been serialized
        /// </summary>
        /// <param name="sXML">serialized object of same type</param>
        internal void LoadFromXML(string sXML)
        {
            // The string is handed to a Data object, which is disposed once the configuration has
            // been loaded from it.
            using (Data oData = new Data(sXML))
            {
                LoadFromXML(oData);
            }
        }
        #endregion
        #region Internal Methods

        /// <summary>
        /// Counts the characters inside the segment that fall in the character set sSet but not in
        /// sExcl.
        /// </summary>
        private int SegmentSetChars(Segment oSegment, string sSet, string sExcl)
        {
            return oSegment._oFtxt.CountCharSetExcl(oSegment.Beg, oSegment.End, sSet, sExcl);
        }

        /// <summary>
        /// Scores one segment that lies between two hits. Each word character costs 50 and each
        /// other character costs 25. Characters in sNonWord are not counted as word characters. For
        /// example, a 6-character segment with 2 word characters scores 2*50 + 4*25 = 200 in sloppy
        /// mode. In strict mode any word character returns -1, which callers treat as a blocked
        /// path.
        /// </summary>
        private int SegmentDist(Segment oSegment, string sNonWord, bool bSloppy)
        {
            int iChr = SegmentSetChars(oSegment, "[\\w]", sNonWord);
            if (!bSloppy && iChr > 0) { return -1; }
            int iAux = oSegment.Length - iChr;
            // iAux holds the non-word remainder, so a segment of 3 spaces scores 3*25 = 75 even in
            // strict mode.
            return iChr * 50 + iAux * 25;
        }
        /// <summary>
        /// Returns the horizontal distance of the advanced anchor in relation to a search col/regex hit, i.e. best hit is 0 
        /// </summary>
        private int HorizontalDist(Capture oAnchor, Capture oNextEntry, string sTrimRight, string sTrimLeft, bool bSloppy)
        {
            //horizontal dist
            int iDist = 0;
            int iDist1;
            int iCharIdxLim = oAnchor.End;
            int iNextCaptureIdx = oNextEntry.Beg;
            // If the anchor's end already reaches the next hit's start, the two hits touch or
            // overlap, and the distance is 0.
            if (iCharIdxLim >= iNextCaptureIdx) { return 0; }
            FreeText.FreeText oFreeText = oAnchor._oFreeText;
            Ftxt oTxt = oFreeText._oFtxt;
            string sTrim = null;
            // Builds one combined trim set from the two bracketed sets for use as exclusions in
            // SegmentDist. When both are given, the closing bracket of the right set and the
            // opening bracket of the left set are dropped, so "[ab]" and "[c]" become "[abc]".
            if (!string.IsNullOrEmpty(sTrimRight)) { sTrim = sTrimRight; }
            if (!string.IsNullOrEmpty(sTrimLeft))
            {
                if (string.IsNullOrEmpty(sTrim)) { sTrim = sTrimLeft; }
                else { sTrim = sTrim.Substring(0, sTrim.Length - 1) + sTrimLeft.Substring(1, sTrimLeft.Length - 1); }
            }
            // Trim characters after the anchor are skipped before measuring. If that consumes the
            // whole gap, the hits count as adjacent.
            if (!string.IsNullOrEmpty(sTrimRight)) { iCharIdxLim = oTxt.SkipCharSetRight(iCharIdxLim, iCharIdxLim, iNextCaptureIdx, sTrimRight); }
            if (iCharIdxLim >= iNextCaptureIdx) { return 0; }
            // The start of the next hit is moved according to sTrimLeft, and the gap is checked
            // again afterwards.
            if (!string.IsNullOrEmpty(sTrimLeft)) { iNextCaptureIdx = oTxt.SkipCharSetRight(iNextCaptureIdx, iCharIdxLim, iNextCaptureIdx, sTrimLeft); }
            if (iCharIdxLim >= iNextCaptureIdx) { return 0; }
            // Each segment in the remaining gap is scored with SegmentDist. A single strict
            // rejection (-1) makes the whole distance -1.
            SubText oInter = new SubText(oFreeText, iCharIdxLim, iNextCaptureIdx);
            foreach (Segment oSegment in oInter.Segments)
            {
                iDist1 = SegmentDist(oSegment, sTrim, bSloppy);
                if (iDist1 < 0) { return -1; }
                iDist += iDist1;
            }
            // The width of the blank space is added in units of character height scaled by 10.
            // With a space of 60 and a height of 30 this adds 20. A height of 0 skips this term
            // and avoids a division by zero.
            int iFuzzyHeight = oTxt.CharHeight();
            if (iFuzzyHeight > 0)
            {
                int iFuzzySpace = oTxt.GetSpaceWidth(iCharIdxLim, iNextCaptureIdx);
                iDist += (iFuzzySpace * 10) / iFuzzyHeight;
            }
            return iDist;
        }

        /// <summary>
        /// Returns the vertical distance of the advanced anchor in relation to a search col/regex hit, i.e. best hit is 0 
        /// </summary>
        private int VerticalDist(Capture oAnchor, Capture oNextEntry)
        {
            // Measures what lies between the anchor and a hit below it. The checked box is the
            // horizontal overlap of both hit boxes, running from the anchor's bottom edge to the
            // next hit's top edge.
            int iDist = 0;
            SubText oBoth = new SubText(oAnchor._oFreeText, oAnchor.Beg, oNextEntry.Beg);
            Box oBox0 = oAnchor.GetBox();
            Box oBox1 = oNextEntry.GetBox();
            Box oBox12 = new Box();
            // X0 takes the larger left edge and X1 the smaller right edge. For example, boxes
            // spanning 100..300 and 200..400 overlap at 200..300.
            oBox12.X0 = oBox0.X0 > oBox1.X0 ? oBox0.X0 : oBox1.X0; oBox12.X1 = oBox0.X1 > oBox1.X1 ? oBox1.X1 : oBox0.X1;
            oBox12.Y0 = oBox0.Y1; oBox12.Y1 = oBox1.Y0;
            // An empty box means the hits do not overlap horizontally or there is no vertical gap,
            // so the distance is 0.
            if (oBox12.IsEmpty) { return 0; }
            // Every segment inside the box is scored in strict mode, and the returned values are
            // summed as they are.
            foreach (Segment oSegmentVert in oBoth.GetSegments(oBox12.Rectangle))
            { iDist += SegmentDist(oSegmentVert, null, false); }
            return iDist;
        }
        /// <summary>
        /// Overloaded version that also considers gap between both hits (only right side)
        /// </summary>
        private int VerticalDist(Capture oAnchor, Capture oNextEntry, string sTrimRight)
        {
            // Unlike the overload above, the box here runs from the anchor's left edge to the next
            // hit's right edge and is not checked for emptiness.
            int iDist = 0;
            SubText oBoth = new SubText(oAnchor._oFreeText, oAnchor.Beg, oNextEntry.Beg);
            Box oBox0 = oAnchor.GetBox();
            Box oBox1 = oNextEntry.GetBox();
            Box oBox12 = new Box();
            oBox12.X0 = oBox0.X0; oBox12.X1 = oBox1.X1;
            oBox12.Y0 = oBox0.Y1; oBox12.Y1 = oBox1.Y0;
            foreach (Segment oSegmentVert in oBoth.GetSegments(oBox12.Rectangle))
            { iDist += SegmentDist(oSegmentVert, null, false); }

            // Without a right trim set, only the vertical part is scored.
            if (string.IsNullOrEmpty(sTrimRight)) { return iDist; }
            Ftxt oTxt = oAnchor._oFtxt;
            // The rest of the anchor's own line is also scored. Trim characters after the anchor
            // are skipped up to the line end first.
            int iCharIdxLim = oTxt.LineCharEnd(oAnchor.LineIndex);
            int iCharIdx0 = oAnchor.End;
            iCharIdx0 = oTxt.SkipCharSetRight(iCharIdx0, iCharIdx0, iCharIdxLim, sTrimRight);
            if (iCharIdx0 >= iCharIdxLim) { return iDist; }
            // The box of the remaining line text is kept at the anchor's height and widened to the
            // next hit's right edge. If the box ends up with no width, nothing more is added.
            oBox12 = oTxt.GetBox(iCharIdx0, iCharIdxLim);
            oBox12.Y0 = oBox0.Y0; oBox12.Y1 = oBox0.Y1; oBox12.X1 = oBox1.X1;
            if (oBox12.X1 <= oBox12.X0) { return iDist; }

            foreach (Segment oSegmentVert in oBoth.GetSegments(oBox12.Rectangle))
            { iDist += SegmentDist(oSegmentVert, null, false); }

            return iDist;
        }
        #endregion
        #region Execution and Apply Configuration
        /// <summary>
        /// Entry point for the cascade or the lookup. It validates the setup, picks pages by
        /// DocSearchMode, and collects a SimpleSearchResult that is empty when nothing matched or
        /// the document has no pages.
        /// </summary>
        internal SimpleSearchResult ExecSimple(FreeText.FreeText oFreeText, DataSet oDB, Dictionary<string, string> oRecoMap)
        {
            string sCurrMth = GetType().Name + ".ExecSimple(FreeText,DataSet,Dictionary<string,string>)";
            Glb.ResetFPU();
            Glb.CheckDisposed(oFreeText, sCurrMth);
            //reminder: identical code for barcode search available
            if (SimpleLookup == null)
            {
                // Without a table lookup the cascade is the only thing to run, so an empty or
                // missing step list is rejected with an ApplicationException.
                if (SimpleSearchList == null || SimpleSearchList.Count == 0)
                {
                    string sExplain = Msg.ExTxt(sCurrMth, null, "configuration uncomplete");
                    throw new ApplicationException(sExplain);
                }
                // Copies each step's configured BestSelection into _eSelection. ExecRexp, ExecCol,
                // ExecDate and ExecNumber pass this value to MarkBest, and the cascade uses it to
                // re-mark best hits. Step types that are not handled get Undefined.
                for (int i = 0; i < SimpleSearchList.Count; i++)
                {
                    SearchStep sstep = SimpleSearchList[i];
                    switch (sstep.Type)
                    {
                        case SearchType.Column: sstep._eSelection = (ESelection)((ColumnSearch)sstep).BestSelection; break;
                        case SearchType.Rexp: sstep._eSelection = (ESelection)((RexpSearch)sstep).BestSelection; break;
                        case SearchType.Date: sstep._eSelection = (ESelection)((DateSearch)sstep).BestSelection; break;
                        case SearchType.Number: sstep._eSelection = (ESelection)((NumberSearch)sstep).BestSelection; break;
                        default: sstep._eSelection = ESelection.Undefined; break;
                    }
                }
            }
            /*for robustness in case other threads use same reco*/
            oFreeText.CleanupDerived();
            SimpleSearchResult oRes = new SimpleSearchResult();
            int iTotCnt = oFreeText.PageCount;
            // A document without pages gives an empty result before any page index is computed.
            if (iTotCnt == 0) { return oRes; }
            switch (DocSearchMode)
            {
                // Each single-page mode runs only when Region.CheckPage accepts that page for
                // SearchArea.
                case ScanMode.FirstPageOnly:
                    if (Region.CheckPage(SearchArea, 0, iTotCnt)) { oRes.Add(ExecSimplePage(oFreeText, oDB, oRecoMap, 0)); }
                    break;
                // LastPageOnly targets index iTotCnt - 1. For example, with 4 pages it searches
                // page 3.
                case ScanMode.LastPageOnly:
                    if (Region.CheckPage(SearchArea, iTotCnt - 1, iTotCnt)) { oRes.Add(ExecSimplePage(oFreeText, oDB, oRecoMap, iTotCnt - 1)); }
                    break;
                // Walks pages from last to first and stops at the first page that added any entry.
                // Pages rejected by SearchArea are skipped.
                case ScanMode.LastToFirst:
                    int iPage = iTotCnt;
                    // The post-decrement makes the body see iTotCnt - 1 down to 0. With 3 pages it
                    // visits 2, 1 and 0.
                    while (iPage-- > 0)
                    {
                        if (!Region.CheckPage(SearchArea, iPage, iTotCnt)) { continue; }
                        oRes.Add(ExecSimplePage(oFreeText, oDB, oRecoMap, iPage));
                        // oRes accumulates over pages, so a count above zero means the current
                        // page produced the first hits.
                        if (oRes.Count > 0) { break; }
                    }
                    break;
                // Same as the reverse walk but in ascending order, again stopping at the first
                // page with entries.
                case ScanMode.FirstToLast:
                    for (iPage = 0; iPage < iTotCnt; iPage++)
                    {
                        if (!Region.CheckPage(SearchArea, iPage, iTotCnt)) { continue; }
                        oRes.Add(ExecSimplePage(oFreeText, oDB, oRecoMap, iPage));
                        if (oRes.Count > 0) { break; }
                    }
                    break;
                // A page count of 0 tells ExecSimplePageRange to cover all pages from page 0.
                // CheckPage is not consulted here, and the page range of the search area is
                // applied inside the per-type searches instead.
                case ScanMode.WholeDocument:
                    oRes.Add(ExecSimplePageRange(oFreeText, oDB, oRecoMap, 0, 0));
                    break;
            }
            return oRes;
        }
        /// <summary>
        /// Searches for barcodes
        /// </summary>
        /// <param name="oFreeText">document to be analyzed</param>
        /// <param name="oDataSet">data against which the matches are confirmed</param>
        /// <returns></returns>
        internal BarcodeCaptureCollection ExecBarcode(FreeText.FreeText oFreeText, DataSet oDataSet)
        {
            // Runs the barcode search over pages chosen the same way as in ExecSimple, but it
            // stops at the first non-null collection instead of the first non-empty result.
            string sCurrMth = GetType().Name + ".ExecBarcode(FreeText,DataSet)";
            Glb.CheckDisposed(oFreeText, sCurrMth);
            // With no barcode configuration the result is null, not an empty collection.
            if (SimpleBarcodeSearch == null) { return null; }
            // Only switches the options' debug flag on. It is never switched off here.
            if (DebugCfg) { SimpleBarcodeSearch.Options._bDebugCfg = true; }
            BarcodeCaptureCollection oRes = null;
            Region oTmpRegion = Region.Copy(SimpleBarcodeSearch.Options.Region);
            SimpleBarcodeSearch.Options.Region = Region.Copy(SearchArea);
            int iPageCount = oFreeText.PageCount;
            switch (DocSearchMode)
            {
                case ScanMode.FirstPageOnly:
                    if (Region.CheckPage(SearchArea, 0, iPageCount))
                    {
                        oRes = ExecBarcodePages(oFreeText, oDataSet, 0, 1);
                    }
                    break;
                case ScanMode.LastPageOnly:
                    if (Region.CheckPage(SearchArea, iPageCount - 1, iPageCount))
                    {
                        oRes = ExecBarcodePages(oFreeText, oDataSet, iPageCount - 1, 1);
                    }
                    break;
                case ScanMode.LastToFirst:
                    int iPage = iPageCount;
                    // Descends from the last page (post-decrement, as in ExecSimple) and stops
                    // once a page returns a collection.
                    while (iPage-- > 0)
                    {
                        if (!Region.CheckPage(SearchArea, iPage, iPageCount)) { continue; }
                        oRes = ExecBarcodePages(oFreeText, oDataSet, iPage, 1);
                        if (oRes != null) { break; }
                    }
                    break;
                case ScanMode.FirstToLast:
                    for (iPage = 0; iPage < iPageCount; iPage++)
                    {
                        if (!Region.CheckPage(SearchArea, iPage, iPageCount)) { continue; }
                        oRes = ExecBarcodePages(oFreeText, oDataSet, iPage, 1);
                        if (oRes != null) { break; }
                    }
                    break;
                case ScanMode.WholeDocument:
                    // Page count 0 is passed on as the whole-document request.
                    oRes = ExecBarcodePages(oFreeText, oDataSet, 0, 0);
                    break;
            }
            SimpleBarcodeSearch.Options.Region = oTmpRegion;
            return oRes;
        }

        private BarcodeCaptureCollection ExecBarcodePages(FreeText.FreeText oTmpFreeText, DataSet oDataSet, int iPage, int iPageCnt)
        {
            // Restricts the text to the requested pages before matching.
            FreeText.FreeText oPageFreeText = oTmpFreeText.FillPageRange(iPage, iPageCnt);
            // If no region is present (for example when SearchArea is null), an empty one is
            // created so that the page fields can be set.
            if (SimpleBarcodeSearch.Options.Region == null) { SimpleBarcodeSearch.Options.Region = new Region(); }
            // iPageCnt 0 is passed through for the whole-document mode; the page is counted in the
            // filled text, which starts at its page offset (a lazily loaded page has its own text).
            SimpleBarcodeSearch.Options.Region.FirstPage = iPage - oPageFreeText._iPageOffset; SimpleBarcodeSearch.Options.Region.PageCount = iPageCnt;
            // Matching uses the page-restricted text and the data set that confirms hits.
            return SimpleBarcodeSearch.Options.Match(oPageFreeText, oDataSet);
        }


        private SimpleSearchResult ExecSimplePage(FreeText.FreeText oFreeText, DataSet oDB, Dictionary<string, string> oRecoMap, int iPage)
        {
            // A negative page counts from the end. With 5 pages, -1 becomes 4.
            if (iPage < 0) { iPage = oFreeText.PageCount + iPage; }
            // A configured lookup takes priority over the step list for a single page.
            if (SimpleLookup == null) { return ExecSimplePageRange(oFreeText, oDB, oRecoMap, iPage, 1); }
            return ExecSimpleLookup(oFreeText, oDB, oRecoMap, iPage, 1);
        }

        /// <summary>
        /// Returns the character length of the page range and, through iBeg, its first character
        /// index. Page numbers are shifted by _iPageOffset into the filled text.
        /// </summary>
        private int GetPageLength(FreeText.FreeText oFreeText, int iPage, int iPageCnt, out int iBeg)
        {
            FreeText.Page oPage = oFreeText.GetPage(iPage - oFreeText._iPageOffset);
            iBeg = oPage.CharIndex;
            int iEnd = oPage.Length;
            // For several pages the length spans from the first page's start to the last page's
            // end. A start of 1000 and a last page at 1400 with length 300 give 1400 + 300 - 1000
            // = 700.
            if (iPageCnt > 1)
            {
                FreeText.Page oLastPage = oFreeText.GetPage(iPage + iPageCnt - 1 - oFreeText._iPageOffset);
                iEnd = oLastPage.CharIndex + oLastPage.Length - iBeg;
            }
            return iEnd;
        }

        /// <summary>
        /// Ranks the chains of a column cascade that runs in NLIST mode. Each chain gets values Y,
        /// Row and Lev, and then an error total and a score, before CaptureList.CmpNLIST sorts the
        /// list.
        /// </summary>
        private void SortNLIST(FreeText.FreeText oFreeText, DataSet oDB, List<CaptureList> oRes)
        {
            int iLastOnCnt = -1, iValOnDist = -1, iValOnPos = 0, iLastOnIdx = -1, iLastOnRow = -1, iLastOnLev = -1;
            // In the last-page modes the vertical position is inverted so that lower lines rank as
            // if they were higher.
            bool bLast = DocSearchMode == ScanMode.LastToFirst || DocSearchMode == ScanMode.LastPageOnly;
            for (int i = 0; i < oRes.Count; i++)
            {
                CaptureList oEntry = oRes[i];
                // An empty chain ends the method early, and the list is then left unsorted.
                if (oEntry.Count == 0) { return; }
                int iPageHeight = oFreeText.Pages[oEntry.PageIndex].Height;
                // A missing page height falls back to 4000 so that the percentage below has a
                // divisor.
                if (iPageHeight <= 0) { iPageHeight = 4000; }
                oEntry._iLev = 0;
                // Row is the complement of the first capture's probability. A probability of 75
                // gives 25.
                oEntry._iRow = 100 - oEntry.First._iProb;
                int iMaxLen = 0;
                foreach (Capture oCapture in oEntry._oEntries)
                {
                    // A capture without a result string or with a negative distance voids the
                    // length total, which forces Lev to 100.
                    if (string.IsNullOrEmpty(oCapture._sResult) || oCapture._iDist < 0) { iMaxLen = 0; break; }
                    int iLen = oCapture._sResult.Length; iMaxLen += iLen;
                    // Compares the found text with the corrected result turned into a pattern.
                    // Only the edit distance beyond length + 2 counts, in steps of 100. For
                    // example, a distance of 7 on a 3-character result gives (7 - 3 - 2) * 100 =
                    // 200 plus the capture distance.
                    int iLev = RegularExpressions.Regex.Levenshtein(oCapture.Value, Rexp0.StrToRexp(oCapture._sResult), new RegularExpressions.Options());
                    iLev = Math.Max(0, iLev - iLen - 2) * 100 + oCapture._iDist;
                    oEntry._iLev += iLev;
                }
                // Lev is normalized by the total result length and capped at 100. A sum of 200
                // over 3 characters gives 66, while a sum of 300 or more gives 100.
                if (iMaxLen == 0 || oEntry._iLev >= iMaxLen * 100) { oEntry._iLev = 100; }
                else { oEntry._iLev /= iMaxLen; }
                // Y is the bottom of the last capture as a percentage of page height. A bottom of
                // 1500 on a page 3000 high gives 50.
                oEntry._iY = (100 * oEntry.Last.Box.Y1) / iPageHeight;
                if (bLast) { oEntry._iY = 100 - oEntry._iY; }
                // The first chain fixes the reference page. Later, every chain on that page gets a
                // score of 1 and all others get 0.
                if (i == 0) { oEntry._bLast = bLast; iLastOnCnt = oEntry.PageIndex; iValOnPos = oEntry._iY; iValOnDist = oEntry._iDist; iLastOnRow = oEntry._iRow; iLastOnLev = oEntry._iLev; iLastOnIdx = oEntry._iDist; }
                else { iValOnPos = Math.Min(iValOnPos, oEntry._iY); iValOnDist = Math.Min(iValOnDist, oEntry._iDist); iLastOnRow = Math.Min(iLastOnRow, oEntry._iRow); iLastOnLev = Math.Min(iLastOnLev, oEntry._iLev); iLastOnIdx = Math.Max(iLastOnIdx, oEntry._iDist); }
            }
            for (int i = 0; i < oRes.Count; i++)
            {
                CaptureList oEntry = oRes[i];
                oEntry._iScore = 0;
                if (oEntry.PageIndex == iLastOnCnt) { oEntry._iScore++; }
                // Weighted error that CmpNLIST uses. With Y=50, Dist=100, Row=10 and Lev=20 it is
                // 300 + 2 + 80 + 220 = 602.
                oEntry._iError = (6 * oEntry._iY + oEntry._iDist / 50 + 8 * oEntry._iRow + 11 * oEntry._iLev);
            }
            oRes.Sort(CaptureList.CmpNLIST);
            if (DebugMatch)
            {
                for (int i = 0; i < oRes.Count; i++)
                {
                    CaptureList oEntry = oRes[i];
                    Console.WriteLine("Y={0}, Dist={1} , Row={2}, Lev={3}, Score={4}, Error={5}", oEntry._iY, oEntry._iDist, oEntry._iRow, oEntry._iLev, oEntry._iScore, oEntry._iError);
                }
            }

        }
        #region HandleSearchOptions


        /// <summary>
        /// Turns a step's direction, gap, line count and alignment into the window parameters used
        /// by SelectSearchRange and SelectNextSearchStep. The defaults are 1000 for the east and
        /// west reach and 0 for the north and south reach.
        /// </summary>
        private static void InitSearchPars(FreeText.FreeText oFreeText, SearchStep oSearch,
            bool bUseNLIST,
            int iPage, out int iAlign, out int iSkipFlags, out int iSearchDirs,
            out int iDistN, out int iDistE, out int iDistS, out int iDistW, out bool bCheckAll)
        {
            iDistE = 1000; iDistS = 0; iDistW = iDistE; iDistN = iDistS; iAlign = 0; iSkipFlags = 0; bCheckAll = false;
            iSearchDirs = (int)oSearch.SearchDirection;
            // A missing horizontal resolution falls back to 300.
            int iResx = oFreeText._oPages.ResX(iPage); if (iResx <= 0) { iResx = 300; }
            // The gap is divided by 25.4, multiplied by the resolution and divided by the
            // character height (30 if unknown), then rounded and increased by 1. A gap of 10 at
            // 300 with height 30 gives 10/25.4*300/30 = 3.94, which rounds to 4, so iDistE is 5.
            if (iSearchDirs != 0 && oSearch.HorizontalGap > 0)
            {
                int iH = oFreeText._oFtxt.CharHeight();
                double rGap = oSearch.HorizontalGap;
                rGap /= 25.4; // Dpi
                rGap *= iResx > 0 ? iResx : 300;
                rGap /= (iH > 0 ? iH : 30);
                iDistE = 1 + (int)(rGap + 0.5);
            }
            // The vertical reach covers the given lines on both sides plus the current one. Two
            // lines give 5.
            if (oSearch.VerticalLines > 0) { iDistS = 1 + 2 * oSearch.VerticalLines; }
            iDistW = iDistE; iDistN = iDistS;
            // Alignment is a bit set: 1 requests left alignment and 2 requests right alignment.
            if (oSearch.LeftAligned) { iAlign = iAlign | 1; }
            if (oSearch.RightAligned) { iAlign = iAlign | 2; }
            // Without an explicit direction, bit 4 is always set, and for more than one vertical
            // line bit 16 is added with skip flag 4. With any direction, skip flags 15 are used
            // and all candidates are checked.
            if (iSearchDirs == 0)
            { // take specified offset rather than next char after startpos
                if (oSearch.VerticalLines > 1) { iSearchDirs = iSearchDirs | 16; iSkipFlags = 4; }
                iSearchDirs = iSearchDirs | 4; /*(to the left)*/
            }
            else
            { // pick best one of all
                iSkipFlags = 15; bCheckAll = true;
            }
            // With no vertical lines, only direction bits 4 and 64 survive, so the search stays
            // within the line.
            if (oSearch.VerticalLines == 0) { iSearchDirs = iSearchDirs & (4 + 64); }
        }

        #endregion
        /// <summary>
        /// Runs the step cascade over a page range. The first enabled step is searched in the whole
        /// range, and each of its captures starts its own chain. Each later step is searched only
        /// in ranges derived from the previous chains' boxes, and every pairing of a chain with a
        /// new capture becomes a longer chain. A step that finds nothing empties the whole result.
        /// </summary>
        private SimpleSearchResult ExecSimplePageRange(FreeText.FreeText oTmpFreeText, DataSet oDB, Dictionary<string, string> oRecMap, int iPage, int iPageCnt)
        {
            if (SimpleLookup != null) { return ExecSimpleLookup(oTmpFreeText, oDB, oRecMap, iPage, iPageCnt); }
            SimpleSearchResult oRes = new SimpleSearchResult();
            // Clamps the range. A negative start becomes 0, a start past the end gives an empty
            // result, and a count of 0 or one that overshoots takes the rest. For example, with 5
            // pages, a start of 3 and a count of 4 give a count of 2.
            if (iPage < 0) { iPage = 0; }
            if (iPage >= oTmpFreeText.PageCount) { return oRes; }
            if (iPageCnt <= 0 || iPage + iPageCnt > oTmpFreeText.PageCount) { iPageCnt = oTmpFreeText.PageCount - iPage; }
            FreeText.FreeText oFreeText = oTmpFreeText.FillPageRange(iPage, iPageCnt);
            List<CaptureList> oRes2 = new List<CaptureList>();


            // Counts finished steps. It is only used in the debug heading.
            int iLastLimMask = 0;
            int iEnd = 0; // max char idx
            List<Box[]> oBoxes = null;
            // NLIST mode is decided once for the whole cascade and changes how the final list is
            // ordered.
            bool bUseNlist = UseNLIST();
            for (int iFld = 0; iFld < SimpleSearchList.Count; iFld++)
            {
                SearchStep oSearch = SimpleSearchList[iFld];
                // Disabled steps neither search nor reset the chains, so the next enabled step
                // continues from the last active one.
                if (oSearch.Disabled) { continue; }
                if (DebugMatch) { Console.WriteLine("---------- Cascaded Search {0} ---------", iLastLimMask); }
                int iMinD = 1000, iMaxD = 0, iMinDd = iMinD, iMaxDd = iMaxD, iAlign = 0, iSkipFlags = 0, iSearchDirs = (int)oSearch.SearchDirection;
                bool bCheckAll = false;
                CaptureList oCaptures = null;
                // oBoxes is null until the first enabled step has produced captures.
                if (oBoxes == null)
                {   //first one
                    // A step may need another recognition result. GetTmpFreeText returns either
                    // the same text or a derived one.
                    FreeText.FreeText oTmpFreeText2 = GetTmpFreeText(oSearch, oFreeText, oRecMap, iPage, iPageCnt);
                    int iBeg, iLength = GetPageLength(oTmpFreeText2, iPage, iPageCnt, out iBeg);
                    oCaptures = ExecBasic(oSearch, oTmpFreeText2, oDB, iBeg, iLength, null);
                }
                else
                {
                    // The out parameters arrive in the order north, east, south, west, so iMaxD
                    // receives the north reach, iMinD the east, iMaxDd the south and iMinDd the
                    // west.
                    InitSearchPars(oFreeText, oSearch, bUseNlist, iPage, out iAlign, out iSkipFlags, out iSearchDirs, out iMaxD, out iMinD, out iMaxDd, out iMinDd, out bCheckAll);
                    FreeText.FreeText oTmpFreeText2 = GetTmpFreeText(oSearch, oFreeText, oRecMap, iPage, iPageCnt);
                    for (int i = 0; i < iPageCnt; i++)
                    {
                        // Debug option 256 is passed to SelectSearchRange, which picks each page's
                        // character range around the previous boxes and advances iEnd through its
                        // ref argument.
                        int iSearchopt = DebugCfg ? 256 : 0;
                        /*range to be matched*/
                        int iBeg = oTmpFreeText2._oFtxt.SelectSearchRange(ref iEnd, i + iPage, oBoxes[i],
                            iSearchDirs, iMaxD, iMinD, iMaxDd, iMinDd,
                            iAlign, iSkipFlags, iSearchopt);
                        // A page whose selected range is empty contributes no captures.
                        int iLength = iEnd - iBeg;
                        if (iLength == 0) { continue; }
                        // Boxes of earlier hits are excluded so that a later step cannot match the
                        // same text again.
                        Box[] oExcludedBoxes = oBoxes[i];
                        CaptureList oIPage = ExecBasic(oSearch, oTmpFreeText2, oDB, iBeg, iLength, oExcludedBoxes);
                        // Captures from all pages of this step are merged into one list.
                        if (oIPage != null)
                        {
                            if (oCaptures == null) { oCaptures = oIPage; }
                            else { foreach (Capture oCapture in oIPage._oEntries) { oCaptures.Add(oCapture); } }
                        }
                    }
                }
                if (DebugMatch)
                {
                    if (oCaptures == null) { Console.WriteLine("StepResult.Count = 0"); }
                    else
                    {
                        Console.WriteLine("StepResult.Count = {0}", oCaptures.Count);
                        foreach (Capture oCapture in oCaptures._oEntries) { oCapture.Prt(); }
                    }
                }
                // The cascade needs a hit for every enabled step. The first step without one
                // returns the empty result.
                if (oCaptures == null || oCaptures.Count == 0) { return oRes; }
                iLastLimMask++;
                if (oBoxes == null)
                {
                    // The first step seeds one single-capture chain per hit.
                    for (int i = 0; i < oCaptures.Count; i++)
                    {
                        CaptureList oCap = new CaptureList();
                        oCap.Add(oCaptures[i]);
                        oRes2.Add(oCap);
                    }
                    // Per-page box arrays of the first hits. Later steps use them as anchors for
                    // the search range.
                    oBoxes = new List<Box[]>();
                    for (int i = 0; i < iPageCnt; i++)
                    {
                        //none on all pages per default --> columns can inherit bounding boxes for whole line
                        oBoxes.Add(oCaptures.GetBoxArr(i + iPage));
                    }
                }
                else
                {
                    // For later steps the boxes are rebuilt from the chains as they stood before
                    // this step, grouped by page, and the chains are rebuilt by pairing.
                    oBoxes = new List<Box[]>();
                    List<CaptureList> oRes2a = new List<CaptureList>();
                    for (int i = 0; i < iPage + iPageCnt; i++)
                    {  //sort by page
                        List<CaptureList> oPg = new List<CaptureList>();
                        // Collects the chains whose page index equals i + iPage.
                        foreach (CaptureList oEntry2 in oRes2) { if (oEntry2.PageIndex == i + iPage) { oPg.Add(oEntry2); } }
                        Box[] oBoxesInPg = new Box[oPg.Count];
                        // One anchor box per chain. AllPreviousAsLast controls whether the box
                        // covers the whole chain or only its last capture.
                        for (int ii = 0; ii < oPg.Count; ii++) { oBoxesInPg[ii] = oPg[ii].GetBox(i + iPage, oSearch.AllPreviousAsLast); }
                        oBoxes.Add(oBoxesInPg);
                        if (oBoxesInPg.Length == 0) { continue; }
                        int[] oReIndex;
                        // oReIndex maps positions in the box array back to capture indices,
                        // because GetBoxArr returns only this page's captures.
                        Box[] oBoxes1 = oCaptures.GetBoxArr(i + iPage, out oReIndex);
                        if (oBoxes1.Length == 0) { continue; }
                        int iSel = 1;
                        // Selection flags: bit 1 always, and bits 2 and 4 when a capture may be
                        // paired with more than one chain.
                        if (oSearch.AllowDuplicates) { iSel |= 6; }
                        MatchInfo[] oNext = oFreeText._oFtxt.SelectNextSearchStep(i + iPage, oBoxesInPg, oBoxes1, iSearchDirs,
                            iMaxD, iMinD, iMaxDd, iMinDd,
                            iAlign, iSkipFlags, iSel);
                        if (oNext.Length == 0) { continue; }
                        // MatchInfo.End indexes the box array, so it is remapped to the capture
                        // index before lookup.
                        for (int ii = 0; ii < oNext.Length; ii++) { oNext[ii].End = oReIndex[oNext[ii].End]; }
                        // Each pairing copies the chain's captures and appends the new capture,
                        // keeping the pairing distance. _iIdx numbers the new chains in order.
                        for (int ii = 0; ii < oNext.Length; ii++)
                        {
                            MatchInfo oNextI = oNext[ii];
                            CaptureList oCap = new CaptureList();
                            CaptureList oEntry2i = oPg[oNextI.Beg];
                            for (int j = 0; j < oEntry2i.Count; j++) { oCap.Add(oEntry2i[j]); }
                            Capture oCapture = oCaptures[oNextI.End];
                            oCap.Add(oCapture);
                            oCap._iDist = oNextI.Dist;
                            oCap._iIdx = oRes2a.Count;
                            oRes2a.Add(oCap);
                        }
                    }

                    // With a defined selection mode, the last captures of all new chains are
                    // cleared and re-marked together by MarkBest. Otherwise the best flag is
                    // inherited along each chain.
                    if (oSearch._eSelection != default(ESelection))
                    {
                        CaptureList oClean = new CaptureList();
                        foreach (CaptureList oCap in oRes2a)
                        {
                            Capture oOrig = AuxFct.Last(oCap._oEntries);
                            oOrig._bBest = false; oClean.Add(oOrig);
                        }
                        oClean.MarkBest(oSearch._eSelection);
                    }
                    else
                    {
                        foreach (CaptureList oCap in oRes2a)
                        {
                            Capture oCap1 = AuxFct.Last(oCap._oEntries);
                            Capture oCap2 = AuxFct.Last(oCap._oEntries, 1);
                            //also transfer best marker from previous
                            oCap1._bBest = oCap2._bBest;
                        }
                    }
                    // The new chains replace the old ones. Chains that found no partner are
                    // dropped.
                    oRes2 = oRes2a;
                }
            }
            // NLIST ordering from SortNLIST is final. Otherwise the entries are sorted with
            // CaptureStackCmp.
            if (bUseNlist) { SortNLIST(oFreeText, oDB, oRes2); }
            oRes.Init(oRes2);
            if (bUseNlist) { return oRes; }
            CaptureStackCmp fCmp = new CaptureStackCmp();
            oRes._oEntries.Sort(fCmp);
            return oRes;
        }
        /// <summary>
        /// Only regex and column steps carry trim sets. Other step types and a null step give null.
        /// </summary>
        private static string GetTrimLeft(SearchStep oSearch)
        {
            if (oSearch != null) switch (oSearch.Type)
                {
                    case SearchType.Rexp: return (string)((RexpSearch)oSearch).Options.TrimLeft;
                    case SearchType.Column: return (string)((ColumnSearch)oSearch).Options.TrimLeft;
                }
            return null;
        }
        private static string GetTrimRight(SearchStep oSearch)
        {
            if (oSearch != null) switch (oSearch.Type)
                {
                    case SearchType.Rexp: return (string)((RexpSearch)oSearch).Options.TrimRight;
                    case SearchType.Column: return (string)((ColumnSearch)oSearch).Options.TrimRight;
                }
            return null;
        }

        /// <summary>
        /// True when any entry has at least two characters. This matches the test in the overload
        /// below, so a Replacements object is only created when something will be added.
        /// </summary>
        private static bool FillCharClasses(string[] oCharClasses)
        {
            if (oCharClasses == null) { return false; }
            foreach (string sCharClass in oCharClasses)
            {
                if (sCharClass != null && sCharClass.Length > 1) { return true; }
            }
            return false;
        }
        /// <summary>
        /// Appends every entry of two or more characters to the replacement classes. Shorter or
        /// null entries are ignored.
        /// </summary>
        private static void FillCharClasses(Replacements oRepl, string[] oCharClasses)
        {
            if (oCharClasses == null) { return; }
            foreach (string sCharClass in oCharClasses)
            {
                if (sCharClass != null && sCharClass.Length >= 2) { oRepl.ReplacementClasses.Add(sCharClass); }
            }
        }

        /// <summary>
        /// Decides whether a step or column needs another recognition result. It returns the id to
        /// derive with, or null when the current text can be used. bUseRecoAlias tells
        /// DeriveNewReco how to read the id.
        /// </summary>
        private static string ChangeRecoId(FreeText.FreeText oFreeText, string sRecoId, Dictionary<string, string> oRecoMap, out bool bUseRecoAlias)
        {
            // The early null returns report the text's current alias mode.
            bUseRecoAlias = oFreeText._bUseRecoAlias;
            if (string.IsNullOrEmpty(sRecoId)) { return null; }
            // With a map, the id is an alias that must be a key. An unknown alias throws an
            // ApplicationException. For example, a map {"A" -> "R2"} with the text already on "R2"
            // in non-alias mode returns null.
            if (oRecoMap != null)
            {
                if (oRecoMap.ContainsKey(sRecoId)) { sRecoId = oRecoMap[sRecoId]; }
                else
                {
                    string sExplain = Msg.ExTxt("ChangeRecoId", null, "unknown reco alias " + sRecoId);
                    throw new ApplicationException(sExplain);
                }
                if (oFreeText._sReco == sRecoId && !oFreeText._bUseRecoAlias) { return null; }
                bUseRecoAlias = false;
            }
            else
            {
                // Without a map, the id itself is used as an alias. It returns null only when the
                // text already uses that alias.
                if (oFreeText._sReco == sRecoId && oFreeText._bUseRecoAlias) { return null; }
                bUseRecoAlias = true;
            }
            return sRecoId;
        }
        /// <summary>
        /// Restricts oRegion in place to the search area, expressed in the page numbering of the
        /// filled text. It returns false when nothing is left, and callers then skip the search.
        /// </summary>
        private static bool Intersect(Region oRegion, Region oSearchArea, FreeText.FreeText oFreeText)
        {
            // A trivial area, or one that becomes trivial after being shrunk to the page count,
            // does not restrict anything.
            if (oSearchArea.IsTrivial()) { return true; }
            Region oRegionT = Region.Copy(oSearchArea);
            oRegionT.Shrink(oFreeText._oFtxt.PageCount());
            if (oRegionT.IsTrivial()) { return true; }
            // Shifts the area's pages by the text's page offset. With offset 2 and an area
            // starting at page 1 with 3 pages, the start becomes 0 and the count becomes 2. An
            // area lying entirely before the offset yields false.
            if (oFreeText._iPageOffset > 0)
            {
                int iFP = oRegionT.FirstPage - oFreeText._iPageOffset;
                if (iFP >= 0) { oRegionT.FirstPage = iFP; }
                else { oRegionT.FirstPage = 0; oRegionT.PageCount += iFP; if (oRegionT.PageCount <= 0) { return false; } }
            }
            // Intersection and shrinking both use the filled text's page count.
            if (!oRegion.Intersect(oRegionT, oFreeText._oFtxt.PageCount())) { return false; }
            oRegion.Shrink(oFreeText._oFtxt.PageCount());
            return true;
        }

        /// <summary>
        /// Adds boxes of earlier hits as exclusions, creating a region only when there is something
        /// to exclude. Null or empty input returns the region unchanged, which may be null.
        /// </summary>
        private static Region AddExcluding(Region oRegion, Box[] oExcluding)
        {
            if (oExcluding == null || oExcluding.Length == 0) { return oRegion; }
            if (oRegion == null) { oRegion = new Region(); }
            oRegion.AddExcls(oExcluding);
            return oRegion;
        }

        private FreeText.FreeText GetTmpFreeText(SearchStep oSearch,
        FreeText.FreeText oFreeText, Dictionary<string, string> oRecoMap, int iPage, int iPageCnt)
        {
            bool bUseRecoAlias;
            // A null id means the step uses the text as it is.
            string sRecoId = ChangeRecoId(oFreeText, oSearch._sRecoId, oRecoMap, out bUseRecoAlias);
            if (sRecoId == null) { return oFreeText; }
            // The derived text is filled with the same page range unless it fills itself, and it
            // gets the same page offset so that page indices line up with the caller's.
            FreeText.FreeText oTmpFreeText = oFreeText.DeriveNewReco(sRecoId, bUseRecoAlias);
            if (!oFreeText.AutoFill) { oTmpFreeText.FillPageRange(iPage, iPageCnt); }
            oTmpFreeText._iPageOffset = oFreeText._iPageOffset;
            return oTmpFreeText;
        }

        private CaptureList ExecBasic(SearchStep oSearch, FreeText.FreeText oFreeText,
        DataSet oDB, int iBeg, int iLength, Box[] oExcluding)
        {
            // Any of the low four DebugTxt bits prints the text before the step runs.
            if ((DebugTxt & 15) != 0)
            { oFreeText._oFtxt.BatchPrt(DebugTxt, 0xE000); }

            // Unknown step types give null, which the cascade treats as no hits.
            switch (oSearch.Type)
            {
                case SearchType.Rexp: return ExecRexp((RexpSearch)oSearch, oFreeText, iBeg, iLength, oExcluding);
                case SearchType.Column: return ExecCol((ColumnSearch)oSearch, oFreeText, oDB, iBeg, iLength, oExcluding);
                case SearchType.Date: return ExecDate((DateSearch)oSearch, oFreeText, iBeg, iLength, oExcluding);
                case SearchType.Number: return ExecNumber((NumberSearch)oSearch, oFreeText, iBeg, iLength, oExcluding);
                default: return null;
            }
        }

        private CaptureList ExecRexp(RexpSearch oSearch, FreeText.FreeText oFreeText,
            int iBeg, int iLength, Box[] oExcluding)
        {
            if (oFreeText == null) { return null; }
            // Settings are taken from the result of Options.Copy. If that is null, a new
            // RexpSearch's options are used, and the per-call changes below apply to that object.
            RegularExpressions.Options oOpt = RegularExpressions.Options.Copy(oSearch.Options);
            if (oOpt == null) { oOpt = new RexpSearch().Options; }
            // Extra character classes are added only when at least one entry qualifies.
            if (FillCharClasses(oSearch.AdditionalCharClasses))
            {
                if (oOpt.Replacements == null) { oOpt.Replacements = new Replacements(); }
                FillCharClasses(oOpt.Replacements, oSearch.AdditionalCharClasses);
            }
            oOpt.DebugCfg = DebugCfg;
            // Length 0 stands for the rest of the text, so the whole text size is used.
            if (iLength == 0) { iLength = oFreeText._oFtxt.Size(); }
            oOpt.TextBeg = iBeg; oOpt.TextLength = iLength;
            // A search area with no overlap on the region means no captures.
            if (SearchArea != null && !Intersect(oOpt.Region, SearchArea, oFreeText)) { return null; }
            oOpt.Region = AddExcluding(oOpt.Region, oExcluding);
            CaptureList oEntry = new CaptureList();
            using (RegularExpressions.Regex oRegex = new RegularExpressions.Regex())
            {
                // All matches of the pattern inside the range and region are collected in one
                // call.
                RegularExpressions.MatchCollection oResMatch = oRegex.Matches(oFreeText, oSearch.Pattern, oOpt);
                if (DebugMatch) { RegularExpressions.Regex.PrtMatches(oResMatch, 0, true); }
                string[] oGroupNames = oRegex.GroupNames;
                foreach (RegularExpressions.Match oMatch in oResMatch)
                {
                    // Empty matches and empty group captures are skipped.
                    if (oMatch.Length == 0) { continue; }
                    // With named groups, each non-empty capture of a successful named group
                    // becomes a hit, and _iIdx holds the group number. Without groups, the whole
                    // match is the hit and _iIdx is 0.
                    if (oGroupNames.Length > 0)
                    {
                        foreach (RegularExpressions.Group oGroup in oMatch.Groups)
                        {
                            if (!oGroup.Success || string.IsNullOrEmpty(oGroup.Name)) { continue; }
                            foreach (RegularExpressions.Capture oR in oGroup.Captures)
                            {
                                if (oR.Length == 0) { continue; }
                                if (string.IsNullOrEmpty(oGroup.Name)) { continue; }
                                Capture oE = new Capture(oMatch._Text, oR.Beg, oR.End);
                                oE._sResult = oR.Correction;
                                oE._iDist = oR._oMatchInfo.Dist;
                                oE._iIdx = oGroup.Number;
                                oEntry.Add(oE);
                            }
                        }
                    }
                    else
                    {
                        Capture oE = new Capture(oMatch._Text, oMatch.Beg, oMatch.End);
                        oE._sResult = oMatch.Correction;
                        oE._iDist = oMatch._oMatchInfo.Dist;
                        oE._iIdx = 0;
                        oEntry.Add(oE);
                    }
                }
            }
            // Null instead of an empty list lets the cascade stop. Non-empty lists are marked by
            // the step's selection mode.
            if (oEntry.Count == 0) { oEntry = null; }
            else { oEntry.MarkBest(oSearch._eSelection); }
            return oEntry;
        }
        private CaptureList ExecCol(ColumnSearch oSearch, FreeText.FreeText oFreeText,
            DataSet oDB, int iBeg, int iLength, Box[] oExcluding)
        {
            if (oFreeText == null) { return null; }
            // The column options are treated the same way as in ExecRexp: the copy, or a new
            // ColumnSearch's options when the copy is null, carries the range, debug flag, region
            // and exclusions.
            Database.Options oOpt = Database.Options.Copy(oSearch.Options);
            if (oOpt == null) { oOpt = new ColumnSearch().Options; }
            if (FillCharClasses(oSearch.AdditionalCharClasses))
            {
                if (oOpt.Replacements == null) { oOpt.Replacements = new Replacements(); }
                FillCharClasses(oOpt.Replacements, oSearch.AdditionalCharClasses);
            }
            if (DebugCfg) { oOpt.DebugCfg = true; }
            oOpt.TextBeg = iBeg; oOpt.TextLength = iLength;
            if (SearchArea != null && !Intersect(oOpt.Region, SearchArea, oFreeText)) { return null; }
            oOpt.Region = AddExcluding(oOpt.Region, oExcluding);
            CaptureList oEntry = new CaptureList();
            // Matches come from the configured table and column of the data set.
            Database.Column oKeys = oDB[oSearch.Table][oSearch.Column];
            // In debug mode the matching is run once more just for printing.
            if (DebugMatch) { DataSet.PrtMatches(oKeys.Matches(oFreeText, oOpt), true); }
            foreach (Database.Match oMatch in oKeys.Matches(oFreeText, oOpt))
            {
                foreach (Database.Capture oRange in oMatch.Captures)
                {
                    // Each non-empty captured range becomes a hit whose result is the matched
                    // entry and whose distance is the match distance.
                    if (oRange.Length == 0) { continue; }
                    Capture oE = new Capture(oFreeText, oRange.Beg, oRange.End);
                    oE._sResult = (string)oMatch.Entry;
                    oE._iDist = oRange._oMatchInfo.Dist; oE._iIdx = -1;
                    foreach (Database.Row oRow in oMatch.Entry.Rows)
                    {
                        // Only the entry's first row counts. Its probability falls with the row
                        // index: row 5 of 20 gives 100 - 25 = 75, and row 0 gives 100. An entry
                        // without rows keeps index -1.
                        oE._iIdx = oRow.Index; oE._iProb = 100 - (oRow.Index * 100) / oRow.Table.Rows.Count;
                        break;
                    }

                    // Block matches that span lines get a visualization. The segment texts and
                    // values are joined with single spaces, and the box grows to cover every
                    // segment.
                    if (oOpt.EnableBlockMatch && oRange.LineCount > 1)
                    {
                        SegmentCollection oSegments = oRange.SplitForkedMatch();
                        Visualization oVisual = new Visualization();
                        oVisual.String = ""; oVisual.Value = ""; oVisual.Box = new Box();
                        foreach (Segment oSeg in oSegments)
                        {
                            if (oSeg.Index > 0) { oVisual.String += " "; oVisual.Value += " "; }
                            oVisual.String += oSeg.ToString();
                            oVisual.Value += oSeg.Value;
                            oVisual.Box.Swallow(oSeg.GetBox());
                        }
                        oE._oVisual = oVisual;
                    }

                    oEntry.Add(oE);
                }
            }

            // Every filter mode except GetAll removes duplicate hits. The flag is true when
            // results are filtered or the best-sort mode is on.
            if (oSearch.FilterMode != ColumnSearch.FilterEnum.GetAll)
            {
                oEntry.FilterSame(oSearch.FilterResults || oSearch.SortModeBest);
            }
            // In best-sort mode, rows marked "~-" in the NLIST column are dropped and the rest
            // sorted. Otherwise best hits are marked by the selection mode.
            if (oSearch.SortModeBest)
            {
                oEntry = FilterNLIST(oEntry, oSearch, oDB);
            }
            else
            {
                oEntry.MarkBest(oSearch._eSelection);
            }

            // An empty list becomes null so that the cascade stops.
            if (oEntry.Count == 0) { oEntry = null; }
            return oEntry;
        }

        private CaptureList ExecDate(DateSearch oSearch, FreeText.FreeText oFreeText,
            int iBeg, int iLength, Box[] oExcluding)
        {
            if (oFreeText == null) { return null; }
            // The cloned base search takes the per-call range and region, so the step's own
            // configuration keeps its settings.
            Extended.DateSearch oDateSearch = oSearch._oBaseSearch.Clone();
            oDateSearch._iTxtBeg = iBeg; oDateSearch._iTxtEnd = iBeg + iLength;
            if (DebugCfg) { oDateSearch.DebugCfg(); }
            if (iLength == 0) { iLength = oFreeText._oFtxt.Size(); }

            // Without its own region the search takes a copy of SearchArea. With one, it is
            // intersected with SearchArea, and no overlap means no hits.
            if (oDateSearch.Region == null)
            {
                if (SearchArea != null) { oDateSearch.Region = Region.Copy(SearchArea); }
            }
            else if (SearchArea != null && !Intersect(oDateSearch.Region, SearchArea, oFreeText)) { return null; }
            oDateSearch.Region = AddExcluding(oDateSearch.Region, oExcluding);

            CaptureList oEntry = new CaptureList();
            // Each date hit keeps its result text and probability.
            Extended.CaptureCollection oResult = oDateSearch.Match(oFreeText);
            if (DebugMatch) { oResult.Prt(); }
            foreach (Extended.Capture oMatch in oResult)
            {
                Capture oE = new Capture(oMatch._oFreeText, oMatch.Beg, oMatch.End);
                oE._sResult = oMatch.Result; oE._iProb = oMatch._iProb;
                oEntry.Add(oE);
            }
            if (oEntry.Count == 0) { oEntry = null; }
            else { oEntry.MarkBest(oSearch._eSelection); }
            return oEntry;
        }

        private CaptureList ExecNumber(NumberSearch oSearch, FreeText.FreeText oFreeText,
        int iBeg, int iLength, Box[] oExcluding)
        {
            if (oFreeText == null) { return null; }
            // Follows the same steps as ExecDate: the base search is cloned, given the range,
            // region and exclusions, and each number hit keeps its result and probability.
            Extended.NumberSearch oNumberSearch = oSearch._oBaseSearch.Clone();
            oNumberSearch._iTxtBeg = iBeg; oNumberSearch._iTxtEnd = iBeg + iLength;
            if (DebugCfg) { oNumberSearch.DebugCfg(); }
            if (iLength == 0) { iLength = oFreeText._oFtxt.Size(); }

            if (oNumberSearch.Region == null)
            {
                if (SearchArea != null) { oNumberSearch.Region = Region.Copy(SearchArea); }
            }
            else if (SearchArea != null && !Intersect(oNumberSearch.Region, SearchArea, oFreeText)) { return null; }
            oNumberSearch.Region = AddExcluding(oNumberSearch.Region, oExcluding);

            CaptureList oEntry = new CaptureList();
            Extended.CaptureCollection oResult = oNumberSearch.Match(oFreeText);
            if (DebugMatch) { oResult.Prt(); }
            foreach (Extended.Capture oMatch in oResult)
            {
                Capture oE = new Capture(oMatch._oFreeText, oMatch.Beg, oMatch.End);
                oE._sResult = oMatch.Result; oE._iProb = oMatch._iProb;
                oEntry.Add(oE);
            }
            if (oEntry.Count == 0) { oEntry = null; }
            else { oEntry.MarkBest(oSearch._eSelection); }
            return oEntry;
        }


        #region GalsaVel code section

        /// <summary>
        /// Rounded percentage of v. For example, v = 1234 and p = 15 give (18510 + 50) / 100 = 185.
        /// </summary>
        private static int _Percent(int v, int p)
        {
            return (p * v + 50) / 100;
        }
        /// <summary>
        /// Rounded share of v in w, in percent. For example, v = 37 and w = 120 give (3700 + 60) /
        /// 120 = 31. w must not be 0.
        /// </summary>
        private static int _InvPercent(int v, int w)
        {
            return (v * 100 + w / 2) / w;
        }

        /// <summary>
        /// Returns the leading part of a line. Starting at the first segment, it takes following
        /// segments while each starts within iMaxGap of the previous one's right edge and is at
        /// most rMaxInnerHeight times the tallest height so far. A line with fewer than two
        /// segments is returned whole.
        /// </summary>
        private static SubText _GetRelevantLinePart(Line oLine, int iMaxGap, double rMaxInnerHeight)
        {
            SegmentCollection oSegments = oLine.Segments;
            if (oSegments.Count < 2) { return oLine; }
            Segment oSeg0 = oSegments[0];
            int iChr0 = oSeg0.CharIndex;

            int iChrEnd = oSeg0.CharIndexBehind;
            Rectangle oBox0 = oSeg0.BoundingBox;
            // The height reference starts at the larger of the first segment's height and the
            // text's character height, so a short first segment does not make the limit too
            // strict.
            int iH = Math.Max(oBox0.Height, oLine._oFtxt.CharHeight());
            for (int i = 1; i < oSegments.Count; i++)
            {
                Segment oSeg = oSegments[i];
                Rectangle oBox = oSeg.BoundingBox;
                int iX0 = oBox.Left;
                int iX1 = oBox0.Right;
                // With iMaxGap 50, a segment starting at 460 after one ending at 400 ends the
                // part.
                if (iX0 > iX1 + iMaxGap || oBox.Height > rMaxInnerHeight * iH) { break; }
                iChrEnd = oSeg.CharIndexBehind;
                iH = Math.Max(iH, oBox.Height);
                oBox0 = oBox;
            }
            return oLine.FreeText.GetSubText(iChr0, iChrEnd - iChr0);
        }
        /// <summary>
        /// Flags the lines of a page that start near the left edge. Bit 1 marks enough characters,
        /// bit 2 marks many characters, and bit 2+j marks that the line's leading part lies inside
        /// vertical band j. The method also counts how many band positions the page is expected to
        /// have, and returns in uMissing the bands that hold no qualifying line.
        /// </summary>
        internal static Dictionary<int, BitVector32> GetLineFlags(FreeText.Page oPage, Region oSearchArea, out int iPositions, out BitVector32 uMissing, GalsaVelCfg oPar)
        {
            if (oPar == null) { oPar = new GalsaVelCfg(); }
            Dictionary<int, BitVector32> oRes = new Dictionary<int, BitVector32>();
            iPositions = 0; uMissing = new BitVector32();
            int iW = oPage.Width;
            int iH = oPage.Height;
            // Each RangeY row gives a band top and a band height as percentages of page height.
            // With height 3000 and row {10, 20}, the band spans 300 to 900.
            Rectangle[] oRangeY = new Rectangle[oPar.RangeY.GetLength(0)];
            for (int i = 0; i < oRangeY.Length; i++)
            {
                oRangeY[i] = new Rectangle(0, _Percent(iH, oPar.RangeY[i, 0]), iW, _Percent(iH, oPar.RangeY[i, 1]));
            }
            CharSet oAlpha = new CharSet("[a-zA-Z]");
            CharSet oNumerical = new CharSet("[0-9]");
            LineCollection oLines = oPage.Lines;
            Dictionary<int, SubText> oLastLimMask = new Dictionary<int, SubText>();
            SegmentCollection oSegments = oPage.GetSegments(oSearchArea);
            // Lines whose first character starts right of this x limit (MaxLineBegPercent of
            // width) are ignored.
            int iXBegN = (iW * oPar.MaxLineBegPercent) / 100;
            int iLines0 = oLines.Count;
            foreach (Segment oSegment in oSegments)
            {
                int iLine = oSegment.LocalLineIndex;
                // Only segments within the search area are considered, and each line is taken
                // once.
                if (iLine >= iLines0 || oRes.ContainsKey(iLine)) { continue; }
                Line oiLine = oLines[iLine];
                if (oiLine.Length == 0) { continue; }
                int iChr = oiLine.CharIndex;
                Rectangle oRgX = oiLine.FreeText.GetFuzzyChar(iChr).BoundingBox;
                if (oRgX.Left > iXBegN) { continue; }
                int iMaxGap = (oiLine.Page.Width * oPar.MaxGapPercent) / 100;
                // Only the leading part of the line is kept, measured with a gap limit given as a
                // percentage of page width.
                SubText oPart = _GetRelevantLinePart(oiLine, iMaxGap, oPar.MaxHeightFactor);
                oLastLimMask.Add(iLine, oPart);
                oRes.Add(iLine, new BitVector32());
            }
            List<int> oKeys = Aux.SortedKeys(oRes);
            foreach (int i in oKeys)
            {
                Line oLine = oLines[i];
                BitVector32 u0 = oRes[i];
                SubText oPart = oLastLimMask[i];
                if (oPart.Length == 0) { continue; }
                Rectangle oBoxX = oPart.BoundingBox;
                // Letters count fully, while digits add at most 5.
                int iChrA = oPart.CountCharacters(oAlpha);
                iChrA += Math.Min(5, oPart.CountCharacters(oNumerical));
                // Bit 1 is set by enough counted characters, or by a first segment with at least
                // MinLineAlphas letters.
                u0[1] = iChrA >= oPar.MinLineChars || !(oLine.Segments[0].CountCharacters(oAlpha) < oPar.MinLineAlphas);
                u0[2] = (iChrA >= oPar.ManyLineChars);
                // Band bits start at mask 4, so band 0 is mask 4 and band 1 is mask 8. In
                // uMissing, by contrast, band i uses mask 1 << i.
                for (int j = 0; j < oRangeY.Length; j++)
                {
                    if (oRangeY[j].Contains(oBoxX)) { u0[1 << (2 + j)] = true; }
                }
                oRes[i] = u0;
            }
            // Every band starts as missing, and a band is cleared once a bit-1 line lies in it.
            // iPositions becomes the highest such band plus 1.
            for (int i = 0; i < oRangeY.Length; i++) { uMissing[1 << i] = true; }
            foreach (int i in oKeys)
            {
                BitVector32 u0 = oRes[i];
                for (int j = 0; j < oRangeY.Length; j++)
                {
                    if (u0[1] && u0[1 << (2 + j)])
                    {
                        uMissing[1 << j] = false;
                        iPositions = Math.Max(iPositions, j + 1);
                    }
                }
            }
            // Bands above the highest filled one are not counted as missing.
            for (int i = iPositions; i < oRangeY.Length; i++) { uMissing[1 << i] = false; }
            int iUnknownSheet = 0;
            for (int i = 0; i < oRangeY.Length; i++) if (uMissing[1 << i]) { iUnknownSheet++; }
            // The final count adds missing bands to the filled count, limited by the number of
            // flagged lines and by the number of bands. For example, with 4 bands filled at 0 and
            // 2, band 1 is missing and band 3 is not counted, so min(3, lines) + 1, capped at 4.
            iPositions = Math.Min(iPositions, oRes.Count) + iUnknownSheet;
            iPositions = Math.Min(iPositions, oRangeY.Length);
            return oRes;
        }

        /// <summary>
        /// Keeps, for each line, the first (best) match and the matches after it that stay close to
        /// it. The list is cut at the first match that is neither within distance when
        /// DistOverQuality is set nor below MaxItemDist by Cmp.
        /// </summary>
        private static void _FilterBestMatches(Dictionary<int, LineRes> oLineMap, GalsaVelCfg oPar)
        {
            if (oPar == null) { oPar = new GalsaVelCfg(); }
            foreach (int iLine in Aux.SortedKeys(oLineMap))
            {
                List<MatchCombInfo> oMatches = oLineMap[iLine].Matches;
                // Lines with fewer than two matches are left as they are.
                if (oMatches == null || oMatches.Count < 2) { continue; }
                MatchCombInfo oBest = oMatches[0];
                int iPos = 1;
                for (; iPos < oMatches.Count; iPos++)
                {
                    if (oPar.DistOverQuality && oMatches[iPos]._iDist <= oBest._iDist) { continue; }
                    if (MatchCombInfo.Cmp(oMatches[iPos], oBest) < oPar.MaxItemDist) { continue; }
                    break;
                }
                if (iPos < oMatches.Count) { oMatches.RemoveRange(iPos, oMatches.Count - iPos); }
            }
        }

        /// <summary>
        /// Collects the lookup strategies usable by ExecGalsaVel. A strategy without column indices
        /// becomes a null entry, which stands for all columns in order. Others are kept only if
        /// CheckStrategy accepts them.
        /// </summary>
        private List<Strategy> _FilterStartegies(TableSearch oTableSearch)
        {
            List<Strategy> oRes = new List<Strategy>();
            for (int iStrat = 0; iStrat < oTableSearch.StrategyCount; iStrat++)
            {
                Strategy oStrat = oTableSearch.GetStrategy(iStrat);
                oStrat._iStratIdx = iStrat;
                if (oStrat != null && oStrat.Indices.Length == 0) { oStrat = null; }
                else if (!SimpleLookup.CheckStrategy(oStrat)) { continue; }
                oRes.Add(oStrat);
            }
            // Strategies are processed in Strategy.Cmp order, and a rank change triggers merging
            // in ExecGalsaVel.
            oRes.Sort(Strategy.Cmp);
            return oRes;
        }

        /// <summary>
        /// Returns the first-page lines, within the search area, whose box starts at or left of
        /// iBegPercent of width and ends at or right of iEndPercent.
        /// </summary>
        private HashSet<int> _GetPossibleLines(Lookup oLookup, int iBegPercent, int iEndPercent)
        {
            HashSet<int> oRes = new HashSet<int>();
            FreeText.Page oPage = oLookup._oGlbFreeText.Pages[0];
            SegmentCollection oSegments = oPage.GetSegments(SearchArea);
            int iXBeg = (oPage.Width * iBegPercent) / 100;
            int iXEnd = (oPage.Width * iEndPercent) / 100;
            foreach (Segment oSegment in oSegments)
            {
                int iLine = oSegment.LineIndex;
                if (oRes.Contains(iLine)) { continue; }
                Line oLine = oPage.Lines[iLine];
                Rectangle oBox = oLine.BoundingBox;
                if (oBox.Left <= iXBeg && oBox.Right >= iXEnd) { oRes.Add(oSegment.LineIndex); }
            }
            return oRes;
        }
        /// <summary>
        /// Keeps the first match of each row in list order. After sorting with Cmp, this is the
        /// best match per row.
        /// </summary>
        private static List<MatchCombInfo> _GetUniqueRows(List<MatchCombInfo> oMatches)
        {
            List<MatchCombInfo> oRes = new List<MatchCombInfo>();
            HashSet<int> oRows = new HashSet<int>();
            for (int iMatch = 0; iMatch < oMatches.Count; iMatch++)
            {
                MatchCombInfo oMatch = oMatches[iMatch];
                int iRow = oMatch._iRow;
                if (oRows.Contains(iRow)) { continue; }
                oRows.Add(iRow);
                oRes.Add(oMatch);
            }
            return oRes;
        }
        /// <summary>
        /// Picks the best valid capture combination of a row match by Cmp. Combinations on unusable
        /// lines, or spanning more than VerticalLines lines when that is positive, are ignored.
        /// Returns null if none is valid.
        /// </summary>
        private MatchCombInfo _GetBestMatchComb(RowMatch oMatch, Strategy oStrat, HashSet<int> oPossibleLines, HashSet<int> oOccupiedLines, Dictionary<int, BitVector32> oLineFlags)
        {

            MatchCombInfo oRes = null;
            int iRow = oMatch.Row.Index;
            // A null strategy is recorded under the index of the first strategy without indices.
            int iStratIdx = (oStrat == null ? _NullStrategyIndex() : oStrat._iStratIdx);
            foreach (CaptureCombination oCaptureComb in oMatch.CaptureCombinations)
            {
                MatchCombInfo oCombInfo = new MatchCombInfo(oCaptureComb, iRow, iStratIdx, oPossibleLines, oOccupiedLines, oLineFlags);
                if (!oCombInfo.Valid(SimpleLookup.VerticalLines)) { continue; }
                // Cmp returns 1 for a null left side, so the first valid combination is always
                // taken.
                if (MatchCombInfo.Cmp(oRes, oCombInfo) > 0) { oRes = oCombInfo; }
                // For a rejecting strategy (negative rank), only the first combination is
                // examined.
                if (oStrat != null && oStrat.Rank < 0) { break; }
            }
            return oRes;
        }
        /// <summary>
        /// Index of the first strategy without column indices, or 0 if there is none.
        /// </summary>
        private int _NullStrategyIndex()
        {
            for (int i = 0; i < SimpleLookup.StrategyCount; i++)
            {
                Strategy oStrat = SimpleLookup.GetStrategy(i);
                if (oStrat != null && oStrat.Indices.Length == 0) { return i; }
            }
            return 0;
        }
        private void _AddToMatchList(Lookup oLookup, Strategy oStrat, List<MatchCombInfo> oMatchList, HashSet<int> oPossibleLines, HashSet<int> oOccupiedLines, Dictionary<int, BitVector32> oLineFlags, bool bDebugMatch)
        {
            int i = 0;
            // The strategy converts to the column index array that Lookup.Matches expects. Each
            // row match adds at most one combination.
            foreach (RowMatch oI in oLookup.Matches((int[])oStrat))
            {
                if (bDebugMatch)
                {
                    Console.WriteLine("{0}: Row {1}", i++, oI.Row.Index);
                    foreach (CaptureCombination oCombination in oI.CaptureCombinations)
                    {
                        Console.WriteLine("  ----");
                        foreach (Database.Capture oJ in oCombination.Captures)
                        { Console.WriteLine("  {0}: '{1}', {2}", oJ.LineIndex, oJ.Entry, oJ._oMatchInfo.ToString()); }
                    }
                }
                MatchCombInfo oMatchCombInfo = _GetBestMatchComb(oI, oStrat, oPossibleLines, oOccupiedLines, oLineFlags);
                if (oMatchCombInfo != null) { oMatchList.Add(oMatchCombInfo); }
            }
        }
        /// <summary>
        /// Counts the mapped lines whose rank is not negative. Placeholder lines from
        /// _FillMissingLines have rank -1.
        /// </summary>
        private static int _CountingLines(Dictionary<int, LineRes> oLineMap)
        {
            if (oLineMap == null) { return 0; }
            int iCount = 0;
            foreach (int iLine in oLineMap.Keys) if (oLineMap[iLine].Rank >= 0) { iCount++; }
            return iCount;
        }
        /// <summary>
        /// Removes matches that MatchCombInfo cleared (no lines or no captures). Returns whether
        /// any remain.
        /// </summary>
        private static bool _RemoveInvalid(List<MatchCombInfo> oMatchList)
        {
            int iMatch = 0;
            while (iMatch < oMatchList.Count)
            {
                MatchCombInfo oMatch = oMatchList[iMatch];
                if (oMatch._oLineHash != null && oMatch._oLineHash.Count > 0 && oMatch._oCaptures != null && oMatch._oCaptures.Count > 0)
                {
                    iMatch++;
                    continue;
                }
                oMatchList.RemoveAt(iMatch);
            }
            return oMatchList.Count > 0;
        }
        /// <summary>
        /// Orders matches by quality and drops every later match whose lines overlap an earlier
        /// one. With a non-negative rank, only matches of the same row compete. For example, row 3
        /// on lines {10, 11} removes row 3 on {11} but keeps row 4 on {11}.
        /// </summary>
        private static bool _FilterMatches(List<MatchCombInfo> oMatchList, int iRank)
        {
            oMatchList.Sort(MatchCombInfo.CmpQual);
            for (int iMatch1 = 0; iMatch1 < oMatchList.Count; iMatch1++)
            {
                MatchCombInfo oMatchComb1 = oMatchList[iMatch1];
                int iMatch2 = iMatch1 + 1;
                while (iMatch2 < oMatchList.Count)
                {
                    MatchCombInfo oMatchComb2 = oMatchList[iMatch2];
                    if (iRank >= 0 && oMatchComb1._iRow != oMatchComb2._iRow) { iMatch2++; continue; }
                    if (!oMatchComb1._oLineHash.Overlaps(oMatchComb2._oLineHash)) { iMatch2++; continue; }
                    oMatchList.RemoveAt(iMatch2);
                }
            }
            return oMatchList.Count > 0;
        }
        private static void _GetNewPosMap(Dictionary<int, LineRes> oLineMap, List<int[]> oPosMap, List<int[]> oNewPosMap, int iLine, int iPosFlags, int iMaxAnchors)
        {
            oNewPosMap.Clear();
            List<int> oLines = Aux.SortedKeys(oLineMap);
            int iOldPos;
            // iOldPos is the number of mapped lines above iLine, which is the insert position.
            for (iOldPos = 0; iOldPos < oLines.Count; iOldPos++) { if (oLines[iOldPos] < iLine) { continue; } break; }
            for (int iLine1 = 0; iLine1 < iMaxAnchors; iLine1++)
            {
                if ((iPosFlags & (1 << iLine1)) == 0) { continue; }
                for (int i = 0; i < oPosMap.Count; i++)
                {
                    int[] oPosMap1 = oPosMap[i];
                    if (iOldPos > 0) { if (oPosMap1[iOldPos - 1] >= iLine1) { continue; } }
                    if (iOldPos < oPosMap1.Length) { if (oPosMap1[iOldPos] <= iLine1) { continue; } }
                    int[] oNewPosMap1 = new int[oPosMap1.Length + 1];
                    for (int j = 0; j < iOldPos; j++) { oNewPosMap1[j] = oPosMap1[j]; }
                    oNewPosMap1[iOldPos] = iLine1;
                    for (int j = iOldPos; j < oPosMap1.Length; j++) { oNewPosMap1[j + 1] = oPosMap1[j]; }
                    oNewPosMap.Add(oNewPosMap1);

                }
            }
        }
        /// <summary>
        /// Commits a batch of matches of one rank. Surviving matches anchor new lines with their
        /// band positions and narrow the position maps. The method returns the span of lines
        /// covered by each line's best match.
        /// </summary>
        private static HashSet<int> _AddMatchList(Dictionary<int, LineRes> oLineMap, int iRank, List<int[]> oPosMap, List<MatchCombInfo> oMatchList, int iMaxAnchors, Dictionary<int, BitVector32> oLineFlags)
        {
            HashSet<int> oNewLinesAdded = new HashSet<int>();
            if (oMatchList == null || oMatchList.Count == 0) { return oNewLinesAdded; }
            if (!_RemoveInvalid(oMatchList)) { return oNewLinesAdded; }
            if (!_FilterMatches(oMatchList, iRank)) { return oNewLinesAdded; }
            HashSet<int> oLines = new HashSet<int>();
            List<int[]> oNewPosMap = new List<int[]>();
            for (int i = 0; i < oMatchList.Count; )
            {
                MatchCombInfo oMatch = oMatchList[i];
                int iLine = oMatch._iLine;
                // Matches without any allowed band position are dropped.
                if (oMatch._iPosFlags == 0) { oMatchList.RemoveAt(i); continue; }
                // A second match on a line added in this batch becomes an alternative. Rejecting
                // ranks (negative) keep only the first match.
                if (oLines.Contains(iLine))
                {
                    if (iRank < 0) { oMatchList.RemoveAt(i); continue; }
                    oLineMap[iLine].Matches.Add(oMatch);
                    i++; continue;
                }

                // A line already anchored by an earlier batch cannot be taken again.
                if (oLineMap.ContainsKey(iLine))
                {
                    oMatchList.RemoveAt(i);
                    continue;
                }
                // The first anchor starts one single-entry map per allowed position.
                if (oLineMap.Count == 0)
                {
                    for (int j = 0; j < iMaxAnchors; j++)
                    {
                        if ((oMatch._iPosFlags & (1 << j)) != 0) { oPosMap.Add(new int[] { j }); }
                    }
                }
                else
                {
                    // Later anchors must fit into an existing map. If none fits, the match is
                    // dropped and the maps stay unchanged.
                    _GetNewPosMap(oLineMap, oPosMap, oNewPosMap, iLine, oMatch._iPosFlags, iMaxAnchors);
                    if (oNewPosMap.Count == 0) { oMatchList.RemoveAt(i); continue; }
                    oPosMap.Clear();
                    foreach (int[] oTmpPosMap in oNewPosMap)
                    {
                        oPosMap.Add(oTmpPosMap);
                    }
                }
                LineRes oLineRes = new LineRes();
                oLineRes.Rank = iRank;
                oLineRes.Line = iLine;
                oLineRes.Matches = new List<MatchCombInfo>(new MatchCombInfo[] { oMatch });
                oLineMap[iLine] = oLineRes;
                oLines.Add(iLine);
                i++;
            }
            foreach (int iLine in oLines)
            {
                LineRes oLine = oLineMap[iLine];
                // Rejecting ranks keep the single match's positions as they are.
                if (iRank < 0)
                {
                    oLine.PosFlags = oLine.Matches[0]._iPosFlags;
                    continue;
                }
                // The best match is chosen by Cmp after duplicate rows are removed, and its
                // positions become the line's positions.
                oLine.Matches.Sort(MatchCombInfo.Cmp); 
                oLine.Matches = _GetUniqueRows(oLine.Matches);
                MatchCombInfo oMatch = oLine.Matches[0];
                oLine.PosFlags = oMatch._iPosFlags;
                List<int> oMatchLines = Aux.SortedKeys(oMatch._oLineHash);
                // Every line from the first to the last line of the best match counts as taken.
                // Placeholder lines with negative rank inside that span are removed from the map.
                for (int i2 = oMatchLines[0]; i2 <= oMatchLines[oMatchLines.Count - 1]; i2++)
                {
                    oNewLinesAdded.Add(i2);
                    if (iRank >= 0 && oLineMap.ContainsKey(i2) && oLineMap[i2].Rank < 0) { oLineMap.Remove(i2); }
                }
            }
            return oNewLinesAdded;
        }
        /// <summary>
        /// Makes sure the page's band positions can be completed. It succeeds at once when enough
        /// lines are mapped or a map already runs 0, 1, 2, … without gaps. Otherwise it adds unused
        /// flagged lines as Bad placeholders.
        /// </summary>
        private static bool _FillMissingLines(Dictionary<int, LineRes> oLineMap, List<int[]> oPosMap, Dictionary<int, BitVector32> oLineFlags, HashSet<int> oOccupiedLines, int iMaxAnchors)
        {
            if (oLineMap.Count >= iMaxAnchors) { return true; }
            foreach (int[] iPosMap in oPosMap)
            {
                if (iPosMap.Length == 0) { return false; }
                if (iPosMap[0] != 0) { continue; }
                int i;
                for (i = 1; i < iPosMap.Length; i++) { if (iPosMap[i] != i) { break; } }
                if (i == iPosMap.Length) { return true; }
            }
            List<int> oLines = Aux.SortedKeys(oLineFlags);
            List<int[]> oNewPosMap = new List<int[]>();
            // The first pass takes lines that have both bit 1 and bit 2, because a BitVector32
            // mask index needs all of its bits set. The second pass takes the rest.
            for (int iPass = 0; iPass < 2; iPass++)
            {
                foreach (int iLine in oLines)
                {
                    if (oOccupiedLines.Contains(iLine) || oLineMap.ContainsKey(iLine)) { continue; }
                    BitVector32 u = oLineFlags[iLine];
                    if (iPass == 0) { if (!u[1 | 2]) { continue; } }
                    else { if (u[1 | 2]) { continue; } }
                    // The bits above the two count flags are the line's allowed band positions.
                    int iPosFlags = u.Data >> 2;
                    _GetNewPosMap(oLineMap, oPosMap, oNewPosMap, iLine, iPosFlags, iMaxAnchors);
                    if (oNewPosMap.Count == 0) { continue; }
                    oPosMap.Clear(); foreach (int[] oTmpPosMap in oNewPosMap) { oPosMap.Add(oTmpPosMap); }
                    LineRes oLineRes = new LineRes();
                    oLineRes.Line = iLine;
                    oLineRes.Rank = -1;
                    oLineRes.PosFlags = iPosFlags;
                    oLineRes.Bad = true;
                    oLineMap[iLine] = oLineRes;
                    if (oLineMap.Count == iMaxAnchors) { return true; }
                }
            }
            // In the end it is enough that some map starts at position 0.
            foreach (int[] iPosMap in oPosMap) { if (iPosMap[0] != 0) { continue; } return true; }
            return false;
        }
        /// <summary>
        /// Layout-guided lookup on the first page. Strategies are taken in sorted order and grouped
        /// by rank. Each group's best matches claim lines consistent with the page's band
        /// positions, and missing positions are filled with placeholders. Each line then yields
        /// capture stacks.
        /// </summary>
        private SimpleSearchResult ExecGalsaVel(Lookup oLookup)
        {
            if (_oGalsaVelCfg == null) { _oGalsaVelCfg = new GalsaVelCfg(); }
            SimpleSearchResult oRes = new SimpleSearchResult();
            List<Strategy> oStrats = _FilterStartegies(SimpleLookup);
            if (oStrats.Count == 0) { return oRes; }
            int iPositions; BitVector32 uMissing;
            // Band count and line flags come from the first page of the lookup text.
            Dictionary<int, BitVector32> oLineFlags = GetLineFlags(oLookup._oGlbFreeText.Pages[0], SearchArea, out iPositions, out uMissing, _oGalsaVelCfg);
            // Flagged lines are the candidates for captures, while oTakenLines collects the lines
            // already covered by committed matches.
            HashSet<int> oOccupiedLines = new HashSet<int>();
            foreach (int iLine in oLineFlags.Keys) { oOccupiedLines.Add(iLine); }
            Dictionary<int, LineRes> oLineMap = new Dictionary<int, LineRes>();
            HashSet<int> oTakenLines = new HashSet<int>(), oNewTakenLines;
            int iRank = oStrats[0].Rank, iNewRank;
            List<int[]> oPosMap = new List<int[]>();
            List<MatchCombInfo> oMatchList = new List<MatchCombInfo>();
            foreach (Strategy oStrat in oStrats)
            {
                // A null strategy counts as rank 0.
                iNewRank = (oStrat == null ? 0 : oStrat.Rank);
                // A change of rank commits the matches gathered so far. The walk ends once as many
                // lines as band positions are mapped.
                if (iNewRank != iRank)
                {
                    if (oMatchList.Count > 0)
                    {
                        oNewTakenLines = _AddMatchList(oLineMap, iRank, oPosMap, oMatchList, iPositions, oLineFlags);
                        foreach (int iLine in oNewTakenLines) { oTakenLines.Add(iLine); }
                        oMatchList = new List<MatchCombInfo>();
                        if (oLineMap.Count >= iPositions) { break; }
                    }
                    iRank = iNewRank;
                }
                // The flagged lines are passed as the possible lines and the taken lines as the
                // occupied lines, so a combination may use only flagged lines that are still free.
                _AddToMatchList(oLookup, oStrat, oMatchList, oOccupiedLines, oTakenLines, oLineFlags, DebugMatch);
                // Matches of rank -1 are committed right away instead of waiting for a rank
                // change.
                if (iNewRank == -1)
                {
                    _AddMatchList(oLineMap, iRank, oPosMap, oMatchList, iPositions, oLineFlags);
                    oMatchList = new List<MatchCombInfo>();
                    if (oLineMap.Count >= iPositions) { break; }
                }
            }
            // Commits the last group after the loop.
            _AddMatchList(oLineMap, iRank, oPosMap, oMatchList, iPositions, oLineFlags);
            // Without any position map, no layout could be fitted and the result stays empty.
            if (oPosMap.Count == 0) { return oRes; }
            if (!_FillMissingLines(oLineMap, oPosMap, oLineFlags, oTakenLines, iPositions)) { return oRes; }
            _FilterBestMatches(oLineMap, _oGalsaVelCfg);
            foreach (int iLine in Aux.SortedKeys(oLineMap))
            {
                LineRes oLine = oLineMap[iLine];
                // A line without matches yields a rejected stack with distance 99999900. The stack
                // covers the line's leading segments within the search area, joined while the gap
                // stays within MaxGapPercent of page width.
                if (oLine.Matches == null || oLine.Matches.Count == 0)
                {
                    CaptureStack oCaptures = new CaptureStack(); oCaptures.Rejected = true;
                    if (iLine >= 0)
                    {
                        FreeText.Page oPage = oLookup._oGlbFreeText.Pages[0];
                        Line oLn = oPage.Lines[iLine];
                        SegmentCollection oSegs = oLn.GetSegments(SearchArea);
                        int iChrIdxBeg = oLn.Beg, iChrIdxEnd = oLn.End;
                        if (oSegs.Count > 0)
                        {
                            int iGap = (oLookup._oGlbFreeText.Pages[0].Width * _oGalsaVelCfg.MaxGapPercent + 50) / 100;
                            iChrIdxBeg = oSegs[0].Beg; iChrIdxEnd = oSegs[0].End;
                            Rectangle oBox = oSegs[0].BoundingBox;
                            int iXEnd = oBox.Right;
                            for (int i = 1; i < oSegs.Count; i++)
                            {
                                Segment oSeg = oSegs[i];
                                oBox = oSeg.BoundingBox;
                                if (oBox.Left > iXEnd + iGap) { break; }
                                iXEnd = oBox.Right;
                                iChrIdxEnd = oSeg.End;
                            }
                        }
                        Capture oCapture = new Capture(oLookup._oGlbFreeText, iChrIdxBeg, iChrIdxEnd);
                        oCaptures._oStack.Add(oCapture);
                    }
                    oCaptures._iDist = 99999900;
                    oRes.Add(oCaptures);
                    continue;
                }
                // Every remaining match of a line becomes a stack, with its captures, summed
                // quality, strategy and row.
                foreach (MatchCombInfo oMatch in oLine.Matches)
                {
                    CaptureStack oCaptures = new CaptureStack();
                    foreach (Database.Capture oRange in oMatch._oCaptures)
                    {
                        Capture oCapture = new Capture(oRange._oFreeText, oRange.Beg, oRange.End);
                        oCapture._iDist = oRange._oMatchInfo.Dist;
                        oCapture._iIdx = oMatch._iRow;
                        oCapture._sResult = (string)oRange.Entry;
                        oCaptures.Add(oCapture);
                        oCaptures._iQual += oRange._oMatchInfo.Qual;
                    }
                    Strategy oStrat = SimpleLookup.GetStrategy(oMatch._iStrat);
                    oCaptures._iStrategy = oMatch._iStrat;
                    oCaptures._iRow = oMatch._iRow; oCaptures._iSortIdx = oRes.Count;
                    // A match from a negative-rank strategy is marked rejected, and no further
                    // matches of that line are output.
                    oCaptures.Rejected = (oStrat.Rank < 0);
                    oRes.Add(oCaptures);
                    if (oCaptures.Rejected) { break; }
                }
            }
            return oRes;
        }
        /// <summary>
        /// Summary of one capture combination: summed distance and quality, the set of lines used,
        /// the top line and the band positions shared by all lines. A combination that breaks a
        /// rule is cleared and later counts as invalid.
        /// </summary>
        class MatchCombInfo
        {
            internal int _iLine = -1;
            internal ReadOnlyCollection<Database.Capture> _oCaptures;
            internal HashSet<int> _oLineHash;
            internal int _iDist = int.MaxValue;
            internal int _iQual;
            internal int _iRow;
            internal int _iStrat;
            internal int _iPosFlags;
            internal MatchCombInfo(
                CaptureCombination oCaptures, int iRow,
                int iStrat,
                HashSet<int> oPossibleLines, // line numbers of capture candidates
                HashSet<int> oOccupiedLines, // line numbers already taken
                Dictionary<int, BitVector32> oLineFlags)
            {
                _oLineHash = new HashSet<int>();
                // Starts with all bits set so that the AND over the lines keeps only the flags
                // every line shares.
                _iPosFlags = -1;
                ReadOnlyCollection<Database.Capture> oMatches = oCaptures.Captures;
                // An empty combination keeps distance int.MaxValue and has no lines, so it is
                // cleared below.
                if (oMatches.Count > 0) { _iDist = 0; }
                foreach (Database.Capture oMatch in oMatches)
                {
                    _iQual += oMatch._oMatchInfo.Qual;
                    _iDist += oMatch._oMatchInfo.Dist;
                    int iLine = oMatch.LineIndex;
                    // A capture on a line that is not possible, not flagged or already occupied
                    // invalidates the whole combination.
                    if (!oPossibleLines.Contains(iLine)) { Clear(); return; }
                    if (!oLineFlags.ContainsKey(iLine)) { Clear(); return; }
                    if (oOccupiedLines.Contains(iLine)) { Clear(); return; }
                    _oLineHash.Add(iLine);
                    _iPosFlags &= oLineFlags[iLine].Data;
                }
                // Drops the two count flags and keeps the band bits. Flags 7 and 13 give 5, then
                // 1, so band 0 is the only shared position.
                _iPosFlags >>= 2;
                if (_iPosFlags == 0 || _oLineHash.Count == 0) { Clear(); return; }
                _oCaptures = oCaptures.Captures;
                _iRow = iRow;
                _iStrat = iStrat;
                _iLine = Aux.SortedKeys(_oLineHash)[0];
                // The top line must itself have enough characters (bit 1).
                if (!oLineFlags[_iLine][1]) { Clear(); }
            }
            private void Clear()
            {
                _oCaptures = null; _oLineHash = null; _iLine = -1; _iDist = int.MaxValue; _iQual = 0; _iRow = 0; _iStrat = 0;
                _iPosFlags = 0;
            }
            internal int Lines { get { return (_oLineHash != null ? _oLineHash.Count : 0); } }
            /// <summary>
            /// Valid when not cleared and, if iMaxLines is positive, using no more than that many
            /// lines.
            /// </summary>
            internal bool Valid(int iMaxLines) { if (_oLineHash == null) { return false; } return (iMaxLines <= 0 || _oLineHash.Count <= iMaxLines); }
            /// <summary>
            /// Orders by lower distance, then fewer lines (weighted by 200), then higher quality,
            /// then higher line. A null x counts as worse.
            /// </summary>
            internal static int Cmp(MatchCombInfo x, MatchCombInfo y)
            {
                if (x == null) { return 1; }
                int d = x._iDist - y._iDist; if (d != 0) { return d; }
                d = x.Lines - y.Lines;
                if (d != 0) { return 200 * d; }
                d = y._iQual - x._iQual; // inverted sign intended!
                if (d != 0) { return d; }
                return x._iLine - y._iLine;
            }
            /// <summary>
            /// Same keys as Cmp, but quality comes first.
            /// </summary>
            internal static int CmpQual(MatchCombInfo x, MatchCombInfo y)
            {
                if (x == null) { return 1; }
                int d = y._iQual - x._iQual; // inverted sign intended
                if (d != 0) { return d; }
                d = x.Lines - y.Lines;
                if (d != 0) { return 200 * d; }
                d = x._iDist - y._iDist;
                if (d != 0) { return d; }
                return x._iLine - y._iLine;
            }
        }
        /// <summary>
        /// Result for one anchored line: the rank of the strategy that claimed it (-1 for
        /// placeholders), its allowed band positions, whether it is a filler line and its candidate
        /// matches.
        /// </summary>
        class LineRes
        {
            internal int Rank { get; set; }
            internal int Line { get; set; }
            internal int PosFlags { get; set; }
            internal bool Bad { get; set; }
            internal System.Collections.Generic.List<MatchCombInfo> Matches { get; set; }
        }
        #endregion

        /// <summary>
        /// Multi-column table lookup over a page range. It configures the lookup's columns, then
        /// either runs the layout pass or tries the strategies in order and collects one capture
        /// stack per combination.
        /// </summary>
        private SimpleSearchResult ExecSimpleLookup(FreeText.FreeText oGlbFreeText, DataSet oDB, Dictionary<string, string> oRecoMap, int iPage, int iPageCnt)
        {
            SimpleSearchResult oRes = new SimpleSearchResult();
            if (iPage < 0) { iPage = 0; }
            if (iPage >= oGlbFreeText.PageCount) { return oRes; }
            // A count of 0 or less becomes the full page count of the text.
            if (iPageCnt <= 0) { iPageCnt = oGlbFreeText.PageCount; }
            FreeText.FreeText oFreeText = oGlbFreeText.FillPageRange(iPage, iPageCnt);
            FreeText.Page oPage = oFreeText.GetPage(iPage - oFreeText._iPageOffset);
            iPage = oPage._iPage; // in case of negative index
            DataSet oDataBase = oDB;
            Table oDataTable = oDataBase[SimpleLookup.Table];
            // The Lookup is disposed when the method leaves this block, including the early
            // returns.
            using (Lookup oLookup = new Lookup(oDataTable, oFreeText))
            {

                oLookup.DebugCfg = DebugCfg;

                oLookup.UseThreads = SimpleLookup._bUseThreads;
                oLookup.MaxMatchingRows = SimpleLookup.MaxMatchingRows;
                oLookup.MaxCombinations = SimpleLookup.MaxCombinations;
                oLookup.Constraints.DisjointResults = true;
                oLookup.Constraints.VerticalLines = SimpleLookup.VerticalLines;
                oLookup.Constraints.FirstIsLineAnchor = SimpleLookup.FirstIsLineAnchor;
                // WithinPage is only set for multi-page ranges.
                if (iPageCnt != 1) { oLookup.Constraints.WithinPage = SimpleLookup.WithinPage; }
                oLookup.Constraints.WithinLine = SimpleLookup.WithinLine;
                oLookup.Constraints.CompactResults = SimpleLookup.CompactResults;
                oLookup.Constraints.AllCombinations = SimpleLookup.AllCombinations;

                // Extra key columns are added before the configured columns.
                if (SimpleLookup.AdditionalKeyColumns != null)
                {
                    foreach (string sKeyCol in SimpleLookup.AdditionalKeyColumns)
                    { oLookup.AddKeyColumn(sKeyCol); }
                }

                foreach (ColumnConfig oColCfg in SimpleLookup._oColumns)
                {
                    bool bUseRecoAlias;
                    string sRecoId = ChangeRecoId(oFreeText, oColCfg._sRecoId, oRecoMap, out bUseRecoAlias);
                    // A key column is registered as a key unless it has a fixed input string
                    // together with regex options.
                    if (oColCfg.IsKeyColumn)
                    {
                        if (oColCfg.InputString == null || oColCfg.RegexOptions == null)
                        { oLookup.AddKeyColumn(oColCfg.Column); }
                    }

                    // Extra character classes are added to the column configuration's own options.
                    if (FillCharClasses(oColCfg.AdditionalCharClasses))
                    {
                        if (oColCfg.Options.Replacements == null) { oColCfg.Options.Replacements = new Replacements(); }
                        FillCharClasses(oColCfg.Options.Replacements, oColCfg.AdditionalCharClasses);
                    }

                    LookupColumn oColumnSearch;
                    // A column gets one of four sources: a fixed input string with regex options
                    // as a filter column, a fixed input string as derived text, another
                    // recognition result as derived text, or the main text.
                    if (oColCfg.InputString != null)
                    { // Text als Erkennungsvorgabe ohne echtes OCR
                        if (oColCfg.RegexOptions != null)
                        {
                            oColumnSearch = oLookup.AddFilterColumn(oColCfg.Column, oColCfg.InputString, oColCfg.RegexOptions);
                        }
                        else
                        {
                            FreeText.FreeText oInputFreeText = oFreeText.AddDerived();
                            oInputFreeText.InitWithString(oColCfg.InputString);
                            oColumnSearch = oLookup.AddMatchColumn(oColCfg.Column, oInputFreeText);
                        }
                    }
                    else if (sRecoId != null)
                    {
                        FreeText.FreeText oTmpFreeText = oFreeText.DeriveNewReco(sRecoId, bUseRecoAlias);
                        if (!oFreeText.AutoFill) { oTmpFreeText.FillPageRange(iPage, iPageCnt); }
                        oColumnSearch = oLookup.AddMatchColumn(oColCfg.Column, oTmpFreeText);
                    }
                    else
                    {
                        oColumnSearch = oLookup.AddMatchColumn(oColCfg.Column);
                    }
                    // Columns with a fixed input string use the configuration's options object
                    // itself. All others get a copy, which is then restricted to the page range
                    // and the search area.
                    oColumnSearch.Excluding = oColCfg.Excluding;
                    if (oColCfg.InputString != null)
                    {
                        oColumnSearch.Options = oColCfg.Options;
                    }
                    else
                    {
                        oColumnSearch.Options = Database.Options.Copy(oColCfg.Options);
                        int iPageTotalCnt = oFreeText._oFtxt.PageCount();
                        // When only part of the document is searched, the options region is
                        // limited to the range, and a region that does not overlap returns an
                        // empty result.
                        if (iPageTotalCnt != iPageCnt || iPage > 0)
                        {
                            Region oPageRegion = new Region();
                            oPageRegion.FirstPage = iPage;
                            oPageRegion.PageCount = iPageCnt;
                            if (oColumnSearch.Options == null) { oColumnSearch.Options = new Database.Options(); }
                            if (oColumnSearch.Options.Region == null) { oColumnSearch.Options.Region = oPageRegion; }
                            else
                            {
                                if (!oColumnSearch.Options.Region.Intersect(oPageRegion, iPageTotalCnt)) { return oRes; }
                            }
                            oColumnSearch.Options.Region.Shrink(iPageTotalCnt);
                        }
                        if (SearchArea != null)
                        {
                            if (oColumnSearch.Options == null) { oColumnSearch.Options = new Database.Options(); }
                            // A null region takes a copy of SearchArea, which is then intersected
                            // with SearchArea.
                            if (oColumnSearch.Options.Region == null) { oColumnSearch.Options.Region = Region.Copy(SearchArea); }
                            // No overlap with the search area for any column makes the whole
                            // lookup return empty.
                            if (!oColumnSearch.Options.Region.Intersect(SearchArea, iPageTotalCnt))
                            {
                                return oRes;
                            }
                            oColumnSearch.Options.Region.Shrink(iPageTotalCnt);
                        }

                    }
                }
                // A layout configuration routes the lookup to ExecGalsaVel after columns are set
                // up. The strategy loop below is then skipped.
                if (_oGalsaVelCfg != null)
                {
                    return ExecGalsaVel(oLookup);
                }
                // A strategy without indices is run as null, meaning all columns in order.
                Strategy oElem = null;
                for (int iStrat = 0; iStrat < SimpleLookup.StrategyCount; iStrat++)
                {
                    oElem = SimpleLookup.GetStrategy(iStrat);
                    if (oElem != null && oElem.Indices.Length == 0) { oElem = null; }
                    else if (!SimpleLookup.CheckStrategy(oElem)) { continue; }

                    SimpleSearchResult oJRes = new SimpleSearchResult();
                    // Each capture combination of each matching row becomes one stack.
                    foreach (RowMatch oMatch in oLookup.Matches((int[])oElem))
                    {
                        foreach (CaptureCombination oCaptureComb in oMatch.CaptureCombinations)
                        {
                            CaptureStack oCaptures = new CaptureStack();
                            int iCapture = 0;
                            foreach (Database.Capture oRange in oCaptureComb.Captures)
                            {
                                Capture oCapture = new Capture(oRange._oFreeText, oRange.Beg, oRange.End);
                                oCapture._iDist = oRange._oMatchInfo.Dist;
                                oCapture._iIdx = oMatch.Row.Index;
                                oCapture._sResult = (string)oRange.Entry;
                                // Strategy indices map capture positions to columns. Indices {2,
                                // 0} send capture 0 to column 2 and capture 1 to column 0.
                                int iColumn = (oElem == null ? iCapture : oElem.Indices[iCapture]);
                                ColumnConfig oCaptureCol = SimpleLookup._oColumns[iColumn];
                                Database.Options oCaptureColOptions = oCaptureCol.Options;
                                if (oCaptureColOptions.EnableBlockMatch && oCapture.LineCount > 1)
                                {
                                    SegmentCollection oSegments = oCapture.SplitForkedMatch();
                                    Visualization oVisualStr = new Visualization();
                                    oVisualStr.Value = "";
                                    oVisualStr.Box = new Box();
                                    foreach (Segment oSeg in oSegments)
                                    {
                                        if (oSeg.Index > 0) { oVisualStr.Value += " "; }
                                        oVisualStr.Value += oSeg.Value;
                                        oVisualStr.Box.Swallow(oSeg.GetBox());
                                    }
                                    oCapture._oVisual = oVisualStr;
                                }
                                oCaptures.Add(oCapture);
                                iCapture++;
                            }
                            oCaptures._iStrategy = iStrat;
                            oCaptures._iRow = oMatch.Row.Index;
                            // Sort indices continue across strategies, so stacks stay numbered in
                            // the order they were found.
                            oCaptures._iSortIdx = oRes.Count + oJRes.Count;
                            oJRes.Add(oCaptures);
                        }
                    }
                    // Each strategy's stacks are filtered before being merged into the result.
                    oJRes.Filter(true, SimpleLookup.FilterStrongly, false, SimpleLookup.PreserveDifferentRows);
                    foreach (CaptureStack oJrun in oJRes._oEntries)
                    { oRes.Add(oJrun); }
                    // Stops after the first strategy that produced results unless results are to
                    // be merged.
                    if (oRes.Count > 0 && !SimpleLookup.MergeStrategyResults) { break; }
                }
            }
            // The final list is sorted with CmpDistDiff, and optionally filtered across strategies
            // and sorted again.
            oRes._oEntries.Sort(CaptureStack.CmpDistDiff);
            if (SimpleLookup.FilterOverStrategies)
            {
                oRes.Filter(false, SimpleLookup.FilterStrongly, true, SimpleLookup.PreserveDifferentRows);
                oRes._oEntries.Sort(CaptureStack.CmpDistDiff);
            }
            return oRes;
        }


        #endregion
        /// <summary>
        /// True when any enabled column step has SortModeBest. This switches the whole cascade to
        /// NLIST ordering.
        /// </summary>
        private bool UseNLIST()
        {
            foreach (SearchStep oSearch in SimpleSearchList)
            {
                if (oSearch.Disabled || oSearch.Type != SearchType.Column) { continue; }
                ColumnSearch oCol = (ColumnSearch)oSearch;
                if (oCol.SortModeBest) { return true; }
            }
            return false;
        }
        /// <summary>
        /// Without an NLIST column the captures are returned unchanged. Otherwise rows whose NLIST
        /// value is "~-" are dropped and the rest sorted by Capture.SortNLIST.
        /// </summary>
        private CaptureList FilterNLIST(CaptureList oCaptures, ColumnSearch oSearch, DataSet oDB)
        {
            Table oTable = oDB[oSearch.Table];
            if (!oTable.ColumnExists("NLIST")) { return oCaptures; }
            Database.Column oCol = oTable["NLIST"];
            CaptureList oCaptures1 = new CaptureList();
            foreach (Capture oC in oCaptures._oEntries) if ((string)oCol[oC._iIdx] != "~-") { oCaptures1.Add(oC); }
            Capture.SortNLIST(oCaptures1._oEntries);
            return oCaptures1;
        }

        /// <summary>
        /// The current configuration can be written to an XML-file that can decoded by <see cref="O:SetConfiguration"/> again by calling this method.
        /// Atention: only path separators "/" or "\\" are allowed in configurations
        /// </summary>
        /// <returns></returns>
        public string GetConfiguration()
        {
            // Serializes into a fresh Data tree and returns its string form.
            return WriteToXML();
        }
        /// <summary>
        /// Initialize this configuration by the specified XML file that has been written or defined previously by <see cref="GetConfiguration"/>.
        /// </summary>
        /// <param name="sXML">Location of the configuration file to be loaded</param>
        public void SetConfiguration(string sXML)
        {
            // Reloading starts from Reset, so any member not present in the data takes its default
            // value.
            LoadFromXML(sXML);
        }
    }
}
